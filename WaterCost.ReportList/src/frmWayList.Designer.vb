Partial Class frmWayList
    Inherits WaterCost.Win.InheritsForms

    'Form 重写 Dispose，以清理组件列表。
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

    Friend WithEvents labletitle As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents NumericUpDown As System.Windows.Forms.NumericUpDown
    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.labletitle = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.NumericUpDown = New System.Windows.Forms.NumericUpDown
        CType(Me.NumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'labletitle
        '
        Me.labletitle.Location = New System.Drawing.Point(16, 16)
        Me.labletitle.Name = "labletitle"
        Me.labletitle.Size = New System.Drawing.Size(104, 24)
        Me.labletitle.TabIndex = 1
        Me.labletitle.Text = "输出项目级别为"
        '
        'btnOK
        '
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(176, 96)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "确定"
        '
        'NumericUpDown
        '
        Me.NumericUpDown.Location = New System.Drawing.Point(56, 56)
        Me.NumericUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown.Name = "NumericUpDown"
        Me.NumericUpDown.TabIndex = 0
        Me.NumericUpDown.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'frmWayList
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(282, 136)
        Me.Controls.Add(Me.NumericUpDown)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.labletitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmWayList"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "项目级别"
        CType(Me.NumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
