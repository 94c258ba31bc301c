''' <summary>
''' 分类分项工程量清单计价表（含设备价）
''' </summary>
Public Class ReportProjTableClassList01
    Inherits WaterCost.Report.ReportBase

    Public Sub New(ByVal item As WaterCost.Module.ItemModule)
        MyBase.New(item)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "5.2.1-04-1、分类分项工程量清单计价表(含设备价)"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "清单计价报表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "清单计价_分类分项工程量清单计价表(含设备价).cll"
        End Get
    End Property

    ''' <summary>
    ''' Writes the report into the cell control. It runs only when m_ItemType_ADll is 2; for any
    ''' other value it returns False before loading options or touching the cell. Page blocks are
    ''' RowHight rows tall: title rows first, then SheetRowCount data rows starting at TopRow, then
    ''' footer rows.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        ' Case 2 only presets the return value to True and execution continues; every other type
        ' leaves immediately.
        Select Case WaterCost.Module.ItemProperty.m_ItemType_ADll
            Case 2
                WriteWorkSheet = True
            Case Else
                Return False
        End Select

        ' With no saved option, SetReportFormat shows the dialog and saves the result, then the
        ' option is loaded again.
        Dim obj As Object = LoadOption()
        If obj Is Nothing Then
            SetReportFormat()
            obj = LoadOption()
        End If

        Dim param As ReportOption.ClassList = obj

        ' The level limits tree depth in the SQL through len(treecode)/4 with integer division.
        ' For example, level 2 keeps 8-character tree codes and drops 12-character ones.
        Dim level As Integer = param.Option3
        Dim bIsPrintEmptySort As Boolean = param.Option1

        Dim bLevelZero As Boolean = param.Option4

        Dim fpb As New frmReportPB
        fpb.Show()

        Dim DtSort As DataTable
        Dim DtData As DataTable
        Dim strSql As String, strSortSql As String
        Dim BtmTitl, TopTitl As Integer
        Dim RowHight As Integer, SheetRowCount As Integer
        Dim ColCount As Integer, TopRow As Integer
        Dim FieldName() As String, SheetType() As Integer
        Dim ArrBreakTitlSheet As ArrayList
        Dim CurSheet As Integer, CurPage As Integer
        Dim CurSheetRow As Integer, sheetIdx As Integer
        Dim PageCount As Integer
        Dim SortRow As DataRow, SortId As Integer
        Dim RowIdx As Integer, RowLeft As Integer, PageNum As Integer
        Dim BreakIdx As Integer, BreakRow As Integer
        Dim SetP As SetPage
        Dim StrField As String, strSource As String
        Dim PageIdx As Integer, RowCurSor As Integer, iCol As Integer

        ArrBreakTitlSheet = New ArrayList

        ' Gives one row per sort that has at least one IsFixture=1 item, in SmallOrder order. Each
        ' row drives one section of pages.
        strSortSql = "  SELECT sortID, sortcode,sortname ,   cast( sortTotalProce as numeric(20,0)) as sortTotalProce ,  cast(sortTotalProce as  numeric(20,0)  ) sortTotal,  sortfixturetotal,sortfixturetotal+sortTotalProce total,   sortdrivetotal, sortothertotal   FROM ProjTableSort where sortID in(select distinct sortID from projtable where IsFixture=1)     order by SmallOrder "
        ' FeeSort and pricecode fall back to '' when no price match exists. Pricetotal and
        ' totalAll add the fixture price and fixture total to the ordinary ones. Ordering by
        ' Smallorder then treecode keeps each sort's rows in tree order.
        strSql = "select X.*,isnull(Y.FeeSort,'')  as FeeSort  ,isnull(Y.pricecode,'')  as pricecode from ( select A.*,B.Smallorder ,A.price+A.FixturePrice as Pricetotal,  A.fixturetotal+A.total as totalAll  from dbo.ProjTable A,ProjTableSort B where B.IsFixture=1 AND  A.sortid=B.sortid   And B.sortID in(select sortid from ProjTableSort where sorttype={0})  and len(A.treecode)/4<={1} ) X left join (select H.FeeSortID,H.priceid,H.pricecode,B.FeeSort from dbo.ProjPrice H,dbo.ItemFetchFeeSort B Where H.FeeSortID=B.FeeSortID) Y  on Y.priceid=X.PriceID order by X.Smallorder,X.treecode "
        strSql = String.Format(strSql, 0, level)

        ' When Option1 is False, the progress form is closed and all filling is delegated to
        ' FillDataListCopy with the same query. The paging below runs only when Option1 is True.
        If Not bIsPrintEmptySort Then
            fpb.Close()
            fpb = Nothing
            Return ReportCommon.FillDataListCopy(_item, strSql, cell, 0, 0)
        Else
            ' All item rows are read once and then narrowed per sort through DefaultView.RowFilter
            ' instead of being queried again per sort.
            DtData = WaterCost.Module.SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSql).Tables(0)
            DtSort = WaterCost.Module.SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSortSql).Tables(0)
            ' The progress bar counts sorts, not rows.
            fpb.setPB(DtSort.Rows.Count, 0, ReportName)

            Try
                With cell
                    CurSheet = beginSheetIndex
                    sheetIdx = 1

                    '取打印表格的顶底行号
                    .PrintGetBottomTitle(BtmTitl, TopTitl)

                    '取临时表格文件的属性
                    ReportCommon.ReportGetTableProperty(cell, CurSheet, RowHight, _
                     SheetRowCount, ColCount, TopRow, FieldName, SheetType, True)

                    PageCount = 0
                    For Each SortRow In DtSort.Rows
                        ' When PBAdd returns True the loop stops. Pages already laid out are still
                        ' finished by the steps after the loop.
                        If fpb.PBAdd(1) Then
                            Exit For
                        End If
                        SortId = CInt(SortRow("Sortid"))
                        ReportCommon.InsertCopy(cell, CurSheet, CurPage, -1, RowHight, SheetRowCount, TopRow, ColCount, True)
                        ' Fills the page's header and footer from the sort row. The four bounds
                        ' are the page's first row, data start, data end and last row, each offset
                        ' by CurPage * RowHight.
                        ReportCommon.ReportFillHeadBotton(_item, cell, CurSheet, SortRow, _
                            CurPage * RowHight + 1, CurPage * RowHight + TopRow, _
                            CurPage * RowHight + TopRow + SheetRowCount, (CurPage + 1) * RowHight)
                        CurSheetRow = CurPage * RowHight + TopRow
                        ' Clears the template's data area on the new page so only values written
                        ' below appear.
                        .ClearArea(1, CurSheetRow, ColCount, CurSheetRow + SheetRowCount - 1, CurSheet, 1)

                        DtData.DefaultView.RowFilter = "sortID =" & SortId
                        RowLeft = DtData.DefaultView.Count
                        ' Estimates this sort's page count. For example, with SheetRowCount 10: 25
                        ' rows round 2.5 to 2, leave 5 over, and add 3 pages; 26 rows round to 3,
                        ' leave nothing over, and add 3 pages.
                        PageNum = CInt(Math.Round(RowLeft / SheetRowCount))
                        If RowLeft - SheetRowCount * PageNum > 0 Then
                            PageCount = PageCount + (PageNum + 1)
                        Else
                            PageCount = PageCount + PageNum
                        End If

                        ' InsertCopy receives the current target row before each fill.
                        ' FillCellData then writes the row's mapped columns at CurSheetRow.
                        For RowIdx = 0 To DtData.DefaultView.Count - 1
                            ReportCommon.InsertCopy(cell, CurSheet, CurPage, CurSheetRow, RowHight, SheetRowCount, TopRow, ColCount, False)
                            FillCellData(_item, cell, CurSheet, DtData.DefaultView(RowIdx).Row, CurSheetRow, ColCount, FieldName, SheetType)
                            CurSheetRow = CurSheetRow + 1
                            ' When Option4 is set, every page on which more than a page of rows
                            ' still remains (and the row is not the sort's last) is recorded once.
                            ' This is done so its separator row is cleaned up after the loop.
                            If bLevelZero Then
                                If RowIdx <> DtData.DefaultView.Count - 1 Then
                                    If RowLeft > SheetRowCount AndAlso Not ArrBreakTitlSheet.Contains(CurPage) Then
                                        ArrBreakTitlSheet.Add(CurPage)
                                    End If
                                End If
                            End If
                            RowLeft = RowLeft - 1
                        Next
                        ' Leaves one empty row between consecutive sorts.
                        CurSheetRow = CurSheetRow + 1
                    Next

                    For BreakIdx = 0 To ArrBreakTitlSheet.Count - 1
                        ' The row just below the data area of the recorded page. For example, page
                        ' 1 with RowHight 40, TopRow 5 and SheetRowCount 30 gives row 75.
                        BreakRow = CInt(ArrBreakTitlSheet(BreakIdx)) * RowHight + TopRow + SheetRowCount
                        ' The row is cleared across every column of sheet 0, and grid line types
                        ' 2, 3 and 5 are removed from it.
                        .ClearArea(1, BreakRow, .GetCols(0), BreakRow, 0, 1)
                        .ClearGridLine(1, BreakRow, .GetCols(0), BreakRow, 2)
                        .ClearGridLine(1, BreakRow, .GetCols(0), BreakRow, 3)
                        .ClearGridLine(1, BreakRow, .GetCols(0), BreakRow, 5)
                    Next

                    SetP = New SetPage
                    SetPage.setP(cell, CurPage, RowHight)

                    '删除第一张已使用的顶底
                    If CurPage > 0 Then
                        .DeleteRow(1, RowHight, 0)
                    End If
                    .Refresh()
                    .ReDraw()

                    '处理所有赋值后的工作表
                    For PageIdx = 0 To PageCount - 1
                        ' Scans each page's rows from its first row through TopRow. Because of the
                        ' ElseIf chain, a cell gets at most one of ContractCode, ItemName or
                        ' pageId, while pageCount is replaced independently. For example, "Page
                        ' {pageId} of {pageCount}" on PageIdx 2 of 5 becomes "Page 3 of 5".
                        For RowCurSor = PageIdx * RowHight To PageIdx * RowHight + TopRow
                            For iCol = 1 To .GetCols(CurSheet) - 1
                                StrField = .GetCellString(iCol, RowCurSor, CurSheet) & ""
                                strSource = StrField

                                '处理标题中的固定字段
                                If InStr(StrField, "{ContractCode}") > 0 Then
                                    StrField = Replace(StrField, "{ContractCode}", _item.TheProperty.ContractCode)
                                ElseIf InStr(StrField, "{ItemName}") > 0 Then
                                    StrField = Replace(StrField, "{ItemName}", _item.TheProperty.ItemName)
                                ElseIf InStr(StrField, "{pageId}") > 0 Then
                                    StrField = Replace(StrField, "{pageId}", PageIdx + 1)
                                End If
                                If InStr(StrField, "{pageCount}") > 0 Then
                                    StrField = Replace(StrField, "{pageCount}", PageCount)
                                End If

                                ' Writes back only cells whose text changed, so untouched cells
                                ' keep their content and format.
                                If strSource <> StrField Then
                                    .SetCellString(iCol, RowCurSor, CurSheet, StrField)
                                End If
                            Next
                        Next
                    Next

                    fpb.Close()
                    fpb = Nothing
                    ' Headers and footers are finished last, using the total PageCount and the
                    ' title row numbers read before the loop.
                    ReportCommon.ReportFillHeadAndBootom(_item, cell, CurSheet, DtSort, RowHight, _
                            SheetRowCount, ColCount, PageCount, _
                            TopTitl, BtmTitl, TopRow, False)
                End With
                WriteWorkSheet = True
            Catch ex As Exception
                ' On any error, the progress form is closed and False is returned. Whatever was
                ' already written to the cell stays.
                If Not fpb Is Nothing Then
                    fpb.Close()
                    fpb = Nothing
                End If
                WriteWorkSheet = False
            End Try
        End If
    End Function

    '筛选字段的填充动态值
    Public Shared Function FillCellData(ByVal item As WaterCost.Module.ItemModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, _
                   ByVal DtRow As DataRow, _
                   ByVal curRow As Integer, _
                   ByVal ColCount As Integer, _
                   ByVal strFiled() As String, ByVal intNumDigital() As Integer) As Object
        ' Fills columns 1 to ColCount of curRow, using strFiled and intNumDigital indexed from 1.
        ' Only entries longer than two characters are used. "[DECODE]" and "[DECODEANDNUM]" are
        ' resolved by getDeCodeNum. Any other entry has its first and last characters stripped to
        ' get a column name, so "[total]" reads column total.
        Dim curCol As Integer
        Dim CurNumDig As String
        Dim CurcellValue As Decimal
        Dim strtmp As String
        Dim Tempstr As String

        Try
            With cell
                '单元格赋值: strFiled是字符串数组,开始字节为[的项用于赋值
                '              intNumDigital是整数数组,用于指定字符数组对应列的的小数位数
                For curCol = 1 To ColCount
                    ' Each column has its own Try, so a missing column name or bad value skips
                    ' only that cell.
                    Try
                        If strFiled(curCol).Length > 2 Then

                            If (strFiled(curCol) = "[DECODEANDNUM]" Or strFiled(curCol) = "[DECODE]") Then
                                Tempstr = getDeCodeNum(item, DtRow, strFiled(curCol))
                                .SetCellString(curCol, curRow, curSheet, Tempstr)
                            Else
                                strtmp = strFiled(curCol).Substring(1, strFiled(curCol).Length - 2)

                                ' DBNull values leave the cell as the template had it.
                                If Not DtRow(strtmp) Is System.DBNull.Value Then
                                    ' A numeric value with a non-negative digit count is written
                                    ' as a number. A zero value is skipped, which leaves the cell
                                    ' blank. Anything else is written as text.
                                    If IsNumeric(DtRow(strtmp)) And intNumDigital(curCol) >= 0 Then
                                        If DtRow(strtmp) <> 0 Then
                                            CurcellValue = DtRow(strtmp)
                                            CurNumDig = New String("0"c, intNumDigital(curCol))
                                            ' Rounds through a "#." pattern with the column's
                                            ' digit count. For example, 2 digits turns 12.346 into
                                            ' 12.35.
                                            CurcellValue = Format(CurcellValue, "#." & CurNumDig)
                                            .SetCellDouble(curCol, curRow, curSheet, CDbl(CurcellValue))
                                        End If
                                    Else
                                        Tempstr = DtRow(strtmp)
                                        .SetCellString(curCol, curRow, curSheet, Tempstr)

                                    End If

                                End If

                            End If
                        End If
                    Catch ex As Exception

                    End Try
                Next curCol
            End With

        Catch ex As Exception

        End Try

    End Function

    '动态生成指标
    Public Shared Function getDeCodeNum(ByVal item As WaterCost.Module.ItemModule, ByVal dtRow As DataRow, ByVal strKey As String) As String
        ' Looks up the ration codes and amounts linked to the row's priceId. It returns them
        ' comma-joined, with amounts appended as "*amount" for "[DECODEANDNUM]". The key is
        ' matched case-insensitively. An unmatched key returns Nothing.
        Dim nReport As String
        Try
            Dim rowSub As DataRow
            Dim dtSub As DataTable
            Dim CurCode As String
            Dim strSql As String
            If strKey.ToUpper() = "[DECODE]" Then '返回值包括编码和名称
                strSql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
                                            " where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                dtSub = WaterCost.Module.SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql).Tables(0)
                For Each rowSub In dtSub.Rows
                    CurCode = Trim(rowSub(0)) '指标编码
                    If CurCode.Length > 2 Then '有指标
                        ' For codes longer than two characters, up to two leading non-digit
                        ' characters are dropped. For example, "YA1001" becomes "1001", and
                        ' "Y1001" becomes "1001".
                        If Not (Left(CurCode, 1) = "0") And Not (Left(CurCode, 1) = "1") And Not (Left(CurCode, 1) = "2") And Not (Left(CurCode, 1) = "3") And Not (Left(CurCode, 1) = "4") And Not (Left(CurCode, 1) = "5") And Not (Left(CurCode, 1) = "6") And Not (Left(CurCode, 1) = "7") And Not (Left(CurCode, 1) = "8") And Not (Left(CurCode, 1) = "9") Then

                            CurCode = Right(CurCode, CurCode.Length - 1)
                            If Not (Left(CurCode, 1) = "0") And Not (Left(CurCode, 1) = "1") And Not (Left(CurCode, 1) = "2") And Not (Left(CurCode, 1) = "3") And Not (Left(CurCode, 1) = "4") And Not (Left(CurCode, 1) = "5") And Not (Left(CurCode, 1) = "6") And Not (Left(CurCode, 1) = "7") And Not (Left(CurCode, 1) = "8") And Not (Left(CurCode, 1) = "9") Then
                                CurCode = Right(CurCode, CurCode.Length - 1)
                            End If
                        End If
                    End If
                    ' Each code is prefixed with a comma, and the first one is cut off afterwards.
                    ' With no ration rows, nReport is still Nothing when Length is read, so the
                    ' exception is caught and "" is returned.
                    nReport = nReport & "," & CurCode '用逗号隔开
                Next rowSub
                If (nReport.Length > 0) Then
                    nReport = Right(nReport, nReport.Length - 1)
                End If

            ElseIf strKey.ToUpper() = "[DECODEANDNUM]" Then '返回值包括编码和名称 
                strSql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
                                        " where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                dtSub = WaterCost.Module.SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql).Tables(0)
                For Each rowSub In dtSub.Rows
                    CurCode = Trim(rowSub(0)) '指标编码
                    If CurCode.Length > 2 Then '有指标
                        If Not (Left(CurCode, 1) = "0") And Not (Left(CurCode, 1) = "1") And Not (Left(CurCode, 1) = "2") And Not (Left(CurCode, 1) = "3") And Not (Left(CurCode, 1) = "4") And Not (Left(CurCode, 1) = "5") And Not (Left(CurCode, 1) = "6") And Not (Left(CurCode, 1) = "7") And Not (Left(CurCode, 1) = "8") And Not (Left(CurCode, 1) = "9") Then

                            CurCode = Right(CurCode, CurCode.Length - 1)
                            If Not (Left(CurCode, 1) = "0") And Not (Left(CurCode, 1) = "1") And Not (Left(CurCode, 1) = "2") And Not (Left(CurCode, 1) = "3") And Not (Left(CurCode, 1) = "4") And Not (Left(CurCode, 1) = "5") And Not (Left(CurCode, 1) = "6") And Not (Left(CurCode, 1) = "7") And Not (Left(CurCode, 1) = "8") And Not (Left(CurCode, 1) = "9") Then
                                CurCode = Right(CurCode, CurCode.Length - 1)
                            End If

                        End If
                    End If
                    ' The amount goes through Val, so a blank or non-numeric amount becomes 0. For
                    ' example, code "1001" with amount 2.5 gives "1001*2.5".
                    nReport = nReport & "," & CurCode & "*" & Val(Trim(rowSub(1) & ""))
                Next rowSub

                If (nReport.Length > 0) Then
                    nReport = Right(nReport, nReport.Length - 1)
                End If
            End If
        Catch ex As Exception
            nReport = ""
        End Try

        getDeCodeNum = nReport

    End Function

