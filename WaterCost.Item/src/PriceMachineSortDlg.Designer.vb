Partial Class PriceMachineSortDlg
    Inherits WaterCost.Win.InheritsForms

    '窗体重写 Dispose，以清理组件列表。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ButtonClose As System.Windows.Forms.Button
    Friend WithEvents PanelButtom As System.Windows.Forms.Panel
    Friend WithEvents m_Grid As C1.Win.C1FlexGrid.C1FlexGrid
    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ButtonClose = New System.Windows.Forms.Button
        Me.m_Grid = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.PanelButtom = New System.Windows.Forms.Panel
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelButtom.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonClose
        '
        Me.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonClose.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonClose.Location = New System.Drawing.Point(339, 10)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.Size = New System.Drawing.Size(93, 23)
        Me.ButtonClose.TabIndex = 1
        Me.ButtonClose.Text = "关闭(&C)"
        '
        'm_Grid
        '
        Me.m_Grid.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_Grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_Grid.Location = New System.Drawing.Point(10, 10)
        Me.m_Grid.Name = "m_Grid"
        Me.m_Grid.Rows.DefaultSize = 18
        Me.m_Grid.Size = New System.Drawing.Size(434, 327)
        Me.m_Grid.TabIndex = 2
        '
        'PanelButtom
        '
        Me.PanelButtom.Controls.Add(Me.ButtonClose)
        Me.PanelButtom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelButtom.Location = New System.Drawing.Point(10, 303)
        Me.PanelButtom.Name = "PanelButtom"
        Me.PanelButtom.Size = New System.Drawing.Size(434, 34)
        Me.PanelButtom.TabIndex = 3
        '
        'PriceMachineSortDlg
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(454, 347)
        Me.Controls.Add(Me.PanelButtom)
        Me.Controls.Add(Me.m_Grid)
        Me.DockPadding.All = 10
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PriceMachineSortDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "设置机械调整系数"
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelButtom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
