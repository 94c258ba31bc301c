<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCellModel
    Inherits WaterCost.Win.InheritsForms

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerStepThrough()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    Friend WithEvents PanelRight As System.Windows.Forms.Panel
    Friend WithEvents m_Grid As AxCELL50Lib.AxCell
    Friend WithEvents SplitterV As System.Windows.Forms.Splitter
    Friend WithEvents PanelLeft As System.Windows.Forms.Panel
    Friend WithEvents m_Flex As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents TextBoxMemo As System.Windows.Forms.TextBox
    Friend WithEvents Splitter1H As System.Windows.Forms.Splitter
    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmCellModel))
        Me.PanelRight = New System.Windows.Forms.Panel
        Me.m_Grid = New AxCELL50Lib.AxCell
        Me.SplitterV = New System.Windows.Forms.Splitter
        Me.PanelLeft = New System.Windows.Forms.Panel
        Me.m_Flex = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.Splitter1H = New System.Windows.Forms.Splitter
        Me.TextBoxMemo = New System.Windows.Forms.TextBox
        Me.PanelRight.SuspendLayout()
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelLeft.SuspendLayout()
        CType(Me.m_Flex, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelRight
        '
        Me.PanelRight.Controls.Add(Me.m_Grid)
        Me.PanelRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelRight.Location = New System.Drawing.Point(228, 0)
        Me.PanelRight.Name = "PanelRight"
        Me.PanelRight.Size = New System.Drawing.Size(388, 438)
        Me.PanelRight.TabIndex = 5
        '
        'm_Grid
        '
        Me.m_Grid.ContainingControl = Me
        Me.m_Grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_Grid.Enabled = True
        Me.m_Grid.Location = New System.Drawing.Point(0, 0)
        Me.m_Grid.Name = "m_Grid"
        Me.m_Grid.OcxState = CType(resources.GetObject("m_Grid.OcxState"), System.Windows.Forms.AxHost.State)
        Me.m_Grid.Size = New System.Drawing.Size(388, 438)
        Me.m_Grid.TabIndex = 0
        '
        'SplitterV
        '
        Me.SplitterV.Location = New System.Drawing.Point(225, 0)
        Me.SplitterV.Name = "SplitterV"
        Me.SplitterV.Size = New System.Drawing.Size(3, 438)
        Me.SplitterV.TabIndex = 4
        Me.SplitterV.TabStop = False
        '
        'PanelLeft
        '
        Me.PanelLeft.Controls.Add(Me.m_Flex)
        Me.PanelLeft.Controls.Add(Me.Splitter1H)
        Me.PanelLeft.Controls.Add(Me.TextBoxMemo)
        Me.PanelLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelLeft.Location = New System.Drawing.Point(0, 0)
        Me.PanelLeft.Name = "PanelLeft"
        Me.PanelLeft.Size = New System.Drawing.Size(225, 438)
        Me.PanelLeft.TabIndex = 3
        '
        'm_Flex
        '
        Me.m_Flex.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_Flex.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_Flex.Location = New System.Drawing.Point(0, 0)
        Me.m_Flex.Name = "m_Flex"
        Me.m_Flex.Rows.DefaultSize = 18
        Me.m_Flex.Size = New System.Drawing.Size(225, 249)
        Me.m_Flex.TabIndex = 0
        '
        'Splitter1H
        '
        Me.Splitter1H.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Splitter1H.Location = New System.Drawing.Point(0, 249)
        Me.Splitter1H.Name = "Splitter1H"
        Me.Splitter1H.Size = New System.Drawing.Size(225, 3)
        Me.Splitter1H.TabIndex = 2
        Me.Splitter1H.TabStop = False
        '
        'TextBoxMemo
        '
        Me.TextBoxMemo.BackColor = System.Drawing.Color.White
        Me.TextBoxMemo.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TextBoxMemo.Location = New System.Drawing.Point(0, 252)
        Me.TextBoxMemo.Multiline = True
        Me.TextBoxMemo.Name = "TextBoxMemo"
        Me.TextBoxMemo.ReadOnly = True
        Me.TextBoxMemo.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TextBoxMemo.Size = New System.Drawing.Size(225, 186)
        Me.TextBoxMemo.TabIndex = 1
        Me.TextBoxMemo.Text = ""
        '
        'frmCellModel
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(616, 438)
        Me.Controls.Add(Me.PanelRight)
        Me.Controls.Add(Me.SplitterV)
        Me.Controls.Add(Me.PanelLeft)
        Me.MinimizeBox = False
        Me.Name = "frmCellModel"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "报表模板管理"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.PanelRight.ResumeLayout(False)
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelLeft.ResumeLayout(False)
        CType(Me.m_Flex, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