#Region " 击活对话框时的初始化 "

    ''' <summary>
    ''' Returning True tells the base class that this report has a format dialog, which is
    ''' SetReportFormat.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Fills the frmClassList dialog with either defaults (level 10, both flags False) or the saved
    ''' ClassList values, shows it modally, then builds a new ClassList from the dialog fields. It
    ''' returns True only when it saves. Otherwise, or on any swallowed exception, it returns the
    ''' default False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean

        Try
            Dim obj As Object = LoadOption()
            Dim f As New frmClassList
            Dim NewOption As Object

            With f
                If obj Is Nothing Then
                    .level = 10
                    .b = False
                    .b1 = False

                Else
                    Dim parameter As ReportOption.ClassList = obj
                    .level = parameter.Option3
                    .b = parameter.Option1
                    .b1 = parameter.Option4

                End If

                .ShowDialog()

                Dim param1 As New ReportOption.ClassList
                param1.Option3 = f.level
                param1.Option1 = f.b
                param1.Option4 = f.b1

                NewOption = param1
            End With
            f.Dispose()

            '如果两个个对象不同，则保存
            If obj Is Nothing OrElse obj.Equals(NewOption) = False Then
                SaveOption(NewOption)
                SetReportFormat = True

            End If

        Catch ex As Exception

        End Try

    End Function

#End Region
End Class
