' Dialog for maintaining system users in SystemUser.MouduleTable. Each grid row's UserData holds
' its DataRow, which ties grid edits, additions and deletions back to the table. Data column 2 is
' an integer of bit flags: 2 allows password change, 4 allows new items, and new users also get 1.
' The grid changes only when the DataRow reports no errors. An idle handler, registered on Load
' and removed on Closed, keeps the Delete button in step with the selection.
Imports WaterCost.Module
Imports WaterCost.Win

Public Class SysUserDlg
    Inherits WaterCost.Win.InheritsForms

    ''' <summary>
    ''' Grid column indexes begin at 1 because column 0 is the fixed row-header column.
    ''' </summary>
    Private Const GColName As Integer = 1
    Private Const GColCanChange As Integer = 2
    Private Const GColCanNewItem As Integer = 3
    Private Const GColMemo As Integer = 4

    Private m_data As SystemUser

    '构造函数
#Region " 构造函数 "
    Public Sub New()
        MyBase.New()

        InitializeComponent()

        SpecialInitial()
    End Sub
#End Region

#Region " 初始化界面 - Grid "
    Private Sub SpecialInitial()
        WinUtility.SetGridFace(Me.m_Grid, True)
        Me.m_Grid.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.m_Grid.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        ' Leaves one fixed column and one header row, so the four Cols.Add calls return indexes 1
        ' to 4, matching the constants.
        Me.m_Grid.Cols.Count = 1
        Me.m_Grid.Rows.Count = 1

        Dim col As C1.Win.C1FlexGrid.Column = Me.m_Grid.Cols.Add
        col.DataType = GetType(String)
        col.Caption = "用户名"
        col.AllowEditing = False

        col = Me.m_Grid.Cols.Add
        col.DataType = GetType(Boolean)
        col.Caption = "允许修改口令"

        col = Me.m_Grid.Cols.Add
        col.DataType = GetType(Boolean)
        col.Caption = "允许新建项目"

        col = Me.m_Grid.Cols.Add
        col.DataType = GetType(String)
        col.Caption = "备注"

        m_data = New SystemUser
        Dim dr As DataRow
        Dim row As C1.Win.C1FlexGrid.Row
        For Each dr In m_data.MouduleTable.Rows
            row = Me.m_Grid.Rows.Add
            row(GColName) = dr(0)
            ' A flags value of 6 shows both boxes ticked, while 2 ticks only the password box.
            row(GColCanChange) = (CType(dr(2), Integer) And 2) <> 0
            row(GColCanNewItem) = (CType(dr(2), Integer) And 4) <> 0
            row(GColMemo) = dr(3)
            ' AfterEdit and ButtonDelete_Click find the DataRow through this link.
            row.UserData = dr
        Next

        Me.m_Grid.AutoSizeCols()
        Me.m_Grid.Cols(0).Width = 16

    End Sub
#End Region

#Region " 窗体事件 "
    '注册窗体的控制，当空闲时发生
    Private Sub SysUserDlg_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Setting.UITheme = UIConfig.UIThemeEnum.OfficeXP Then
            Me.BackColor = Color.WhiteSmoke
        End If
        ' Application.Idle is a static event, so the handler must be removed on Closed or the
        ' closed form keeps receiving calls.
        AddHandler Application.Idle, AddressOf UpdateButtons
    End Sub
    Private Sub UpdateButtons(ByVal sender As Object, ByVal e As EventArgs)

        ' Enables Delete only when the cursor is on a data row, not the header row or no row.
        If Me.m_Grid.Row >= Me.m_Grid.Rows.Fixed AndAlso Me.m_Grid.Row < Me.m_Grid.Rows.Count Then
            Me.ButtonDelete.Enabled = True
        Else
            Me.ButtonDelete.Enabled = False
        End If


    End Sub
    '注销窗体的控制
    Private Sub SysUserDlg_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed

        RemoveHandler Application.Idle, AddressOf UpdateButtons

    End Sub
#End Region

#Region " Grid 事件 "
    Private Sub m_Grid_AfterEdit(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_Grid.AfterEdit
        Dim dr As DataRow
        Dim row As C1.Win.C1FlexGrid.Row = Me.m_Grid.Rows(e.Row)
        dr = CType(row.UserData, DataRow)

        dr.BeginEdit()
        Select Case e.Col
            ' Both checkbox cases write data column 2, the flags column, through the GColCanChange
            ' index. For example, flags 5 with the box ticked become 5 Or 2 = 7, and unticking
            ' turns 7 back into 5.
            Case GColCanChange
                If CBool(m_Grid(e.Row, e.Col)) Then
                    dr(GColCanChange) = CInt(dr(GColCanChange)) Or 2
                Else
                    dr(GColCanChange) = CInt(dr(GColCanChange)) And (Not 2)
                End If
            Case GColCanNewItem
                If CBool(m_Grid(e.Row, e.Col)) Then
                    dr(GColCanChange) = CInt(dr(GColCanChange)) Or 4
                Else
                    dr(GColCanChange) = CInt(dr(GColCanChange)) And (Not 4)
                End If
            Case GColMemo
                ' The memo is data column 3, one less than its grid column.
                dr(GColMemo - 1) = m_Grid(e.Row, e.Col)
        End Select
        dr.EndEdit()
    End Sub
#End Region

#Region " 按钮 "
    Private Sub ButtonAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonAdd.Click
        Dim dlg As New NewSysUserDlg
        If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' Ticking both boxes gives 1 Or 2 Or 4 = 7.
            Dim newValue As Integer = 1
            If dlg.CheckBoxChangePass.Checked Then newValue = newValue Or 2
            If dlg.CheckBoxNewItem.Checked Then newValue = newValue Or 4

            Dim dr As DataRow = m_data.GetNextEmptyRow
            dr(0) = dlg.TextBoxUserName.Text
            dr(1) = dlg.PassWord
            dr(3) = dlg.TextBoxMemo.Text
            dr(2) = newValue

            m_data.MouduleTable.Rows.Add(dr)
            ' A grid row appears only if the DataRow has no errors after being added; otherwise
            ' ParseError reports it as an Add.
            If dr.HasErrors Then
                ErrorUtility.ParseError(dr, m_data, DataRowAction.Add, False)
            Else
                Dim row As C1.Win.C1FlexGrid.Row = Me.m_Grid.Rows.Add
                row(GColName) = dr(0)
                row(GColCanChange) = (CType(dr(2), Integer) And 2) <> 0
                row(GColCanNewItem) = (CType(dr(2), Integer) And 4) <> 0
                row(GColMemo) = dr(3)
                row.UserData = dr
            End If
        End If

    End Sub
    Private Sub ButtonDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonDelete.Click

        Dim UserName As String
        ' The name is read from the current grid row, which UpdateButtons ensures is a data row.
        UserName = m_Grid(m_Grid.Row, GColName).ToString
        ' The row is deleted only when UserLoginIn returns True and RemoveUser succeeds. If
        ' RemoveUser fails, UserLoginOut is called and the row is kept.
        If Not ItemModule.UserLoginIn(UserName) Then
            Resource.ShowMessage("USER_LOGIN_NOTDELETE", UserName)
        ElseIf Not ItemsList.RemoveUser(UserName) Then
            Resource.ShowMessage("USER_HAVEITEM_NOTDELETE", UserName)
            ItemModule.UserLoginOut(UserName)
        Else
            Dim dr As DataRow
            dr = CType(Me.m_Grid.Rows(Me.m_Grid.Row).UserData, DataRow)
            ' Marks the row deleted; the grid row is removed only if no errors result.
            dr.Delete()
            If dr.HasErrors Then
                ErrorUtility.ParseError(dr, m_data, DataRowAction.Delete, False)
            Else
                Me.m_Grid.Rows.Remove(Me.m_Grid.Row)
            End If
            ' Releases the login taken at the start, whether or not the delete produced errors.
            ItemModule.UserLoginOut(UserName)
        End If
    End Sub
#End Region
End Class
