' Fills a worksheet in the grid control, built from a ".cll" template, with one row per bill item,
' splitting each item's price into labour, material, machine and chosen fee columns.
' WriteWorkSheet first reads the saved option string, calling SetReportFormat to create it when
' none exists, and takes the fee names from it. It then widens the template header so the machine
' and fee columns fit. Each ProjTable row is written next, with per-item queries supplying
' resource totals and the fee breakdown; most amounts are scaled by quantity over unitnum. Group
' rows are filled and the bottom print title is moved to the new end of the sheet last.
Imports WaterCost.Report
Imports WaterCost.Module
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Data.SqlClient
Public Class ReportProjSubentrySum01
    Inherits ReportBase
    Public Sub New(ByVal item As ItemModule)
        MyBase.new(item)
    End Sub


#Region "报表基本信息"
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "C02-1、分组工程报价组成表(按清单打印)格式2"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "分组工程报价组成表(按清单)格式2.cll"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "分组工程报价组成表及工程单价汇总表"
        End Get
    End Property
    Public Overrides Function SetReportInformation(ByVal ctl As System.Windows.Forms.Control) As Boolean
        ctl.Text = Resource.Items("txt_SubentrySum")
        Return True
    End Function
#End Region
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        '计算分组
        Dim dataSort As DataTable '分组类型
        Dim DataCode As DataTable '每个分组类型里面的所有子项目类型
        Dim drsetup As DataRow
        Dim dataTb As DataTable
        Dim strCode As String
        Dim strName As String

        dataSort = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, Resource.Items("CD")).Tables(0)

        DataCode = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, Resource.Items("CF")).Tables(0)

        ' Only the first ItemSetup row is used; an empty table makes Rows(0) throw before any
        ' sheet work, outside the Try.
        drsetup = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0).Rows(0)
        ' The copy leaves dataSort untouched while DataCode rows are appended by position, so
        ' DataCode must not have more columns than dataSort.
        dataTb = dataSort.Copy
        Dim i As Integer
        For i = 0 To DataCode.Rows.Count - 1
            dataTb.Rows.Add(DataCode.Rows(i).ItemArray)
        Next

        Dim lngCard As Object
        ' With no saved option the format dialog is shown once so the user can create one; False
        ' is returned only if a second read still finds nothing.
        lngCard = LoadOption()
        If lngCard Is Nothing Then SetReportFormat()

        lngCard = LoadOption()
        If lngCard Is Nothing Then
            Return False
        End If
        Dim str As String = lngCard

        '处理分项标头

        Dim str区分 As String
        ' The option string is split on "#"; its first part is a comma list whose element 0 is
        ' skipped, and elements 1 onward are fee names used both as headers and as names matched
        ' in the fee breakdown, e.g. "x,A,B#..." gives fee columns A and B.
        str区分 = str.Split("#")(0)
        ' An empty first part ends the report with False before the progress form is shown.
        If str.Split("#")(0).Length <= 0 Then

            Return False
        End If
        Dim strar As String()
        strar = str区分.Split(",")

        Dim pb As New frmReportPB

        pb.Show()

        Dim tbMachineCols As DataTable
        ' Each row gives a machine column name and its gljcode; the template holds two machine
        ' columns, and extra ones are inserted below.
        tbMachineCols = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, Resource.Items("PR_Report_SumProjPrice_MachineCols001")).Tables(0)

        Dim tbGLJ As DataTable '所有分部工程

        Dim gljstr As String
        ' The left join keeps items without a ProjPrice row, whose FeeSortID is then null;
        ' unitnum, from FUN_GetUnitPreNum of the price unit, is the divisor in every scaled
        ' amount.
        gljstr = " SELECT " _
                & "A.*,B.FeeSortID , [DBO].FUN_GetUnitPreNum(B.unit) unitnum " _
                & "  FROM " _
                & "ProjTable A left join ProjPrice B on a.PriceID =B.priceID   ,ProjTableSort C  " _
                & " where  c.sortid=a.sortid order by c.smallorder, A.sortId,A.Treecode "
        tbGLJ = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, gljstr).Tables(0)
        tbGLJ.Columns.Add(New DataColumn("RationCode", GetType(String)))

        Dim colnum As Integer
        colnum = tbGLJ.Columns.Count
        Try

            With cell
                Dim top As Integer
                Dim bottom As Integer
                ' Records the bottom print title rows so the title can be placed again after rows
                ' are inserted.
                .PrintGetBottomTitle(top, bottom)

                Dim Sheet As Integer = beginSheetIndex

                '获取表格属性
                Dim r_WidthHead, r_lenHead, r_rowBegin, r_rowTotal, r_lenTotal, r_rowTotalBegin, r_i, r_j As Integer
                Dim strArr() As String
                Dim intArr() As Integer

                ' Reads the template layout: r_rowBegin is the first data row, with headers on
                ' r_rowBegin - 1, and r_lenTotal is compared with the item count to decide row
                ' insertion.
                ReportCommon.ReportGetTableProperty(cell, Sheet, r_lenHead, r_lenTotal, r_rowTotal, r_rowBegin, strArr, intArr, True)

                ' r_WidthHead is never assigned, so it is 0 and these arguments reduce to 1,
                ' r_rowBegin, r_rowBegin + r_lenTotal and r_lenHead.
                ReportCommon.ReportFillHeadBotton(_item, cell, Sheet, Nothing, r_WidthHead * r_lenHead + 1, r_WidthHead * r_lenHead + r_rowBegin, r_WidthHead * r_lenHead + r_rowBegin + r_lenTotal, (r_WidthHead + 1) * r_lenHead, drsetup)

                Dim col As Integer

                col = 16

                ' The template holds three fee columns starting at 15; with five fee names (strar
                ' length 6) two columns are inserted at 16, so the headers written next land in 15
                ' to 19.
                If strar.Length - 1 > 3 Then cell.InsertCol(col, (strar.Length - 1 - 3), Sheet)

                For i = 1 To strar.Length - 1

                    ' Fee headers are written before the machine columns are inserted at 12, so
                    ' that insertion shifts them right together with the data columns computed
                    ' later.
                    cell.SetCellString(i + 12 + 2, r_rowBegin - 1, 0, strar(i))
                Next

                ' With four machine rows two columns are inserted at 12, so names go to columns 11
                ' to 14 and everything from old column 12 moves right by two.
                If tbMachineCols.Rows.Count > 2 Then cell.InsertCol(12, tbMachineCols.Rows.Count - 2, Sheet)
                For i = 0 To tbMachineCols.Rows.Count - 1
                    cell.SetCellString(i + 9 + 2, r_rowBegin - 1, 0, tbMachineCols.Rows(i).Item("Name"))
                Next

                Dim gljHs As New Hashtable
                For i = 0 To tbMachineCols.Rows.Count - 1
                    ' Maps each gljcode to its machine column so resource lines can be placed by
                    ' code; a repeated gljcode makes Add throw into the outer Catch.
                    gljHs.Add(tbMachineCols.Rows(i).Item("gljcode"), i + 9 + 2)
                Next


                If tbGLJ.Rows.Count > r_lenTotal Then
                    ' Rows are inserted only when there are more items than the template provides
                    ' data rows.
                    .InsertRow(r_rowBegin + 1, tbGLJ.Rows.Count - r_lenTotal, 0)
                End If
                pb.setPB(tbGLJ.Rows.Count, 0, ReportName)

                Dim m_row As Integer = r_rowBegin
                For Each dr As DataRow In tbGLJ.Rows
                    ' A True result from PBAdd ends the loop early, but the sheet still gets group
                    ' data and its bottom title.
                    If pb.PBAdd(1) Then GoTo EndSub
                    dr("RationCode") = ""
                    Dim id As Integer = dr("priceid")
                    ' A null FeeSortID gives Val("") = 0, which passes the negative check below.
                    Dim ProjFeeid As Integer = Val(dr("FeeSortId") & "")
                    strCode = dr("Code")
                    strName = dr("name")

                    ' A negative fee sort stops the whole report: the form is closed and True is
                    ' returned with only the rows already written, skipping group data and the
                    ' bottom title.
                    If ProjFeeid < 0 Then
                        MessageBox.Show("清单项【" & dr("code") & "  " & dr("name") & "】 没有选择正确的取费方式，请检查后重新生成！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        pb.Close()
                        pb = Nothing
                        Return True
                    End If

                    Dim unitnum As Double = Val(dr("unitNum") & "")

                    cell.SetCellString(1, m_row, 0, dr("code"))
                    cell.SetCellString(2, m_row, 0, dr("name"))
                    cell.SetCellString(3, m_row, 0, dr("unit"))

                    '机械费
                    If dr("DriveTotal") <> 0 Then
                        ' These three totals are written unscaled; with two machine columns and
                        ' three fee names they go to columns 18, 19 and 20, right after fee
                        ' columns 15 to 17.
                        cell.SetCellDouble((strar.Length - 1) + (tbMachineCols.Rows.Count) + 10 + 2 + 1, m_row, 0, dr("DriveTotal"))
                    End If

                    '竖井
                    If dr("FixtureTotal") <> 0 Then
                        cell.SetCellDouble((strar.Length - 1) + (tbMachineCols.Rows.Count) + 10 + 2 + 2, m_row, 0, dr("FixtureTotal"))
                    End If

                    If dr("Total") <> 0 Then
                        cell.SetCellDouble((strar.Length - 1) + (tbMachineCols.Rows.Count) + 10 + 2 + 3, m_row, 0, dr("Total"))
                    End If

                    '工程量
                    Dim Amount As Decimal = dr("amount")


                    ' A zero or negative quantity leaves column 4 empty.
                    If Amount > 0 Then
                        cell.SetCellDouble(4, m_row, 0, Format(Amount, ".00"))
                    End If
                    Dim total1 As Decimal
                    Dim total2 As Decimal
                    Dim total3 As Decimal
                    Dim total4 As Decimal
                    Dim matertotal As Decimal
                    Dim cellrow As Integer
                    Dim MacTotal As Decimal
                    ' Any failure inside is reported, leaves this line partly filled and moves on
                    ' to the next line.
                    Try
                        ' Items with a price id of 0 or less get only code, name, unit, quantity
                        ' and the three totals above.
                        If id > 0 Then

                            ' Only tables 1 and 2 of this batch are read: table 1 row 0 column 1
                            ' names the machine fee row, table 2 lists resource lines with Gljcode
                            ' and total.
                            Dim dstORG As DataSet = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, Resource.Items("PR_Report_SumProjPrice_DiffMachine001").Replace("{0}", id.ToString()))
                            Dim tbMachineCode As DataTable = dstORG.Tables(1)
                            Dim tbReport As DataTable = dstORG.Tables(2)
                            ' tpt is the first value returned, left at 0 when null; an empty
                            ' result makes Rows(0) throw into this line's Catch.
                            Dim tbPrice As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "exec PR_Report_SumProjPriceOnePrice " & id & ",3").Tables(0)
                            Dim tpt As Double = 0
                            If Not tbPrice.Rows(0)(0) Is DBNull.Value Then tpt = tbPrice.Rows(0)(0)
                            Dim sql As String = String.Format(Resource.Items("Report_ProjPrice_SumMaterial"), id, 2)
                            ' matertotal is the first value of table 1; a missing value or failing
                            ' read is swallowed and leaves it 0.
                            Dim tbLastMaterial As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sql).Tables(1)
                            matertotal = 0
                            Try
                                If tbLastMaterial.Rows.Count >= 1 Then matertotal = tbLastMaterial.Rows(0)(0)
                            Catch ex As Exception

                            End Try

                            Dim strRg As String = "人工费"
                            Dim strCl As String = "材料费"

                            Dim strSqlFeeSort As String
                            ' Two SELECTs in one batch return two tables holding the fee names
                            ' whose base is labour and material for this fee sort; the defaults
                            ' stay when a table is empty.
                            strSqlFeeSort = " select name from ItemFetchFee where calbase= '{人工费}' and FeesortId = {0}  select name from ItemFetchFee where calbase='{材料费}' and FeesortId = {0}".Replace("{0}", ProjFeeid.ToString)
                            Dim dsFeeSort As DataSet
                            dsFeeSort = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSqlFeeSort)
                            If dsFeeSort.Tables(0).Rows.Count >= 1 Then strRg = dsFeeSort.Tables(0).Rows(0)("name")
                            If dsFeeSort.Tables(1).Rows.Count >= 1 Then strCl = dsFeeSort.Tables(1).Rows(0)("name")

                            total2 = 0
                            total3 = 0
                            total4 = 0
                            Dim tbTotal1 As Decimal
                            Dim tbTotal2 As Decimal
                            Dim tbTotal3 As Decimal
                            total1 = 0

                            ' cellrow is a column number, the machine column for code Z999999;
                            ' when that code is absent the Nothing converts to 0.
                            cellrow = gljHs("Z999999")

                            ' total1 sums every line; codes starting with A add to total2; codes
                            ' starting with C, except C110010 and C110020, query PriceMaterial one
                            ' by one and add to total3 when MasterGive is set, else to total4.
                            For Each drr As DataRow In tbReport.Rows

                                '计算总计
                                total1 = total1 + drr("total")

                                '计算 人工费
                                If CStr(drr("Gljcode")).StartsWith("A") Then
                                    total2 = total2 + drr("total")
                                ElseIf CStr(drr("Gljcode")).StartsWith("C") And Not (CStr(drr("Gljcode")) = "C110010" Or CStr(drr("Gljcode")) = "C110020" Or CStr(drr("Gljcode")) = "C110010") Then
                                    Dim itemCode111 As String = String.Format("Select MasterGive from dbo.PriceMaterial where MaterialCode='{0}'", CStr(drr("Gljcode")).Replace("'", "''"))
                                    Dim tbmaster As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, itemCode111).Tables(0)
                                    Dim flag As Boolean = False
                                    If tbmaster.Rows.Count >= 1 Then
                                        If tbmaster.Rows(0)("MasterGive") Then flag = True
                                    End If
                                    If flag Then
                                        total3 = total3 + drr("total")
                                    Else
                                        total4 = total4 + drr("total")
                                    End If
                                End If
                                If drr("total") <> 0 Then
                                    ' Each nonzero line goes to its machine column scaled by
                                    ' quantity over unitnum: a total of 25, amount 400 and unitnum
                                    ' 100 give 100.00.
                                    cell.SetCellDouble(gljHs(drr("Gljcode")), m_row, 0, Format(drr("total") * Amount / unitnum, "0.00"))
                                End If
                            Next

                            Dim PRFee As ProjFee = ProjFee.GetProjFee(_item.Connection, ProjFeeid)
                            Dim PROJPRFEE As DataTable
                            Dim gljLinkProjPriPrice As DataTable
                            ' PROJPRFEE is then read as this item's fee breakdown, one row per fee
                            ' with name and total.
                            PRFee.GetReportPriceFee(id, PROJPRFEE, gljLinkProjPriPrice)
                            Dim results, rgsr, cjFee As Decimal
                            results = 0
                            rgsr = 0
                            cjFee = 0
                            Dim jxStr As String = "机械使用费"
                            ' An empty tbMachineCode keeps the default name.
                            Try
                                jxStr = tbMachineCode.Rows(0)(1)

                            Catch ex As Exception

                            End Try

                            ' Picks the labour, material and machine fee totals by name; a
                            ' repeated name lets the last row win, and a missing one leaves 0.
                            For Each dgfee As DataRow In PROJPRFEE.Rows
                                If dgfee("name") = strRg Then

                                    results = dgfee("total")
                                ElseIf dgfee("name") = strCl Then
                                    rgsr = dgfee("total")
                                ElseIf dgfee("name") = jxStr Then
                                    cjFee = dgfee("total")
                                End If
                            Next

                            ' Labour is the labour fee plus A lines; matertotal adds MasterGive C
                            ' lines to the value from table 1; tbTotal2 is the material fee plus
                            ' all counted C lines; tbTotal3 is what remains after matertotal.
                            tbTotal1 = total2 + results
                            matertotal = matertotal + total3
                            tbTotal2 = rgsr + total3 + total4
                            tbTotal3 = tbTotal2 - matertotal
                            MacTotal = cjFee
                            ' The Z999999 column gets the machine fee minus all lines minus tpt,
                            ' only when positive: MacTotal 500, total1 300 and tpt 50 give 150,
                            ' then times quantity over unitnum.
                            If Convert.ToDouble(MacTotal - total1) - tpt > 0 Then
                                cell.SetCellDouble(cellrow, m_row, 0, Format((Convert.ToDouble(MacTotal - total1) - tpt) * Convert.ToDouble(Amount) / unitnum, "0.00"))
                            End If
                            '人工费

                            If tbTotal1 <> 0 Then
                                cell.SetCellDouble(5, m_row, 0, Format(Convert.ToDouble(tbTotal1 * Amount) / unitnum, "0.00"))
                            End If

                            If results <> 0 Then
                                cell.SetCellDouble(6, m_row, 0, Format(Convert.ToDouble(results * Amount) / unitnum, "0.00"))
                            End If


                            If total2 <> 0 Then
                                cell.SetCellDouble(7, m_row, 0, Format(Convert.ToDouble(total2 * Amount) / unitnum, "0.00"))
                            End If

                            '直接加成
                            If matertotal <> 0 Then
                                cell.SetCellDouble(8, m_row, 0, Format(Convert.ToDouble(matertotal * Amount) / unitnum, "0.00"))
                            End If

                            If tbTotal3 <> 0 Then
                                ' The two rounded strings are converted and subtracted, so column
                                ' 9 equals column 10 minus column 8 exactly as displayed.
                                cell.SetCellDouble(9, m_row, 0, Format(Convert.ToDouble(tbTotal2 * Amount) / unitnum, "0.00") - Format(Convert.ToDouble(matertotal * Amount) / unitnum, "0.00"))
                            End If




                            If tbTotal2 <> 0 Then
                                cell.SetCellDouble(10, m_row, 0, Format(Convert.ToDouble(tbTotal2 * Amount) / unitnum, "0.00"))
                            End If

                            '机械费
                            If MacTotal <> 0 Then
                                ' With two machine columns this is column 14 and tpt's column is
                                ' 13, directly after machine columns 11 and 12 and before the fee
                                ' columns.
                                cell.SetCellDouble(tbMachineCols.Rows.Count + 8 + 2 + 2, m_row, 0, Format(Convert.ToDouble(MacTotal * Amount) / unitnum, "0.00"))
                            End If


                            '其中
                            If tpt <> 0 Then
                                cell.SetCellDouble((tbMachineCols.Rows.Count) + 8 + 2 + 1, m_row, 0, Format(tpt * Convert.ToDouble(Amount) / unitnum, "0.00"))
                            End If


                            ' Each chosen fee takes the first breakdown row with its name; column
                            ' 12 + machine count + ii matches its shifted header, e.g. 15 for the
                            ' first fee with two machine columns, 17 with four.
                            For ii As Integer = 1 To (strar.Length - 1)
                                Dim dTotal As Double = 0
                                For Each drr As DataRow In PROJPRFEE.Rows

                                    If drr("name") = strar(ii) Then

                                        dTotal = Format(drr("total") * Amount / unitnum, "0.00")
                                        Exit For
                                    End If
                                Next
                                If dTotal <> 0 Then
                                    cell.SetCellDouble(14 + tbMachineCols.Rows.Count - 2 + ii, m_row, 0, dTotal)
                                End If

                            Next
                        End If
                    Catch ex As Exception
                        ' Reports this item's failure and continues; cells already written for it
                        ' stay.
                        MessageBox.Show("清单项【" & strCode & "  " & strName & "】 单价组成计算出错，详细信息如下：" & ex.Message, "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End Try

                    ' The row advances even after a failure or an unpriced item, keeping sheet
                    ' rows in step with tbGLJ rows.
                    m_row = m_row + 1
                Next
EndSub:
                ' Reached after the last item or an early stop; writes the combined group table
                ' into the sheet.
                ReportCommon.FillData(_item, dataTb, cell, 1, 0)
                ' Places the bottom print title on the last rows, keeping its height: top 30 and
                ' bottom 31 on a 60-row sheet give rows 58 and 59.
                .PrintSetBottomTitle(.GetRows(Sheet) - (bottom - top + 1), .GetRows(Sheet) - 1)

                WriteWorkSheet = True
            End With

        Catch ex As Exception

            ' strCode and strName hold the last item reached, so the message points near the
            ' failure; True is still returned.
            MessageBox.Show("报表生成过程中出现了错误,清单位置： 编号" + strCode + " 名称" + strName + " ,请检查后重新运行！ 详细信息如下：" + ex.Message, _
                            "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Information)
            WriteWorkSheet = True

        Finally
        End Try
        pb.Close()

        pb = Nothing
    End Function


    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Opens the format dialog with the saved option string and saves the edited string only when
    ''' none was saved before or the text changed; the result is always True.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim FM As New frmReportSubentrySum
        Dim str As Object
        str = LoadOption()

        FM.PnlSet.Visible = True
        Dim strNew As String
        With FM
            .strSetup = str
            .intLx = 10
            .sql = _item.Connection
            .loadData()
            .ShowDialog()
            strNew = .strSetup
        End With
        ' OrElse keeps Equals from being called on Nothing.
        If str Is Nothing OrElse Not str.Equals(strNew) Then SaveOption(strNew)

        Return True
    End Function

End Class
