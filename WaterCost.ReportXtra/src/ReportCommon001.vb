' Fills report sheets of an AxCell grid control from query results. It reads a template's layout,
' copies the template into extra pages, writes the data rows and replaces placeholder text in the
' header and footer rows. ReportGetTableProperty finds the first row whose column-1 text is in
' brackets and takes that row's field names and number formats; the fill routines then use those
' arrays to map DataRow columns to grid columns. Each extra page is a paste of rows
' 1..RowPageCount below the last row, so page n starts at row (n-1)*RowPageCount+1. Placeholder
' cells are rewritten only when their text changes.
Imports WaterCost.Module
Imports WaterCost.Win
Public Class ReportCommon001
    ''' <summary>
    ''' Sets the decimal places of every cell in the data area from its column's field name. The
    ''' digit counts come from the first itemsetup row: column 0 goes to "total" columns, column 1
    ''' to "amount" columns and column 2 to "price" columns. Matching is a case-insensitive
    ''' substring test in that order, so a field such as GljTotalPrice gets the price digits.
    ''' strFiled is indexed from 1 and needs at least ColCount+1 entries.
    ''' </summary>
    Public Shared Sub ReportSetcolumNumdig(ByVal item As WaterCost.Module.ItemModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal strFiled() As String, ByVal RowBegin As Integer, ByVal RowTextCount As Integer, ByVal ColCount As Integer)

        '给单元个设置小数位数
        Dim PriceDig, AmountDig, TotalDig As Integer
        ' These starting values are all overwritten by the itemsetup query below; an empty
        ' itemsetup table makes Rows(0) throw instead of keeping them.
        PriceDig = 2 : AmountDig = 4 : TotalDig = 0
        Dim sqlStr As String
        Dim dt As DataTable
        sqlStr = "select PriceDig,  GljAMountDig, GljPriceDig from itemsetup "
        dt = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sqlStr).Tables(0)
        TotalDig = CInt(dt.Rows(0).Item(0)) : AmountDig = CInt(dt.Rows(0).Item(1)) : PriceDig = CInt(dt.Rows(0).Item(2))
        ' Covers RowTextCount+1 rows, RowBegin through RowBegin+RowTextCount inclusive; with
        ' RowBegin 5 and RowTextCount 10 that is rows 5 to 15.
        For i As Integer = RowBegin To RowTextCount + RowBegin
            For j As Integer = 1 To ColCount
                If strFiled(j).ToLower.IndexOf("price") >= 0 Then
                    cell.SetCellDigital(j, i, curSheet, PriceDig)	'UnitPrice AmountPrice合价单价;  GljUnitPrice  GljAmountPrice	工料机
                ElseIf strFiled(j).ToLower.IndexOf("amount") >= 0 Then
                    cell.SetCellDigital(j, i, curSheet, AmountDig)	'YgAmount 
                ElseIf strFiled(j).ToLower.IndexOf("total") >= 0 Then
                    cell.SetCellDigital(j, i, curSheet, TotalDig)	'GljTotalQty  
                End If
            Next
        Next


    End Sub
    ''' <summary>
    ''' Works out how many pages dt needs and grows the sheet to that many copies of the first page.
    ''' Each extra page is made by inserting RowPageCount rows at the end, pasting the template
    ''' there and setting a page break on its first row. PageCount is returned by reference for the
    ''' header/footer fill and row stepping. Any exception is swallowed, so a failure leaves the
    ''' sheet partly expanded.
    ''' </summary>
    Public Shared Function ReportCopySameSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dt As DataTable, ByVal RowPageCount As Integer, ByVal RowTextCount As Integer, ByVal ColCount As Integer, ByRef PageCount As Integer)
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
                            ' Rows are appended at the current last row index; an InsertRow
                            ' failure is ignored and the paste below still runs.
                            .InsertRow(cell.GetRows(curSheet), RowPageCount, curSheet)
                        Catch ex As Exception
                        End Try
                        ' After the insert, GetRows-RowPageCount is the first new row, so the
                        ' template lands on the new page and the page break goes on that same row.
                        .Paste(1, .GetRows(curSheet) - RowPageCount, 0, 1, 0)
                        .SetRowPageBreak(.GetRows(curSheet) - RowPageCount, 1)
                    Next
                End If
            End With
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Moves the output row on by one and, when the current page's data area is full, jumps curRow
    ''' to the data start of the next page. ii counts the rows written on the current page. On page
    ''' 1 it starts at 0, but after a jump it is reset and then incremented to 1. That is why page 1
    ''' tests RowTextCount-1 and later pages test RowTextCount: both thresholds let each page hold
    ''' RowTextCount rows.
    ''' </summary>
    Public Shared Function ReportGetCurRow(ByRef CurPage As Integer, ByRef curRow As Integer, ByRef ii As Integer, ByVal RowPageCount As Integer, ByVal RowTextCount As Integer, ByVal RowBegin As Integer)
        '第一页可能不是一页完的好象,其他都要加1;
        If CurPage = 1 Then
            If ii = RowTextCount - 1 Then
                ' Example: RowPageCount 30, RowBegin 5, CurPage 1 gives 34. The increment below
                ' makes it 35, which is offset 5 on page 2 because page 2 begins at row 31.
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
        ' Runs on every call, so the caller passes the row just written and gets the next one
        ' back.
        curRow = curRow + 1
        ii = ii + 1
    End Function
    ''' <summary>
    ''' Replaces placeholders on every page after the pages have been copied. For each page, footer
    ''' rows are the last (bottomRowEnd-bottomRowBegin+1) rows that end one row before that page's
    ''' end offset from GetRows. Header rows run from page*RowPageCount through
    ''' page*RowPageCount+RowBegin. Any exception stops the fill silently.
    ''' </summary>
    Public Shared Function ReportFillHeadAndBootom(ByVal _item As WaterCost.Module.ItemModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dt As DataTable, ByVal RowPageCount As Integer, ByVal RowTextCount As Integer, ByVal ColCount As Integer, ByVal PageCount As Integer, ByVal bottomRowEnd As Integer, ByVal bottomRowBegin As Integer, ByVal RowBegin As Integer)
        Try
   
            Dim k As String, i As Integer, j As Integer, h As Integer, strvalue As String, hh As Integer, page As Integer
            With cell
                For i = PageCount - 1 To 0 Step -1
                    ' For i=0 this is the last page, whose footer ends at GetRows-1; each larger i
                    ' moves the range up by one page height.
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
                                ' Uses the long date of EditTime with the seven Chinese weekday
                                ' names removed, so a format that includes the weekday yields only
                                ' the date.
                                strvalue = Replace(strvalue, "&日期&", Replace(Replace(Replace(Replace(Replace(Replace(Replace(_item.TheProperty.EditTime.ToLongDateString, "星期一", ""), "星期二", ""), "星期三", ""), "星期四", ""), "星期五", ""), "星期六", ""), "星期日", ""))
                            End If
                            ' The ElseIf chain replaces only the first kind of footer placeholder
                            ' found, so a cell holding two different ones keeps the second.
                            If k <> strvalue Then .SetCellString(h, j, curSheet, strvalue)
                        Next
                    Next
                Next
                '属于表头的东西
                For page = 0 To PageCount - 1
                    ' Example: with RowPageCount 30 and RowBegin 5, page 1 scans rows 30 to 35.
                    For hh = page * RowPageCount To page * RowPageCount + RowBegin
                        For ii As Integer = 1 To .GetCols(curSheet) - 1
                            '属于表头的东西
                            strvalue = .GetCellString(ii, hh, curSheet) & ""
                            k = strvalue
                            If InStr(strvalue, "{ContractCode}") > 0 Then
                                strvalue = Replace(strvalue, "{ContractCode}", _item.TheProperty.ContractCode)
                            ElseIf InStr(strvalue, "{ItemName}") > 0 Then
                                strvalue = Replace(strvalue, "{ItemName}", _item.TheProperty.ItemName)
                            ElseIf InStr(strvalue, "{pageId}") > 0 Then
                                ' Page numbers are 1-based: loop index 0 prints 1.
                                strvalue = Replace(strvalue, "{pageId}", page + 1)
                            End If
                            ' Tested apart from the chain above, so text such as "Page {pageId} of
                            ' {pageCount}" gets both values.
                            If InStr(strvalue, "{pageCount}") > 0 Then strvalue = Replace(strvalue, "{pageCount}", PageCount)
                            If k <> strvalue Then .SetCellString(ii, hh, curSheet, strvalue)
                        Next
                    Next
                Next

            End With
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Reads the template layout from the sheet while it still holds one page. RowPageCount and
    ''' ColCount are GetRows-1 and GetCols-1. RowBegin is the first row whose trimmed column-1 text
    ''' is longer than two characters and starts with [ and ends with ]. That row's cells fill
    ''' strFiled (from index 1) and intNumDigital, which holds the cell's digit count for number
    ''' type 1 and -1 otherwise. If no such row exists, RowBegin stays 0 and strFiled stays empty.
    ''' </summary>
    Public Shared Function ReportGetTableProperty(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByRef RowPageCount As Integer, ByRef RowTextCount As Integer, ByRef ColCount As Integer, ByRef RowBegin As Integer, ByRef strFiled() As String, ByRef intNumDigital() As Integer, Optional ByVal Clear As Boolean = True)
        '设置表格基本参数，包含表头和尾，清除数据
        Try
            Dim sh As String
            With cell
                RowPageCount = .GetRows(curSheet) - 1        '行数
                ColCount = .GetCols(curSheet) - 1      '列数
                ReDim strFiled(ColCount)       '字段名称 或行号使用
                ReDim intNumDigital(ColCount)
                RowBegin = 0                                    '计算表头
                For i As Integer = 1 To RowPageCount
                    ' The & "" keeps a Nothing cell value from breaking Trim.
                    sh = CStr(.GetCellString(1, i, curSheet) & "").Trim
                    If sh.Length > 2 Then
                        If RowBegin = 0 AndAlso sh.Chars(0) = "[" AndAlso _
                              sh.Chars(sh.Length - 1) = "]" Then
                            RowBegin = i
                            For j As Integer = 1 To ColCount
                                strFiled(j) = CStr(.GetCellString(j, i, curSheet) & "").Trim
                                ' strFiled（j)的结尾必须是[1] [2]或是字段名称，如是[1] [2]表明是行，且为第几行
                                intNumDigital(j) = -1
                                If .GetCellNumType(j, i, curSheet) = 1 Then
                                    intNumDigital(j) = .GetCellDigital(j, i, curSheet)
                                End If
                            Next
                        End If
                    End If
                    ' The data area runs from RowBegin until the first later row whose column-1
                    ' text is not numeric; an empty cell counts as not numeric. Example: RowBegin
                    ' 5, rows 6 and 7 hold 2 and 3, and row 8 holds text, so RowTextCount is 3.
                    If RowBegin > 0 AndAlso i > RowBegin AndAlso Not IsNumeric(sh) Then
                        RowTextCount = i - RowBegin    '行数.认为所有内容为数字的就是非表头行
                        Exit For
                    ElseIf i = RowPageCount Then
                        ' Used when the last row is reached without finding a non-numeric row.
                        ' RowBegin 5 on a 20-row page gives 16; with no bracketed row, RowBegin 0
                        ' gives RowPageCount+1.
                        RowTextCount = i - RowBegin + 1
                        Exit For
                    End If
                Next
                If Clear Then  '首先应该清除内容
                    ' Empties columns 1..ColCount of the data rows
                    ' RowBegin..RowBegin+RowTextCount-1 so the bracketed field names are not
                    ' printed.
                    .ClearArea(1, RowBegin, ColCount, RowBegin + RowTextCount - 1, curSheet, 1)
                End If
            End With
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Fills header rows RowHeadBegin..RowHeadEnd and footer rows RowBottonBegin..RowBottonEnd from
    ''' item properties and one DataRow. A {Name} placeholder takes dtRow's Name column when the
    ''' table has it. A PRICE column (any case) is rounded to 2 places through WinUtility.RoundEx.
    ''' </summary>
    Public Shared Function ReportFillHeadBotton(ByVal item As WaterCost.Module.ItemModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)
        '填写表头和底部信息。
        Try
            With cell
                Dim strValue, k, strSearchCaption, strReturn As String, textCol, textRow, colIndex As Integer, m As Decimal
                For textRow = RowHeadBegin To RowBottonEnd
                    ' Skips the rows between header and footer. Because the body then processes
                    ' RowBottonBegin, RowBottonBegin must be greater than RowHeadEnd, or the loop
                    ' keeps coming back to RowHeadEnd+1.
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
                            ' InStr is 1-based and Substring 0-based, hence the -1. For "Cost
                            ' {Price} each", { is at 6 and } at 12, so Substring(5, 7) gives
                            ' "{Price}".
                            strSearchCaption = strValue.Substring(InStr(strValue, "{") - 1, InStr(strValue, "}") - InStr(strValue, "{") + 1)
                            ' The braces are stripped to get the column name; a name not in the
                            ' table leaves the placeholder text unchanged.
                            If dtRow.Table.Columns.Contains(strSearchCaption.Substring(1, strSearchCaption.Length - 2)) Then
                                If IsNumeric(dtRow(strSearchCaption.Substring(1, strSearchCaption.Length - 2))) Then
                                    If strSearchCaption.Substring(1, strSearchCaption.Length - 2).ToUpper = "PRICE" Then
                                        m = (WinUtility.RoundEx(CType(dtRow(strSearchCaption.Substring(1, strSearchCaption.Length - 2)), Decimal), 2))    '单价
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
                                ' The length test keeps an empty {} from being replaced.
                                If strSearchCaption.Length > 2 Then strValue = Replace(strValue, strSearchCaption, strReturn)
                            End If
                        End If
                        If k <> strValue Then '对比strValue如果与原表一样，则不执行更新，减少进度条跳动

                            ' A changed cell with number type 1 and numeric text is stored as a
                            ' number rounded by WinUtility.RoundEx to the cell's own digit
                            ' setting; other cells stay text.
                            If .GetCellNumType(textCol, textRow, curSheet) = 1 And IsNumeric(strValue) Then
                                colIndex = .GetCellDigital(textCol, textRow, curSheet)
                                m = (WinUtility.RoundEx(CDec(strValue), colIndex))    '单价
                                .SetCellDouble(textCol, textRow, curSheet, Convert.ToDouble(m))
                            Else
                                ' Trailing LF and CR characters are removed before writing.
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
    ''' Writes one DataRow into grid row curRow. Column j reads the field named inside the brackets
    ''' of strFiled(j). A numeric value in a column whose intNumDigital is not negative is written
    ''' as a number, and zero is left unwritten; other values become text. Errors on a single cell
    ''' are swallowed by the inner Catch and only skip that cell.
    ''' </summary>
    Public Shared Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer)
        Dim strSearchCaption As String, strReturn As String, m As Decimal
        Try
            Dim strValue As String, colIndex As Integer
            With cell
                For textCol As Integer = 1 To ColCount
                    If strFiled(textCol).Length > 2 Then
                        ' Strips the surrounding brackets: "[Qty]" becomes "Qty".
                        strSearchCaption = strFiled(textCol).Substring(1, strFiled(textCol).Length - 2)
                        Try
                            If DtRow(strSearchCaption) IsNot System.DBNull.Value Then
                                If IsNumeric(DtRow(strSearchCaption)) And intNumDigital(textCol) >= 0 Then
                                    m = CDec(DtRow(strSearchCaption))
                                    ' Zero is not written, so the cell keeps what it held, which
                                    ' is blank after ClearArea.
                                    If m <> 0 Then .SetCellDouble(textCol, curRow, curSheet, Convert.ToDouble(m))
                                Else
                                    strReturn = CStr(DtRow(strSearchCaption))
                                    .SetCellString(textCol, curRow, curSheet, strReturn.TrimEnd(vbLf, vbCr))
                                End If
                            End If
                        Catch e As Exception

                        End Try
                    End If
                Next
            End With
        Catch ex As Exception
            ' Shown only for errors outside the per-cell Try, with the exception text appended.
            MessageBox.Show(" 1111111111111 " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills one sheet as a single stretched page. It reads the layout, inserts rows after RowBegin
    ''' so every record fits in a contiguous run, writes each record, then replaces footer
    ''' placeholders and registers the moved footer rows for printing. Returns True on completion
    ''' and False if anything inside the Try throws; a failing query throws to the caller, because
    ''' it runs before the Try.
    ''' </summary>
    Public Shared Function FillData(ByVal item As WaterCost.Module.ItemModule, ByVal strSql As String, ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        '填充表头和底部并报错sheet页
        '数据记录集中的字段名称必须是[]的内容

        '  endSheetIndex:最后一页的页码。我处理的页面中有几页还有个尾页

        Dim dt As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql).Tables(0)
        Try
            Dim dr As DataRow, strFiled() As String, intNumDigital() As Integer
            '第一步检查是否有超出行的数据
            With cell
                Dim curSheet, curRow, textCol, RowPageCount, RowTextCount, bottomRowBegin, bottomRowEnd, RowBegin, ColCount, datarowCount As Integer
                ' The footer height used below is bottomRowEnd-bottomRowBegin+1, taken from the
                ' values this call leaves in these two variables.
                .PrintGetBottomTitle(bottomRowBegin, bottomRowEnd)
                curSheet = beginSheetIndex
                ' The layout values and field arrays used below come from
                ' ReportCommon.ReportGetTableProperty, with the data area cleared.
                ReportCommon.ReportGetTableProperty(cell, curSheet, RowPageCount, RowTextCount, ColCount, RowBegin, strFiled, intNumDigital, True)
                '如果一页占据的Cell的区域行数 + 开始行数:RowBegin > 实际行数,说明还有m行;扩展行数m>0,那么 有insert m 
                curRow = RowBegin                                       '开始行数
                datarowCount = 1
                ' Example: RowTextCount 10 and 25 records inserts 15 rows after RowBegin, so the
                ' records occupy RowBegin..RowBegin+24 and the footer moves down.
                If dt.Rows.Count > RowTextCount Then .InsertRow(RowBegin + 1, dt.Rows.Count - RowTextCount, curSheet)         '写入行数 
                For Each dr In dt.Rows
                    For textCol = 1 To .GetCols(curSheet) - 1           ' 列
                        ' When the first field is "[1]", column 1 gets a serial number:
                        ' curRow-RowBegin+1, so the first record shows 1.
                        If strFiled(1) & "" = "[1]" And textCol = 1 Then
                            .SetCellString(1, curRow, curSheet, curRow - RowBegin + 1)
                        Else
                            If Trim(strFiled(textCol)) <> "" Then          ' 一列的字段
                                Dim strSearchCaption As String = strFiled(textCol).Substring(1, strFiled(textCol).Length - 2)
                                If dr(strSearchCaption) IsNot System.DBNull.Value Then
                                    If IsNumeric(dr.Item(strSearchCaption)) And intNumDigital(textCol) >= 0 Then
                                        ' A zero value leaves the cell empty.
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
                    curRow = curRow + 1
                    datarowCount = datarowCount + 1
                Next
                '填充表头和结尾

                '第二步 书写底部
                Dim k As String
                ' After insertion the footer is the last footer-height rows ending at GetRows-1.
                For textRow As Integer = .GetRows(curSheet) - (bottomRowEnd - bottomRowBegin + 1) To .GetRows(curSheet) - 1
                    '循环所有行  ,是内容
                    For textCol = 1 To .GetCols(curSheet) - 1
                        Dim strValue As String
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
                ' Passes the footer's current row range, which the inserted rows have moved down.
                .PrintSetBottomTitle(.GetRows(curSheet) - (bottomRowEnd - bottomRowBegin + 1), .GetRows(curSheet) - 1)
            End With
            Return True
        Catch
            Return False
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Multi-page fill. The page count is worked out as in ReportCopySameSheet, the whole first
    ''' page (columns 1..ColCount) is pasted once per extra page, and records are written with
    ''' curRow jumping to each next page's data area. Footer placeholders on every page and header
    ''' placeholders with page numbers are then filled. Returns True on completion and False on any
    ''' exception inside the Try.
    ''' </summary>
    Public Shared Function FillDataListCopy(ByVal item As WaterCost.Module.ItemModule, ByVal strSql As String, ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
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

                ' Same rounding and leftover test as ReportCopySameSheet. rowCountQu ends up as
                ' the page count; PageCount holds only the rounded quotient.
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

                For Each dr In dt.Rows
                    datarowCount = datarowCount + 1
                    For textCol = 1 To .GetCols(curSheet) - 1           ' 列
                        If strFiled(1) & "" = "[1]" And textCol = 1 Then
                            ' datarowCount counts records over all pages, so numbering continues
                            ' on page 2 rather than restarting.
                            .SetCellString(1, curRow, curSheet, datarowCount)
                        Else
                            If Trim(strFiled(textCol)) <> "" Then          ' 一列的字段
                                Dim strSearchCaption As String = strFiled(textCol).Substring(1, strFiled(textCol).Length - 2)
                                If dr(strSearchCaption) IsNot System.DBNull.Value Then
                                    If IsNumeric(dr.Item(strSearchCaption)) And intNumDigital(textCol) >= 0 Then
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
                    ' Same stepping as ReportGetCurRow, with currentRowIndex as the page and
                    ' PagerowCount as the per-page counter. PagerowCount starts at 0, so page 1
                    ' uses the RowTextCount-1 threshold.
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
                ' j runs from the first page (rowCountQu-1 pages before the end) down to the last;
                ' each page's footer is the block ending one row before that page's end.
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
                    ' Example: with RowPageCount 30 and RowBegin 5, page 2 scans rows 60 to 65.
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
                            ' The total printed is rowCountQu, the number of pages actually
                            ' created.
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
    ''' Adds one page when curRow has passed the data area of page iPageCount (counted from 0) or
    ''' equals -1. With newPrice the first page is copied; otherwise the current page's rows
    ''' iPageCount*RowPageCount+1 to (iPageCount+1)*RowPageCount are copied. Afterwards iPageCount
    ''' points at the new page, curRow is its first data row, and its data area is cleared.
    ''' Exceptions are swallowed.
    ''' </summary>
    Public Shared Function InsertCopy(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByRef iPageCount As Integer, ByRef curRow As Integer, ByVal RowPageCount As Integer, ByVal RowTextCount As Integer, ByVal RowBegin As Integer, ByVal ColCount As Integer, ByVal newPrice As Boolean)
        Try
       
            With cell
                ' Example: RowPageCount 30, RowBegin 5, RowTextCount 20 and iPageCount 0 give data
                ' rows 5 to 24, so a new page is added once curRow exceeds 24.
                If curRow > iPageCount * RowPageCount + RowBegin + RowTextCount - 1 Or curRow = -1 Then
                    If newPrice = True Then
                        .CopyRange(1, 1, ColCount, RowPageCount)
                    Else
                        .CopyRange(1, iPageCount * RowPageCount + 1, ColCount, (iPageCount + 1) * RowPageCount)
                    End If

                    .ReDraw()
                    Try
                        .InsertRow(cell.GetRows(curSheet), RowPageCount, curSheet)
                    Catch ex As Exception
                    End Try
                    ' The page break and the paste both use GetRows-RowPageCount, the first row of
                    ' the block just inserted.
                    .SetRowPageBreak(.GetRows(curSheet) - RowPageCount, 1)
                    .Paste(1, .GetRows(curSheet) - RowPageCount, 0, 1, 0)
                    iPageCount = iPageCount + 1
                    ' Continuing the example, curRow becomes 35 and rows 35 to 54 are cleared.
                    curRow = iPageCount * RowPageCount + RowBegin
                    .ClearArea(1, curRow, ColCount, curRow + RowTextCount - 1, curSheet, 1)
                End If
            End With
        Catch ex As Exception
        End Try
    End Function
End Class
