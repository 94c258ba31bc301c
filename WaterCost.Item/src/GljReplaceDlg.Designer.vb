Option Strict Off
Option Explicit On

Partial Class GljReplaceDlg
#Region "代码设计器生成的代码"
    Inherits WaterCost.Win.InheritsForms
	Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents ButtonDelete As System.Windows.Forms.Button
    Friend WithEvents CheckBoxSaveMap As System.Windows.Forms.CheckBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents m_Grid As C1.Win.C1FlexGrid.C1FlexGrid

    '窗体重写 Dispose，以清理组件列表。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以用 Windows 窗体设计器修改它。  不要使用
    '代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.PanelTop = New System.Windows.Forms.Panel
        Me.m_Grid = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.ButtonDelete = New System.Windows.Forms.Button
        Me.ButtonOk = New System.Windows.Forms.Button
        Me.CheckBoxSaveMap = New System.Windows.Forms.CheckBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.PanelTop.SuspendLayout()
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.Controls.Add(Me.m_Grid)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Location = New System.Drawing.Point(10, 10)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(644, 322)
        Me.PanelTop.TabIndex = 1
        '
        'm_Grid
        '
        Me.m_Grid.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_Grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_Grid.Location = New System.Drawing.Point(0, 0)
        Me.m_Grid.Name = "m_Grid"
        Me.m_Grid.Rows.DefaultSize = 18
        Me.m_Grid.Size = New System.Drawing.Size(644, 322)
        Me.m_Grid.TabIndex = 0
        '
        'ButtonDelete
        '
        Me.ButtonDelete.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonDelete.Location = New System.Drawing.Point(459, 342)
        Me.ButtonDelete.Name = "ButtonDelete"
        Me.ButtonDelete.Size = New System.Drawing.Size(90, 23)
        Me.ButtonDelete.TabIndex = 4
        Me.ButtonDelete.Text = "删除(&D)"
        '
        'ButtonOk
        '
        Me.ButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonOk.Location = New System.Drawing.Point(360, 342)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(90, 23)
        Me.ButtonOk.TabIndex = 3
        Me.ButtonOk.Text = "确定(&O)"
        '
        'CheckBoxSaveMap
        '
        Me.CheckBoxSaveMap.Checked = True
        Me.CheckBoxSaveMap.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxSaveMap.Location = New System.Drawing.Point(28, 342)
        Me.CheckBoxSaveMap.Name = "CheckBoxSaveMap"
        Me.CheckBoxSaveMap.Size = New System.Drawing.Size(309, 24)
        Me.CheckBoxSaveMap.TabIndex = 5
        Me.CheckBoxSaveMap.Text = "保存人材机替换方式,下次替换使用相同的映射关系"
        '
        'Button1
        '
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button1.Location = New System.Drawing.Point(558, 341)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(84, 24)
        Me.Button1.TabIndex = 6
        Me.Button1.Text = "删除映射"
        '
        'GljReplaceDlg
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(664, 379)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.CheckBoxSaveMap)
        Me.Controls.Add(Me.ButtonDelete)
        Me.Controls.Add(Me.ButtonOk)
        Me.Controls.Add(Me.PanelTop)
        Me.DockPadding.All = 10
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "GljReplaceDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "替换人材机"
        Me.PanelTop.ResumeLayout(False)
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
