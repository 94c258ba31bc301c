<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StepInDlg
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
    Friend WithEvents ProgressBarIn As System.Windows.Forms.ProgressBar

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ProgressBarIn = New System.Windows.Forms.ProgressBar
        Me.LabelDescription = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'ProgressBarIn
        '
        Me.ProgressBarIn.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ProgressBarIn.Location = New System.Drawing.Point(5, 25)
        Me.ProgressBarIn.Maximum = 1090
        Me.ProgressBarIn.Name = "ProgressBarIn"
        Me.ProgressBarIn.Size = New System.Drawing.Size(426, 22)
        Me.ProgressBarIn.TabIndex = 0
        '
        'LabelDescription
        '
        Me.LabelDescription.Location = New System.Drawing.Point(11, 6)
        Me.LabelDescription.Name = "LabelDescription"
        Me.LabelDescription.Size = New System.Drawing.Size(411, 11)
        Me.LabelDescription.TabIndex = 1
        Me.LabelDescription.Text = "新建项目,初始化项目数据...."
        '
        'StepInDlg
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(436, 52)
        Me.Controls.Add(Me.LabelDescription)
        Me.Controls.Add(Me.ProgressBarIn)
        Me.Cursor = System.Windows.Forms.Cursors.AppStarting
        Me.DockPadding.Bottom = 5
        Me.DockPadding.Left = 5
        Me.DockPadding.Right = 5
        Me.DockPadding.Top = 25
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "StepInDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LabelDescription As System.Windows.Forms.Label

End Class
