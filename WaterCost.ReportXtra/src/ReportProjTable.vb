' Writes the A03 report into a Cell control sheet, with one block of rows for each project sort
' that has rows in projtable. Each block's head and footer rows come from the sort row and the
' first ItemSetup row, and its data area comes from that sort's rows of
' PR_ProjTable_SelectAllContract, written column by column by FillCellData. The layout values
' returned by ReportGetTableProperty size every block. A saved Option1, edited in SetReportFormat,
' decides whether a data area that holds more rows than PageRows gets its following row cleared.
' Once all blocks exist, {pageId} and {pageCount} in the head rows are filled in.
Imports WaterCost.Report.ReportCommon
Imports WaterCost.Module

Public Class ReportProjTable
    Inherits WaterCost.Report.ReportBase
    Public Sub New(ByVal item As WaterCost.Module.ItemModule)
        MyBase.New(item)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "A03、工程量清单表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "工程量清单"
        End Get
    End Property


    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "工程量清单表.cll"
        End Get
    End Property

    ''' <summary>
    ''' Returns True when the whole build runs without an exception inside the Try; any exception
    ''' there returns False and leaves the partly written sheet as it is.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell _
                                            , ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim myOption As WaterCost.ReportOption.ReportClassBJ
        Dim opt As Object
        ' With no saved option the setup dialog runs first; SetReportFormat saves whenever no
        ' option existed, so the second LoadOption is expected to return one.
        opt = LoadOption()
        If opt Is Nothing Then
            SetReportFormat()
            opt = LoadOption()
        End If
        myOption = opt

        ' When True, every block whose data outnumbers PageRows is marked, and the row after its
        ' data area is cleared further down.
        Dim IsShowDelOrder As Boolean = myOption.Option1

        Dim rowNum As Integer
        Dim SheetIndex As Integer

        ' Holds block indexes (rowNum values) that are marked for clearing; the Contains check
        ' keeps each index only once.
        Dim DeleteCopys As ArrayList = New ArrayList
        Dim frmPB As frmReportPB = New frmReportPB
        frmPB.Show()

        Dim bResult As Boolean
        Dim sqlstr As String
        ' Returns one row for each sort that has at least one projtable row, in SmallOrder order;
        ' sortTotal repeats sortTotalProce cast to two decimals, and total adds sortfixturetotal
        ' to it.
        sqlstr = "  SELECT sortID, sortcode,sortname ,   cast( sortTotalProce as numeric(20,2)) as sortTotalProce ,  cast(sortTotalProce as  numeric(20,2)  ) sortTotal,  sortfixturetotal,sortfixturetotal+sortTotalProce total,   sortdrivetotal, sortothertotal   FROM ProjTableSort where sortID in(select distinct sortID from projtable)     order by SmallOrder "

        Try
        Dim dt As DataTable
        dt = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlstr).Tables(0)
        Dim dtContract As DataTable
        ' Fetched once for all sorts, then narrowed to one sort at a time through
        ' DefaultView.RowFilter.
        dtContract = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "exec PR_ProjTable_SelectAllContract ").Tables(0)
        Dim dr As DataRow
        ' Only the first ItemSetup row is used; an empty table throws here and the method returns
        ' False.
        dr = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0).Rows(0)
            SheetIndex = beginSheetIndex
            Dim CurRow As Integer
            Dim BlockRows As Integer
            Dim PageRows As Integer
            Dim FixedRows As Integer
            Dim intCols As Integer
            Dim insPosition As Integer
            Dim strFiled() As String
            Dim intNumDigital() As Integer


            CurRow = 1

            ' Every block below uses the layout values set by this call; the traces assume
            ' BlockRows 35, FixedRows 5 and PageRows 10.
            ReportGetTableProperty(cell, SheetIndex, BlockRows, PageRows, intCols, FixedRows, strFiled, intNumDigital, True)

            '初始化进度条
            frmPB.setPB(dt.Rows.Count, 0, ReportName)

            Dim sotid As Integer
            Dim iRow As Integer
            Dim drSort As DataRow
            For Each drSort In dt.Rows
                ' When PBAdd returns True the loop stops early, but the clearing, paging and
                ' placeholder steps still run and the method returns True.
                If frmPB.PBAdd(1) = True Then Exit For

                sotid = drSort("Sortid")

                '插入block
                InsertCopy(cell, SheetIndex, rowNum, -1, BlockRows, PageRows, FixedRows, intCols, True)


                '填充内容
                ReportFillHeadBotton(_item, cell, SheetIndex, drSort, rowNum * BlockRows + 1, rowNum * BlockRows + FixedRows, rowNum * BlockRows + FixedRows + PageRows _
                                      , (rowNum + 1) * BlockRows, dr)
                ' Block rowNum starts at sheet row rowNum*BlockRows+1. With the sample values,
                ' block 2 passes rows 71, 75, 85 and 105 to the call above, and its data starts at
                ' row 75.
                insPosition = rowNum * BlockRows + FixedRows

                ' Blanks the data area of the block before any data is written; for block 2 that
                ' is rows 75 to 84.
                cell.ClearArea(1, insPosition, intCols, insPosition + PageRows - 1, SheetIndex, 1)

                ' sotid is an Integer, so the filter needs no quoting; each pass through the outer
                ' loop replaces the filter.
                dtContract.DefaultView.RowFilter = "sortID =" & sotid

                ' Counts down the rows still to be written, the current one included, for the
                ' PageRows test.
                Dim nOriRowCount As Integer = dtContract.DefaultView.Count
                For iRow = 0 To dtContract.DefaultView.Count - 1
                    InsertCopy(cell, SheetIndex, rowNum, insPosition, BlockRows, PageRows, FixedRows, intCols, False)
                    FillCellData(_item, cell, SheetIndex, dtContract.DefaultView(iRow).Row, insPosition, intCols, strFiled, intNumDigital)
                    insPosition = insPosition + 1
                    ' With the option on, a block is marked exactly when it has more rows than
                    ' PageRows. With PageRows 10, a block of 11 rows is marked on its first row,
                    ' where 11 rows remain; a block of 10 rows is never marked.
                    If IsShowDelOrder AndAlso iRow <> dtContract.DefaultView.Count - 1 _
                        AndAlso nOriRowCount > PageRows AndAlso Not DeleteCopys.Contains(rowNum) Then
                        DeleteCopys.Add(rowNum)
                    End If
                    nOriRowCount = nOriRowCount - 1
                Next
                insPosition = insPosition + 1
            Next
            '删除多余的行
            For i As Integer = 0 To DeleteCopys.Count - 1
                ' This is the row just after the data area of a marked block, for example row 85
                ' for block 2 with the numbers above. Its content and grid lines are cleared
                ' across all columns of the written sheet, but the row itself stays.
                Dim row As Integer = CInt(DeleteCopys(i)) * BlockRows + FixedRows + PageRows
                cell.ClearArea(1, row, cell.GetCols(SheetIndex), row, SheetIndex, 1)
                cell.ClearGridLine(1, row, cell.GetCols(SheetIndex), row, 2)
                cell.ClearGridLine(1, row, cell.GetCols(SheetIndex), row, 3)
                cell.ClearGridLine(1, row, cell.GetCols(SheetIndex), row, 5)
            Next

            Dim mySetpage As New SetPage
            ' setP gets the block count and the block height. A block's worth of rows is deleted
            ' from row 1 only when rowNum is above zero.
            SetPage.setP(cell, rowNum, BlockRows)
            If rowNum > 0 Then
                cell.DeleteRow(1, BlockRows, SheetIndex)

            End If

            Dim iPage As Integer
            Dim iCellRow As Integer
            Dim iCol As Integer
            Dim strText As String
            Dim strOld As String
            ' Visits the head rows of each block. With rowNum 3, {pageId} in block 1 becomes 2 and
            ' {pageCount} becomes 3; only cells whose text changed are written back.
            For iPage = 0 To rowNum - 1
                For iCellRow = iPage * BlockRows + 1 To iPage * BlockRows + FixedRows
                    For iCol = 1 To cell.GetCols(SheetIndex) - 1
                        ' Appending "" turns a Nothing result into an empty string, so InStr and
                        ' Replace always get text.
                        strText = cell.GetCellString(iCol, iCellRow, SheetIndex) & ""
                        strOld = strText
                        If InStr(strText, "{pageId}") > 0 Then
                            strText = Replace(strText, "{pageId}", CStr(iPage + 1))
                        End If
                        If InStr(strText, "{pageCount}") > 0 Then
                            strText = Replace(strText, "{pageCount}", CStr(rowNum))
                        End If
                        If strOld <> strText Then
                            cell.SetCellString(iCol, iCellRow, SheetIndex, strText)
                        End If
                    Next
                Next
            Next

            cell.Refresh()
            cell.ReDraw()
            '代码运行正常完成
            bResult = True
        Catch ex As Exception
            bResult = False
        Finally
            '正常或出错都要执行这里的程序，即使用return也会执行finally语句中的代码
        End Try

        ' Runs on both the success path and the failure path, because it sits after the Try block.
        frmPB.Close()
        frmPB = Nothing
        Return bResult
    End Function

    ''' <summary>
    ''' Writes one data row into sheet row curRow, columns 1 to ColCount. strFiled(iCol) is read as
    ''' a bracketed field marker and intNumDigital(iCol) as a decimal count; markers of two
    ''' characters or fewer are skipped. An exception in one column is swallowed, and the loop moves
    ''' on to the next column.
    ''' </summary>
    Public Shared Function FillCellData(ByVal item As WaterCost.Module.ItemModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer _
                                        , ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer _
                                        , ByVal strFiled() As String, ByVal intNumDigital() As Integer) As Object
        Dim strFieldName As String
        Dim dValue As Decimal
        Dim strValue As String
        Dim iCol As Integer
        Dim strFormat As String
        Try
            With cell
                For iCol = 1 To ColCount
                    Try
                        If strFiled(iCol).Length > 2 Then
                            ' These two markers are built by getDeCodeNum from ProjRation codes
                            ' instead of being read from DtRow.
                            If strFiled(iCol) = "[DECODEANDNUM]" Or strFiled(iCol) = "[DECODE]" Then
                                strValue = getDeCodeNum(item, DtRow, strFiled(iCol))
                                .SetCellString(iCol, curRow, curSheet, strValue)
                            Else
                                ' Drops the first and last characters, so "[amount]" names the
                                ' column amount.
                                strFieldName = strFiled(iCol).Substring(1, strFiled(iCol).Length - 2)
                                If Not DtRow(strFieldName) Is DBNull.Value Then
                                    ' Numeric values with a decimal count of zero or more are
                                    ' written as numbers, and zero values are left blank;
                                    ' everything else, including numbers with a negative count, is
                                    ' written as text.
                                    If IsNumeric(DtRow(strFieldName)) And intNumDigital(iCol) >= 0 Then
                                        If DtRow(strFieldName) <> 0 Then
                                            dValue = CDec(DtRow(strFieldName))
                                            strFormat = New String("0"c, intNumDigital(iCol))
                                            ' Rounds through the pattern built from intNumDigital;
                                            ' with 2 decimals, 3.14159 becomes 3.14.
                                            dValue = CDec(Format(dValue, "#." & strFormat))
                                            .SetCellDouble(iCol, curRow, curSheet, Convert.ToDouble(dValue))
                                        End If
                                    Else
                                        strValue = CStr(DtRow(strFieldName))
                                        .SetCellString(iCol, curRow, curSheet, strValue)
                                    End If
                                End If
                            End If
                        End If
                    Catch exCol As Exception
                    End Try
                Next
            End With
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Lists the ration codes linked to dtRow's priceId through ProjPriceAndRation, separated by
    ''' commas. For "[DECODEANDNUM]", "*" and the amount follow each code, as in 123*2.5,456*1. The
    ''' key is compared in upper case, and any other key returns Nothing.
    ''' </summary>
    Public Shared Function getDeCodeNum(ByVal item As WaterCost.Module.ItemModule, ByVal dtRow As DataRow, ByVal strKey As String) As String
        Dim strResult As String
        Dim strCode As String
        Try
            If strKey.ToUpper() = "[DECODE]" Then
                Dim sqlDecode As String = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                Dim dtDecode As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sqlDecode).Tables(0)
                Dim drDecode As DataRow
                For Each drDecode In dtDecode.Rows
                    strCode = Trim(CStr(drDecode(0)))
                    ' For codes longer than two characters, up to two leading non-digit characters
                    ' are dropped: "AB123" and "A123" both give "123", while "AB" is kept as it
                    ' is.
                    If strCode.Length > 2 AndAlso (Left(strCode, 1) <> "0" And Left(strCode, 1) <> "1" And Left(strCode, 1) <> "2" _
                        And Left(strCode, 1) <> "3" And Left(strCode, 1) <> "4" And Left(strCode, 1) <> "5" And Left(strCode, 1) <> "6" _
                        And Left(strCode, 1) <> "7" And Left(strCode, 1) <> "8" And Left(strCode, 1) <> "9") Then
                        strCode = Right(strCode, strCode.Length - 1)
                        If Left(strCode, 1) <> "0" And Left(strCode, 1) <> "1" And Left(strCode, 1) <> "2" _
                            And Left(strCode, 1) <> "3" And Left(strCode, 1) <> "4" And Left(strCode, 1) <> "5" And Left(strCode, 1) <> "6" _
                            And Left(strCode, 1) <> "7" And Left(strCode, 1) <> "8" And Left(strCode, 1) <> "9" Then
                            strCode = Right(strCode, strCode.Length - 1)
                        End If
                    End If
                    ' strResult starts as Nothing, which & treats as empty, so the first code
                    ' leaves a leading comma that is cut off below.
                    strResult = strResult & "," & strCode
                Next
                ' With no linked rations, strResult is still Nothing, so .Length throws and the
                ' Catch returns an empty string.
                If strResult.Length > 0 Then
                    strResult = Right(strResult, strResult.Length - 1)
                End If
            ElseIf strKey.ToUpper() = "[DECODEANDNUM]" Then
                Dim sqlDecodeNum As String = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                Dim dtDecodeNum As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sqlDecodeNum).Tables(0)
                Dim drDecodeNum As DataRow
                For Each drDecodeNum In dtDecodeNum.Rows
                    strCode = Trim(CStr(drDecodeNum(0)))
                    If strCode.Length > 2 AndAlso (Left(strCode, 1) <> "0" And Left(strCode, 1) <> "1" And Left(strCode, 1) <> "2" _
                        And Left(strCode, 1) <> "3" And Left(strCode, 1) <> "4" And Left(strCode, 1) <> "5" And Left(strCode, 1) <> "6" _
                        And Left(strCode, 1) <> "7" And Left(strCode, 1) <> "8" And Left(strCode, 1) <> "9") Then
                        strCode = Right(strCode, strCode.Length - 1)
                        If Left(strCode, 1) <> "0" And Left(strCode, 1) <> "1" And Left(strCode, 1) <> "2" _
                            And Left(strCode, 1) <> "3" And Left(strCode, 1) <> "4" And Left(strCode, 1) <> "5" And Left(strCode, 1) <> "6" _
                            And Left(strCode, 1) <> "7" And Left(strCode, 1) <> "8" And Left(strCode, 1) <> "9" Then
                            strCode = Right(strCode, strCode.Length - 1)
                        End If
                    End If
                    ' Val reads the leading number of the trimmed amount text and gives 0 for
                    ' empty or non-numeric text.
                    strResult = strResult & "," & strCode & "*" & Val(Trim(drDecodeNum(1) & ""))
                Next
                If strResult.Length > 0 Then
                    strResult = Right(strResult, strResult.Length - 1)
                End If
            End If
        Catch ex As Exception
            strResult = ""
        End Try
        Return strResult
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Presets frmClassList with the saved Option1, or with False when nothing is saved, then
    ''' builds the new option from _IsShowAllFee however the dialog was closed. It saves the option
    ''' and returns True only when no option existed or Equals reports a difference; otherwise, or
    ''' on an exception, it returns False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Try

            '设置完成，保存选项，检查是否和原来一致，不一致再保存
            Dim oldOption As Object
            oldOption = LoadOption()
            Dim myDig As frmClassList = New frmClassList
            If oldOption Is Nothing Then
                myDig._IsShowAllFee = False

            Else
                Dim old As WaterCost.ReportOption.ReportClassBJ = oldOption
                myDig._IsShowAllFee = old.Option1
            End If
            myDig.ShowDialog()

            Dim newOption As New WaterCost.ReportOption.ReportClassBJ
            newOption.Option1 = myDig._IsShowAllFee
            Dim Ret As Object = newOption

            myDig = Nothing
            If oldOption Is Nothing OrElse (Not oldOption.Equals(Ret)) Then
                SaveOption(Ret)
                Return True
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function
End Class
