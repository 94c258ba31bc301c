' Lets the user pick one of their items from a read-only grid and returns that item's database
' name. Construction fills the grid from ItemsList, keeping only entries that pass GetItemType for
' the user type, and stores each database name in the row's UserData. While the dialog is open, an
' Application.Idle handler enables OK only when the grid selection is valid. Double-click or OK
' copies the selected row's UserData into dbName and closes with DialogResult.OK.
Imports C1.Win.C1FlexGrid
Imports WaterCost.Module
Imports WaterCost.Win
Public Class dlgListReportManage
    Inherits InheritsForms

    Private m_Item As FormItem
    Private _itemList As New ItemsList
    ''' <summary>
    ''' Stays empty unless OK is accepted, so callers should read it only after DialogResult.OK.
    ''' </summary>
    Public dbName As String = ""

#Region " Windows 窗体设计器生成的代码 "

    Public Sub New(ByVal parent As FormItem)
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        m_Item = parent
        SpecialInitial()

    End Sub

#End Region

    Private Sub SpecialInitial()
        If Win.Setting.UITheme = UIConfig.UIThemeEnum.OfficeXP_Luna Then
            Me.BackColor = Color.WhiteSmoke
        End If

        WinUtility.SetGridFace(Me.ItemListGrid, True)
        With ItemListGrid
            ' Column 0 is the narrow row header, and column 3 holds a constant flag that is hidden
            ' by its zero width.
            .Cols.Count = 4
            .Cols(0).Width = 16
            .Cols(1).DataType = GetType(String)
            .Cols(1).Caption = "项目名称"
            .Cols(2).DataType = GetType(String)
            .Cols(2).Caption = "保存位置"
            .Cols(3).DataType = GetType(Integer)
            .Cols(3).Caption = "Itemtype"
            .Cols(3).Width = 0
            .AllowSorting = AllowSortingEnum.None
            .AllowEditing = False
            .SelectionMode = SelectionModeEnum.Row
            .FocusRect = FocusRectEnum.None
        End With

        '初始化工程列表
        Dim usertype As Integer = ADLL.U

        Dim gridRow As Row
        ' Keeps only the fixed header row, so data rows begin at index 1.
        ItemListGrid.Rows.Count = 1
        '得到排序后的列表
        Me._itemList.Open(FoundationConnstr.UserName)
        For i As Integer = 0 To _itemList.ItemNameList.Count - 1
            ' DBNameList and DBDirs are indexed in parallel with ItemNameList by i.
            If _itemList.GetItemType(_itemList.DBNameList(i), usertype, False) Then
                gridRow = ItemListGrid.Rows.Add
                ' The number comes from the row count after the add, so it runs 1, 2, 3 over kept
                ' entries only. If the second entry is skipped, the third shows as "2.".
                gridRow(1) = ItemListGrid.Rows.Count - 1 & "." & _itemList.ItemNameList(i)
                gridRow(2) = Me._itemList.DBDirs(i)
                gridRow.UserData = Me._itemList.DBNameList(i)
                gridRow(3) = 1
            End If
        Next

        ItemListGrid.AutoSizeCols()
        ' AutoSizeCols resizes every column, so the hidden column must be collapsed again.
        ItemListGrid.Cols(3).Width = 0
        ' The idle handler is removed on Closed so the application-wide event stops calling into
        ' this form.
        AddHandler Application.Idle, AddressOf UpdateState
    End Sub

    Private Sub UpdateState(ByVal sender As Object, ByVal e As EventArgs)
        Me.ButtonOk.Enabled = Me.ItemListGrid.Selection.IsValid
    End Sub

    Private Sub OpenItemDlg_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Closed
        RemoveHandler Application.Idle, AddressOf UpdateState
    End Sub

    Private Sub ListBoxItems_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        Call ButtonOk_Click(Nothing, Nothing)
    End Sub

    Private Sub ItemListGrid_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles ItemListGrid.DoubleClick
        Call ButtonOk_Click(Nothing, Nothing)
    End Sub

    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOk.Click
        ' Row is -1 when no row is current.
        If Me.ItemListGrid.Row < 0 Then Exit Sub
        If Me.ItemListGrid.Row >= Me.ItemListGrid.Rows.Count Then Exit Sub

        dbName = CStr(ItemListGrid.Rows(ItemListGrid.Row).UserData)

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

End Class
