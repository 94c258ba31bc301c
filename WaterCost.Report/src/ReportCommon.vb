' Fills report sheets of a cell control from database rows and replaces text placeholders in their
' head and bottom rows. A template sheet marks its data columns with one row of bracketed captions
' such as "[Code]". ReportGetTableProperty finds that row and returns the page size, the text-row
' count, the captions and the digit counts. FillCellData, FillData2 and FillDataListCopy then
' write rows under those captions. InsertCopy, ReportCopySameSheet or FillDataListCopy itself
' append copies of the page. The head and bottom fills run last, replacing &...& and {...}
' placeholders from the project's properties, ItemSetup or a data row. Several methods swallow
' exceptions and return without a result.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports WaterCost.Module

''' <summary>
''' Cell helpers the report plug-ins call, merged from ReportXtra's ReportCommon and
''' ReportCommon001 (getDeCodeNum as in ReportList's ReportProjTableClassList22).
''' </summary>
Public Module ReportCommon
    ''' <summary>
    ''' Sets decimal places on the data cells by matching each caption against "price", "amount" and
    ''' "total", in that order. A caption holding both "price" and "amount" therefore gets the price
    ''' digits. strFiled must have ColCount + 1 entries, as ReportGetTableProperty returns it.
    ''' </summary>
    Public Sub ReportSetcolumNumdig(ByVal item As ItemModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal strFiled() As String, ByVal RowBegin As Integer, ByVal RowTextCount As Integer, ByVal ColCount As Integer)
        Dim BOTransdig, BOamountdig, BOpricedig As Integer
        BOTransdig = 0
        BOpricedig = 2
        BOamountdig = 4
        Dim strSql As String
        Dim dtA As DataTable
        Dim iCount As Integer
        ' Column 0 (PriceDig) becomes the digits for "total" captions, column 1 (GljAMountDig)
        ' those for "amount" and column 2 (GljPriceDig) those for "price". The defaults set above
        ' are always overwritten when the first itemsetup row is read.
        strSql = "select PriceDig,  GljAMountDig, GljPriceDig from itemsetup "
        ' There is no Try here, so an empty itemsetup table or a failed query raises to the
        ' caller.
        dtA = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql).Tables(0)
        BOTransdig = dtA.Rows(0).Item(0)
        BOamountdig = dtA.Rows(0).Item(1)
        BOpricedig = dtA.Rows(0).Item(2)

        ' The range is inclusive at both ends, so it covers RowTextCount + 1 rows: RowBegin 5 with
        ' RowTextCount 10 formats rows 5 through 15.
        For i As Integer = RowBegin To RowTextCount + RowBegin
            For iCount = 1 To ColCount
                If strFiled(iCount).ToLower.IndexOf("price") >= 0 Then
                    cell.SetCellDigital(iCount, i, curSheet, BOpricedig)
                ElseIf strFiled(iCount).ToLower.IndexOf("amount") >= 0 Then
                    cell.SetCellDigital(iCount, i, curSheet, BOamountdig)
                ElseIf strFiled(iCount).ToLower.IndexOf("total") >= 0 Then
                    cell.SetCellDigital(iCount, i, curSheet, BOTransdig)
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Scans column 1 for the first text of more than two characters that starts with "[" and ends
    ''' with "]". That row becomes RowBegin. Its cell texts become strFiled, and its digit counts
    ''' become intNumDigital, which is -1 where the cell's number type is not 1. Exceptions are
    ''' swallowed, leaving the ByRef values as far as they got.
    ''' </summary>
    Public Function ReportGetTableProperty(ByVal cell As AxCELL50Lib.AxCell, _
        ByVal curSheet As Integer, _
        ByRef RowPageCount As Integer, _
        ByRef RowTextCount As Integer, _
        ByRef ColCount As Integer, _
        ByRef RowBegin As Integer, _
        ByRef strFiled() As String, _
        ByRef intNumDigital() As Integer, _
        Optional ByVal Clear As Boolean = True)
        Dim strMemo As String
        Dim iCount As Integer
        Try
            With cell
                ' The whole template sheet is treated as one page, so RowPageCount is also the row
                ' offset between copied pages.
                RowPageCount = .GetRows(curSheet) - 1
                ColCount = .GetCols(curSheet) - 1
                ' Index 0 of both arrays stays unset, because the column loops run from 1 to
                ' ColCount.
                ReDim strFiled(ColCount), intNumDigital(ColCount)
                RowBegin = 0
                For i As Integer = 1 To RowPageCount
                    strMemo = (.GetCellString(1, i, curSheet) & "").Trim
                    ' The RowBegin = 0 test keeps the first bracketed row only; later bracketed
                    ' rows are read as ordinary rows.
                    If strMemo.Length > 2 AndAlso RowBegin = 0 AndAlso strMemo(0) = "[" AndAlso strMemo(strMemo.Length - 1) = "]" Then
                        RowBegin = i
                        For iCount = 1 To ColCount
                            strFiled(iCount) = (.GetCellString(iCount, i, curSheet) & "").Trim
                            intNumDigital(iCount) = -1
                            If .GetCellNumType(iCount, i, curSheet) = 1 Then
                                intNumDigital(iCount) = .GetCellDigital(iCount, i, curSheet)
                            End If
                        Next
                    End If
                    ' Text rows run from the caption row through the rows whose column-1 text is
                    ' numeric. Example: captions on row 4, numbers on rows 5 to 12 and an empty
                    ' cell on row 13 give RowTextCount 13 - 4 = 9 (IsNumeric of an empty string is
                    ' False). If no caption row exists, the last row sets RowTextCount to
                    ' RowPageCount + 1 with RowBegin 0.
                    If RowBegin > 0 AndAlso i > RowBegin AndAlso Not IsNumeric(strMemo) Then
                        RowTextCount = i - RowBegin
                        Exit For
                    ElseIf i = RowPageCount Then
                        RowTextCount = i - RowBegin + 1
                        Exit For
                    End If
                Next
                ' The cleared area begins at RowBegin itself, so the captions survive only in
                ' strFiled and the first data row is written over the caption row.
                If Clear Then
                    .ClearArea(1, RowBegin, ColCount, RowBegin + RowTextCount - 1, curSheet, 1)
                End If
            End With
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Replaces {LISTUSERCODE} and {LISTITEMCODE}, compared case-insensitively as the whole first
    ''' {...} of a cell, in the head rows and then in the bottom rows. With isReport the value is
    ''' read directly from dtRow. Otherwise the codes of every ProjTable row with dtRow's Priceid
    ''' are joined with commas. Exceptions end the fill silently.
    ''' </summary>
    Public Function ReportFillHeadBotton_20121119(item As ItemModule, _
            ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, _
            ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, _
            ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer, ByVal isReport As Boolean)
        Try
            With cell
                For iRow As Integer = RowHeadBegin To RowBottonEnd

                    ' Skips the gap between head and bottom: with a head of rows 1 to 3 and a
                    ' bottom of rows 40 to 42, iRow runs 1, 2, 3, and then 4 jumps to 40.
                    If iRow = RowHeadEnd + 1 Then
                        iRow = RowBottonBegin
                    End If
                    ' Columns run from 1 to GetCols - 1, matching the column range
                    ' ReportGetTableProperty reads.
                    For iCol As Integer = 1 To .GetCols(curSheet) - 1
                        Dim OrdefineValue As String = .GetCellString(iCol, iRow, curSheet) & ""
                        Dim defineValue As String = OrdefineValue
                        Dim DefineCaption As String
                        Dim StrsqlCodelist As String, StrsqlitemCodelist As String
                        Dim dtCodeist As DataTable, dtItemCodeist As DataTable
                        Dim codelist As String, Itemlist As String
                        Dim strcodelist As String = "", stritemcodelist As String = ""

                        '任意转化
                        If InStr(OrdefineValue, "{") > 0 And InStr(OrdefineValue, "}") > 0 And InStr(OrdefineValue, "{") < InStr(OrdefineValue, "}") Then
                            ' Takes the text from the first "{" to the first "}", braces included.
                            ' InStr is 1-based, hence the -1: in "No.{ItemName}" the braces are at
                            ' 4 and 13, so Substring(3, 10) gives "{ItemName}". Only the first
                            ' such caption of a cell is examined.
                            DefineCaption = OrdefineValue.Substring(InStr(OrdefineValue, "{") - 1, InStr(OrdefineValue, "}") - InStr(OrdefineValue, "{") + 1)
                            '过滤掉定义的预留字段

                            If DefineCaption.ToUpper = "{LISTUSERCODE}".ToUpper Then
                                '判断是来自于是报表内部调用，
                                If isReport Then
                                    ' Replace swaps every occurrence of the caption in the cell
                                    ' text, not just the first.
                                    defineValue = Replace(OrdefineValue, DefineCaption, dtRow("code"))
                                Else
                                    '获取清单的序列串
                                    StrsqlCodelist = " select  A.Code from dbo.ProjTable A, dbo.ProjTableSort B where  A.SortID=B.sortid  and A.PriceID ={0} order by b.smallorder,a.treecode "
                                    ' The price id is formatted straight into the query text. Rows
                                    ' come in order of the sort's smallorder and then the
                                    ' treecode.
                                    dtCodeist = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, String.Format(StrsqlCodelist, dtRow("Priceid"))).Tables(0)
                                    For Each reader As DataRow In dtCodeist.Rows
                                        codelist = Trim(reader(0))
                                        strcodelist = strcodelist & "," & codelist
                                    Next
                                    ' Drops the leading comma the loop always adds: codes A1 and
                                    ' A2 build ",A1,A2", and Right keeps "A1,A2". With no rows,
                                    ' the placeholder becomes an empty string.
                                    If strcodelist.Length > 0 Then
                                        strcodelist = Microsoft.VisualBasic.Right(strcodelist, strcodelist.Length - 1)
                                    End If
                                    defineValue = Replace(OrdefineValue, DefineCaption, strcodelist)
                                End If
                            ElseIf DefineCaption.ToUpper = "{LISTITEMCODE}" Then
                                '判断是来自于是报表内部调用，
                                If isReport Then
                                    defineValue = Replace(OrdefineValue, DefineCaption, dtRow("Itemcode"))
                                Else
                                    ' Same query and ordering as the code list above, but reading
                                    ' ItemCode.
                                    StrsqlitemCodelist = " select   A.ItemCode from dbo.ProjTable A, dbo.ProjTableSort B where  A.SortID=B.sortid  and A.PriceID ={0} order by b.smallorder,a.treecode "
                                    dtItemCodeist = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, String.Format(StrsqlitemCodelist, dtRow("Priceid"))).Tables(0)
                                    For Each reader As DataRow In dtItemCodeist.Rows
                                        Itemlist = Trim(reader(0))
                                        stritemcodelist = stritemcodelist & "," & Itemlist
                                    Next
                                    If stritemcodelist.Length > 0 Then
                                        stritemcodelist = Microsoft.VisualBasic.Right(stritemcodelist, stritemcodelist.Length - 1)
                                    End If
                                    defineValue = Replace(OrdefineValue, DefineCaption, stritemcodelist)
                                End If
                            End If
                        End If
                        ' Only cells whose text changed are written back.
                        If Not (OrdefineValue = defineValue) Then
                            .SetCellString(iCol, iRow, curSheet, defineValue)
                        End If
                    Next
                Next
            End With
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Fills the head rows and then the bottom rows, jumping as the method above does. The first
    ''' matching placeholder kind in each cell decides: construct unit, editor, checker, date, then
    ''' the first {...} caption. So a cell holding both "&amp;编制人&amp;" and "{Price}" only gets the
    ''' editor's name.
    ''' </summary>
    Public Function ReportFillHeadBotton(item As ItemModule, _
           ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, _
           ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, _
           ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer, _
           ITEMrow As DataRow)
        Try
            With cell
                Dim d As Decimal
                For iRow As Integer = RowHeadBegin To RowBottonEnd

                    If iRow = RowHeadEnd + 1 Then
                        iRow = RowBottonBegin
                    End If
                    For iCol As Integer = 1 To .GetCols(curSheet) - 1
                        Dim OrdefineValue As String = .GetCellString(iCol, iRow, curSheet) & ""
                        Dim defineValue As String = OrdefineValue
                        Dim DefineCaption As String
                        Dim CaptionValue As String
                        '施工单位
                        If InStr(OrdefineValue, "&施工单位&") > 0 Then
                            defineValue = Replace(OrdefineValue, "&施工单位&", item.TheProperty.ConstructUnit)
                        ElseIf InStr(OrdefineValue, "&编制人&") > 0 Then
                            defineValue = Replace(OrdefineValue, "&编制人&", item.TheProperty.EditerName)
                        ElseIf InStr(OrdefineValue, "&审核人&") > 0 Then
                            defineValue = Replace(OrdefineValue, "&审核人&", item.TheProperty.CheckerName)
                        ElseIf InStr(OrdefineValue, "&日期&") > 0 Then
                            ' The long date is stripped of all seven weekday names, so only the
                            ' date part remains.
                            defineValue = Replace(OrdefineValue, "&日期&", Replace(Replace(Replace(Replace(Replace(Replace(Replace(item.TheProperty.EditTime.ToLongDateString, "星期一", ""), "星期二", ""), "星期三", ""), "星期四", ""), "星期五", ""), "星期六", ""), "星期日", ""))
                        ElseIf InStr(OrdefineValue, "{") > 0 And InStr(OrdefineValue, "}") > 0 And InStr(OrdefineValue, "{") < InStr(OrdefineValue, "}") Then
                            ' {...} captions containing ContractCode or ItemName (a substring
                            ' match) come from ITEMrow; any other caption names a column of dtRow.
                            DefineCaption = OrdefineValue.Substring(InStr(OrdefineValue, "{") - 1, InStr(OrdefineValue, "}") - InStr(OrdefineValue, "{") + 1)
                            '过滤掉定义的预留字段
                            '预算书的
                            If InStr(DefineCaption, "ContractCode") > 0 Then
                                defineValue = Replace(OrdefineValue, DefineCaption, ITEMrow("ContractCode") & "")
                            ElseIf InStr(DefineCaption, "ItemName") > 0 Then
                                defineValue = Replace(OrdefineValue, DefineCaption, ITEMrow("ItemName") & "")
                            Else
                                Try
                                    ' A caption that is not a column of dtRow raises here. The
                                    ' inner Catch then leaves that cell's placeholder as it was.
                                    If IsNumeric(dtRow(DefineCaption.Substring(1, DefineCaption.Length - 2))) Then
                                        ' A PRICE value is rounded to 2 places before it becomes
                                        ' text: 12.345 gives "12.35" if RoundEx rounds half up,
                                        ' while other numbers keep their full ToString form.
                                        If DefineCaption.Substring(1, DefineCaption.Length - 2).ToUpper = "PRICE" Then
                                            d = ModuleUtility.RoundEx(dtRow(DefineCaption.Substring(1, DefineCaption.Length - 2)), 2)
                                            CaptionValue = d.ToString
                                        Else
                                            CaptionValue = dtRow(DefineCaption.Substring(1, DefineCaption.Length - 2)).ToString
                                        End If
                                    Else
                                        ' A DBNull value cannot become a String, so it raises here
                                        ' and the cell keeps its placeholder.
                                        CaptionValue = dtRow(DefineCaption.Substring(1, DefineCaption.Length - 2))
                                    End If
                                    If DefineCaption.Length > 2 Then
                                        defineValue = Replace(OrdefineValue, DefineCaption, CaptionValue)
                                    End If
                                Catch ex As Exception

                                End Try
                            End If
                        End If
                        If Not (OrdefineValue = defineValue) Then

                            ' A cell of number type 1 whose new text is numeric is stored as a
                            ' number, rounded to the cell's own digit count. Any other cell gets
                            ' text with trailing line feeds and carriage returns removed.
                            If cell.GetCellNumType(iCol, iRow, curSheet) = 1 And IsNumeric(defineValue) Then

                                Dim ddDigital As Integer = .GetCellDigital(iCol, iRow, curSheet)
                                Dim dd As Decimal = ModuleUtility.RoundEx(defineValue, ddDigital)
                                .SetCellDouble(iCol, iRow, curSheet, Convert.ToDouble(dd))

                            Else
                                .SetCellString(iCol, iRow, curSheet, defineValue.TrimEnd(vbLf, vbCr))
                            End If
                        End If
                    Next
                Next
            End With
        Catch ex As Exception

        End Try
    End Function
    '
    ' 操作具体的一格。故写到此类
    '
    Public Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, _
            ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, _
            ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer)

        Dim strCaption As String

        Try

            With cell
                ' Writes one data row into sheet row curRow: each caption longer than two
                ' characters, with its brackets stripped, names a DtRow column. Null values and
                ' numeric zeros in digit columns are skipped, which leaves those cells blank.
                ' Numbers go in as doubles and all else as trimmed text.
                For iCount As Integer = 1 To ColCount
                    ' Captions of two characters or fewer, such as "[]" or an empty cell, cannot
                    ' name a column.
                    If strFiled(iCount).Length <= 2 Then
                        Continue For
                    End If
                    strCaption = strFiled(iCount).Substring(1, strFiled(iCount).Length - 2)
                    ' A caption with no matching column raises inside this Try and only that cell
                    ' is skipped.
                    Try
                        '主要是考虑到SqlDataReader时，必须所有都给值，不能为空
                        If DtRow(strCaption) Is System.DBNull.Value Then Continue For
                        If IsNumeric(DtRow(strCaption)) And intNumDigital(iCount) >= 0 Then
                            Dim dd As Decimal = DtRow(strCaption)
                            If dd = 0 Then
                                Continue For
                            End If
                            .SetCellDouble(iCount, curRow, curSheet, Convert.ToDouble(dd))

                        Else
                            Dim sValue As String = DtRow(strCaption)
                            .SetCellString(iCount, curRow, curSheet, sValue.TrimEnd(vbLf, vbCr))
                        End If
                    Catch ex As Exception
                    End Try
                Next
            End With
        Catch ex As Exception
            ' Reached only by failures outside the per-cell Try.
            MessageBox.Show(" 1111111111111 " & ex.Message)

        End Try
    End Function


    '打开Excel的某个表格，并从DataTable中读出内容填充到该表格中
    '1.先找到要填充的表格的定义行（[1]     [名称]        [编号]...），记住此行行号
    '2.从第二行开始按此行顺序填充
    '3.从第二页开始逐页填充
    '@Param beginSheetIndex:开始表格序号；endSheetIndex:结束表格序号
    Public Function FillData2(ByVal item As ItemModule, ByVal strSql As String, _
            ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        ' Reads the query's rows and the first ItemSetup row. The ItemSetup row supplies the
        ' contract code and item name for the bottom placeholders.
        Dim dt As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql).Tables(0)
        Dim dtRow As DataRow = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0).Rows(0)
        Dim TitleBegin As Integer, TitleEnd As Integer

        Try
            With cell
                ' Reads the bottom title rows of the template before rows are inserted; the loop
                ' below recomputes their position from the end of the sheet.
                .PrintGetBottomTitle(TitleBegin, TitleEnd)

                Dim curSheet As Integer '当前表格序号
                Dim ColCount As Integer '总列数
                Dim RowTextCount As Integer  '每页文本数
                Dim RowBegin As Integer '表头字段从此行开始
                Dim RowPageCount As Integer '每页总行数
                Dim strFiled() As String '字段Caption
                Dim intNumDigital() As Integer '字段对应的数字位数
                Dim curRow As Integer '当前行
                Dim iPageCount As Integer '转换页数


                curSheet = beginSheetIndex
                ' This call also clears the template's text rows, including the caption row, so
                ' data is written from RowBegin on.
                ReportGetTableProperty(cell, curSheet, RowPageCount, RowTextCount, ColCount, RowBegin, strFiled, intNumDigital) '获取表头列
                curRow = RowBegin
                iPageCount = 1
                ' Extra rows let every data row sit on one continuous block: 25 rows with
                ' RowTextCount 10 insert 15 rows after RowBegin.
                If dt.Rows.Count > RowTextCount Then
                    '加上页首的一行
                    '加上一页为了好处理，因为传入正好自己会加入最后一行
                    Try
                        ' One failed insert is retried once with the same arguments; a second
                        ' failure ends the method through the outer Catch with False.
                        .InsertRow(RowBegin + 1, dt.Rows.Count - RowTextCount, curSheet)
                    Catch ex As Exception
                        .InsertRow(RowBegin + 1, dt.Rows.Count - RowTextCount, curSheet)
                    End Try
                End If

                For Each drData As DataRow In dt.Rows
                    '构造文本行
                    For iCol As Integer = 1 To .GetCols(curSheet) - 1
                        ' A first caption of exactly "[1]" makes column 1 a running number: curRow
                        ' - RowBegin + 1 gives 1, 2, 3 and so on.
                        If strFiled(1) & "" = "[1]" And iCol = 1 Then
                            .SetCellString(1, curRow, curSheet, curRow - RowBegin + 1)
                        ElseIf Trim(strFiled(iCol)) = "" Then
                            Continue For
                        Else
                            Dim strCaption As String = strFiled(iCol).Substring(1, strFiled(iCol).Length - 2)
                            If Not drData(strCaption) Is System.DBNull.Value Then
                                If IsNumeric(drData(strCaption)) And intNumDigital(iCol) >= 0 Then
                                    ' Zero values in digit columns are left blank rather than
                                    ' written as 0.
                                    If drData(strCaption) = 0 Then
                                        Continue For
                                    End If
                                    Dim dd As Decimal = drData(strCaption)
                                    If dd <> 0 Then
                                        .SetCellDouble(iCol, curRow, curSheet, Convert.ToDouble(dd))
                                    End If
                                Else
                                    Dim sValue As String = drData(strCaption)
                                    .SetCellString(iCol, curRow, curSheet, sValue)
                                End If
                            End If
                        End If
                    Next
                    curRow = curRow + 1
                    iPageCount = iPageCount + 1
                Next



                ' The bottom title is the last TitleEnd - TitleBegin + 1 rows before GetRows: with
                ' GetRows 60 and titles 55 to 57, rows 57 to 59 are scanned.
                For iRow As Integer = .GetRows(curSheet) - (TitleEnd - TitleBegin + 1) To .GetRows(curSheet) - 1
                    For iCol As Integer = 1 To .GetCols(curSheet) - 1
                        Dim OrdefineValue As String = .GetCellString(iCol, iRow, curSheet) & ""
                        Dim defineValue As String = OrdefineValue


                        Dim DefineCaption As String

                        If InStr(OrdefineValue, "&施工单位&") > 0 Then
                            defineValue = Replace(OrdefineValue, "&施工单位&", item.TheProperty.ConstructUnit)
                        ElseIf InStr(OrdefineValue, "&编制人&") > 0 Then
                            defineValue = Replace(OrdefineValue, "&编制人&", item.TheProperty.EditerName)
                        ElseIf InStr(OrdefineValue, "&审核人&") > 0 Then
                            defineValue = Replace(OrdefineValue, "&审核人&", item.TheProperty.CheckerName)
                        ElseIf InStr(OrdefineValue, "&日期&") > 0 Then
                            defineValue = Replace(OrdefineValue, "&日期&", Replace(Replace(Replace(Replace(Replace(Replace(Replace(item.TheProperty.EditTime.ToLongDateString, "星期一", ""), "星期二", ""), "星期三", ""), "星期四", ""), "星期五", ""), "星期六", ""), "星期日", ""))
                        ElseIf InStr(OrdefineValue, "{") > 0 And InStr(OrdefineValue, "}") > 0 And InStr(OrdefineValue, "{") < InStr(OrdefineValue, "}") Then
                            '任意转化

                            DefineCaption = OrdefineValue.Substring(InStr(OrdefineValue, "{") - 1, InStr(OrdefineValue, "}") - InStr(OrdefineValue, "{") + 1)

                            ' Only ContractCode and ItemName captions are handled here, read from
                            ' ItemSetup; other {...} captions stay as written.
                            If InStr(DefineCaption, "ContractCode") > 0 Then
                                defineValue = Replace(OrdefineValue, DefineCaption, dtRow("ContractCode") & "")
                            ElseIf InStr(DefineCaption, "ItemName") > 0 Then
                                defineValue = Replace(OrdefineValue, DefineCaption, dtRow("ItemName") & "")
                            End If
                        End If

                        If Not (OrdefineValue = defineValue) Then
                            .SetCellString(iCol, iRow, curSheet, defineValue)
                        End If


                    Next
                Next


                ' Resets the print bottom title to its place at the end of the grown sheet, since
                ' the inserted rows moved it.
                .PrintSetBottomTitle(.GetRows(curSheet) - (TitleEnd - TitleBegin + 1), .GetRows(curSheet) - 1)

            End With

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Appends one page when curRow has passed the last text row of the current page, or when
    ''' curRow is -1. It copies either the first page (newPrice) or the page after iPageCount, adds
    ''' a page break, and moves curRow to the new page's first text row, whose text area it then
    ''' clears. Example: RowPageCount 40, RowBegin 5, RowTextCount 30 and iPageCount 0 give a limit
    ''' of 34, so curRow 35 adds a page and leaves iPageCount 1 and curRow 45.
    ''' </summary>
    Public Function InsertCopy(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByRef iPageCount As Integer, ByRef curRow As Integer, ByVal RowPageCount As Integer, ByVal RowTextCount As Integer, ByVal RowBegin As Integer, ByVal ColCount As Integer, ByVal newPrice As Boolean)
        Try
            Dim oCell As AxCELL50Lib.AxCell = cell
            ' Or is not short-circuited, so both comparisons are always evaluated.
            If curRow > (iPageCount * RowPageCount + RowBegin + RowTextCount - 1) Or curRow = -1 Then
                If (newPrice) Then
                    oCell.CopyRange(1, 1, ColCount, RowPageCount)
                Else
                    oCell.CopyRange(1, (iPageCount * RowPageCount + 1), ColCount, (iPageCount + 1) * RowPageCount)
                End If
                oCell.ReDraw()
                Try
                    ' An insert error ends the call before the break, paste and counters run.
                    oCell.InsertRow(oCell.GetRows(curSheet), RowPageCount, curSheet)
                Catch ex As Exception
                    Exit Function
                End Try
                ' After the insert, the new rows are the last RowPageCount rows, so the break and
                ' the paste both start at GetRows - RowPageCount.
                oCell.SetRowPageBreak(oCell.GetRows(curSheet) - RowPageCount, 1)
                oCell.Paste(1, oCell.GetRows(curSheet) - RowPageCount, 0, 1, 0)
                iPageCount = iPageCount + 1
                curRow = iPageCount * RowPageCount + RowBegin
                oCell.ClearArea(1, curRow, ColCount, curRow + RowTextCount - 1, curSheet, 1)
            End If
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Sets PageCount to the pages needed for dt and appends PageCount - 1 copies of rows 1 to
    ''' RowPageCount, each starting with a page break. Math.Round rounds halves to even: 25 rows
    ''' over 10 gives 2, and the 5 left over make it 3. 16 rows give 2, with nothing left over. No
    ''' rows give 0, and nothing is copied.
    ''' </summary>
    Public Function ReportCopySameSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dt As DataTable, ByVal RowPageCount As Integer, ByVal RowTextCount As Integer, ByVal ColCount As Integer, ByRef PageCount As Integer)
        Try
   
            With cell
                '首先把模板第一页的行高列高亮度.如果超过一页,再把一页复制到其他页面
                PageCount = Math.Round(dt.Rows.Count / RowTextCount)
                If (dt.Rows.Count - RowTextCount * PageCount) > 0 Then
                    PageCount = PageCount + 1
                Else
                    PageCount = PageCount
                End If
                .ReDraw()

                If PageCount > 1 Then
                    '一页 加分页1
                    .CopyRange(1, 1, ColCount - 1, RowPageCount)
                    For i As Integer = 2 To PageCount
                        Try
                            ' A failed insert is ignored and the paste below still runs.
                            .InsertRow(cell.GetRows(curSheet), RowPageCount, curSheet)
                        Catch ex As Exception
                        End Try
                        .Paste(1, .GetRows(curSheet) - RowPageCount, 0, 1, 0)
                        .SetRowPageBreak(.GetRows(curSheet) - RowPageCount, 1)
                    Next
                End If
            End With
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Moves curRow to the next data row and jumps to the next page's text rows when the current
    ''' page is full. The caller starts with CurPage 1, ii 0 and curRow RowBegin. Since ii starts at
    ''' 0 on page one but at 1 after each jump, the RowTextCount - 1 test gives every page
    ''' RowTextCount rows. Example: RowPageCount 40, RowBegin 5 and RowTextCount 30 fill rows 5 to
    ''' 34, then 45 to 74, then 85 onward.
    ''' </summary>
    Public Function ReportGetCurRow(ByRef CurPage As Integer, ByRef curRow As Integer, ByRef ii As Integer, ByVal RowPageCount As Integer, ByVal RowTextCount As Integer, ByVal RowBegin As Integer)
        '第一页可能不是一页完的好象,其他都要加1;
        If CurPage = 1 Then
            If ii = RowTextCount - 1 Then
                ' Sets curRow one short of the next page's first text row; the increment below
                ' lands on it (1 * 40 + 5 - 1 + 1 = 45 in the example).
                curRow = CurPage * RowPageCount + RowBegin - 1
                ii = 0
                CurPage = CurPage + 1
            End If
        Else
            If ii = RowTextCount Then
                curRow = CurPage * RowPageCount + RowBegin - 1
                ii = 0
                CurPage = CurPage + 1
            End If
        End If
        curRow = curRow + 1
        ii = ii + 1
    End Function
    ' isPrice: the last argument the callers pass (True from the unit price reports); not read here.
    Public Function ReportFillHeadAndBootom(ByVal _item As WaterCost.Module.ItemModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dt As DataTable, ByVal RowPageCount As Integer, ByVal RowTextCount As Integer, ByVal ColCount As Integer, ByVal PageCount As Integer, ByVal bottomRowEnd As Integer, ByVal bottomRowBegin As Integer, ByVal RowBegin As Integer, ByVal isPrice As Boolean)
        Try
   
            ' Replaces the bottom placeholders on every page, and then the header placeholders
            ' from row page * RowPageCount through the caption row of each page. PageCount must
            ' match the pages actually on the sheet.
            Dim k As String, i As Integer, j As Integer, h As Integer, strvalue As String, hh As Integer, page As Integer
            With cell
                For i = PageCount - 1 To 0 Step -1
                    ' Each page's bottom is counted back from the end of the sheet: with GetRows
                    ' 121, RowPageCount 40 and a 3-row bottom, page i = 2 scans rows 38 to 40 and
                    ' i = 0 scans rows 118 to 120.
                    For j = .GetRows(curSheet) - i * RowPageCount - (bottomRowEnd - bottomRowBegin + 1) To .GetRows(curSheet) - i * RowPageCount - 1   '从底部开始
                        For h = 1 To .GetCols(curSheet) - 1
                            strvalue = .GetCellString(h, j, curSheet) & ""
                            k = strvalue
                            If InStr(strvalue, "&施工单位&") > 0 Then
                                strvalue = Replace(strvalue, "&施工单位&", _item.TheProperty.ConstructUnit)
                            ElseIf InStr(strvalue, "&编制人&") > 0 Then
                                strvalue = Replace(strvalue, "&编制人&", _item.TheProperty.EditerName)
                            ElseIf InStr(strvalue, "&审核人&") > 0 Then
                                strvalue = Replace(strvalue, "&审核人&", _item.TheProperty.CheckerName)
                            ElseIf InStr(strvalue, "&日期&") > 0 Then
                                strvalue = Replace(strvalue, "&日期&", Replace(Replace(Replace(Replace(Replace(Replace(Replace(_item.TheProperty.EditTime.ToLongDateString, "星期一", ""), "星期二", ""), "星期三", ""), "星期四", ""), "星期五", ""), "星期六", ""), "星期日", ""))
                            End If
                            If k <> strvalue Then .SetCellString(h, j, curSheet, strvalue)
                        Next
                    Next
                Next
                '属于表头的东西
                For page = 0 To PageCount - 1
                    ' The range includes row page * RowPageCount + RowBegin, so a page's
                    ' caption-row cells are scanned as well.
                    For hh = page * RowPageCount To page * RowPageCount + RowBegin
                        For ii As Integer = 1 To .GetCols(curSheet) - 1
                            '属于表头的东西
                            strvalue = .GetCellString(ii, hh, curSheet) & ""
                            k = strvalue
                            ' The first three placeholders exclude each other in this chain.
                            ' {pageCount} is checked on its own, so "{pageId}/{pageCount}" on page
                            ' index 1 of 3 becomes "2/3".
                            If InStr(strvalue, "{ContractCode}") > 0 Then
                                strvalue = Replace(strvalue, "{ContractCode}", _item.TheProperty.ContractCode)
                            ElseIf InStr(strvalue, "{ItemName}") > 0 Then
                                strvalue = Replace(strvalue, "{ItemName}", _item.TheProperty.ItemName)
                            ElseIf InStr(strvalue, "{pageId}") > 0 Then
                                strvalue = Replace(strvalue, "{pageId}", page + 1)
                            End If
                            If InStr(strvalue, "{pageCount}") > 0 Then strvalue = Replace(strvalue, "{pageCount}", PageCount)
                            If k <> strvalue Then .SetCellString(ii, hh, curSheet, strvalue)
                        Next
                    Next
                Next

            End With
        Catch ex As Exception
        End Try
    End Function

    ' The 8-argument form (ReportCommon001); the 9-argument form above also reads ITEMrow.
    Public Function ReportFillHeadBotton(ByVal item As WaterCost.Module.ItemModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)
        '填写表头和底部信息。
        Try
            With cell
                Dim strValue, k, strSearchCaption, strReturn As String, textCol, textRow, colIndex As Integer, m As Decimal
                ' Uses the same head-to-bottom jump as the fills above: when textRow reaches
                ' RowHeadEnd + 1 it moves to RowBottonBegin.
                For textRow = RowHeadBegin To RowBottonEnd
                    If textRow = RowHeadEnd + 1 Then textRow = RowBottonBegin  '中间跳到底部
                    For textCol = 1 To .GetCols(curSheet) - 1
                        strValue = .GetCellString(textCol, textRow, curSheet) & ""
                        k = strValue
                        '属于表头的东西
                        If InStr(strValue, "&施工单位&") > 0 Then
                            strValue = Replace(strValue, "&施工单位&", item.TheProperty.ConstructUnit)
                        ElseIf InStr(strValue, "&编制人&") > 0 Then
                            strValue = Replace(strValue, "&编制人&", item.TheProperty.EditerName)
                        ElseIf InStr(strValue, "&审核人&") > 0 Then
                            strValue = Replace(strValue, "&审核人&", item.TheProperty.CheckerName)
                        ElseIf InStr(strValue, "&日期&") > 0 Then
                            strValue = Replace(strValue, "&日期&", Replace(Replace(Replace(Replace(Replace(Replace(Replace(item.TheProperty.EditTime.ToLongDateString, "星期一", ""), "星期二", ""), "星期三", ""), "星期四", ""), "星期五", ""), "星期六", ""), "星期日", ""))
                        ElseIf InStr(strValue, "{") > 0 And InStr(strValue, "}") > 0 And InStr(strValue, "{") < InStr(strValue, "}") Then
                            strSearchCaption = strValue.Substring(InStr(strValue, "{") - 1, InStr(strValue, "}") - InStr(strValue, "{") + 1)
                            ' Unlike the 9-argument form, a caption that is not a dtRow column is
                            ' left in the cell unchanged. There is no ContractCode or ItemName
                            ' lookup either.
                            If dtRow.Table.Columns.Contains(strSearchCaption.Substring(1, strSearchCaption.Length - 2)) Then
                                If IsNumeric(dtRow(strSearchCaption.Substring(1, strSearchCaption.Length - 2))) Then
                                    If strSearchCaption.Substring(1, strSearchCaption.Length - 2).ToUpper = "PRICE" Then
                                        m = (ModuleUtility.RoundEx(CType(dtRow(strSearchCaption.Substring(1, strSearchCaption.Length - 2)), Decimal), 2))    '单价
                                        strReturn = m.ToString
                                    Else
                                        strReturn = dtRow(strSearchCaption.Substring(1, strSearchCaption.Length - 2)).ToString()
                                    End If
                                Else
                                    ' A null value gives empty text. Any other exception in this
                                    ' loop ends the whole fill through the outer Catch, and the
                                    ' remaining cells keep their placeholders.
                                    strReturn = dtRow(strSearchCaption.Substring(1, strSearchCaption.Length - 2)) & ""
                                End If
                                If strSearchCaption.Length > 2 Then strValue = Replace(strValue, strSearchCaption, strReturn)
                            End If
                        End If
                        If k <> strValue Then '对比strValue如果与原表一样，则不执行更新，减少进度条跳动

                            ' Numeric results in number-type cells are rounded to that cell's
                            ' digit count and stored as doubles; for example, "3.14159" in a
                            ' 2-digit cell is stored as 3.14.
                            If .GetCellNumType(textCol, textRow, curSheet) = 1 And IsNumeric(strValue) Then
                                colIndex = .GetCellDigital(textCol, textRow, curSheet)
                                m = (ModuleUtility.RoundEx(CDec(strValue), colIndex))    '单价
                                .SetCellDouble(textCol, textRow, curSheet, Convert.ToDouble(m))
                            Else
                                .SetCellString(textCol, textRow, curSheet, strValue.TrimEnd(vbLf, vbCr))
                            End If


                        End If
                    Next
                Next
            End With
        Catch ex As Exception
        End Try


    End Function

    ''' <summary>
    ''' Runs strSql and fills the template on sheet beginSheetIndex. It clears the text rows,
    ''' appends enough page copies for all rows, writes each row under its caption with a running
    ''' number in a "[1]" column, and then fills the bottom and header placeholders of every page.
    ''' Returns False on any exception after the query; a failing query raises to the caller.
    ''' </summary>
    Public Function FillDataListCopy(ByVal item As WaterCost.Module.ItemModule, ByVal strSql As String, ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        '填充表头和底部并报错sheet页
        '数据记录集中的字段名称必须是[]的内容

        '  endSheetIndex:最后一页的页码。我处理的页面中有几页还有个尾页

        Dim dt As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql).Tables(0)
        Try
            Dim dr As DataRow, strFiled() As String, intNumDigital() As Integer
            '第一步检查是否有超出行的数据
            With cell
                Dim curSheet, curRow, textCol, currentRowIndex, RowPageCount, RowTextCount, bottomRowBegin, bottomRowEnd, RowBegin, ColCount, datarowCount As Integer
                Dim PageCount, PagerowCount, rowCountQu, i As Integer
                .PrintGetBottomTitle(bottomRowBegin, bottomRowEnd)
                curSheet = beginSheetIndex
                ReportCommon.ReportGetTableProperty(cell, curSheet, RowPageCount, RowTextCount, ColCount, RowBegin, strFiled, intNumDigital, True)

                curRow = RowBegin                                       '开始行数
                currentRowIndex = 1
                rowCountQu = 1

                ' Page count as in ReportCopySameSheet: 25 rows over 10 text rows gives
                ' Math.Round(2.5) = 2, plus 1 for the 5 left over, so rowCountQu is 3.
                PageCount = Math.Round(dt.Rows.Count / RowTextCount)
                If (dt.Rows.Count - RowTextCount * PageCount) > 0 Then
                    rowCountQu = PageCount + 1
                Else
                    rowCountQu = PageCount
                End If

                .ReDraw()

                If rowCountQu > 1 Then
                    '一页 加分页1
                    .CopyRange(1, 1, ColCount, RowPageCount)
                    For i = 2 To rowCountQu
                        Try
                            .InsertRow(cell.GetRows(curSheet), RowPageCount, curSheet)
                        Catch ex As Exception
                        End Try
                        .Paste(1, .GetRows(curSheet) - RowPageCount, 0, 1, 0)
                        .SetRowPageBreak(.GetRows(curSheet) - RowPageCount, 1)
                    Next
                End If

                currentRowIndex = 1
                datarowCount = 0

                ' datarowCount numbers rows across all pages; PagerowCount starts at the Integer
                ' default 0, so paging works as in ReportGetCurRow.
                For Each dr In dt.Rows
                    datarowCount = datarowCount + 1
                    For textCol = 1 To .GetCols(curSheet) - 1           ' 列
                        If strFiled(1) & "" = "[1]" And textCol = 1 Then
                            .SetCellString(1, curRow, curSheet, datarowCount)
                        Else
                            If Trim(strFiled(textCol)) <> "" Then          ' 一列的字段
                                Dim strSearchCaption As String = strFiled(textCol).Substring(1, strFiled(textCol).Length - 2)
                                If dr(strSearchCaption) IsNot System.DBNull.Value Then
                                    If IsNumeric(dr.Item(strSearchCaption)) And intNumDigital(textCol) >= 0 Then
                                        ' Zero values in digit columns stay blank, as in
                                        ' FillData2.
                                        If dr.Item(strSearchCaption) <> 0 Then
                                            Dim m As Decimal = CDec(dr.Item(strSearchCaption))
                                            If m <> 0 Then .SetCellDouble(textCol, curRow, curSheet, Convert.ToDouble(m))
                                        End If
                                    Else
                                        Dim strReturn As String
                                        strReturn = CStr(dr.Item(strSearchCaption))
                                        .SetCellString(textCol, curRow, curSheet, strReturn)
                                    End If
                                End If
                            End If
                        End If
                    Next
                    If currentRowIndex = 1 Then
                        If PagerowCount = RowTextCount - 1 Then
                            curRow = currentRowIndex * RowPageCount + RowBegin - 1
                            PagerowCount = 0
                            currentRowIndex = currentRowIndex + 1
                        End If
                    Else
                        If PagerowCount = RowTextCount Then
                            curRow = currentRowIndex * RowPageCount + RowBegin - 1
                            PagerowCount = 0
                            currentRowIndex = currentRowIndex + 1
                        End If
                    End If

                    curRow = curRow + 1
                    PagerowCount = PagerowCount + 1
                Next
                '填充表头和结尾

                '第二步 书写底部
                Dim k, strValue As String
                ' Bottom placeholders are replaced on each page, counted back from the sheet end
                ' as in ReportFillHeadAndBootom.
                For j As Integer = rowCountQu - 1 To 0 Step -1
                    For textRow As Integer = .GetRows(curSheet) - j * RowPageCount - (bottomRowEnd - bottomRowBegin + 1) To .GetRows(curSheet) - j * RowPageCount - 1   '从底部开始
                        '循环所有行  ,是内容
                        For textCol = 1 To .GetCols(curSheet) - 1
                            strValue = .GetCellString(textCol, textRow, curSheet) & ""
                            k = strValue
                            '属于表头的东西
                            If InStr(strValue, "&施工单位&") > 0 Then
                                strValue = Replace(strValue, "&施工单位&", item.TheProperty.ConstructUnit)
                            ElseIf InStr(strValue, "&编制人&") > 0 Then
                                strValue = Replace(strValue, "&编制人&", item.TheProperty.EditerName)
                            ElseIf InStr(strValue, "&审核人&") > 0 Then
                                strValue = Replace(strValue, "&审核人&", item.TheProperty.CheckerName)
                            ElseIf InStr(strValue, "&日期&") > 0 Then
                                strValue = Replace(strValue, "&日期&", Replace(Replace(Replace(Replace(Replace(Replace(Replace(item.TheProperty.EditTime.ToLongDateString, "星期一", ""), "星期二", ""), "星期三", ""), "星期四", ""), "星期五", ""), "星期六", ""), "星期日", ""))
                            End If
                            If k <> strValue Then .SetCellString(textCol, textRow, curSheet, strValue)
                        Next
                    Next
                Next
                '属于表头的东西
                For page As Integer = 0 To rowCountQu - 1
                    For hh As Integer = page * RowPageCount To page * RowPageCount + RowBegin
                        For j As Integer = 1 To .GetCols(curSheet) - 1
                            '属于表头的东西
                            strValue = .GetCellString(j, hh, curSheet) & ""
                            k = strValue
                            If InStr(strValue, "{ContractCode}") > 0 Then
                                strValue = Replace(strValue, "{ContractCode}", item.TheProperty.ContractCode)
                            ElseIf InStr(strValue, "{ItemName}") > 0 Then
                                strValue = Replace(strValue, "{ItemName}", item.TheProperty.ItemName)
                            ElseIf InStr(strValue, "{pageId}") > 0 Then
                                strValue = Replace(strValue, "{pageId}", page + 1)
                            End If
                            ' {pageCount} becomes the total number of pages, rowCountQu, and can
                            ' share a cell with {pageId}.
                            If InStr(strValue, "{pageCount}") > 0 Then strValue = Replace(strValue, "{pageCount}", rowCountQu)
                            If k <> strValue Then .SetCellString(j, hh, curSheet, strValue)
                        Next
                    Next
                Next
            End With
            Return True
        Catch
            Return False
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Joins with commas the ration codes linked to dtRow's priceId. "[DECODE]" gives codes only;
    ''' "[DECODEANDNUM]" adds "*" and the amount. A code longer than two characters loses up to two
    ''' leading non-digit characters: "AB123" gives "123", "A12" gives "12", "ABC1" gives "C1" and
    ''' "X1" stays. Any other key leaves the result Nothing.
    ''' </summary>
    Public Function getDeCodeNum(ByVal item As WaterCost.[Module].ItemModule, ByVal dtRow As DataRow, ByVal strKey As String) As String
        Dim sql, num As String
        Dim dtTmp As DataTable
        Dim dr As DataRow
        Try
            If strKey.ToUpper = "[DECODE]" Then
                '只有电定额号
                sql = "select A.rationcode , B.amount " & _
                            " from ProjRation A, ProjPriceAndRation B " & _
                            " where   a.rationid=B.rationid and  B.priceid=@priceId"

                dtTmp = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sql, New SqlParameter("@priceId", dtRow("priceId"))).Tables(0)
                For Each dr In dtTmp.Rows
                    num = Trim(dr(0))

                    If num.Length > 2 Then
                        ' Each test checks whether the first character is not one of the digits 0
                        ' to 9.
                        If Left(num, 1) <> "0" And Left(num, 1) <> "1" And Left(num, 1) <> "2" And Left(num, 1) <> "3" And Left(num, 1) <> "4" And Left(num, 1) <> "5" And Left(num, 1) <> "6" And Left(num, 1) <> "7" And Left(num, 1) <> "8" And Left(num, 1) <> "9" Then
                            num = Right(num, num.Length - 1)
                            If Left(num, 1) <> "0" And Left(num, 1) <> "1" And Left(num, 1) <> "2" And Left(num, 1) <> "3" And Left(num, 1) <> "4" And Left(num, 1) <> "5" And Left(num, 1) <> "6" And Left(num, 1) <> "7" And Left(num, 1) <> "8" And Left(num, 1) <> "9" Then
                                num = Right(num, num.Length - 1)
                            End If
                        End If
                    End If
                    getDeCodeNum = getDeCodeNum & "," & num
                Next
                ' With no ration rows the result is still Nothing, so Length raises and the Catch
                ' returns an empty string.
                If getDeCodeNum.Length > 0 Then
                    getDeCodeNum = Right(getDeCodeNum, getDeCodeNum.Length - 1)
                End If
            ElseIf strKey.ToUpper = "[DECODEANDNUM]" Then
                '电定额号和数量
                sql = "select A.rationcode , B.amount " & _
                            " from ProjRation A, ProjPriceAndRation B " & _
                            " where   a.rationid=B.rationid and  B.priceid=@priceId"

                dtTmp = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sql, New SqlParameter("@priceId", dtRow("priceId"))).Tables(0)
                For Each dr In dtTmp.Rows
                    num = Trim(dr(0))

                    If num.Length > 2 Then
                        If Left(num, 1) <> "0" And Left(num, 1) <> "1" And Left(num, 1) <> "2" And Left(num, 1) <> "3" And Left(num, 1) <> "4" And Left(num, 1) <> "5" And Left(num, 1) <> "6" And Left(num, 1) <> "7" And Left(num, 1) <> "8" And Left(num, 1) <> "9" Then
                            num = Right(num, num.Length - 1)
                            If Left(num, 1) <> "0" And Left(num, 1) <> "1" And Left(num, 1) <> "2" And Left(num, 1) <> "3" And Left(num, 1) <> "4" And Left(num, 1) <> "5" And Left(num, 1) <> "6" And Left(num, 1) <> "7" And Left(num, 1) <> "8" And Left(num, 1) <> "9" Then
                                num = Right(num, num.Length - 1)
                            End If
                        End If
                    End If
                    ' Val reads the leading number of the amount text, so an amount of 2.50
                    ' appends "*2.5" and an empty amount appends "*0".
                    getDeCodeNum = getDeCodeNum & "," & num & "*" & Val(Trim(dr(1) & ""))
                Next
                If getDeCodeNum.Length > 0 Then
                    getDeCodeNum = Right(getDeCodeNum, getDeCodeNum.Length - 1)
                End If
            End If
        Catch ex As Exception
            getDeCodeNum = ""
        End Try
    End Function

    ''' <summary>
    ''' Sets the label shown on the tab of sheet curSheet.
    ''' </summary>
    Public Sub ReportSetSheetName(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal sheetName As String)
        cell.SetSheetLabel(curSheet, sheetName)
    End Sub
End Module
