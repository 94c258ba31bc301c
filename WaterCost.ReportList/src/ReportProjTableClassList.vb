' Builds the sub-item bill pricing report into a Cell control sheet for items whose type flag is
' 2, using saved layout options that a dialog collects and stores. WriteWorkSheet reads the
' options and queries the sort headings and their bill rows. It then either passes the row query
' to FillDataListCopy, or in grouped mode lays out a block of pages per sort and writes each row
' through FillCellData. In grouped mode it then clears separator rows, deletes the first block,
' replaces page and item placeholders, and fills header and footer totals. Options must be saved
' before a report is written, so WriteWorkSheet runs SetReportFormat when none exist.
Imports System.Data.SqlClient
Imports WaterCost.Module.ReportCommon
Imports WaterCost.Module
Imports WaterCost.Report


Public Class ReportProjTableClassList
    Inherits WaterCost.Report.ReportBase

    Public Sub New(ByVal item As WaterCost.Module.ItemModule)
        MyBase.New(item)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "5.2.1-04、分类分项工程量清单计价表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "清单计价报表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "清单计价_分类分项工程量清单计价表.cll"
        End Get
    End Property

    ''' <summary>
    ''' Returns False at once for any item type other than 2. Otherwise the result is
    ''' FillDataListCopy's in flat mode, or success or failure of the grouped layout. Option3 is the
    ''' tree depth limit, Option1 selects grouped mode and Option4 the separator clearing.
    ''' </summary>
    Public Overloads Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim bTotal As Boolean
        Select Case ItemProperty.m_ItemType_ADll
            Case 2
                bTotal = True
            Case Else
                Return False
        End Select
        Dim bSmallNum As Boolean
        Dim I As Object
        Dim s As String, ss As String
        Dim lvl As Integer
        Dim bG As Boolean
        I = LoadOption()
        ' With no saved options the format dialog runs first, so the reload below can find the
        ' user's choices.
        If I Is Nothing Then
            SetReportFormat()
            I = LoadOption()
        End If
        Dim rotp As WaterCost.ReportOption.ClassList = I

        lvl = rotp.Option3
        bG = rotp.Option1
        bSmallNum = rotp.Option4
        Dim frm As frmReportPB = New frmReportPB
        frm.Show()
        ' Selects sort headings of sort type 0 that own at least one non-fixture bill row, in
        ' SmallOrder order; grouped mode builds one page block per heading. Totals are cast to
        ' whole numbers.
        ss = "  SELECT sortID, sortcode,sortname , " & _
                 "  cast( sortTotalProce as numeric(20,0)) as sortTotalProce , " & _
                 " cast(sortTotalProce as  numeric(20,0)  ) sortTotal, " & _
                 " sortfixturetotal,sortfixturetotal+sortTotalProce total,  " & _
                 " sortdrivetotal, sortothertotal   FROM ProjTableSort " & _
                 "where sortID in(select distinct sortID from projtable where IsFixture=0) and sorttype={0}     " & _
                 "order by SmallOrder "
        ss = String.Format(ss, 0)
        ' Selects the bill rows of non-fixture sorts of type 0, limited by tree depth.
        ' len(treecode)/4 is integer division in SQL Server, so with limit 2 an 8-character code
        ' passes and a 12-character code is dropped. The left join adds the fee-sort name and
        ' price code, or empty strings when a row has no price.
        s = "select X.*,isnull(Y.FeeSort,'')  as FeeSort  ,isnull(Y.pricecode,'')  as pricecode " & _
            "from ( select A.*,B.Smallorder from dbo.ProjTable A,ProjTableSort B " & _
                   "where B.IsFixture=0 AND  A.sortid=B.sortid   " & _
                   "And B.sortID in(select sortid from ProjTableSort where sorttype={0})  and len(A.treecode)/4<={1} " & _
                 ") X left join (select H.FeeSortID,H.priceid,H.pricecode,B.FeeSort " & _
                               "from dbo.ProjPrice H,dbo.ItemFetchFeeSort B Where H.FeeSortID=B.FeeSortID) Y  " & _
                 "on Y.priceid=X.PriceID order by X.Smallorder,X.treecode "

        s = String.Format(s, 0, lvl)
        Dim row As DataRow
        ' Rows(0) throws when ItemSetup is empty, so the report needs at least one setup row.
        row = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0).Rows(0)
        ' Flat mode closes the progress window and lets FillDataListCopy fill the sheet from the
        ' row query alone.
        If Not bG Then
            frm.Close()
            frm = Nothing
            bTotal = FillDataListCopy(_item, s, cell, 0, 0)
        Else
            Dim arr As New ArrayList
            Dim dtSort As DataTable
            Dim dt As DataTable
            dt = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, s).Tables(0)
            dtSort = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, ss).Tables(0)
            ' The progress bar counts one step per sort heading.
            frm.setPB(dtSort.Rows.Count, 0, ReportName)
            Dim BeginSheet, EndSheet, Rows, CellCount As Integer
            Dim drSort As DataRow
            Dim intPage As Integer
            Dim rowTop, rowBottom As Integer
            Dim RowInterval, RowHead, RowBottomTitle, RowHeadTitle As Integer
            Try
                With cell
                    BeginSheet = beginSheetIndex
                    EndSheet = 1

                    ' rowTop and rowBottom are filled here and handed to ReportFillHeadAndBootom
                    ' at the end.
                    .PrintGetBottomTitle(rowTop, rowBottom)

                    Dim numDigitalArray() As Integer
                    Dim strFieldArray() As String
                    ' Reads the template layout: rows per page block, data rows per page, column
                    ' count, title rows, and per-column field names and decimal places for
                    ' FillCellData.
                    ReportGetTableProperty(cell, BeginSheet, RowInterval, RowHead, RowHeadTitle, RowBottomTitle, strFieldArray, numDigitalArray, True)
                    intPage = 0

                    For Each drSort In dtSort.Rows
                        ' When PBAdd returns True the remaining sorts are skipped, but the pages
                        ' already laid out are still finished below.
                        If frm.PBAdd(1) Then
                            Exit For
                        End If
                        Dim lngSortID As Integer = drSort("Sortid")
                        ' Rows serves as the block index for the offsets below; with RowInterval
                        ' 30 and RowBottomTitle 4, block 2 starts at row 61 and its data at row
                        ' 64.
                        InsertCopy(cell, BeginSheet, Rows, -1, RowInterval, RowHead, RowBottomTitle, RowHeadTitle, True)
                        ReportFillHeadBotton(_item, cell, BeginSheet, drSort, Rows * RowInterval + 1, Rows * RowInterval + RowBottomTitle, Rows * RowInterval + RowBottomTitle + RowHead, (Rows + 1) * RowInterval)
                        CellCount = Rows * RowInterval + RowBottomTitle
                        ' Clears the new block's data area across all columns and RowHead rows, so
                        ' no template contents remain.
                        .ClearArea(1, CellCount, RowHeadTitle, CellCount + RowHead - 1, BeginSheet, 1)
                        dt.DefaultView.RowFilter = "sortID =" & lngSortID
                        Dim dataCount, nPage As Integer
                        dataCount = dt.DefaultView.Count
                        ' VB's / gives a fraction that rounds to even when stored in an Integer,
                        ' and the remainder test turns it into a ceiling. For example, 25 rows at
                        ' 10 per page gives 2.5, rounded to 2 with remainder 5, so 3 pages; 35
                        ' rows gives 3.5, rounded to 4 with remainder -5, so 4 pages.
                        nPage = dataCount / RowHead
                        If dataCount - RowHead * nPage > 0 Then
                            intPage = intPage + nPage + 1
                        Else
                            intPage = intPage + nPage
                        End If

                        For nIndex As Integer = 0 To dt.DefaultView.Count - 1
                            ' Called with the current target row before every data row; the Rows
                            ' value after it is what the separator list records.
                            InsertCopy(cell, BeginSheet, Rows, CellCount, RowInterval, RowHead, RowBottomTitle, RowHeadTitle, False)

                            FillCellData(_item, cell, BeginSheet, dt.DefaultView(nIndex).Row, CellCount, RowHeadTitle, strFieldArray, numDigitalArray)
                            CellCount += 1

                            ' In this mode a block index is recorded once when this is not the
                            ' sort's last row and more than a page of its rows remain. dataCount
                            ' counts the rows still left, the current one included.
                            If bSmallNum Then
                                '不是最后一行？
                                If Not nIndex = dt.DefaultView.Count - 1 Then
                                    If dataCount > RowHead Then
                                        If Not arr.Contains(Rows) Then arr.Add(Rows)
                                    End If
                                End If
                            End If
                            dataCount = dataCount - 1
                        Next
                        CellCount = CellCount + 1
                    Next

                    Dim nSetRow As Integer

                    For nIndex As Integer = 0 To arr.Count - 1
                        ' This is the row just below a recorded block's data area; block 1 with
                        ' RowInterval 30, RowBottomTitle 4 and RowHead 20 gives row 54. Its
                        ' contents and grid lines of kinds 2, 3 and 5 are cleared on sheet 0.
                        nSetRow = CInt(arr(nIndex)) * RowInterval + RowBottomTitle + RowHead
                        .ClearArea(1, nSetRow, .GetCols(0), nSetRow, 0, 1)
                        .ClearGridLine(1, nSetRow, .GetCols(0), nSetRow, 2)
                        .ClearGridLine(1, nSetRow, .GetCols(0), nSetRow, 3)
                        .ClearGridLine(1, nSetRow, .GetCols(0), nSetRow, 5)
                    Next
                    Dim st As New SetPage
                    ' Page setup covers all Rows blocks; then, when any block exists, the first
                    ' RowInterval rows of sheet 0 are deleted.
                    SetPage.setP(cell, Rows, RowInterval)
                    If Rows > 0 Then .DeleteRow(1, RowInterval, 0)
                    .Refresh()
                    .ReDraw()
                    ' Scans each page's top rows through RowBottomTitle. ContractCode, ItemName
                    ' and pageId are tried in that order and at most one is replaced per cell,
                    ' while pageCount is replaced separately, so on page 3 of 5
                    ' "{pageId}/{pageCount}" becomes "3/5". A cell is written back only if its
                    ' text changed.
                    For k As Integer = 0 To intPage - 1
                        For j As Integer = k * RowInterval To k * RowInterval + RowBottomTitle
                            For h As Integer = 1 To .GetCols(BeginSheet) - 1
                                Dim s1, s2 As String
                                s1 = .GetCellString(h, j, BeginSheet) & ""
                                s2 = s1
                                If InStr(s1, "{ContractCode}") > 0 Then
                                    s1 = Replace(s1, "{ContractCode}", _item.TheProperty.ContractCode)
                                Else
                                    If InStr(s1, "{ItemName}") > 0 Then
                                        s1 = Replace(s1, "{ItemName}", _item.TheProperty.ItemName)
                                    Else
                                        If InStr(s1, "{pageId}") > 0 Then
                                            s1 = Replace(s1, "{pageId}", k + 1)
                                        End If
                                    End If
                                End If
                                If InStr(s1, "{pageCount}") > 0 Then
                                    s1 = Replace(s1, "{pageCount}", intPage)
                                End If
                                If s2 <> s1 Then .SetCellString(h, j, BeginSheet, s1)
                            Next
                        Next
                    Next

                End With
                frm.Close()
                frm = Nothing
                ' The grouped path returns here, so Return bTotal below is reached only in flat
                ' mode.
                ReportFillHeadAndBootom(_item, cell, BeginSheet, dtSort, RowInterval, RowHead, RowHeadTitle, intPage, rowBottom, rowTop, RowBottomTitle, False)
                Return True
            Catch ex As Exception
                Return False
            Finally
                ' After success frm is already Nothing, so this closes the window only after an
                ' exception.
                If frm IsNot Nothing Then frm.Close()
            End Try
        End If
        Return bTotal

    End Function

    ''' <summary>
    ''' Writes one data row across columns 1 to ColCount, with strFiled and intNumDigital indexed
    ''' from 1. A field such as [Name] reads column Name, and [DECODE] or [DECODEANDNUM] takes text
    ''' from getDeCodeNum. Nulls and numeric zeros leave the cell blank. Other numbers with a digit
    ''' count of 0 or more are rounded through Format, so 3.14159 with 2 digits becomes 3.14, and
    ''' are written as numbers; anything else is written as text. Each column has its own Try, so a
    ''' failing column leaves only that cell empty.
    ''' </summary>
    Public Shared Function FillCellData(ByVal item As ItemModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, _
           ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer)
        Dim sRowValue As String
        Dim val As Decimal
        Dim sTemp As String

        Try
            With cell
                For nCount As Integer = 1 To ColCount
                    Try
                        If strFiled(nCount).Length > 2 Then

                            If (strFiled(nCount) = "[DECODEANDNUM]") Or (strFiled(nCount) = "[DECODE]") Then
                                '根据费用项目pricecode对照项目表中的费用综合项目
                                sTemp = getDeCodeNum(item, DtRow, strFiled(nCount))
                                .SetCellString(nCount, curRow, curSheet, sTemp)
                            Else
                                sRowValue = strFiled(nCount).Substring(1, strFiled(nCount).Length - 2)
                                If DtRow(sRowValue) IsNot DBNull.Value Then
                                    If IsNumeric(DtRow(sRowValue)) And intNumDigital(nCount) >= 0 Then
                                        If Not DtRow(sRowValue) = 0 Then
                                            val = DtRow.Item(sRowValue)
                                            Dim s3 As String
                                            s3 = New String("0"c, intNumDigital(nCount))
                                            val = CDec(Format(val, "#." & s3))
                                            .SetCellDouble(nCount, curRow, curSheet, val)
                                        End If
                                    Else
                                        sTemp = DtRow.Item(sRowValue)
                                        .SetCellString(nCount, curRow, curSheet, sTemp)
                                    End If

                                End If
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                Next
            End With
        Catch ex As Exception
        End Try

    End Function


    ''' <summary>
    ''' Marks this report as having options to set through SetReportFormat.
    ''' </summary>
    Public Overloads Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property


    ''' <summary>
    ''' Fills the dialog from saved options, or with depth 10 and both flags off when none exist. It
    ''' saves the dialog's values and returns True only when nothing was saved before or Equals
    ''' reports a difference; otherwise, and on any exception, it returns False without saving.
    ''' </summary>
    Public Overloads Overrides Function SetReportFormat() As Boolean
        Dim frm As frmClassList
        Dim rotp As WaterCost.ReportOption.ClassList
        Dim roto As WaterCost.ReportOption.ClassList
        Dim o2 As Object
        Dim o1 As Object
        Try
            o1 = LoadOption()
            frm = New frmClassList
            With frm
                If o1 Is Nothing Then
                    .level = 10
                    .b = False
                    .b1 = False
                Else
                    rotp = o1
                    .level = rotp.Option3
                    .b = rotp.Option1
                    .b1 = rotp.Option4
                End If
                .ShowDialog()
                roto = New WaterCost.ReportOption.ClassList
                roto.Option3 = frm.level
                roto.Option1 = frm.b
                roto.Option4 = frm.b1
                o2 = roto
            End With
            frm.Dispose()
            If o1 Is Nothing OrElse Not o1.Equals(o2) Then
                SaveOption(o2)
                Return True
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function
End Class
