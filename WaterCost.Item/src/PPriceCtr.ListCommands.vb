' Command handlers and helpers for the list grid (m_GridList) and the price grid (m_GridPrice) on
' this page. They match a selected price into a list row, toggle a row's sum flag, create a price
' from a list row, undo a list merge and search either grid. Most handlers read the current row of
' each grid and write values into fixed column offsets. They then call ComputeList, XRefresh or
' the load routines so that dependent views are rebuilt. Two checks colour price cells red or
' yellow from ID tables returned by the item, and typing in list columns 3 or 4 opens the
' m_GridItemCode popup, filtered from a '#'-separated text file in the application folder.
Imports WaterCost.Module
Imports WaterCost.Win
Imports System.IO


Partial Public Class PPriceCtr
    Inherits System.Windows.Forms.UserControl
    Implements IPageControls

#Region " Windows 窗体设计器生成的代码 "

#End Region

    ''' <summary>
    ''' Copies the selected price row onto the selected list row. Rows with children, or with the
    ''' sum flag in column 21 set, are refused. A value above zero in column 18 means a match
    ''' already exists, and the user must confirm replacing it.
    ''' </summary>
    Private Sub COMM_MATCHFEE_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_MATCHFEE.Click
        '把套用单价套入工料机分析
        If Me.m_GridList.Rows(Me.m_GridList.Row).Node.Children > 0 OrElse System.Convert.ToBoolean(Me.m_GridList(Me.m_GridList.Row, Me.m_GridList.Cols.Fixed + 21)) Then
            Resource.ShowMessage("WAR_CANNOT_MATCHFEE")
            Return
        End If
        If (Not m_HelperPrice.SelValid) OrElse (Not m_HelperList.SelValid) Then Return
        Dim nMatch As Integer = System.Convert.ToInt32(Me.m_GridList(Me.m_GridList.Row, Me.m_GridList.Cols.Fixed + 18))
        If nMatch > 0 Then
            If Not Resource.ShowYesNo("WAR_RE_MACHFEE", True) Then
                Return
            End If
        End If
        ' The divisor is whatever ModuleUtility.GetPreNumber returns for price column 4, and zero
        ' or a negative result becomes 1. For example, a result of 10 with 350 in price column 5
        ' stores 35 in list column 11, while a result of 0 stores the full 350.
        Dim numString As String = Me.m_GridPrice(Me.m_GridPrice.Row, Me.m_GridPrice.Cols.Fixed + 4).ToString
        Dim numItem As Decimal = ModuleUtility.GetPreNumber(numString)
        If numItem <= 0 Then
            numItem = 1
        End If
        Me.m_GridList(Me.m_GridList.Row, Me.m_GridList.Rows.Fixed + 18) = Me.m_GridPrice(Me.m_GridPrice.Row, Me.m_GridPrice.Cols.Fixed + 1)
        Me.m_GridList(Me.m_GridList.Row, Me.m_GridList.Rows.Fixed + 20) = Me.m_GridPrice(Me.m_GridPrice.Row, Me.m_GridPrice.Cols.Fixed + 2)
        Me.m_GridList(Me.m_GridList.Row, Me.m_GridList.Rows.Fixed + 11) = System.Convert.ToDecimal(Me.m_GridPrice(Me.m_GridPrice.Row, Me.m_GridPrice.Cols.Fixed + 5)) / numItem

        ' FinishEditing commits any open cell edit so that ComputeList recalculates from the
        ' values just written.
        Me.m_GridList.FinishEditing()
        ComputeList()


    End Sub

    ''' <summary>
    ''' Flips the sum flag in column 21 of the current list row. Only switching it on asks for
    ''' confirmation; switching it off happens at once, and ComputeList then recalculates.
    ''' </summary>
    Private Sub COMM_LISTSETSUM_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_LISTSETSUM.Click
        '====单位定额是否合计
        Dim IsSum As Boolean = System.Convert.ToBoolean(Me.m_GridList(Me.m_GridList.Row, Me.m_GridList.Cols.Fixed + 21))
        If (Not IsSum) AndAlso (Not Resource.ShowYesNo("SURE_SET_SUM", True)) Then
            Return
        End If

        Me.m_GridList(Me.m_GridList.Row, Me.m_GridList.Cols.Fixed + 21) = (Not System.Convert.ToBoolean(Me.m_GridList(Me.m_GridList.Row, Me.m_GridList.Cols.Fixed + 21)))
        ComputeList()
    End Sub

    ''' <summary>
    ''' Creates a new price record from the current list row. If m_DataList.HasPrice already finds a
    ''' price for the row's column 0 value, the view is only refreshed.
    ''' </summary>
    Private Sub COMM_ADDPRICEFROMLIST_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_ADDPRICEFROMLIST.Click
        '选择单价
        If m_DataList.HasPrice(Me.m_GridList(Me.m_GridList.Row, 0 + Me.m_GridList.Cols.Fixed)) Then
            '如果单价编号已经存在
            XRefresh()
            Return
        End If
        Dim r As DataRow = m_DataPrice.GetNextEmptyRow

        ' The new price row takes list columns 2 and 4 as its fields 2 and 3. Field 1 is read back
        ' only after the row has been added to MouduleTable.
        r(2) = Me.m_GridList(Me.m_GridList.Row, 2 + Me.m_GridList.Cols.Fixed)
        r(3) = Me.m_GridList(Me.m_GridList.Row, 4 + Me.m_GridList.Cols.Fixed)

        Me.m_DataPrice.MouduleTable.Rows.Add(r)
        ' A row rejected during Rows.Add carries errors; ParseError reports them and nothing is
        ' written back to the list.
        If r.HasErrors Then
            ErrorUtility.ParseError(r, Me.m_DataPrice, DataRowAction.Add, False)
            Return
        End If
        Me.m_GridList(Me.m_GridList.Row, Me.m_GridList.Rows.Fixed + 18) = r(1)
        Me.m_GridList(Me.m_GridList.Row, Me.m_GridList.Rows.Fixed + 20) = r(2)
        ' The grid row's UserData holds its DataRow, so the same two values are written there
        ' inside BeginEdit/EndEdit to keep the data source in step with the grid cells.
        Dim rTree As DataRow = Me.m_GridList.Rows(Me.m_GridList.Row).UserData
        rTree.BeginEdit()
        rTree(18) = r(1)
        rTree(20) = r(2)
        rTree.EndEdit()

        ' With the current-list price view checked, the price grid is rebuilt and the cursor moved
        ' to its last row. Otherwise only the ration and detail views reload.
        If Me.COMM_SHOWPRICE_NOWLIST.Checked Then
            COMM_SHOWPRICE_EDITALE_Click(Nothing, Nothing)
            Me.m_GridPrice.Row = Me.m_GridPrice.Rows.Count - 1
        Else
            LoadRation(False)
            LoadDetail(False)
        End If
        ' Unless the not-used view is checked, COMM_ADDRATION_Click runs next for the new price.
        If Not Me.COMM_SHOWPRICE_NOTUSED.Checked Then
            COMM_ADDRATION_Click(Nothing, Nothing)
        End If
    End Sub


    ''' <summary>
    ''' Undoes a list merge after a confirmation showing column 4's text. The merge ID is the first
    ''' four characters of column 1, so that text must have at least four characters. Any exception
    ''' from DisMergeList shows an error and skips the success message and second refresh.
    ''' </summary>
    Private Sub COMM_LIST_DISMERGE_Click(ByVal seneder As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_LIST_DISMERGE.Click
        '解除表格合并
        Dim strFormat As String = "CAN_DISMERGE_INFOR"
        If Resource.ShowYesNo(strFormat, Me.m_GridList(Me.m_GridList.Row, Me.m_GridList.Cols.Fixed + 4).ToString) Then
            XRefresh()
            Dim strID As String = CType(Me.m_GridList(Me.m_GridList.Row, Me.m_GridList.Cols.Fixed + 1), String).Substring(0, 4)
            Try
                m_DataList.DisMergeList(m_DataList.SortId, strID)
            Catch ex As Exception
                Resource.ShowError("DISMERGE_ERR")
                Return
            End Try
            Resource.ShowMessage("DISMERGE_OK")
            XRefresh()
        End If
    End Sub

    Private Sub COMM_FINDLIST_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_FINDLIST.Click
        ' Each click opens a new modeless FindDlg whose FindNext events run FindInList against the
        ' list grid.
        Dim dlg As New FindDlg
        Try
            RemoveHandler dlg.FindNext, AddressOf Me.FindInList
        Catch ex As Exception

        End Try
        AddHandler dlg.FindNext, AddressOf Me.FindInList
        dlg.Show()
    End Sub

    Private Sub COMM_FINDPRICE_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_FINDPRICE.Click
        ' Same as the list search, but FindNext is wired to FindInPrice.
        Dim dlg As New FindDlg
        Try
            RemoveHandler dlg.FindNext, AddressOf Me.FindInPrice
        Catch ex As Exception

        End Try
        AddHandler dlg.FindNext, AddressOf Me.FindInPrice
        dlg.Show()
    End Sub

    ''' <summary>
    ''' Looks up list entries that use the selected price (price column 1) and jumps to one through
    ''' SelList. A single hit is used directly, while several hits open FindPriceInListDlg, and
    ''' leaving it with no selection cancels. Item(0) of the chosen result row is passed as the ID
    ''' and Item(1) as the code.
    ''' </summary>
    Private Sub COMM_FINDPRICEINLIST_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_FINDPRICEINLIST.Click
        If Not m_HelperPrice.SelValid Then Return
        Dim dt As DataTable = ProjTable.FindPriceInList(m_Parent.TheItem.Connection, Me.m_GridPrice(Me.m_GridPrice.Row, 1 + Me.m_GridPrice.Cols.Fixed))
        If dt Is Nothing Then Return
        If dt.Rows.Count <= 0 Then Return

        Dim strCode As Object
        Dim strID As Object
        If dt.Rows.Count = 1 Then
            strCode = dt.Rows(0).Item(1)
            strID = dt.Rows(0).Item(0)
        Else
            Dim dlg As New FindPriceInListDlg(dt)
            dlg.ShowDialog()
            If dlg.SelRow Is Nothing Then Return
            strCode = dlg.SelRow.Item(1)
            strID = dlg.SelRow.Item(0)
        End If

        SelList(strID, strCode)
    End Sub

    ''' <summary>
    ''' Searches list columns 2 and 4 for the key as a substring, starting just after the current
    ''' row and wrapping around. For example, with Rows.Fixed 1, 10 rows and the cursor on row 4,
    ''' rows 5 to 9 are tried, then 1 to 5. With the cursor on the last row, or no valid selection,
    ''' the scan starts at row 1.
    ''' </summary>
    Private Sub FindInList(ByVal sender As Object, ByVal e As FindEventArgs)
        If Me.m_GridList.Rows.Count = Me.m_GridList.Rows.Fixed Then Return
        Dim nFrom As Integer
        Dim nRet As Integer = -1
        If m_HelperList.SelValid Then
            If Me.m_GridList.Row >= (Me.m_GridList.Rows.Count - 1) Then
                nFrom = Me.m_GridList.Rows.Fixed
            Else
                nFrom = Me.m_GridList.Row + 1
            End If
        Else
            nFrom = Me.m_GridList.Rows.Fixed
        End If

        Dim i As Integer
        For i = nFrom To Me.m_GridList.Rows.Count - 1
            ' String.IndexOf with a string argument is case-sensitive and culture-aware, and an
            ' empty key matches the first row scanned.
            If Me.m_GridList(i, Me.m_GridList.Cols.Fixed + 2).ToString.IndexOf(e.FindKey) >= 0 Then
                nRet = i
                Exit For
            End If
            If Me.m_GridList(i, Me.m_GridList.Cols.Fixed + 4).ToString.IndexOf(e.FindKey) >= 0 Then
                nRet = i
                Exit For
            End If
        Next

        If nRet < 0 Then
            ' The second pass covers the rows before the start point; its range includes nFrom
            ' itself.
            For i = Me.m_GridList.Rows.Fixed To nFrom
                If Me.m_GridList(i, Me.m_GridList.Cols.Fixed + 2).ToString.IndexOf(e.FindKey) >= 0 Then
                    nRet = i
                    Exit For
                End If
                If Me.m_GridList(i, Me.m_GridList.Cols.Fixed + 4).ToString.IndexOf(e.FindKey) >= 0 Then
                    nRet = i
                    Exit For
                End If
            Next
        End If

        ' A hit becomes the current row and is scrolled to the top; with no hit the grid is left
        ' unchanged.
        If nRet > 0 Then
            Me.m_GridList.Row = nRet
            Me.m_GridList.TopRow = nRet
        End If

    End Sub

    ''' <summary>
    ''' Same wrap-around search as FindInList, but over the price grid's columns 2 and 3.
    ''' </summary>
    Private Sub FindInPrice(ByVal sender As Object, ByVal e As FindEventArgs)
        If Me.m_GridPrice.Rows.Count = Me.m_GridPrice.Rows.Fixed Then Return
        Dim nFrom As Integer
        Dim nRet As Integer = -1
        If m_HelperPrice.SelValid Then
            If Me.m_GridPrice.Row >= (Me.m_GridPrice.Rows.Count - 1) Then
                nFrom = Me.m_GridPrice.Rows.Fixed
            Else
                nFrom = Me.m_GridPrice.Row + 1
            End If
        Else
            nFrom = Me.m_GridPrice.Rows.Fixed
        End If

        Dim i As Integer
        For i = nFrom To Me.m_GridPrice.Rows.Count - 1
            If Me.m_GridPrice(i, Me.m_GridPrice.Cols.Fixed + 2).ToString.IndexOf(e.FindKey) >= 0 Then
                nRet = i
                Exit For
            End If
            If Me.m_GridPrice(i, Me.m_GridPrice.Cols.Fixed + 3).ToString.IndexOf(e.FindKey) >= 0 Then
                nRet = i
                Exit For
            End If
        Next

        If nRet < 0 Then
            For i = Me.m_GridPrice.Rows.Fixed To nFrom
                If Me.m_GridPrice(i, Me.m_GridPrice.Cols.Fixed + 2).ToString.IndexOf(e.FindKey) >= 0 Then
                    nRet = i
                    Exit For
                End If
                If Me.m_GridPrice(i, Me.m_GridPrice.Cols.Fixed + 3).ToString.IndexOf(e.FindKey) >= 0 Then
                    nRet = i
                    Exit For
                End If
            Next
        End If

        If nRet > 0 Then
            Me.m_GridPrice.Row = nRet
            Me.m_GridPrice.TopRow = nRet
        End If

    End Sub

    ''' <summary>
    ''' Marks price column 5 red for each price whose ID in column 1 appears in the first column of
    ''' GetPriceIDWrong's table, and stores a note in the cell's UserData. UserData is cleared on
    ''' every row first, but the back colour is only ever set here. Any exception, such as an ID
    ''' that does not convert to Integer, ends the check silently.
    ''' </summary>
    Private Sub CheckPriceWrongRed()
        Try
            Dim dtWrong As DataTable = m_Parent.TheItem.GetPriceIDWrong()
            If dtWrong.Rows.Count <= 0 Then Return

            Dim i As Integer
            For i = Me.m_GridPrice.Rows.Fixed To Me.m_GridPrice.Rows.Count - 1
                Dim nID As Integer = CType(Me.m_GridPrice.Rows(i).Item(1 + Me.m_GridPrice.Cols.Fixed), Integer)
                Dim rgCur As C1.Win.C1FlexGrid.CellRange = Me.m_GridPrice.GetCellRange(i, Me.m_GridPrice.Cols.Fixed + 5)
                rgCur.UserData = Nothing
                Dim j As Integer
                ' Linear scan of the wrong-ID table for each grid row; Exit For stops at the first
                ' match.
                For j = 0 To dtWrong.Rows.Count - 1
                    If CType(dtWrong.Rows(j).Item(0), Integer) = nID Then
                        rgCur.StyleNew.BackColor = Color.Red
                        rgCur.UserData = "部分人材机单价=0"
                        Exit For
                    End If
                Next
            Next

        Catch ex As Exception

        End Try
    End Sub

    Private Sub CheckPriceWrongFetchfeeYellow()

        '取费中,如果是读取定额子目的项目选择单列中间单价,但取费中是不用单价的，把取费中的单价编号标注为黄色
        Try
            ' Runs only when ItemProperty.IsShowSemi is set, and marks price column 6 yellow the
            ' way CheckPriceWrongRed marks column 5.
            If ItemProperty.IsShowSemi Then
                Dim dtWrong As DataTable = m_Parent.TheItem.GetFetchFeesemiPriceShowWrong()
                ' A single row holding -1 means there is nothing to mark. Because And evaluates
                ' both sides, an empty table makes Rows(0) throw, and the Catch ends the check
                ' with nothing marked.
                If dtWrong.Rows.Count = 1 And (CType(dtWrong.Rows(0).Item(0), Integer) = -1) Then Return
                Dim i As Integer
                For i = Me.m_GridPrice.Rows.Fixed To Me.m_GridPrice.Rows.Count - 1
                    Dim nID As Integer = CType(Me.m_GridPrice.Rows(i).Item(1 + Me.m_GridPrice.Cols.Fixed), Integer)
                    Dim rgCur As C1.Win.C1FlexGrid.CellRange = Me.m_GridPrice.GetCellRange(i, Me.m_GridPrice.Cols.Fixed + 6)
                    rgCur.UserData = Nothing
                    Dim j As Integer
                    For j = 0 To dtWrong.Rows.Count - 1
                        If CType(dtWrong.Rows(j).Item(0), Integer) = nID Then
                            rgCur.StyleNew.BackColor = Color.Yellow
                            rgCur.UserData = "项目选择单列中间单价,但取费中未做处理"
                            Exit For
                        End If
                    Next
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Reads every line of the file with the system default ANSI code page and turns lines of the
    ''' form code#name into rows. Lines with fewer than two fields are dropped, and fields after the
    ''' second are ignored. CodeFirst only changes the column order: for the line A1#Pipe, true
    ''' gives 项目编号=A1 then 项目名称=Pipe, and false puts 项目名称=Pipe first.
    ''' </summary>
    Private Function GetTextTable(ByVal filename As String, ByVal CodeFirst As Boolean) As DataTable
        Dim sW As New StreamReader(filename, System.Text.Encoding.Default)
        Dim s As String = ""
        Dim al As New ArrayList
        Do
            s = sW.ReadLine
            If s IsNot Nothing Then
                al.Add(s)
            End If
        Loop While (Not (s Is Nothing))

        sW.Close()

        Dim dt As DataTable
        dt = New System.Data.DataTable("ItemCodeName")
        If CodeFirst Then
            dt.Columns.Add("项目编号", GetType(String))
            dt.Columns.Add("项目名称", GetType(String))
        Else
            dt.Columns.Add("项目名称", GetType(String))
            dt.Columns.Add("项目编号", GetType(String))

        End If

        For Each s In al
            Dim strtemp As String() = s.Split("#"c)
            If strtemp.Length >= 2 Then
                Dim r As DataRow
                r = dt.NewRow

                If CodeFirst Then
                    r(0) = strtemp(0)
                    r(1) = strtemp(1)
                Else
                    r(0) = strtemp(1)
                    r(1) = strtemp(0)

                End If
                dt.Rows.Add(r)
            End If

        Next

        Return dt
    End Function
    ''' <summary>
    ''' Fills and positions the m_GridItemCode popup for cell (r, c). Column Cols.Fixed+3 filters on
    ''' the code column and any other column on the name column, keeping rows whose value contains
    ''' the typed text. The file is re-read on every call.
    ''' </summary>
    Private Sub m_GridItemCodeInit(ByVal r As Integer, ByVal c As Integer, ByVal s As String, ByVal fileName As String)

        m_GridItemCode.Cols(0).Width = 16
        m_GridItemCode.DataSource = Nothing
        Dim bCodeFirst As Boolean
        bCodeFirst = (c = Me.m_GridList.Cols.Fixed + 3)

        Dim dt As DataTable = Me.GetTextTable(fileName, bCodeFirst)
        ' A failure before DataSource is set leaves the popup empty, since its source was cleared
        ' above; errors are ignored.
        Try
            Dim sFilter As String = ""
            If s IsNot Nothing Then
                ' Single quotes are doubled so that the typed text stays inside the RowFilter
                ' string literal.
                sFilter = s.Replace("'", "''")
            End If

            If bCodeFirst Then
                dt.DefaultView.RowFilter = " [项目编号] LIKE '%" & sFilter & "%'"
            Else
                dt.DefaultView.RowFilter = " [项目名称] LIKE '%" & sFilter & "%'"
            End If

            m_GridItemCode.DataSource = dt
            '对应控件的屏幕坐标
            Dim pt As Rectangle = Me.m_GridList.RectangleToScreen(Me.m_GridList.GetCellRect(r, c))

            ' The popup is placed just below the cell's bottom-left corner, in the coordinates of
            ' m_GridList's parent, so it lines up only when m_GridItemCode sits in that same
            ' container.
            Me.m_GridItemCode.Left = Me.m_GridList.Parent.PointToClient(New Point(pt.X, pt.Bottom)).X
            Me.m_GridItemCode.Top = Me.m_GridList.Parent.PointToClient(New Point(pt.X, pt.Bottom)).Y
        Catch ex As Exception

        End Try

        m_GridItemCode.AllowEditing = False
    End Sub

    ''' <summary>
    ''' On a key press while editing, hooks ccTextChanged to the grid's editor TextBox, and firstIn
    ''' stops this from happening again on later presses. Child controls that are not TextBoxes fail
    ''' the CType and are skipped by the empty Catch.
    ''' </summary>
    Private Sub m_GridList_KeyPressEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.KeyPressEditEventArgs) Handles m_GridList.KeyPressEdit
        ' 动态添加 TextChanged 事件的事件处理函数
        If Not firstIn Then Exit Sub
        For Each cc As Control In Me.m_GridList.Controls
            Dim myTextBox As TextBox
            Try
                myTextBox = CType(cc, TextBox)
                firstIn = False
                AddHandler myTextBox.TextChanged, AddressOf Me.ccTextChanged
            Catch ex As Exception

            End Try

        Next
    End Sub

    ''' <summary>
    ''' Refreshes the popup as the editor text changes, but only for list columns 3 and 4. The file
    ''' 清单模板.txt must exist in the application's startup folder; without it the popup is hidden.
    ''' </summary>
    Sub ccTextChanged(ByVal sender As Object, ByVal e As EventArgs)

        Dim myText As TextBox
        myText = CType(sender, TextBox)

        Dim s, fn As String
        s = myText.Text
        If Not (Me.m_GridList.Col - Me.m_GridList.Cols.Fixed = 4 Or Me.m_GridList.Col - Me.m_GridList.Cols.Fixed = 3) Then Exit Sub
        fn = System.Windows.Forms.Application.StartupPath & "\清单模板.txt"
        If Not File.Exists(fn) Then
            Me.m_GridItemCode.Visible = False
            Exit Sub
        Else
            Me.m_GridItemCode.Visible = True
        End If
        m_GridItemCodeInit(Me.m_GridList.Row, Me.m_GridList.Col, s, fn)

    End Sub


    ''' <summary>
    ''' Only hides the popup, when the cursor column is not 4 or the count of selected rows is not
    ''' exactly one. Typing in a cell shows it again.
    ''' </summary>
    Private Sub m_GridList_AfterSelChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles m_GridList.AfterSelChange

        If (Me.m_GridList.Col - Me.m_GridList.Cols.Fixed <> 4) OrElse (Me.m_GridList.Rows.Selected.Count <> 1) Then
            Me.m_GridItemCode.Visible = False
        End If

    End Sub

End Class
