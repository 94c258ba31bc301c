' Fills report templates held in an AxCell spreadsheet control with database rows and replaces
' placeholder tokens in header and footer rows. A template marks its field row with bracketed
' captions such as "[Name]" in column 1. ReportGetTableProperty finds that row and returns the
' captions, digit counts, row counts and start row through ByRef arguments, which must be obtained
' before FillData, FillCellData, ReportSetcolumNumdig or InsertCopy can use them. FillData inserts
' enough rows for the data, writes each DataRow by matching captions to column names, then fills
' tokens in the bottom title rows and resets the print bottom title to where those rows ended up.
' The ReportFillHeadBotton methods substitute tokens in a header row range and a footer row range,
' taking values from item properties, a DataRow, or code lists queried from the database.
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports WaterCost.Win
Imports WaterCost.Module
Public Class ReportCommon
#Region " Common "
    ''' <summary>
    ''' Sets decimal digits on each cell of rows RowBegin to RowBegin+RowTextCount inclusive, for
    ''' columns 1 to ColCount, choosing the digit count by a keyword in that column's caption;
    ''' strFiled must have entries up to ColCount, as ReportGetTableProperty provides.
    ''' </summary>
    Public Shared Sub ReportSetcolumNumdig(ByVal item As ItemModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal strFiled() As String, ByVal RowBegin As Integer, ByVal RowTextCount As Integer, ByVal ColCount As Integer)
        ' These starting values are all overwritten by the first itemsetup row below.
        Dim BOTransdig, BOamountdig, BOpricedig As Integer
        BOTransdig = 0
        BOpricedig = 2
        BOamountdig = 4
        Dim strSql As String
        Dim dtA As DataTable
        Dim iCount As Integer
        strSql = "select PriceDig,  GljAMountDig, GljPriceDig from itemsetup "
        dtA = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql).Tables(0)
        ' Column order decides the mapping: PriceDig goes to "total" columns, GljAMountDig to
        ' "amount" columns and GljPriceDig to "price" columns.
        BOTransdig = dtA.Rows(0).Item(0)
        BOamountdig = dtA.Rows(0).Item(1)
        BOpricedig = dtA.Rows(0).Item(2)

        ' The upper bound is inclusive, so RowBegin 5 and RowTextCount 3 cover rows 5 through 8.
        For i As Integer = RowBegin To RowTextCount + RowBegin
            For iCount = 1 To ColCount
                ' Matching ignores case and is tested in the order price, amount, total, so a
                ' caption such as "[AmountPrice]" gets the price digits.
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
    ''' Scans column 1 for the first row whose trimmed text is bracketed and longer than two
    ''' characters, treats it as the field definition row, and returns its layout through the ByRef
    ''' arguments; nothing is returned as the function value, and any exception is swallowed,
    ''' leaving the outputs as far as they were set.
    ''' </summary>
    Public Shared Function ReportGetTableProperty(ByVal cell As AxCELL50Lib.AxCell, _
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
                ' Loops below are 1-based and stop at one less than the control's row and column
                ' counts.
                RowPageCount = .GetRows(curSheet) - 1
                ColCount = .GetCols(curSheet) - 1
                ' Both arrays get upper bound ColCount; index 0 is never filled, so captions live
                ' at 1 to ColCount.
                ReDim strFiled(ColCount), intNumDigital(ColCount)
                ' Zero means "definition row not found yet", which works because scanned rows
                ' start at 1.
                RowBegin = 0
                For i As Integer = 1 To RowPageCount
                    ' Appending "" turns a Nothing cell value into an empty string before Trim.
                    strMemo = (.GetCellString(1, i, curSheet) & "").Trim
                    ' Length > 2 rejects "[]", and RowBegin = 0 makes only the first bracketed row
                    ' count as the definition row.
                    If strMemo.Length > 2 AndAlso RowBegin = 0 AndAlso strMemo(0) = "[" AndAlso strMemo(strMemo.Length - 1) = "]" Then
                        RowBegin = i
                        For iCount = 1 To ColCount
                            strFiled(iCount) = (.GetCellString(iCount, i, curSheet) & "").Trim
                            ' -1 marks a text column; the fill methods write numbers only where
                            ' this value is 0 or more.
                            intNumDigital(iCount) = -1
                            ' Only cells whose number type is 1 carry a digit count into
                            ' intNumDigital.
                            If .GetCellNumType(iCount, i, curSheet) = 1 Then
                                intNumDigital(iCount) = .GetCellDigital(iCount, i, curSheet)
                            End If
                        Next
                    End If
                    ' Text rows continue while column 1 holds a number; for RowBegin 4 with "1"
                    ' and "2" in rows 5 and 6 and row 7 blank, RowTextCount becomes 7 - 4 = 3,
                    ' counting the definition row itself.
                    If RowBegin > 0 AndAlso i > RowBegin AndAlso Not IsNumeric(strMemo) Then
                        RowTextCount = i - RowBegin
                        Exit For
                    ElseIf i = RowPageCount Then
                        RowTextCount = i - RowBegin + 1
                        Exit For
                    End If
                Next
                ' Clearing wipes the definition row and the text rows so filling starts on a blank
                ' block; passing False keeps the captions on the sheet.
                If Clear Then
                    .ClearArea(1, RowBegin, ColCount, RowBegin + RowTextCount - 1, curSheet, 1)
                End If
            End With
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Walks the header rows and then the footer rows, replacing a {LISTUSERCODE} or {LISTITEMCODE}
    ''' token either with a value from dtRow or with a comma-joined list of codes queried for
    ''' dtRow("Priceid"); exceptions are swallowed.
    ''' </summary>
    Public Shared Function ReportFillHeadBotton_20121119(item As ItemModule, _
            ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, _
            ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, _
            ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer, ByVal isReport As Boolean)
        Try
            With cell
                For iRow As Integer = RowHeadBegin To RowBottonEnd

                    ' Reaching the row after the header jumps to the footer start, so head rows
                    ' 1-3 and footer rows 20-22 visit 1, 2, 3, 20, 21, 22 and skip the rows
                    ' between.
                    If iRow = RowHeadEnd + 1 Then
                        iRow = RowBottonBegin
                    End If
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
                            ' Takes the text from the first "{" to the first "}" inclusive; InStr
                            ' is 1-based, so "No: {LISTUSERCODE}" gives positions 5 and 18 and
                            ' Substring(4, 14) yields "{LISTUSERCODE}".
                            DefineCaption = OrdefineValue.Substring(InStr(OrdefineValue, "{") - 1, InStr(OrdefineValue, "}") - InStr(OrdefineValue, "{") + 1)
                            '过滤掉定义的预留字段

                            If DefineCaption.ToUpper = "{LISTUSERCODE}".ToUpper Then
                                '判断是来自于是报表内部调用，
                                If isReport Then
                                    ' When called from a report the single code comes straight
                                    ' from dtRow; otherwise every code for the price ID is listed.
                                    defineValue = Replace(OrdefineValue, DefineCaption, dtRow("code"))
                                Else
                                    '获取清单的序列串
                                    StrsqlCodelist = " select  A.Code from dbo.ProjTable A, dbo.ProjTableSort B where  A.SortID=B.sortid  and A.PriceID ={0} order by b.smallorder,a.treecode "
                                    ' Codes come back ordered by the sort's smallorder and then
                                    ' treecode, and are joined with a leading comma each.
                                    dtCodeist = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, String.Format(StrsqlCodelist, dtRow("Priceid"))).Tables(0)
                                    For Each reader As DataRow In dtCodeist.Rows
                                        codelist = Trim(reader(0))
                                        strcodelist = strcodelist & "," & codelist
                                    Next
                                    ' Dropping the first character turns ",A,B" into "A,B"; with
                                    ' no rows the string stays empty and the token is replaced by
                                    ' nothing.
                                    If strcodelist.Length > 0 Then
                                        strcodelist = Microsoft.VisualBasic.Right(strcodelist, strcodelist.Length - 1)
                                    End If
                                    defineValue = Replace(OrdefineValue, DefineCaption, strcodelist)
                                End If
                            ElseIf DefineCaption.ToUpper = "{LISTITEMCODE}" Then
                                '判断是来自于是报表内部调用，
                                If isReport Then
                                    ' The literal is already upper case, so this branch matches
                                    ' the token in any letter case, like the branch above.
                                    defineValue = Replace(OrdefineValue, DefineCaption, dtRow("Itemcode"))
                                Else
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
                        ' Only changed cells are written back, so untouched cells keep their
                        ' original content and type.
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
    ''' Uses the same header-then-footer row walk, replacing one kind of token per cell:
    ''' &amp;...&amp; tokens from item properties, {ContractCode} and {ItemName} from ITEMrow, and
    ''' any other {column} from dtRow; because of the ElseIf chain the first matching token kind
    ''' wins and later ones in the same cell stay unreplaced.
    ''' </summary>
    Public Shared Function ReportFillHeadBotton(item As ItemModule, _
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
                            ' Weekday names are removed from the long date string so the cell
                            ' shows the date alone.
                            defineValue = Replace(OrdefineValue, "&日期&", Replace(Replace(Replace(Replace(Replace(Replace(Replace(item.TheProperty.EditTime.ToLongDateString, "星期一", ""), "星期二", ""), "星期三", ""), "星期四", ""), "星期五", ""), "星期六", ""), "星期日", ""))
                        ElseIf InStr(OrdefineValue, "{") > 0 And InStr(OrdefineValue, "}") > 0 And InStr(OrdefineValue, "{") < InStr(OrdefineValue, "}") Then
                            DefineCaption = OrdefineValue.Substring(InStr(OrdefineValue, "{") - 1, InStr(OrdefineValue, "}") - InStr(OrdefineValue, "{") + 1)
                            '过滤掉定义的预留字段
                            '预算书的
                            If InStr(DefineCaption, "ContractCode") > 0 Then
                                defineValue = Replace(OrdefineValue, DefineCaption, ITEMrow("ContractCode") & "")
                            ElseIf InStr(DefineCaption, "ItemName") > 0 Then
                                defineValue = Replace(OrdefineValue, DefineCaption, ITEMrow("ItemName") & "")
                            Else
                                Try
                                    ' The braces are stripped to get a dtRow column name; a
                                    ' missing column throws and the inner Try leaves that cell
                                    ' unchanged.
                                    If IsNumeric(dtRow(DefineCaption.Substring(1, DefineCaption.Length - 2))) Then
                                        ' A PRICE column is passed through WinUtility.RoundEx with
                                        ' 2 digits before being turned into text.
                                        If DefineCaption.Substring(1, DefineCaption.Length - 2).ToUpper = "PRICE" Then
                                            d = WinUtility.RoundEx(dtRow(DefineCaption.Substring(1, DefineCaption.Length - 2)), 2)
                                            CaptionValue = d.ToString
                                        Else
                                            CaptionValue = dtRow(DefineCaption.Substring(1, DefineCaption.Length - 2)).ToString
                                        End If
                                    Else
                                        CaptionValue = dtRow(DefineCaption.Substring(1, DefineCaption.Length - 2)) & ""
                                    End If
                                    ' A bare "{}" has length 2 and produces no replacement.
                                    If DefineCaption.Length > 2 Then
                                        defineValue = Replace(OrdefineValue, DefineCaption, CaptionValue)
                                    End If
                                Catch ex As Exception

                                End Try
                            End If
                        End If
                        If Not (OrdefineValue = defineValue) Then

                            ' A numeric result going into a cell of number type 1 is rounded to
                            ' that cell's own digit count and stored as a double; everything else
                            ' is stored as text.
                            If cell.GetCellNumType(iCol, iRow, curSheet) = 1 And IsNumeric(defineValue) Then

                                Dim ddDigital As Integer = .GetCellDigital(iCol, iRow, curSheet)
                                Dim dd As Decimal = WinUtility.RoundEx(defineValue, ddDigital)
                                .SetCellDouble(iCol, iRow, curSheet, Convert.ToDouble(dd))

                            Else
                                ' TrimEnd removes any trailing run of line feed and carriage
                                ' return characters.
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
    Public Shared Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, _
            ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, _
            ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer)

        ' Writes one DataRow into row curRow, matching each column's bracketed caption to a
        ' DataRow column; strFiled and intNumDigital are the arrays from ReportGetTableProperty.
        Dim strCaption As String

        Try

            With cell
                For iCount As Integer = 1 To ColCount
                    ' Captions of two or fewer characters, such as "" or "[]", are skipped, which
                    ' also keeps the Substring below valid.
                    If strFiled(iCount).Length <= 2 Then
                        Continue For
                    End If
                    ' Removes the brackets, so "[Name]" becomes "Name".
                    strCaption = strFiled(iCount).Substring(1, strFiled(iCount).Length - 2)
                    ' This inner Try makes a missing column or a failed conversion skip only the
                    ' current column.
                    Try
                        '主要是考虑到SqlDataReader时，必须所有都给值，不能为空
                        If DtRow(strCaption) Is System.DBNull.Value Then Continue For
                        ' A value is written as a number only when it is numeric and the column
                        ' has a digit count; zero is skipped so the cell stays blank.
                        If IsNumeric(DtRow(strCaption)) And intNumDigital(iCount) >= 0 Then
                            Dim dd As Decimal = DtRow(strCaption)
                            If dd = 0 Then
                                Continue For
                            End If
                            .SetCellDouble(iCount, curRow, curSheet, Convert.ToDouble(dd))

                        Else
                            ' Other values are converted to text and any trailing line breaks are
                            ' trimmed.
                            Dim sValue As String = DtRow(strCaption)
                            .SetCellString(iCount, curRow, curSheet, sValue.TrimEnd(vbLf, vbCr))
                        End If
                    Catch ex As Exception
                    End Try
                Next
            End With
        Catch ex As Exception
            ' Errors outside the per-column Try are shown to the user in a message box.
            MessageBox.Show(" 1111111111111 " & ex.Message)

        End Try
    End Function


    '打开Excel的某个表格，并从DataTable中读出内容填充到该表格中
    '1.先找到要填充的表格的定义行（[1]     [名称]        [编号]...），记住此行行号
    '2.从第二行开始按此行顺序填充
    '3.从第二页开始逐页填充
    '@Param beginSheetIndex:开始表格序号；endSheetIndex:结束表格序号
    Public Shared Function FillData(ByVal item As ItemModule, ByVal strSql As String, _
            ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        ' The two queries run outside the Try, so a failure here propagates to the caller instead
        ' of returning False.
        Dim dt As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql).Tables(0)
        ' The first ItemSetup row supplies the {ContractCode} and {ItemName} values for the bottom
        ' title rows.
        Dim dtRow As DataRow = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0).Rows(0)
        Dim TitleBegin As Integer, TitleEnd As Integer

        Try
            With cell
                ' The original bottom title range is read only for its length, which later locates
                ' the title rows at the sheet's end after rows have been inserted.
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
                ' Clear defaults to True, so the definition and text rows are blanked and writing
                ' starts on RowBegin itself.
                ReportGetTableProperty(cell, curSheet, RowPageCount, RowTextCount, ColCount, RowBegin, strFiled, intNumDigital) '获取表头列
                curRow = RowBegin
                iPageCount = 1
                ' With 3 template text rows and 10 data rows, 7 rows are inserted after RowBegin
                ' so the data fills RowBegin to RowBegin+9 and everything below moves down.
                If dt.Rows.Count > RowTextCount Then
                    '加上页首的一行
                    '加上一页为了好处理，因为传入正好自己会加入最后一行
                    Try
                        ' A failed insert is tried once more; a second failure reaches the outer
                        ' Catch and the method returns False.
                        .InsertRow(RowBegin + 1, dt.Rows.Count - RowTextCount, curSheet)
                    Catch ex As Exception
                        .InsertRow(RowBegin + 1, dt.Rows.Count - RowTextCount, curSheet)
                    End Try
                End If

                For Each drData As DataRow In dt.Rows
                    '构造文本行
                    For iCol As Integer = 1 To .GetCols(curSheet) - 1
                        ' When the first caption is "[1]", column 1 gets a running number: curRow
                        ' - RowBegin + 1, which is 1 on the first data row.
                        If strFiled(1) & "" = "[1]" And iCol = 1 Then
                            .SetCellString(1, curRow, curSheet, curRow - RowBegin + 1)
                        ElseIf Trim(strFiled(iCol)) = "" Then
                            ' Columns with a blank caption are left untouched.
                            Continue For
                        Else
                            Dim strCaption As String = strFiled(iCol).Substring(1, strFiled(iCol).Length - 2)
                            ' DBNull values leave the cell blank.
                            If Not drData(strCaption) Is System.DBNull.Value Then
                                If IsNumeric(drData(strCaption)) And intNumDigital(iCol) >= 0 Then
                                    ' Zero in a numeric column is skipped so the cell stays empty
                                    ' rather than showing 0.
                                    If drData(strCaption) = 0 Then
                                        Continue For
                                    End If
                                    Dim dd As Decimal = drData(strCaption)
                                    If dd <> 0 Then
                                        .SetCellDouble(iCol, curRow, curSheet, Convert.ToDouble(dd))
                                    End If
                                Else
                                    ' Text columns, and numbers in columns without a digit count,
                                    ' are written as strings.
                                    Dim sValue As String = drData(strCaption)
                                    .SetCellString(iCol, curRow, curSheet, sValue)
                                End If
                            End If
                        End If
                    Next
                    ' Each DataRow goes to the next sheet row.
                    curRow = curRow + 1
                    iPageCount = iPageCount + 1
                Next



                ' Title rows are the last (TitleEnd - TitleBegin + 1) rows before the row count;
                ' with 40 rows and a 3-row title range this scans rows 37 to 39.
                For iRow As Integer = .GetRows(curSheet) - (TitleEnd - TitleBegin + 1) To .GetRows(curSheet) - 1
                    For iCol As Integer = 1 To .GetCols(curSheet) - 1
                        Dim OrdefineValue As String = .GetCellString(iCol, iRow, curSheet) & ""
                        Dim defineValue As String = OrdefineValue


                        Dim DefineCaption As String

                        ' Tokens are handled as in ReportFillHeadBotton, except that braced
                        ' captions other than ContractCode and ItemName are left in place.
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


                ' The bottom title is reset to the moved rows so it stays on the last rows after
                ' the insertions.
                .PrintSetBottomTitle(.GetRows(curSheet) - (TitleEnd - TitleBegin + 1), .GetRows(curSheet) - 1)

            End With

            ' True means the fill finished; any exception inside the Try gives False.
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Fills the template from a DataTable passed in, using the same steps as the query-based
    ''' overload, but without the insert retry and with only the &amp;...&amp; tokens replaced in
    ''' the bottom title rows.
    ''' </summary>
    Public Shared Function FillData(ByVal item As ItemModule, ByVal dt As DataTable, _
        ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        Dim dt_report As DataTable = dt
        Dim dtRow As DataRow
        Dim TitleBegin As Integer, TitleEnd As Integer
        Try
            With cell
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
                ReportGetTableProperty(cell, curSheet, RowPageCount, RowTextCount, ColCount, RowBegin, strFiled, intNumDigital) '获取表头列
                curRow = RowBegin
                iPageCount = 1
                ' Rows are inserted only when the data has more rows than the template's text
                ' block.
                If dt_report.Rows.Count > RowTextCount Then
                    '加上页首的一行
                    '加上一页为了好处理，因为传入正好自己会加入最后一行
                    .InsertRow(RowBegin + 1, dt_report.Rows.Count - RowTextCount, curSheet)
                End If
                For Each dtRow In dt_report.Rows
                    '构造文本行
                    For iCol As Integer = 1 To .GetCols(curSheet) - 1
                        ' Numbering, blank-caption, DBNull and zero handling match the query-based
                        ' overload.
                        If strFiled(1) & "" = "[1]" And iCol = 1 Then
                            .SetCellString(1, curRow, curSheet, curRow - RowBegin + 1)
                        ElseIf Trim(strFiled(iCol)) = "" Then
                            Continue For
                        Else
                            Dim strCaption As String = strFiled(iCol).Substring(1, strFiled(iCol).Length - 2)
                            If Not dtRow(strCaption) Is System.DBNull.Value Then
                                If IsNumeric(dtRow(strCaption)) And intNumDigital(iCol) >= 0 Then
                                    If dtRow(strCaption) = 0 Then
                                        Continue For
                                    End If
                                    Dim dd As Decimal = dtRow(strCaption)
                                    If dd <> 0 Then
                                        .SetCellDouble(iCol, curRow, curSheet, Convert.ToDouble(dd))
                                    End If
                                Else
                                    Dim sValue As String = dtRow(strCaption)
                                    .SetCellString(iCol, curRow, curSheet, sValue)
                                End If
                            End If
                        End If
                    Next
                    curRow = curRow + 1
                    iPageCount = iPageCount + 1
                Next


                ' The bottom title rows are located from the sheet's end, because the insertion
                ' above moved them down.
                For iRow As Integer = .GetRows(curSheet) - (TitleEnd - TitleBegin + 1) To .GetRows(curSheet) - 1
                    For iCol As Integer = 1 To .GetCols(curSheet) - 1
                        Dim OrdefineValue As String = .GetCellString(iCol, iRow, curSheet) & ""
                        Dim defineValue As String = OrdefineValue

                        ' Braced tokens are not handled here, so such text stays in the footer.
                        If InStr(OrdefineValue, "&施工单位&") > 0 Then
                            defineValue = Replace(OrdefineValue, "&施工单位&", item.TheProperty.ConstructUnit)
                        ElseIf InStr(OrdefineValue, "&编制人&") > 0 Then
                            defineValue = Replace(OrdefineValue, "&编制人&", item.TheProperty.EditerName)
                        ElseIf InStr(OrdefineValue, "&审核人&") > 0 Then
                            defineValue = Replace(OrdefineValue, "&审核人&", item.TheProperty.CheckerName)
                        ElseIf InStr(OrdefineValue, "&日期&") > 0 Then
                            defineValue = Replace(OrdefineValue, "&日期&", Replace(Replace(Replace(Replace(Replace(Replace(Replace(item.TheProperty.EditTime.ToLongDateString, "星期一", ""), "星期二", ""), "星期三", ""), "星期四", ""), "星期五", ""), "星期六", ""), "星期日", ""))

                        End If

                        If Not (OrdefineValue = defineValue) Then
                            .SetCellString(iCol, iRow, curSheet, defineValue)
                        End If


                    Next
                Next


                ' Moves the print bottom title to the final rows, as in the other overload.
                .PrintSetBottomTitle(.GetRows(curSheet) - (TitleEnd - TitleBegin + 1), .GetRows(curSheet) - 1)

            End With

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Once curRow passes the current page's text area, or is -1, copies a page block, inserts
    ''' RowPageCount rows at the sheet's end, sets a page break there, pastes the copy, advances
    ''' iPageCount and moves curRow to the start of the new page's cleared text area; errors are
    ''' swallowed.
    ''' </summary>
    Public Shared Function InsertCopy(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByRef iPageCount As Integer, ByRef curRow As Integer, ByVal RowPageCount As Integer, ByVal RowTextCount As Integer, ByVal RowBegin As Integer, ByVal ColCount As Integer, ByVal newPrice As Boolean)
        Try
            Dim oCell As AxCELL50Lib.AxCell = cell
            ' With RowPageCount 50, RowBegin 4, RowTextCount 40 and iPageCount 1, the limit is 50
            ' + 4 + 40 - 1 = 93, so curRow 94 starts a new page.
            If curRow > (iPageCount * RowPageCount + RowBegin + RowTextCount - 1) Or curRow = -1 Then
                ' newPrice copies the first page, rows 1 to RowPageCount; otherwise the page at
                ' iPageCount is copied, for example rows 51 to 100 when iPageCount is 1 and
                ' RowPageCount is 50.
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
                    ' Leaving here keeps iPageCount and curRow unchanged.
                    Exit Function
                End Try
                ' After the insert, the row count minus RowPageCount is the first inserted row,
                ' where the break goes and the copy is pasted.
                oCell.SetRowPageBreak(oCell.GetRows(curSheet) - RowPageCount, 1)
                oCell.Paste(1, oCell.GetRows(curSheet) - RowPageCount, 0, 1, 0)
                iPageCount = iPageCount + 1
                ' Continuing the example, iPageCount becomes 2 and curRow becomes 2 * 50 + 4 =
                ' 104.
                curRow = iPageCount * RowPageCount + RowBegin
                ' Clears the pasted text rows so the new page keeps only its layout before data is
                ' written.
                oCell.ClearArea(1, curRow, ColCount, curRow + RowTextCount - 1, curSheet, 1)
            End If
        Catch ex As Exception

        End Try

    End Function


End Class
