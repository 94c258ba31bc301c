<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EditOneNumDlg
    Inherits WaterCost.Win.InheritsForms

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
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

    Friend WithEvents m_Grid As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents PanelRight As System.Windows.Forms.Panel
    Friend WithEvents LabelDescription As System.Windows.Forms.Label
    Friend WithEvents ButtonEdit As System.Windows.Forms.Button
    Friend WithEvents ButtoClose As System.Windows.Forms.Button
    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(EditOneNumDlg))
        Me.m_Grid = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.LabelDescription = New System.Windows.Forms.Label
        Me.PanelRight = New System.Windows.Forms.Panel
        Me.ButtoClose = New System.Windows.Forms.Button
        Me.ButtonEdit = New System.Windows.Forms.Button
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelRight.SuspendLayout()
        Me.SuspendLayout()
        '
        'm_Grid
        '
        Me.m_Grid.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_Grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_Grid.Location = New System.Drawing.Point(0, 25)
        Me.m_Grid.Name = "m_Grid"
        Me.m_Grid.Rows.DefaultSize = 18
        Me.m_Grid.Size = New System.Drawing.Size(538, 383)
        Me.m_Grid.TabIndex = 0
        '
        'LabelDescription
        '
        Me.LabelDescription.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelDescription.Location = New System.Drawing.Point(0, 0)
        Me.LabelDescription.Name = "LabelDescription"
        Me.LabelDescription.Size = New System.Drawing.Size(631, 25)
        Me.LabelDescription.TabIndex = 1
        Me.LabelDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelRight
        '
        Me.PanelRight.Controls.Add(Me.ButtoClose)
        Me.PanelRight.Controls.Add(Me.ButtonEdit)
        Me.PanelRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.PanelRight.Location = New System.Drawing.Point(538, 25)
        Me.PanelRight.Name = "PanelRight"
        Me.PanelRight.Size = New System.Drawing.Size(93, 383)
        Me.PanelRight.TabIndex = 2
        '
        'ButtoClose
        '
        Me.ButtoClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtoClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtoClose.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtoClose.Location = New System.Drawing.Point(11, 329)
        Me.ButtoClose.Name = "ButtoClose"
        Me.ButtoClose.TabIndex = 1
        Me.ButtoClose.Text = "关闭(&C)"
        '
        'ButtonEdit
        '
        Me.ButtonEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonEdit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonEdit.Location = New System.Drawing.Point(11, 278)
        Me.ButtonEdit.Name = "ButtonEdit"
        Me.ButtonEdit.TabIndex = 0
        Me.ButtonEdit.Text = "修改(&E)"
        '
        'EditOneNumDlg
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.CancelButton = Me.ButtoClose
        Me.ClientSize = New System.Drawing.Size(631, 408)
        Me.Controls.Add(Me.m_Grid)
        Me.Controls.Add(Me.PanelRight)
        Me.Controls.Add(Me.LabelDescription)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(500, 360)
        Me.Name = "EditOneNumDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "机械调整系数"
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelRight.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
