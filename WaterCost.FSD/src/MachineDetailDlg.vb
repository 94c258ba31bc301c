' Lets the user pick machines from the price list and give each a quantity, exposing the picks
' through SelTable. LoadData fills the left grid from PRICEMACHINE and builds an empty picked
' table with the same code, name, unit and price columns plus a quantity column. SelectRow copies
' rows across and ButtonUnSel removes them. After each change, FindRow re-filters the list so
' picked codes drop out and only rows matching the find box remain. An Application.Idle handler
' keeps the buttons' enabled state current until the form closes.
Imports System.Data.SqlClient
Imports WaterCost.[Module]
Imports WaterCost.Win.WinUtility

Partial Public Class MachineDetailDlg

    Private _conn As SqlConnection
    Private _HaveAdded As New System.Text.StringBuilder("")
    Private _SelTable As DataTable

    ''' <summary>
    ''' True only while SpecialInitial runs, so the find and filter handlers ignore events fired
    ''' during setup.
    ''' </summary>
    Private _NowRefresh As Boolean

    Private Const ColGljCode = 1
    ''' <summary>
    ''' Index of the quantity column in m_SelGrid: fixed column 0, then code, name, unit, price,
    ''' quantity.
    ''' </summary>
    Public Const ColNumber = 5

    Public Sub New(ByVal conn As SqlConnection)
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化
        _conn = conn
        Call SpecialInitial()
    End Sub

    Public ReadOnly Property SelTable() As DataTable
        Get
            Return _SelTable
        End Get
    End Property

    Private Sub SpecialInitial()
        _NowRefresh = True
        ' Must run before the handlers are attached, because LoadData sets both grids' DataSource.
        SetGridFace(m_SelGrid, True)
        SetGridFace(m_Machine, True)
        m_Machine.AllowEditing = False
        Call LoadData()
        AddHandler CheckBoxBlur.CheckedChanged, AddressOf FindFirstRow
        AddHandler ButtonSel.Click, AddressOf SelectRow
        AddHandler m_Machine.DoubleClick, AddressOf SelectRow
        AddHandler TextBoxFind.TextChanged, AddressOf FindFirstRow
        AddHandler MagicTab.SelectionChanged, AddressOf ChangeFilterCondition
        AddHandler Application.Idle, AddressOf UpdateButton
        _NowRefresh = False
    End Sub

    Private Sub LoadData()
        Dim sSql As String

        ' The price is LIMITPRICE when it is non-zero and PRICE otherwise, so a limit of 0 means
        ' no limit.
        sSql = " SELECT MACHINECODE AS 代号, NAME AS 名称, SPELL, UNIT AS 单位, " _
            & "单价 = CASE WHEN LIMITPRICE=0 THEN PRICE ELSE LIMITPRICE END, " _
            & "MEMO AS 备注 FROM DBO.PRICEMACHINE"

        Dim da As DataTable
        da = SqlHelper.ExecuteDataset(_conn, CommandType.Text, sSql).Tables(0)
        m_Machine.DataSource = da.DefaultView
        m_Machine.AutoSizeCols()
        m_Machine.Cols(0).Width = 16
        ' Column 3 is SPELL; it stays in the view so FindRow can filter on it but is hidden from
        ' the user.
        m_Machine.Cols(3).Visible = False
        '
        _SelTable = da.Clone()
        _SelTable.Columns.Remove("SPELL")
        _SelTable.Columns.Remove("备注")
        _SelTable.Columns.Add(New DataColumn("数量", Type.GetType("System.Decimal")))
        m_SelGrid.DataSource = _SelTable

        Dim i As Integer
        For i = m_SelGrid.Cols.Fixed To m_SelGrid.Cols.Count - 1
            m_SelGrid.Cols(i).AllowEditing = False
        Next
        m_SelGrid.Cols(0).Width = 16
        m_SelGrid.Cols(2).Width = 240
        m_SelGrid.Cols(ColNumber).AllowEditing = True

    End Sub

    Private Sub SelectRow(ByVal sender As Object, ByVal e As EventArgs)
        ' Every selected row is copied, each with a default quantity of 1. The string is converted
        ' by the Decimal column.
        If Not m_Machine.Selection.IsValid Then Exit Sub
        Dim i As Integer
        Dim fromRow As DataRow
        Dim toRow As DataRow

        With m_Machine.Selection
            For i = .TopRow To .BottomRow
                fromRow = CType(m_Machine.Rows(i).DataSource, DataRowView).Row

                toRow = _SelTable.NewRow()
                toRow("代号") = fromRow("代号")
                toRow("单位") = fromRow("单位")
                toRow("名称") = fromRow("名称")
                toRow("单价") = fromRow("单价")
                toRow("数量") = "1"
                _SelTable.Rows.Add(toRow)
            Next
        End With
        _SelTable.AcceptChanges()
        ' Rebuilds the filter so the rows just picked disappear from the machine list.
        Call FindRow()
    End Sub

    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOk.Click
        ' With nothing picked, the form closes without OK, so the caller sees no result.
        If _SelTable.Rows.Count > 0 Then
            Me.DialogResult = DialogResult.OK
        End If
        Me.Close()
    End Sub

    Private Sub FindFirstRow(ByVal sender As Object, ByVal e As EventArgs)
        If _NowRefresh Then Exit Sub
        TextBoxFind.Focus()
        Call FindRow()
    End Sub

    Private Sub ChangeFilterCondition(ByVal sender As Object, ByVal e As EventArgs)
        If _NowRefresh Then Exit Sub
        Call FindRow()
        TextBoxFind.Focus()
    End Sub

    Private Sub ButtonUnSel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonUnSel.Click
        If m_SelGrid.Row < m_SelGrid.Rows.Fixed Then Exit Sub
        Dim i As Integer
        With m_SelGrid.Selection
            ' Deleted rows leave the bound view at once, so deleting from the bottom up keeps the
            ' remaining indices valid.
            For i = .BottomRow To .TopRow Step -1
                CType(m_SelGrid.Rows(i).DataSource, DataRowView).Delete()
            Next
        End With
        ' Removes the deleted rows so Rows.Count and SetHaveSel never see rows marked deleted.
        _SelTable.AcceptChanges()
        If m_SelGrid.Row >= m_SelGrid.Rows.Fixed Then
            m_SelGrid.Select(m_SelGrid.Row, 0, m_SelGrid.Row, m_SelGrid.Cols.Count - 1)
        End If
        Call FindRow()

    End Sub

    Private Sub UpdateButton(ByVal sender As Object, ByVal e As EventArgs)
        ButtonOk.Enabled = Not (_SelTable Is Nothing OrElse _SelTable.Rows.Count <= 0)
        ButtonSel.Enabled = (m_Machine.Row >= m_Machine.Rows.Fixed)
        ButtonUnSel.Enabled = (m_SelGrid.Row >= m_SelGrid.Rows.Fixed)
    End Sub

    Private Sub InsertDetailDlg_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Closed
        ' Application.Idle is static and would keep calling this form after it closes unless the
        ' handler is removed.
        RemoveHandler Application.Idle, AddressOf UpdateButton
    End Sub

    Private Sub FindRow()
        Dim dv As DataView = CType(m_Machine.DataSource, DataView)
        Dim FilterString As String
        Dim tmp As String

        Call SetHaveSel()
        ' An empty find box leaves only the exclusion of picked codes.
        If TextBoxFind.Text.Length = 0 Then
            FilterString = "代号 NOT IN (" & _HaveAdded.ToString & ")"
            dv.RowFilter = FilterString
            Exit Sub
        End If
        ' Percent signs and quotes are stripped, and opening brackets and asterisks are bracketed,
        ' so the keyword cannot break the quoted Like pattern. Without fuzzy matching, Like must
        ' match the whole spell, name or code.
        tmp = TextBoxFind.Text.Replace("%", "").Replace("'", "").Replace("[", "[[]").Replace("*", "[*]")
        ' Fuzzy matching wraps the keyword, so "ab" becomes "%ab%" and matches anywhere.
        If CheckBoxBlur.Checked Then tmp = "%" & tmp & "%"
        FilterString = String.Format("代号 NOT IN ({0}) AND (Spell Like '{1}' OR 名称 Like '{1}' OR 代号 Like '{1}')", _HaveAdded, tmp)
        dv.RowFilter = FilterString
        ' Moves the current row to the first data row after each new search.
        If m_Machine.Rows.Count > m_Machine.Rows.Fixed Then
            m_Machine.Row = m_Machine.Rows.Fixed
        End If

    End Sub

    ''' <summary>
    ''' Builds the quoted code list for NOT IN. For codes A1 and B2 it appends ", 'A1', 'B2'", and
    ''' dropping the first character leaves " 'A1', 'B2'".
    ''' </summary>
    Private Sub SetHaveSel()
        _HaveAdded.Length = 0
        If _SelTable.Rows.Count > 0 Then
            For Each row As DataRow In _SelTable.Rows
                _HaveAdded.Append(", '" & row("代号").ToString & "'")
            Next
            _HaveAdded.Remove(0, 1)
        End If
        ' With nothing picked the list becomes '' so "NOT IN ('')" stays valid filter syntax.
        If _HaveAdded.Length = 0 Then _HaveAdded.Append("''")
    End Sub

End Class
