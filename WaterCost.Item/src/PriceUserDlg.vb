' Assigns a user name to price records and their linked ration records, with all reads and writes
' inside one SQL transaction opened in the constructor. One tab shows a flat, filterable grid of
' prices. The other shows a tree of table entries for the sort chosen in the combo box, where
' editing a parent row pushes the user down to the leaves under it. Every edit is written to the
' database at once through the transaction. OK commits, and any other close rolls everything back.
Imports System.Data.SqlClient
Imports WaterCost.Module
Imports WaterCost.Win
Public Class PriceUserDlg
    Inherits WaterCost.Win.InheritsForms
    ''' <summary>
    ''' Opened on the caller's connection and shared by every query here, so reloads see edits not
    ''' yet committed.
    ''' </summary>
    Private _tr As SqlTransaction
    Private _ok As Boolean
    ''' <summary>
    ''' Stays True until SpecialInitial finishes, so tab selection events raised while the form is
    ''' being built do not reload the grids.
    ''' </summary>
    Private _refresh As Boolean = True
    Dim _tPrice As DataTable
    Dim _tList As DataTable
    ''' <summary>
    ''' Supplied by the caller and used only to fill ComboBoxList with CListSort items.
    ''' </summary>
    Dim _SortList As DataTable

    Public Sub New(ByVal conn As SqlConnection, ByVal sortList As DataTable)
        MyBase.New()
        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()
        '在 InitializeComponent() 调用之后添加任何初始化
        _tr = conn.BeginTransaction
        _ok = False
        _SortList = sortList
        SpecialInitial()

    End Sub

    Private Sub SpecialInitial()
        WinUtility.SetGridFace(m_Grid, True)
        WinUtility.SetTreeFace(m_GridList)
        LoadPriceUser()
        LoadListSort()
        ' Owner drawing is needed so that m_GridList_OwnerDrawCell can blank the user text on
        ' parent rows.
        m_GridList.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw
        _refresh = False
    End Sub

    Private Sub TabControlMain_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControlMain.SelectionChanged
        If _refresh Then
            Exit Sub
        End If
        If TabControlMain.SelectedTab Is TabPagePrice Then
            LoadPriceUser()
        Else
            LoadListUser()
        End If
    End Sub
    Private Sub LoadListSort()
        ComboBoxList.Items.Clear()
        Dim row As DataRow
        For Each row In _SortList.Rows
            ComboBoxList.Items.Add(New PPriceCtr.CListSort(row))
        Next
    End Sub
    ''' <summary>
    ''' Builds a "|"-separated ComboList from the ItemUser names. With isList False the trailing "|"
    ''' is kept and a space is added, so names A and B give "A|B| " with a blank last choice. With
    ''' True the result is "A|B". Read errors are swallowed, which leaves whatever names were read
    ''' so far.
    ''' </summary>
    Private Function GetUserList(Optional ByVal isList As Boolean = False) As String
        Dim rt As String = ""
        Dim reader As SqlDataReader
        reader = SqlHelper.ExecuteReader(_tr, CommandType.Text, "select UserName from dbo.ItemUser")
        Try
            Do While reader.Read
                rt &= reader.GetString(0) & "|"
            Loop
        Catch ex As Exception

        Finally
            reader.Close()
            If isList = False Then
                rt &= " "
            ElseIf rt.Length > 0 Then
                rt = rt.Substring(0, rt.Length - 1)
            End If

        End Try

        Return rt
    End Function
    ''' <summary>
    ''' Writes the user to the price and to every ration linked to that price through
    ''' projpriceandration; both statements use the same parameter array.
    ''' </summary>
    Private Sub SetUser(ByVal priceId As Object, ByVal username As Object)
        Dim parameters() As SqlParameter = {New SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, username), _
        New SqlParameter("@PriceId", SqlDbType.Int, 4, ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", DataRowVersion.Proposed, priceId)}

        SqlHelper.ExecuteNonQuery(_tr, CommandType.Text, _
            "update dbo.projprice set username=@UserName where priceid=@PriceId", parameters)
        SqlHelper.ExecuteNonQuery(_tr, CommandType.Text, _
            "update dbo.projration set username=@UserName where rationid in (select rationid from dbo.projpriceandration where priceid = @PriceId)", parameters)
    End Sub
    Private Sub LoadPriceUser()
        Label1.Visible = True
        TextBoxFilter.Visible = True
        Label2.Visible = False
        ComboBoxList.Visible = False

        _tPrice = SqlHelper.ExecuteDataset(_tr, CommandType.Text, _
                    "select pricecode as 编号, Name as 名称, username as 用户, priceid  from dbo.projprice order by smallorder").Tables(0)
        m_Grid.DataSource = _tPrice.DefaultView
        m_Grid.AutoSizeCols()
        ' Column 0 is the row header, so data columns start at 1: code, name, user (the only
        ' editable column), then the hidden priceid at column 4.
        m_Grid.Cols(0).Width = 16
        m_Grid.Cols(1).AllowEditing = False
        m_Grid.Cols(2).AllowEditing = False
        m_Grid.Cols(3).ComboList = GetUserList()
        m_Grid.Cols(4).Visible = False
    End Sub

    Private Sub m_Grid_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_Grid.AfterEdit
        ' Passes the hidden priceid and the new user, so each edit is written through the
        ' transaction as soon as it is made.
        SetUser(m_Grid(e.Row, 4), m_Grid(e.Row, 3))

    End Sub

    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        ' _ok is set before Close so that the Closed handler does not roll back the committed
        ' work.
        _tr.Commit()
        _ok = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub PriceUserDlg_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' Any close other than OK, such as the window's close button, discards every edit made in
        ' this dialog.
        If _ok = False Then
            _tr.Rollback()
        End If
    End Sub

    Private Sub TextBoxFilter_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxFilter.TextChanged
        If TextBoxFilter.Text.Length = 0 Then
            _tPrice.DefaultView.RowFilter = ""
        Else
            ' Removes "%" and "'" so the typed text stays inside the LIKE literal of the row
            ' filter. "*", "[" and "]" are wrapped in brackets so they match literally.
            _tPrice.DefaultView.RowFilter = String.Format("名称 like '%{0}%'", System.Text.RegularExpressions.Regex.Replace(TextBoxFilter.Text.Replace("%", "").Replace("'", ""), "[\[\]*]", "[$0]"))
        End If
    End Sub
    Private Sub LoadListUser()
        Label1.Visible = False
        TextBoxFilter.Visible = False
        Label2.Visible = True
        ComboBoxList.Visible = True
        ' With no selection, choosing index 0 raises SelectedIndexChanged, which runs this method
        ' again with a sort selected. If the combo is empty, nothing is loaded.
        If ComboBoxList.SelectedItem Is Nothing Then
            If ComboBoxList.Items.Count > 0 Then
                ComboBoxList.SelectedIndex = 0
            End If
            Return
        End If
        Dim sortid As Integer = CType(ComboBoxList.SelectedItem, PPriceCtr.CListSort).SortId
        ' treelevel is len(treecode)/4-1, so an 8-character treecode gives level 1. The left join
        ' means entries without a price still appear.
        _tList = SqlHelper.ExecuteDataset(_tr, CommandType.Text, _
                    "select t.priceid,len(treecode)/4-1 as treelevel, code as 编号, t.name as 名称, t.unit as 单位, contract as 是否总价承包, " & _
                "p.username as 用户 from projtable as t LEFT OUTER JOIN projprice as p on t.priceid=p.priceid" & _
                " where sortid=" & sortid.ToString & "order by t.treecode asc").Tables(0)

        m_GridList.Redraw = False
        m_GridList.Cols.Count = 1
        Dim dc As DataColumn
        For Each dc In _tList.Columns
            Dim c As C1.Win.C1FlexGrid.Column = m_GridList.Cols.Add
            c.DataType = dc.DataType
            ' The grid column is DataIndex+1 because column 0 is the header, so priceid is column
            ' 1, treelevel 2, code 3 and user 7.
            m_GridList(0, c.DataIndex + 1) = dc.ColumnName
        Next

        ' The tree outline is drawn in the code column.
        m_GridList.Tree.Column = 3
        Dim row As Integer = 1
        m_GridList.Rows.Count = 1
        m_GridList.Cols.Count = _tList.Columns.Count + 1
        Dim i As Int32
        Dim r As C1.Win.C1FlexGrid.Row
        For i = 0 To _tList.Rows.Count - 1
            r = m_GridList.AddItem(_tList.Rows(i).ItemArray, row, 1)
            r.IsNode = True
            ' Column 2 holds treelevel, which sets each row's indentation depth.
            r.Node.Level = Convert.ToInt32(r(2))
            row += 1
        Next

        m_GridList.AutoSizeCols()
        m_GridList.Cols(0).Width = 16
        m_GridList.Cols(1).Visible = False
        m_GridList.Cols(2).Visible = False
        m_GridList.Cols(3).AllowEditing = False
        m_GridList.Cols(4).AllowEditing = False
        m_GridList.Cols(5).AllowEditing = False
        m_GridList.Cols(6).AllowEditing = False
        m_GridList.Cols(7).ComboList = GetUserList()

        ' Extra width leaves room for the tree indentation.
        m_GridList.Cols(3).Width += 60

        m_GridList.Redraw = True
    End Sub

    Private Sub ComboBoxList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxList.SelectedIndexChanged
        LoadListUser()
    End Sub


    Private Sub m_GridList_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_GridList.BeforeEdit
        If e.Row < m_GridList.Rows.Fixed Then
            Exit Sub
        End If
        ' Leaves with a negative priceid cannot be edited. Parent rows stay editable so that a
        ' user can be pushed down to their children.
        If e.Col = 7 _
AndAlso m_GridList.Rows(e.Row).Node.Children = 0 _
AndAlso Convert.ToInt32(m_GridList(e.Row, 1)) < 0 Then
            e.Cancel = True
        End If
    End Sub
    Private Sub m_GridList_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_GridList.AfterEdit
        SetNode(m_GridList.Rows(e.Row).Node, m_GridList(e.Row, e.Col))
    End Sub
    ''' <summary>
    ''' Recurses through every descendant and writes only leaves whose priceid is above zero.
    ''' Editing a parent with leaves of priceid 12, -1 and 15 updates 12 and 15 and skips -1.
    ''' </summary>
    Private Sub SetNode(ByVal n As C1.Win.C1FlexGrid.Node, ByVal name As Object)
        If n.Children > 0 Then
            Dim c As C1.Win.C1FlexGrid.Node
            c = n.GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.FirstChild)
            Do While c Is Nothing = False
                SetNode(c, name)
                c = c.GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.NextSibling)
            Loop

        Else
            If Convert.ToInt32(n.Row(1)) > 0 Then
                SetUser(n.Row(1), name)
                n.Row(7) = name
            End If
        End If
    End Sub

    Private Sub m_GridList_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs) Handles m_GridList.OwnerDrawCell
        If e.Row < m_GridList.Rows.Fixed Then
            Exit Sub
        End If

        ' A parent's own user cell is hidden, since only its leaves carry a user that is saved.
        If e.Col = 7 _
            AndAlso m_GridList.Rows(e.Row).Node.Children > 0 Then
            e.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Applies the chosen user to rows r1 through r2 of the current selection on the visible tab.
    ''' On the list tab only rows with a positive priceid are written, and no recursion into
    ''' children takes place. The user list is built with isList True, so it has no blank entry.
    ''' </summary>
    Private Sub btnSetALL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetALL.Click
        Dim dlg As New dlgSoftUserList(GetUserList(True))
        dlg.ShowDialog()
        If dlg.isSet Then
            Dim userName As String = dlg.userName
            If TabControlMain.SelectedTab Is TabPageList Then
                For i As Integer = m_GridList.Selection.r1 To m_GridList.Selection.r2
                    If CType(m_GridList(i, 1), Integer) > 0 Then
                        SetUser(m_GridList(i, 1), userName)
                        m_GridList(i, 7) = userName
                    End If
                Next
            Else
                For i As Integer = m_Grid.Selection.r1 To m_Grid.Selection.r2
                    SetUser(m_Grid(i, 4), userName)
                    m_Grid(i, 3) = userName
                Next
            End If

        End If
    End Sub
End Class
