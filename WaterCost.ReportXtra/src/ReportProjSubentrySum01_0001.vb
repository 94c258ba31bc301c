' Builds a Cell-control report with one row per ProjTable item, showing its cost per unit of
' quantity split into labour, material, machine, fuel and fee columns. WriteWorkSheet first needs
' a saved option string and opens SetReportFormat to get one if none is stored. Its part before
' the first "#" lists fee names that become extra columns, and machine resources whose gljcode
' starts with J become further columns. For each item with a PriceID, several queries plus the
' ProjFee fee breakdown supply totals. Each total is scaled by amount / unitnum and rounded to two
' decimals. A progress form stays open for the run and is closed on every return path after it is
' shown.
Imports WaterCost.Report
Imports WaterCost.Module

Public Class ReportProjSubentrySum01_0001
    Inherits ReportBase

    ''' <summary>
    ''' _item is kept by ReportBase and supplies the database connection for every query below.
    ''' </summary>
    Sub New(ByVal item As ItemModule)
        MyBase.New(item)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            ' Also passed to the progress form at setPB as its caption.
            Return "C02-1、" + "分组工程报价组成表(按清单打印)格式3"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "分组工程报价组成表(按清单)格式3.cll"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "分组工程报价组成表及工程单价汇总表"
        End Get
    End Property

    Public Overrides Function SetReportInformation(ByVal ctl As System.Windows.Forms.Control) As Boolean
        ' Sets the caption of the given control from the resource table and always reports
        ' success.
        ctl.Text = Resource.Items("txt_SubentrySum")
        Return True
    End Function

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        ' Only the first ItemSetup row is used, and it is passed to ReportFillHeadBotton to fill
        ' the header and footer.
        Dim ItemSetupRow As DataRow = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0).Rows(0)

        Dim strSetup As Object = LoadOption()
        If strSetup Is Nothing Then
            ' With no stored option, the format dialog runs first, and LoadOption is read again so
            ' the value it saved is picked up. If nothing is stored even then, the report is not
            ' written.
            SetReportFormat()
        End If
        strSetup = LoadOption()
        If strSetup Is Nothing Then
            Return False
        End If
        Dim Fdlx As String = strSetup
        Dim Xmdl() As String
        ' Example: "X,feeA,feeB#rest" gives Xmdl(0) = "X,feeA,feeB" and FlagFDL =
        ' {"X","feeA","feeB"}. Every column loop starts at index 1, so element 0 never becomes a
        ' column.
        Xmdl = Fdlx.Split("#")
        Fdlx = Xmdl(0)
        ' An empty first segment, as with "" or "#rest", ends the report with False.
        If Xmdl(0).Length <= 0 Then
            Return False
        End If
        Dim FlagFDL() As String
        FlagFDL = Fdlx.Split(",")


        Dim frm As New frmReportPB
        frm.Show()

        Dim dtFDL As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, Resource.Items.Item("PR_Report_SumProjPrice_MachineCols001")).Tables(0)
        Dim beginFDL As Object = 9
        ' The filter stays on the DefaultView, so iCount and every index into the view below cover
        ' only the J rows.
        dtFDL.DefaultView.RowFilter = "gljcode like 'J%'"
        Dim iCount As Integer = dtFDL.DefaultView.Count

        ' The left join keeps items without a matching ProjPrice, whose FeeSortID is then null.
        ' unitnum becomes the divisor knum for every value on the row.
        Dim sql As String = " SELECT A.*,B.FeeSortID , [DBO].FUN_GetUnitPreNum(B.unit) unitnum " & _
                            "  FROM ProjTable A left join ProjPrice B on a.PriceID =B.priceID   ,ProjTableSort C  where  c.sortid=a.sortid order by c.smallorder, A.sortId,A.Treecode "
        Dim dt As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sql).Tables(0)
        dt.Columns.Add(New DataColumn("RationCode", GetType(String)))
        Dim iFlagCount As Integer = dt.Columns.Count

        Dim gljcode As String
        Dim sGLJCode As String

        Try



            'returns the row index of the begining of the title
            Dim lTitleBeginRow As Integer
            Dim lTitleEndRow As Integer
            With cell
                ' Remembers the bottom title rows so that they can be moved to the end of the
                ' sheet after rows are inserted.
                .PrintGetBottomTitle(lTitleBeginRow, lTitleEndRow)
                '表格
                Dim i As Integer
                Dim sheetIndex As Integer = beginSheetIndex
                Dim j As Integer = 1

                Dim recRecCount As Integer = 0
                Dim recSubCount As Integer = 0 '材料数量，用于控制工料机的行数
                Dim recStepCountPre As Integer '前面的工料机增加数

                Dim RangeBeginRow As Int32 '模板最左上角所在行
                Dim RangeBeginCol As Int32 '模板最左上角所在列
                Dim RangeBeginCA() As String
                Dim RangeBeginCI() As Int32


                Dim dtFrom As DataTable
                Dim dtTo As DataTable
                Dim PriceID As Integer

                Dim FeeSortID As Integer
                Dim beginFeeIndex As Int32
                'i是每一个清单项，j是某一个清单相关的所有细目
                ReportCommon.ReportGetTableProperty(cell, sheetIndex, RangeBeginRow, recRecCount, _
                         RangeBeginCol, recSubCount, RangeBeginCA, RangeBeginCI, True)
                ' i is still 0 here, so the row arguments reduce to 1, recSubCount, recSubCount +
                ' recRecCount and RangeBeginRow.
                ReportCommon.ReportFillHeadBotton(_item, cell, sheetIndex, Nothing, _
                    i * RangeBeginRow + 1, i * RangeBeginRow + recSubCount, i * RangeBeginRow + recSubCount + recRecCount, (i + 1) * RangeBeginRow, ItemSetupRow)


                ' The template has eight fee-name columns starting at column 15. Example: 11 fee
                ' names cause 3 columns to be inserted there. Names are written into the header
                ' row recSubCount - 2 at columns 15, 16 and so on.
                If FlagFDL.Length - 1 > 8 Then
                    cell.InsertCol(15, (FlagFDL.Length - 1) - 8, sheetIndex)
                End If
                For FDLIndex As Integer = 1 To FlagFDL.Length - 1
                    cell.SetCellString(FDLIndex + 15 - 1, recSubCount - 2, 0, FlagFDL(FDLIndex))
                Next

                ' The template holds two machine columns, 8 and 9, and any extra ones are inserted
                ' at column 9. This moves the later fixed columns 10 to 14 and the fee columns
                ' right by iCount - 2, which is why those writes add that offset. Example: iCount
                ' = 4 puts the first fee value at column 14 + 2 + 1 = 17.
                If iCount > 2 Then
                    cell.InsertCol(beginFDL, iCount - 2, sheetIndex)

                End If
                For index As Integer = 0 To iCount - 1
                    cell.SetCellString(index + beginFDL - 1, recSubCount - 1, 0, dtFDL.DefaultView(index).Item("name"))
                Next

                Dim hshIndex As New Hashtable
                For index As Integer = 0 To iCount - 1
                    ' Maps each J gljcode to its sheet column (8 + view index), so machine totals
                    ' can be placed by code. A repeated gljcode makes Add throw, which ends in the
                    ' outer catch.
                    hshIndex.Add(dtFDL.DefaultView(index).Item("gljcode"), index + beginFDL - 1)
                Next

                ' The template has recRecCount data rows. Example: 50 items against 20 template
                ' rows inserts 30 rows after the first data row.
                If dt.Rows.Count > recRecCount Then
                    cell.InsertRow(recSubCount + 1, dt.Rows.Count - recRecCount, 0)
                End If
                frm.setPB(dt.Rows.Count, 0, ReportName)

                ' The first data row is recSubCount. The counter moves down one row for every
                ' item, including items with no PriceID and items whose detail failed, so rows
                ' stay in the query order.
                recStepCountPre = recSubCount
                For Each drTo As DataRow In dt.Rows
                    If frm.PBAdd(1) Then Exit For

                    drTo("RationCode") = ""

                    PriceID = drTo.Item("priceid")
                    ' A null FeeSortID becomes "" and then 0 through Val, which passes the check.
                    ' Only a negative value stops the whole report, after closing the form and
                    ' returning True.
                    FeeSortID = Val(CStr(drTo.Item("FeesortId") & ""))
                    gljcode = CStr(drTo.Item("Code"))
                    sGLJCode = CStr(drTo.Item("name"))
                    If FeeSortID < 0 Then
                        MessageBox.Show("清单项【" & drTo.Item("code") & "  " & drTo.Item("name") & "】 没有选择正确的取费方式，请检查后重新生成！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        frm.Close()
                        frm = Nothing
                        Return True
                    End If
                    '工程量

                    Dim knum As Double
                    ' Every cost below is total * amount1 / knum. Example: total 120, amount 30,
                    ' unitnum 10 gives 360.00.
                    knum = Val(CStr((drTo.Item("unitNum") & "")))

                    cell.SetCellString(1, recStepCountPre, 0, drTo.Item("code"))
                    cell.SetCellString(2, recStepCountPre, 0, drTo.Item("name"))
                    cell.SetCellString(3, recStepCountPre, 0, drTo.Item("unit"))
                    Dim amount1 As Decimal = drTo.Item("amount")
                    ' Amount is written only when positive and is rounded to two decimals by
                    ' formatting and converting back.
                    If amount1 > 0 Then
                        cell.SetCellDouble(4, recStepCountPre, 0, CDbl(Format(amount1, ".00")))
                    End If

                    ' Any failure in this block leaves that item's cost cells blank, and the loop
                    ' goes on to the next row.
                    Try
                        ' Items with a PriceID of 0 or less show only code, name, unit and amount.
                        If PriceID > 0 Then
                            ' The {0} marker is replaced by PriceID. Table 1 supplies the fee name
                            ' used for gljcode1, and table 2 supplies per-resource rows with
                            ' Gljcode, name and total.
                            Dim ds1 As DataSet = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, Resource.Items.Item("PR_Report_SumProjPrice_DiffMachine001").Replace("{0}", PriceID.ToString))
                            Dim dt1 As DataTable = ds1.Tables(1)
                            Dim dt2 As DataTable = ds1.Tables(2)

                            Dim dtPrice As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "exec PR_Report_SumProjPriceOnePrice " & PriceID & ",3").Tables(0)
                            Dim Price As Double = 0
                            ' A DBNull first cell leaves Price at 0. Price is added into the value
                            ' written to column 13 + offset.
                            If dtPrice.Rows(0)(0) IsNot DBNull.Value Then
                                Price = CDbl(dtPrice.Rows(0)(0))
                            End If
                            Dim sql2 As String = String.Format(Resource.Items.Item("Report_ProjPrice_SumMaterial"), PriceID, 2)
                            Dim dt10 As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sql2).Tables(1)
                            Dim decMaterialPrice As Decimal = 0
                            Try
                                ' Only the first cell of table 1 is taken. A failed conversion
                                ' leaves decMaterialPrice at 0.
                                If dt10.Rows.Count >= 1 Then
                                    decMaterialPrice = dt10.Rows(0)(0)
                                End If
                            Catch ex As Exception
                            End Try

                            Dim strR, strM As String

                            strR = "人工费"
                            strM = "材料费"
                            ' Two selects in one batch return two tables. When this fee sort has
                            ' no matching row, strR or strM keeps its default name, and both names
                            ' are matched against dtFrom below.
                            sql = " select name from ItemFetchFee where calbase= '{人工费}' and FeesortId = {0}  select name from ItemFetchFee where calbase='{材料费}' and FeesortId = {0}".Replace("{0}", FeeSortID.ToString)
                            Dim ds2 As DataSet = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sql)
                            If ds2.Tables(0).Rows.Count >= 1 Then
                                strR = ds2.Tables(0).Rows(0).Item("name")
                            End If
                            If ds2.Tables(1).Rows.Count >= 1 Then
                                strM = ds2.Tables(1).Rows(0).Item("name")
                            End If

                            Dim decGLJZB, decGLJCL, decGLJSB As Decimal
                            Dim decGLJJX As Decimal
                            Dim decGLJYY As Decimal '油料 2008-5-21
                            'MachineCol
                            Dim decTotal, decRenGong, decCaiLiao, decJinXingfei As Decimal
                            decTotal = 0
                            decRenGong = 0
                            decCaiLiao = 0
                            decJinXingfei = 0
                            decGLJSB = 0
                            decGLJCL = 0
                            decGLJJX = 0
                            decGLJYY = 0
                            Dim _J As Integer = CInt(hshIndex.Item("Z999999"))
                            ' Totals are accumulated by code: A codes into decRenGong, exactly
                            ' C110010 into decGLJCL, C codes whose name contains 油 into decGLJYY,
                            ' and J codes into decGLJJX. The tests are independent, so one row can
                            ' add to more than one sum. Each J total that is not zero is also
                            ' written to its machine column.
                            For Each drTo2 As DataRow In dt2.Rows
                                decTotal += drTo2.Item("total")
                                If CStr(drTo2.Item("Gljcode")).StartsWith("A") Then
                                    decRenGong += drTo2.Item("total")
                                End If
                                If CStr(drTo2.Item("Gljcode")) = "C110010" Then
                                    decGLJCL += drTo2.Item("total")
                                End If
                                If CStr(drTo2.Item("Gljcode")).StartsWith("C") And CStr(drTo2.Item("name")).IndexOf("油") >= 0 Then
                                    decGLJYY += drTo2.Item("total") '油料
                                End If
                                If CStr(drTo2.Item("Gljcode")).StartsWith("J") Then
                                    If drTo2.Item("total") <> 0 Then
                                        cell.SetCellDouble(hshIndex.Item(drTo2.Item("Gljcode")), recStepCountPre, 0, CDbl(Format(drTo2.Item("total") * amount1 / knum, "0.00")))
                                    End If
                                    '机械使用费合计
                                    decGLJJX += drTo2.Item("total")
                                End If
                            Next
                            If decGLJCL > 0 Then
                                '材料
                                cell.SetCellDouble(12 + iCount - 2, recStepCountPre, 0, CDbl(Format(CDbl(decGLJCL * amount1 / knum), "0.00")))
                            End If

                            If decGLJYY > 0 Then
                                '油料
                                cell.SetCellDouble(11 + iCount - 2, recStepCountPre, 0, CDbl(Format(CDbl(decGLJYY * amount1 / knum), "0.00")))
                            End If

                            If decRenGong > 0 Then
                                '工具
                                cell.SetCellDouble(10 + iCount - 2, recStepCountPre, 0, CDbl(Format(CDbl(decRenGong * amount1 / knum), "0.00")))
                            End If

                            ' dtFrom is read below as fee rows with name and total for this
                            ' PriceID, computed under the item's fee sort.
                            Dim objProjFee As ProjFee = ProjFee.GetProjFee(_item.Connection, FeeSortID)
                            Dim dtemp As DataTable = Nothing
                            objProjFee.GetReportPriceFee(PriceID, dtFrom, dtTo, dtemp)
                            Dim decYingGong, decZB, decCL As Decimal
                            Dim decGJ As Decimal
                            Dim gljcode1 As String
                            decYingGong = 0
                            decZB = 0
                            decCL = 0
                            gljcode1 = "机械使用费"

                            ' The fee name to match in dtFrom comes from the first row of dt1,
                            ' replacing the default. An empty dt1 keeps the default.
                            Try
                                gljcode1 = dt1.Rows(0)(1)
                            Catch ex As Exception
                            End Try
                            ' Only the first branch that matches a row applies, so if strR equals
                            ' strM, decZB stays 0. A later row with the same name overwrites an
                            ' earlier one.
                            For Each drTo1 As DataRow In dtFrom.Rows
                                If drTo1.Item("name") = strR Then
                                    decYingGong = drTo1.Item("total")
                                ElseIf drTo1.Item("name") = strM Then
                                    decZB = drTo1.Item("total")
                                ElseIf drTo1.Item("name") = gljcode1 Then
                                    decCL = drTo1.Item("total")
                                End If
                            Next
                            ' Splits the material fee. Example: decZB 500 and decMaterialPrice 300
                            ' give 300 in column 6 and 200 in column 7. With decMaterialPrice 600,
                            ' the remainder -100 is not above 0, so column 6 gets 500 and column 7
                            ' stays blank.
                            decGLJZB = decMaterialPrice
                            decGLJSB = decZB - decGLJZB
                            If decGLJSB <= 0 Then
                                decGLJZB = decZB
                                decGLJSB = 0
                            End If

                            If decCL <> 0 Then
                                '其它
                                cell.SetCellDouble(14 + iCount - 2, recStepCountPre, 0, CDbl(Format(CDbl(decCL * amount1 / knum), "0.00")))
                            End If
                            ' Example: decCL 1000, machine 400, fuel 100, C110010 50, A codes 30
                            ' and Price 20 give 440. The value is written only when it is
                            ' positive.
                            decGJ = CDbl(decCL - decGLJJX - decGLJYY - decGLJCL - decRenGong) + Price


                            If decGJ > 0 Then
                                '信息
                                cell.SetCellDouble(13 + iCount - 2, recStepCountPre, 0, CDbl(Format(CDbl(decGJ * amount1 / knum), "0.00")))
                            End If

                            ' Columns 5 to 7 lie left of the inserted machine columns, so they
                            ' take no offset.
                            If decYingGong <> 0 Then
                                '人工
                                cell.SetCellDouble(5, recStepCountPre, 0, CDbl(Format(CDbl(decYingGong * amount1 / knum), "0.00")))
                            End If
                            If decGLJZB <> 0 Then
                                '制造
                                cell.SetCellDouble(6, recStepCountPre, 0, CDbl(Format(CDbl(decGLJZB * amount1 / knum), "0.00")))
                            End If
                            If decGLJSB <> 0 Then
                                '设备
                                cell.SetCellDouble(7, recStepCountPre, 0, CDbl(Format(CDbl(decGLJSB * amount1 / knum), "0.00")))
                            End If

                            Dim index1 As Integer
                            Dim iDJ As Double
                            ' For each configured fee name, the first dtFrom row with that name
                            ' gives the value. It lands under the header written for that name,
                            ' and a zero value or no match leaves the cell blank.
                            For index1 = 1 To FlagFDL.Length - 1
                                iDJ = 0
                                For Each drTo1 As DataRow In dtFrom.Rows
                                    If drTo1.Item("name") = FlagFDL.GetValue(index1) Then
                                        iDJ = CDbl(Format(drTo1.Item("total") * amount1 / knum, "0.00"))
                                        Exit For
                                    End If
                                Next
                                If iDJ <> 0 Then
                                    cell.SetCellDouble(14 + iCount - 2 + index1, recStepCountPre, 0, iDJ)
                                End If
                            Next

                        End If
                    Catch ex As Exception
                    End Try
                    recStepCountPre = recStepCountPre + 1
                Next

                ' Example: 60 rows and a 3-row bottom title make rows 57 to 59 the bottom title.
                .PrintSetBottomTitle(.GetRows(sheetIndex) - (lTitleEndRow - lTitleBeginRow + 1), .GetRows(sheetIndex) - 1)
            End With
            WriteWorkSheet = True
        Catch ex As Exception
            ' gljcode and sGLJCode are set at the start of each row, so the message names the item
            ' being processed when the error occurred.
            MessageBox.Show("报表生成过程中出现了错误,清单位置： 编号" + gljcode + " 名称" + sGLJCode + " ,请检查后重新运行！ 详细信息如下：" + ex.Message, "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Information)
            WriteWorkSheet = True
        Finally
        End Try
        ' Reached after both the normal path and the caught-error path, so the progress form does
        ' not stay open.
        frm.Close()
        frm = Nothing
    End Function


    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            ' Declares that this report has a format setting, which SetReportFormat provides.
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Opens the settings dialog preloaded with the stored option, mode 10 and the connection, and
    ''' reads the edited string back after the modal dialog closes. Returns True whatever the user
    ''' did.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim Fset As New frmReportSubentrySum
        Dim strSetup As Object = LoadOption()
        Fset.PnlSet.Visible = True
        Dim newSetup As String
        With Fset
            .strSetup = CStr(strSetup)
            .intLx = 10
            .sql = _item.Connection
            .loadData()
            .ShowDialog()
            newSetup = .strSetup
        End With

        ' Saves only when nothing was stored before or the edited string differs from it, so an
        ' unchanged setting is not written again.
        If strSetup Is Nothing OrElse strSetup.Equals(newSetup) = False Then
            SaveOption(newSetup)
        End If
        Return True

    End Function
End Class
