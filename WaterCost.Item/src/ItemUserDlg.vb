Imports System.Data.SqlClient
Imports WaterCost.Module
Imports WaterCost.Win

''' <summary>
''' 项目用户管理: the project's users (ItemUser, the owner with every right left out) with one
''' check column per right, i.e. per page of the project (CanDoEnum bits 1 to 2048). Each grid row
''' keeps its DataRow in UserData; ItemUser writes every change at once.
''' </summary>
Public Class ItemUserDlg
    Inherits WaterCost.Win.InheritsForms

    ''' <summary>
    ''' Right i of RightNames sits in grid column GColFirstRight + i and stands for bit 1 &lt;&lt;
    ''' i.
    ''' </summary>
    Private Const GColName As Integer = 1
    Private Const GColFirstRight As Integer = 2
    ''' <summary>
    ''' The order is the bit order: index 0 is bit 1 and index 11 is bit 2048, so reordering or
    ''' inserting names moves every column onto a different right.
    ''' </summary>
    Private Shared ReadOnly RightNames() As String = {"项目属性", "人工单价", "材料单价", "配合比单价", "机械单价", "取费管理", _
        "补充定额", "工程量清单", "中间单价", "计日工单价", "工料机汇总", "报表管理"}

    ''' <summary>
    ''' Holds the user rows shown in the grid and is also passed to AddItemUser, which adds rows to
    ''' the same table.
    ''' </summary>
    Private m_data As ItemUser

    Public Sub New(ByVal conn As SqlConnection)
        MyBase.New()
        InitializeComponent()
        m_data = New ItemUser(conn)

        WinUtility.SetGridFace(m_Grid, True)
        m_Grid.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        ' The name column, then one check column per right: 2 + 12 = 14 columns.
        m_Grid.Cols.Count = GColFirstRight + RightNames.Length
        m_Grid.Rows.Count = 1
        m_Grid(0, GColName) = "用户名"
        m_Grid.Cols(GColName).AllowEditing = False
        For i As Integer = 0 To RightNames.Length - 1
            m_Grid(0, GColFirstRight + i) = RightNames(i)
            m_Grid.Cols(GColFirstRight + i).DataType = GetType(Boolean)
        Next
        For Each dr As DataRow In m_data.MouduleTable.Rows
            AddRow(dr)
        Next
        m_Grid.AutoSizeCols()
        ' Set after AutoSizeCols so the auto sizing does not widen the header column.
        m_Grid.Cols(0).Width = 16
    End Sub

    ''' <summary>
    ''' Shows a user row of ItemUser.MouduleTable (AddItemUser calls it for each user it added).
    ''' </summary>
    Public Sub AddRow(ByVal dr As DataRow)
        Dim row As C1.Win.C1FlexGrid.Row = m_Grid.Rows.Add
        row.UserData = dr
        ShowRow(row)
    End Sub

    ''' <summary>
    ''' Rebuilds the checks from the DataRow's ability. Example: ability 5 = 1 + 4 checks 项目属性 and
    ''' 材料单价. It is called again after a rejected edit so the checks match the row's stored value.
    ''' </summary>
    Private Sub ShowRow(ByVal row As C1.Win.C1FlexGrid.Row)
        Dim dr As DataRow = CType(row.UserData, DataRow)
        Dim ability As Integer = CInt(dr(ItemUser.ColAbility))
        row(GColName) = dr(ItemUser.ColUserName)
        For i As Integer = 0 To RightNames.Length - 1
            row(GColFirstRight + i) = (ability And (1 << i)) <> 0
        Next
    End Sub

    ''' <summary>
    ''' Edits left of the right columns are ignored. Example: ability 7 and unticking column 3 gives
    ''' bit 1 &lt;&lt; 1 = 2 and 7 And Not 2 = 5; ticking column 4 gives 7 Or 4 = 7.
    ''' </summary>
    Private Sub m_Grid_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_Grid.AfterEdit
        If e.Col < GColFirstRight Then Return
        Dim row As C1.Win.C1FlexGrid.Row = m_Grid.Rows(e.Row)
        Dim dr As DataRow = CType(row.UserData, DataRow)
        Dim bit As Integer = 1 << (e.Col - GColFirstRight)
        Dim ability As Integer = CInt(dr(ItemUser.ColAbility))
        If CBool(m_Grid(e.Row, e.Col)) Then
            ability = ability Or bit
        Else
            ability = ability And Not bit
        End If
        dr(ItemUser.ColAbility) = ability
        ' A failed write comes back as errors on the row; after ParseError handles them, ShowRow
        ' repaints the checks from the row's ability as it then stands.
        If dr.HasErrors Then
            ErrorUtility.ParseError(dr, m_data, DataRowAction.Change, True)
            ShowRow(row)
        End If
    End Sub

    ''' <summary>
    ''' Passing Me lets AddItemUser call AddRow for each user it adds.
    ''' </summary>
    Private Sub ButtonAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonAdd.Click
        Dim dlg As New AddItemUser(m_data, Me)
        dlg.ShowDialog()
    End Sub

    Private Sub ButtonDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonDelete.Click
        ' Nothing happens unless the current row is a data row.
        If m_Grid.Row < m_Grid.Rows.Fixed Then Return
        Dim dr As DataRow = CType(m_Grid.Rows(m_Grid.Row).UserData, DataRow)
        dr.Delete()
        ' If the delete failed, the grid row stays; it is removed only when the row has no errors.
        If dr.HasErrors Then
            ErrorUtility.ParseError(dr, m_data, DataRowAction.Delete, False)
        Else
            m_Grid.Rows.Remove(m_Grid.Row)
        End If
    End Sub

    Private Sub m_Grid_SelChange(ByVal sender As Object, ByVal e As EventArgs) Handles m_Grid.SelChange
        ' The delete button is enabled only while a data row is current; it starts disabled.
        ButtonDelete.Enabled = m_Grid.Row >= m_Grid.Rows.Fixed
    End Sub

    Friend WithEvents m_Grid As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents ButtonAdd As System.Windows.Forms.Button
    Friend WithEvents ButtonDelete As System.Windows.Forms.Button
    Friend WithEvents ButtonClose As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.m_Grid = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.ButtonAdd = New System.Windows.Forms.Button
        Me.ButtonDelete = New System.Windows.Forms.Button
        Me.ButtonClose = New System.Windows.Forms.Button
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.m_Grid.Location = New System.Drawing.Point(10, 10)
        Me.m_Grid.Name = "m_Grid"
        Me.m_Grid.Size = New System.Drawing.Size(620, 300)
        Me.m_Grid.TabIndex = 0
        Me.ButtonAdd.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonAdd.Location = New System.Drawing.Point(373, 320)
        Me.ButtonAdd.TabIndex = 1
        Me.ButtonAdd.Text = "添加用户"
        Me.ButtonDelete.Enabled = False
        Me.ButtonDelete.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonDelete.Location = New System.Drawing.Point(464, 320)
        Me.ButtonDelete.TabIndex = 2
        Me.ButtonDelete.Text = "删除用户"
        Me.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonClose.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonClose.Location = New System.Drawing.Point(555, 320)
        Me.ButtonClose.TabIndex = 3
        Me.ButtonClose.Text = "关闭(&C)"
        Me.CancelButton = Me.ButtonClose
        Me.ClientSize = New System.Drawing.Size(640, 354)
        Me.Controls.Add(Me.m_Grid)
        Me.Controls.Add(Me.ButtonAdd)
        Me.Controls.Add(Me.ButtonDelete)
        Me.Controls.Add(Me.ButtonClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ItemUserDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "项目用户管理"
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub
End Class
