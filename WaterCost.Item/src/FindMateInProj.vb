Imports C1.Win.C1FlexGrid
Imports WaterCost.Win

''' <summary>
''' Where a resource is used: the bill list rows (ProjTable.FindGLJInList) and the unit prices
''' (ProjPrice.FindMaterInPrice) whose rations contain it. Double-clicking a row shows it on the
''' project window's bill page.
''' </summary>
Public Class FindMateInProj
    Inherits WaterCost.Win.InheritsForms

    ''' <summary>
    ''' This is the project window that a double-click activates and navigates in.
    ''' </summary>
    Private m_Parent As FormItem

    Public Sub New(ByVal lists As DataTable, ByVal prices As DataTable, ByVal parent As FormItem)
        MyBase.New()
        InitializeComponent()
        m_Parent = parent
        SetGrid(m_GridList, lists)
        SetGrid(m_GridPrice, prices)
        ' The tab captions carry the row counts. For example, three list rows and no price rows
        ' give "清单 (3)" and "单价 (0)".
        PageList.Text = "清单 (" & lists.Rows.Count & ")"
        PagePrice.Text = "单价 (" & prices.Rows.Count & ")"
    End Sub

    ''' <summary>
    ''' The first two columns are the ids the double-click needs; they are hidden.
    ''' </summary>
    Private Sub SetGrid(ByVal grid As C1FlexGrid, ByVal table As DataTable)
        WinUtility.SetGridFace(grid, False)
        grid.SelectionMode = SelectionModeEnum.Row
        grid.DataSource = table
        ' The first two data columns hold the ids that Grid_DoubleClick reads as row(0) and
        ' row(1). It reads them from the bound DataRow, so hiding the columns loses nothing.
        grid.Cols(grid.Cols.Fixed).Visible = False
        grid.Cols(grid.Cols.Fixed + 1).Visible = False
        grid.AutoSizeCols()
        ' The width is set after AutoSizeCols so that the fixed column stays narrow.
        grid.Cols(0).Width = 16
    End Sub

    Private Sub Grid_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles m_GridList.DoubleClick, m_GridPrice.DoubleClick
        Dim grid As C1FlexGrid = CType(sender, C1FlexGrid)
        ' A double-click on the header row selects nothing.
        If grid.Row < grid.Rows.Fixed Then Return
        Dim row As DataRow = CType(grid.Rows(grid.Row).DataSource, DataRowView).Row
        m_Parent.Activate()
        ' The bill page is brought to the front before the row is selected, so the user sees the
        ' selection.
        m_Parent.TabControlItem.SelectedTab = m_Parent.PagePrice
        If grid Is m_GridList Then
            ' A bill list row needs both ids to be located, while a price needs only the first.
            m_Parent.m_priceCtr.SelList(row(0), row(1))
        Else
            m_Parent.m_priceCtr.SelPrice(row(0))
        End If
    End Sub

    Friend WithEvents m_GridList As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents m_GridPrice As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents PageList As System.Windows.Forms.TabPage
    Friend WithEvents PagePrice As System.Windows.Forms.TabPage

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim tab As New System.Windows.Forms.TabControl
        Me.PageList = New System.Windows.Forms.TabPage
        Me.PagePrice = New System.Windows.Forms.TabPage
        Me.m_GridList = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.m_GridPrice = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.SuspendLayout()
        Me.m_GridList.Name = "m_GridList"
        Me.m_GridList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_GridPrice.Name = "m_GridPrice"
        Me.m_GridPrice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PageList.Controls.Add(Me.m_GridList)
        Me.PagePrice.Controls.Add(Me.m_GridPrice)
        tab.Dock = System.Windows.Forms.DockStyle.Fill
        tab.TabPages.AddRange(New System.Windows.Forms.TabPage() {Me.PageList, Me.PagePrice})
        Me.ClientSize = New System.Drawing.Size(560, 320)
        Me.Controls.Add(tab)
        Me.Name = "FindMateInProj"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "在项目中查找"
        Me.ResumeLayout(False)
    End Sub
End Class
