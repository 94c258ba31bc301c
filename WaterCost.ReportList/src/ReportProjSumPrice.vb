' Builds the project unit price summary report in a Cell control workbook when the project type
' flag is 2. It reads the comma-separated fee column list saved through SetReportFormat and
' reshapes the template header to match that list. It then writes one row per bill item from
' ProjTable. Each row combines fee totals from PR_Report_SumProjPriceOnePrice, the item's ProjFee
' calculation and a resource material query, each divided by the item's unit prefix number.
' ReportCommon helpers supply the template geometry, copy body sheets, advance rows and fill the
' head and foot areas, in the order shown.
Imports WaterCost.Module, WaterCost.Report, System.Data.SqlClient
Public Class ReportProjSumPrice
    Inherits ReportBase

    Public Sub New(ByVal item As ItemModule)
        MyBase.New(item)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            ReportName = "5.2.1-08、" + "工程单价汇总表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            ReportSortName = "清单计价报表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            TempletFileName = "清单计价_工程单价汇总表.cll"
        End Get
    End Property

    ''' <summary>
    ''' Only project type value 2 is handled; for any other value the Select Case matches nothing
    ''' and the function returns its default False. It also returns False when no column setup can
    ''' be obtained or when generation throws. It returns True when an item has a negative fee sort
    ''' id, with the rows after that item left unwritten.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        Select Case WaterCost.Module.ItemProperty.m_ItemType_ADll
            Case 2
                Dim bOk As Boolean = True
                ' The option is the comma-separated column list chosen in SetReportFormat. If none
                ' is stored yet, the dialog is shown once and the option is read again. If the
                ' user still saved nothing, the method gives up with 0, which converts to False.
                Dim setStr As Object = LoadOption()
                If setStr Is Nothing Then
                    ' 将设置添加到配置中
                    SetReportFormat()
                End If
                setStr = LoadOption()
                If setStr Is Nothing Then
                    Return 0
                End If
                Dim strshxz As String = CStr(setStr)
                ' Every loop below starts at index 1, so the first entry of shxz is never written
                ' as a fee column.
                Dim shxz() As String = strshxz.Split(",")
                Dim TotalCol As Integer = shxz.Length + 4 - 1

                Dim bIsBJ As Boolean = False
                ' Answering Yes restricts the query to sort groups with IsFixture = 0. The
                ' question is asked each time the report is generated.
                If MessageBox.Show("是否仅打印建筑工程部分?", "报表选项", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                    bIsBJ = True
                End If

                Dim fp As New frmReportPB '声明一个实例
                fp.Show()

                '所有项目
                Dim lxSql As String = "  SELECT A.* , B.FeeSortID ,isnull(B.ConstructPlan,'') AS ConstructPlan" & _
                                    " ,[DBO].FUN_GetUnitPreNum(B.unit) unitnum" & _
                                    "   FROM ProjTable A left join  ProjPrice B on a.PriceID =B.priceID , ProjTablesort C" & _
                                    "   WHERE    a.sortid=c.sortid ORDER BY c.smallorder, A.sortId,A.Treecode "
                ' Both queries return every ProjTable item with its ProjPrice fee sort, its
                ' construct plan (empty when missing) and the unit prefix number from
                ' FUN_GetUnitPreNum. Rows are ordered by group order, sort id and tree code, and
                ' the left join keeps items that have no price record.
                If bIsBJ Then
                    lxSql = "  SELECT A.* , B.FeeSortID ,isnull(B.ConstructPlan,'') AS ConstructPlan" & _
                                        " ,[DBO].FUN_GetUnitPreNum(B.unit) unitnum" & _
                                        "   FROM ProjTable A left join  ProjPrice B on a.PriceID =B.priceID , ProjTablesort C" & _
                                        "   WHERE    a.sortid=c.sortid  and C.IsFixture=0 " & _
                                        " ORDER BY c.smallorder, A.sortId,A.Treecode "
                End If

                Dim projtable, proj, jBusiness As DataTable
                Dim dr As DataRow
                ' This query runs before the Try, so a failure here is not reported by the handler
                ' below.
                projtable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, lxSql).Tables(0)

                Try
                    With cell
                        Dim bottomHead As Integer    ' 底部固定行数
                        Dim bottomTitleRow As Integer     ' 底部标题行数
                        ' These footer row counts are needed later by ReportFillHeadAndBootom.
                        .PrintGetBottomTitle(bottomHead, bottomTitleRow)

                        Dim sheetIndex As Integer = beginSheetIndex
                        Dim pageIndex As Integer = 1

                        Dim tableLen, lastTotalCol, textWidth() As Integer
                        Dim colNames() As String
                        Dim headBottomRow, headRow, firstPage As Integer
                        Dim sheetNumPerPage As Integer

                        ' Fills tableLen, headRow, headBottomRow and lastTotalCol from the
                        ' template. Below, headRow is used as the first body row and tableLen as
                        ' the per-page row stride.
                        ReportCommon.ReportGetTableProperty(cell, sheetIndex, tableLen, headBottomRow, lastTotalCol, headRow, colNames, textWidth, True)
                        ' firstPage is never assigned, so it is 0, and these ranges describe the
                        ' first page: rows 1 to tableLen, with the body starting at headRow.
                        ReportCommon.ReportFillHeadBotton(_item, cell, sheetIndex, Nothing, firstPage * tableLen + 1, firstPage * tableLen + headRow, firstPage * tableLen + headRow + headBottomRow, (firstPage + 1) * tableLen)


                        ' b1 selects the template variant. When the caption in column 6, row 5
                        ' starts with 单价, items write unit and price in columns 5 and 6 and a 其中
                        ' group heading is added. Otherwise items write amount and unit there, and
                        ' a 机械使用费 group heading is built around 一类费.
                        Dim strKind As String = .GetCellString(6, 5, 0).ToString & ""
                        Dim b1 As Boolean = True
                        If strKind.StartsWith("单价") Then
                            b1 = True
                        Else
                            b1 = False

                        End If


                        ' Resizes the variable block that starts at column 8 so it holds one
                        ' column per configured name after the first. Example: lastTotalCol 10
                        ' with five names gives 4 > 2, so 5 - 2 - 1 = 2 columns are inserted. With
                        ' two names, 1 > 2 fails and 10 - 8 - 2 + 1 = 1 column is deleted.
                        If shxz.Length - 1 > lastTotalCol - 8 Then
                            .InsertCol(8, shxz.Length - (lastTotalCol - 8) - 1, sheetIndex)
                        Else
                            .DeleteCol(8, (lastTotalCol - 8 - shxz.Length + 1), sheetIndex)
                        End If
                        ' The width is then forced to shxz.Length + 8 and lastTotalCol follows it,
                        ' so the positions lastTotalCol - 2 and lastTotalCol - 1 used for each row
                        ' are measured from the new width.
                        .SetCols(shxz.Length + 8, sheetIndex)
                        lastTotalCol = shxz.Length + 8
                        ' Each name is written to both header rows. Names without special handling
                        ' have their two cells merged vertically.
                        For i As Integer = 1 To shxz.Length - 1 '设置报表的列的名称，及所占行列
                            .SetCellString(i + 6, headRow - 2, 0, shxz(i))
                            .SetCellString(i + 6, headRow - 1, 0, shxz(i))
                            If b1 = False Then
                                ' For 一类费, the column to its left is split and relabelled 机械使用费
                                ' over 合计. The top row from that column through three columns to
                                ' the right becomes one 机械使用费 heading. 二类费 and 三类费 only fill the
                                ' lower row, so the merged heading covers them only when they
                                ' directly follow 一类费 in the setup.
                                If shxz(i) = "一类费" Then
                                    .UnmergeCells(i + 5, headRow - 2, i + 5, headRow - 1)
                                    .SetCellString(i + 5, headRow - 2, 0, "机械使用费")
                                    .SetCellString(i + 5, headRow - 1, 0, "合计")
                                    .SetCellString(i + 6, headRow - 1, 0, "一类费")
                                    .MergeCells(i + 5, headRow - 2, i + 8, headRow - 2)
                                Else
                                    If shxz(i) = "二类费" Then
                                        .SetCellString(i + 6, headRow - 1, 0, "二类费")
                                    Else
                                        If shxz(i) = "三类费" Then
                                            .SetCellString(i + 6, headRow - 1, 0, "三类费")
                                        Else
                                            .MergeCells(i + 6, headRow - 2, i + 6, headRow - 1)
                                        End If
                                    End If

                                End If

                            End If
                        Next
                        ' The title in row 2 is merged across the new width, and the body area is
                        ' cleared before any rows are filled.
                        .MergeCells(1, 2, lastTotalCol, 2)
                        .ClearArea(1, headRow, 1, headRow + headBottomRow, 0, 1)
                        If b1 Then
                            ' The 其中 heading spans from column 7 to three columns before the end,
                            ' so it covers the fee columns but not the trailing text columns.
                            .MergeCells(7, headRow - 2, lastTotalCol - 3, headRow - 2)
                            .SetCellString(7, headRow - 2, 0, "其中")
                        End If

                        Dim curSheet As Integer = 1
                        Dim curRowAddSheetNum As Integer = 1

                        ' 复制表体内容及插入空行
                        ReportCommon.ReportCopySameSheet(cell, sheetIndex, projtable, tableLen, headBottomRow, lastTotalCol, curRowAddSheetNum)

                        ' ReportCopySameSheet above prepares body space for every projtable row,
                        ' so it must run after the column layout is final and before any row is
                        ' written. The progress form is sized to the same row count.
                        fp.setPB(projtable.Rows.Count, 0, ReportName)

                        Dim drJ_cp As DataRow
                        Dim curRow As Integer = headRow   ' 当前行

                        Dim b As Boolean = True
                        ' b decides which of two text fields goes in column 4. When that header
                        ' reads 定额编号, column 4 gets the joined ration codes and column
                        ' lastTotalCol - 2 gets the construct plan; otherwise the two are swapped.
                        Dim strk As String = .GetCellString(4, 5, 0).ToString & ""
                        If strk = "定额编号" Then
                            b = True
                        Else
                            b = False
                        End If


                        Dim strFeesortId As Integer
                        Dim TexFee, TexFee3 As DataTable
                        '处理主要材料
                        Dim Material As DataTable
                        Dim dr_Price As DataRow
                        Dim strCode As String
                        Dim quotaPriceid As Integer
                        Dim ProjfeeERN As WaterCost.Module.ProjFee
                        Dim constructplan As String
                        Dim TempTotal, unitnumD As Double
                        Dim SaleMaterial As DataTable
                        Dim TempMATLTotal As Decimal
                        Dim j As Integer

                        Dim val1 As DataRow


                        ' dr is declared outside the loop so the error handler can name the item
                        ' being processed when a failure occurs.
                        For Each dr In projtable.Rows
                            ' A True result from PBAdd stops the loop early, and the report is
                            ' finished with the rows written so far.
                            If fp.PBAdd(1) Then
                                Exit For
                            End If

                            quotaPriceid = dr("priceid")

                            ' Val of the text form turns a null or blank FeeSortID into 0, which
                            ' passes this check. Only a negative id stops generation, after the
                            ' progress form is closed.
                            strFeesortId = CInt(Val(dr("FeesortId") & ""))
                            If (strFeesortId < 0) Then
                                MessageBox.Show(CStr("清单项【" & dr("code") & "  " & dr("name") & "】 没有选择正确的取费方式，请检查后重新生成！"), "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                fp.Close()
                                fp = Nothing
                                Return True
                            End If
                            ' unitnumD is the divisor applied to every fee column of this item,
                            ' which turns totals into per-unit values.
                            unitnumD = Val(dr("unitNum") & "")
                            '定义一类费
                            Dim TotalValue1 As Double
                            ' With type 1, the procedure returns the class-one fee total in column
                            ' 0 and the construct plan name in column 1. Rows(0) is read directly,
                            ' so an empty result throws and reaches the handler below.
                            TexFee = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "exec PR_Report_SumProjPriceOnePrice " & quotaPriceid & ",1") _
                                                .Tables(0)
                            TotalValue1 = 0D
                            If TexFee.Rows(0)(0) Is DBNull.Value = False Then
                                TotalValue1 = TexFee.Rows(0)(0)
                            End If


                            ' With type 3, the same procedure gives the class-three fee total; a
                            ' null total counts as 0.
                            TexFee3 = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "exec PR_Report_SumProjPriceOnePrice " & quotaPriceid & ",3") _
                                            .Tables(0)
                            '定义三类费
                            Dim TotalValue3 As Double

                            TotalValue3 = 0D
                            If TexFee3.Rows(0)(0) Is DBNull.Value = False Then
                                TotalValue3 = TexFee3.Rows(0)(0)
                            End If
                            ' constructplan is declared outside the loop, so it is cleared first
                            ' and a null value here leaves it empty for this item.
                            constructplan = ""
                            If TexFee.Rows(0)(1) Is DBNull.Value = False Then
                                constructplan = TexFee.Rows(0)(1)
                            End If
                            ' Columns 1 to 3 hold code, item code and name in both variants; only
                            ' columns 5 and 6 differ.
                            If b1 Then

                                .SetCellString(1, curRow, 0, CStr(dr("code")))
                                .SetCellString(2, curRow, 0, CStr(dr("itemcode")))
                                .SetCellString(3, curRow, 0, CStr(dr("name")))
                                .SetCellString(5, curRow, 0, CStr(dr("unit")))
                                .SetCellDouble(6, curRow, 0, CDouble(dr("price")))


                            Else
                                .SetCellString(1, curRow, 0, CStr(dr("code")))
                                .SetCellString(2, curRow, 0, CStr(dr("itemcode")))
                                .SetCellString(3, curRow, 0, CStr(dr("name")))
                                .SetCellDouble(5, curRow, 0, CDouble(dr("amount")))
                                .SetCellString(6, curRow, 0, CStr(dr("unit")))

                            End If

                            Dim SumMaterial As String = ""
                            ' Fee columns and ration codes are filled only for items linked to a
                            ' price record. Items with priceid 0 or below are handled by the
                            ' fixed-price branch after this block.
                            If quotaPriceid > 0 Then
                                ' The resource query is formatted with this price id and 2. Its
                                ' first result table gives the main material total and its second
                                ' the owner-supplied material total. It is executed again for each
                                ' such column.
                                Dim sOneSumMaterial As String = String.Format(Resource.Items("Report_ProjPrice_SumMaterial"), quotaPriceid, 2)
                                Dim sOneMat As String = "select A.rationcode , B.amount " & _
                                    " from ProjRation A, ProjPriceAndRation B " & _
                                    " where   a.rationid=B.rationid and  B.priceid={0}"
                                Material = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, String.Format(sOneMat, quotaPriceid)) _
                                                    .Tables(0)
                                strCode = ""
                                ' Codes longer than two characters lose up to two leading
                                ' non-digit characters. Example: AB1234 becomes 1234, A12 becomes
                                ' 12, and AB stays AB. The codes are joined as ",c1,c2", and the
                                ' leading comma is dropped afterwards.
                                For Each val1 In Material.Rows
                                    strCode = Trim(val1.Item(0))
                                    If strCode.Length > 2 Then
                                        If Not (Left(strCode, 1) >= "0" And Left(strCode, 1) <= "9") Then
                                            strCode = Right(strCode, strCode.Length - 1)
                                            If Not (Left(strCode, 1) >= "0" And Left(strCode, 1) <= "9") Then
                                                strCode = Right(strCode, strCode.Length - 1)
                                            End If
                                        End If
                                    End If
                                    SumMaterial = SumMaterial & "," & strCode
                                Next
                                If SumMaterial.StartsWith(",") Then SumMaterial = Right(SumMaterial, SumMaterial.Length - 1)

                                If b = True Then
                                    .SetCellString(4, curRow, 0, SumMaterial)
                                Else
                                    .SetCellString(4, curRow, 0, CStr(dr("ConstructPlan")))
                                End If


                                ' The fee calculator for this item's fee sort provides proj, whose
                                ' rows carry a fee name and a total. These totals are full amounts
                                ' that are later divided by unitnumD.
                                ProjfeeERN = ProjFee.GetProjFee(_item.Connection, CType(strFeesortId, Object))

                                ProjfeeERN.GetReportPriceFee(quotaPriceid, proj, jBusiness, Nothing)
                                '定义其余费用
                                TempTotal = 0D
                                ' 二类费 is the total of the proj row named after the construct plan,
                                ' minus class one and class three. Example: total 500, class one
                                ' 120 and class three 30 give 350. If no row has that name, the
                                ' value stays 0.
                                For Each drJ_cp In proj.Rows
                                    If drJ_cp.Item("name") = constructplan Then
                                        TempTotal = drJ_cp.Item("total") - TotalValue1 - TotalValue3
                                        Exit For
                                    End If
                                Next
                                ' Each configured name maps to column j + 6. The three fee classes
                                ' and the two material totals have dedicated sources, and any
                                ' other name is looked up by exact match in proj.
                                For j = 1 To shxz.Length - 1
                                    Dim dbOnevalue As Double = 0D
                                    If (shxz(j) = "一类费") Then
                                        ' Values are rounded to two decimals through Format before
                                        ' dividing, so the division works on the rounded total.
                                        ' Example: 250.456 becomes 250.46, and with unitnumD 100
                                        ' the cell gets 2.5046.
                                        dbOnevalue = CDbl(Format(TotalValue1, "0.00"))
                                    Else
                                        If (shxz(j) = "二类费") Then
                                            dbOnevalue = CDbl(Format(TempTotal, "0.00"))
                                        Else
                                            If (shxz(j) = "三类费") Then
                                                dbOnevalue = CDbl(Format(TotalValue3, "0.00"))
                                            Else
                                                If (shxz(j) = "主要材料") Then
                                                    SaleMaterial = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sOneSumMaterial).Tables(0)
                                                    TempMATLTotal = 0
                                                    If SaleMaterial.Rows.Count > 0 Then
                                                        If SaleMaterial.Rows(0)(0) Is DBNull.Value = False Then
                                                            TempMATLTotal = SaleMaterial.Rows(0)(0)
                                                        End If
                                                        dbOnevalue = CDbl(Format(TempMATLTotal, "0.00"))
                                                    End If
                                                Else
                                                    If (shxz(j) = "甲供材料") Then
                                                        SaleMaterial = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sOneSumMaterial).Tables(1)
                                                        TempMATLTotal = 0
                                                        If SaleMaterial.Rows.Count > 0 Then
                                                            If SaleMaterial.Rows(0)(0) Is DBNull.Value = False Then
                                                                TempMATLTotal = SaleMaterial.Rows(0)(0)
                                                            End If
                                                            dbOnevalue = CDbl(Format(TempMATLTotal, "0.00"))
                                                        End If
                                                    Else
                                                        For Each dr_Price In proj.Rows
                                                            If dr_Price("name") = shxz(j) Then
                                                                dbOnevalue = CDbl(Format(dr_Price("total"), "0.00"))
                                                                Exit For
                                                            End If
                                                        Next
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If

                                    ' A zero result leaves the cell blank instead of writing 0.
                                    If dbOnevalue <> 0 Then
                                        .SetCellDouble(j + 6, curRow, 0, dbOnevalue / unitnumD)
                                    End If

                                Next
                            End If


                            ' Items without a price record but with a nonzero price show that
                            ' price in the first column named 合计, 合价, 建筑工程单价 or 安装工程单价. For unit %
                            ' the item total is shown instead of the price.
                            If quotaPriceid <= 0 And Not dr("price") = 0 Then
                                For j = 1 To shxz.Length - 1
                                    If shxz(j) = "合计" Or shxz(j) = "合价" Or shxz(j) = "建筑工程单价" Or shxz(j) = "安装工程单价" Then
                                        If dr.Item("unit") = "%" Then
                                            .SetCellDouble(j + 6, curRow, 0, CDbl(Format(dr("total"), "0.00")))
                                        Else
                                            .SetCellDouble(j + 6, curRow, 0, CDbl(Format(dr("price"), "0.00")))
                                        End If
                                        Exit For
                                    End If
                                Next
                            End If

                            If b Then
                                ' This column takes whichever text field column 4 did not show.
                                ' For items with priceid 0 or below, SumMaterial is still empty
                                ' here.
                                .SetCellString(lastTotalCol - 2, curRow, 0, CStr(dr("ConstructPlan")))
                            Else
                                .SetCellString(lastTotalCol - 2, curRow, 0, SumMaterial)
                            End If

                            ' After the memo is written, ReportGetCurRow advances curRow and
                            ' curSheet for the next item.
                            .SetCellString(lastTotalCol - 1, curRow, 0, CStr(dr("memo")))
                            ' 换页
                            ReportCommon.ReportGetCurRow(curSheet, curRow, sheetNumPerPage, tableLen, headBottomRow, headRow)

                        Next
                        ' Runs once after all rows so the head and foot areas are filled for every
                        ' page that was produced.
                        ReportCommon.ReportFillHeadAndBootom(_item, cell, sheetIndex, projtable, tableLen, headBottomRow, lastTotalCol, curRowAddSheetNum, bottomTitleRow, bottomHead, headRow, False)
                        .SetTopRow(1)
                        ' Clears column 1 in the first row of each later page, at row i * tableLen
                        ' + 1. Example: tableLen 40 clears rows 41, 81 and so on.
                        For i As Integer = 1 To .PrintGetPages(0)
                            .SetCellString(1, i * tableLen + 1, 0, "")
                        Next

                    End With
                    bOk = True
                Catch ex As Exception
                    '生成出错
                    If dr Is Nothing Then
                        ' dr is Nothing only when the failure happens before the first item is
                        ' taken from projtable.
                        MessageBox.Show("单价生成错误！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Else
                        MessageBox.Show(CStr("单价生成错误，错误位置在清单项【" & dr("code") & "  " & dr("name") & "】！"), "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                    ' The message names the item being processed when the error occurred, and bOk
                    ' is False.
                    bOk = False
                Finally
                End Try
                ' The progress form is closed after both success and a handled failure.
                fp.Close()
                fp = Nothing
                Return bOk

        End Select

    End Function

#Region ""

    ''' <summary>
    ''' Shows the column setup dialog seeded with the saved list. The edited list is stored only
    ''' when it differs from the saved one or nothing was saved, and True is returned only in that
    ''' case; otherwise the result is the default False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim childForm As New frmReportSubentrySum '声明一个FORM
        Dim setStr As Object = LoadOption()
        Dim newstr As String
        With childForm
            .strSetup = CStr(setStr)
            .intLx = 1
            .sql = _item.Connection
            .loadData()
            .ShowDialog()
            newstr = .strSetup
        End With

        If setStr Is Nothing OrElse Not setStr.Equals(newstr) Then
            SaveOption(newstr)
            SetReportFormat = True
        End If
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            NeedSetFormat = True
        End Get

    End Property
#End Region
End Class
