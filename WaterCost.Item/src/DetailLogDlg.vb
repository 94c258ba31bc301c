Imports C1.Win.C1FlexGrid
Imports WaterCost.Module
Imports WaterCost.Win

''' <summary>
''' The change log of the current ration's lines: edited, replaced and deleted lines, each page
''' with its values before and after. "恢复" undoes the change of the selected lines; a deleted line
''' can also be removed for good.
''' </summary>
Public Class DetailLogDlg
    Inherits WaterCost.Win.InheritsForms

    Private m_Detail As ProjRationDetail

    Public Sub New(ByVal detail As ProjRationDetail, ByVal image As Image)
        MyBase.New()
        InitializeComponent()
        m_Detail = detail
        ButtonRestore.Image = image
        ButtonRestore.ImageAlign = ContentAlignment.MiddleLeft
        ' All three grids get the same look; RowRange lets several lines be restored or removed at
        ' once, and sorting stays off.
        For Each grid As C1FlexGrid In New C1FlexGrid() {m_GridEdit, m_GridReplace, m_GridDelete}
            WinUtility.SetGridFace(grid, False)
            grid.SelectionMode = SelectionModeEnum.RowRange
            grid.AllowSorting = AllowSortingEnum.None
        Next
        LoadLogs()
    End Sub

    ''' <summary>
    ''' Called again after each restore or removal to show the logs anew.
    ''' </summary>
    Private Sub LoadLogs()
        SetGrid(m_GridEdit, m_Detail.GetEditLog, ProjRationDetail.ELogCaptions1, ProjRationDetail.ELogCaptions2)
        SetGrid(m_GridReplace, m_Detail.GetReplaceLog, ProjRationDetail.RLogCaptions1, ProjRationDetail.RLogCaptions2)
        SetGrid(m_GridDelete, m_Detail.GetDeleteLog, ProjRationDetail.DLogCaptions, Nothing)
    End Sub

    ''' <summary>
    ''' With a second caption line the grid gets two header rows.
    ''' </summary>
    Private Sub SetGrid(ByVal grid As C1FlexGrid, ByVal table As DataTable, ByVal captions1 As String, ByVal captions2 As String)
        grid.Rows.Fixed = If(captions2 Is Nothing, 1, 2)
        grid.DataSource = table
        ' Captions are split on |, one per grid column counting the fixed column 0: a three-column
        ' grid needs at least three parts, like a|b|c.
        Dim c1() As String = captions1.Split("|"c)
        For i As Integer = 0 To grid.Cols.Count - 1
            grid(0, i) = c1(i)
            If captions2 IsNot Nothing Then grid(1, i) = captions2.Split("|"c)(i)
        Next
        grid.Cols(grid.Cols.Fixed).Visible = False
        grid.AutoSizeCols()
        ' Set after AutoSizeCols so this width is not autosized.
        grid.Cols(0).Width = 16
    End Sub

    Private Sub ButtonRestore_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonRestore.Click, ButtonRemove.Click
        ' Each tab page holds only its grid, added in InitializeComponent, so Controls(0) is the
        ' grid of the tab shown.
        Dim grid As C1FlexGrid = CType(TabControlLog.SelectedTab.Controls(0), C1FlexGrid)
        If grid.Row < grid.Rows.Fixed Then Return
        ' Only removing for good asks for confirmation.
        If sender Is ButtonRemove AndAlso Not Resource.ShowYesNo("SURE_DELETE", True) Then Return
        For r As Integer = grid.Selection.TopRow To grid.Selection.BottomRow
            ' A selection reaching into the header rows skips them.
            If r < grid.Rows.Fixed Then Continue For
            Dim row As DataRow = CType(grid.Rows(r).DataSource, DataRowView).Row
            If grid Is m_GridEdit Then
                ' An edit log row is handed over whole; replace and delete logs pass only their
                ' GljId.
                m_Detail.ELogUpdateRow(row)
            ElseIf grid Is m_GridReplace Then
                m_Detail.RLogRestroe(row(ProjRationDetail.RLogColGljId))
            ElseIf sender Is ButtonRemove Then
                m_Detail.DLogDelete(row(ProjRationDetail.DLogColGljId))
            Else
                m_Detail.DLogRestroe(row(ProjRationDetail.DLogColGljId))
            End If
        Next
        LoadLogs()
    End Sub

    Private Sub TabControlLog_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TabControlLog.SelectedIndexChanged
        ' Index 2 is the delete page, the only one where lines can be removed for good.
        ButtonRemove.Enabled = TabControlLog.SelectedIndex = 2
    End Sub

    Friend WithEvents TabControlLog As System.Windows.Forms.TabControl
    Friend WithEvents m_GridEdit As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents m_GridReplace As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents m_GridDelete As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents ButtonRestore As System.Windows.Forms.Button
    Friend WithEvents ButtonRemove As System.Windows.Forms.Button
    Friend WithEvents ButtonClose As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.TabControlLog = New System.Windows.Forms.TabControl
        Me.m_GridEdit = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.m_GridReplace = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.m_GridDelete = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.ButtonRestore = New System.Windows.Forms.Button
        Me.ButtonRemove = New System.Windows.Forms.Button
        Me.ButtonClose = New System.Windows.Forms.Button
        Me.SuspendLayout()
        Dim titles() As String = {"修改", "替换", "删除"}
        Dim grids() As C1.Win.C1FlexGrid.C1FlexGrid = {Me.m_GridEdit, Me.m_GridReplace, Me.m_GridDelete}
        For i As Integer = 0 To 2
            Dim page As New System.Windows.Forms.TabPage(titles(i))
            grids(i).Dock = System.Windows.Forms.DockStyle.Fill
            page.Controls.Add(grids(i))
            Me.TabControlLog.TabPages.Add(page)
        Next
        Me.TabControlLog.SetBounds(10, 10, 580, 300)
        Me.TabControlLog.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Dim buttons() As System.Windows.Forms.Button = {Me.ButtonRestore, Me.ButtonRemove, Me.ButtonClose}
        Dim texts() As String = {"恢复(&R)", "彻底删除(&D)", "关闭(&C)"}
        For i As Integer = 0 To 2
            buttons(i).SetBounds(334 + i * 86, 320, 80, 25)
            buttons(i).Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
            buttons(i).TabIndex = i + 1
            buttons(i).Text = texts(i)
        Next
        Me.ButtonRemove.Enabled = False
        Me.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton = Me.ButtonClose
        Me.ClientSize = New System.Drawing.Size(600, 355)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.TabControlLog, Me.ButtonRestore, Me.ButtonRemove, Me.ButtonClose})
        Me.Name = "DetailLogDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "人材机修改记录"
        Me.ResumeLayout(False)
    End Sub
End Class
