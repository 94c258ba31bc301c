Partial Class PriceSetAll
    Inherits System.Windows.Forms.Form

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

    Friend WithEvents RbtnGetALL As System.Windows.Forms.RadioButton
    Friend WithEvents RbtnFeeAll As System.Windows.Forms.RadioButton
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents RbtnGiveALL As System.Windows.Forms.RadioButton
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents cboxAllFee As System.Windows.Forms.ComboBox
    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.RbtnGetALL = New System.Windows.Forms.RadioButton
        Me.RbtnFeeAll = New System.Windows.Forms.RadioButton
        Me.RbtnGiveALL = New System.Windows.Forms.RadioButton
        Me.cboxAllFee = New System.Windows.Forms.ComboBox
        Me.btnOK = New System.Windows.Forms.Button
        Me.BtnCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'RbtnGetALL
        '
        Me.RbtnGetALL.Checked = True
        Me.RbtnGetALL.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RbtnGetALL.Location = New System.Drawing.Point(24, 24)
        Me.RbtnGetALL.Name = "RbtnGetALL"
        Me.RbtnGetALL.Size = New System.Drawing.Size(184, 24)
        Me.RbtnGetALL.TabIndex = 0
        Me.RbtnGetALL.TabStop = True
        Me.RbtnGetALL.Text = "统一获取单价编辑权限"
        '
        'RbtnFeeAll
        '
        Me.RbtnFeeAll.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RbtnFeeAll.Location = New System.Drawing.Point(24, 88)
        Me.RbtnFeeAll.Name = "RbtnFeeAll"
        Me.RbtnFeeAll.TabIndex = 0
        Me.RbtnFeeAll.Text = "统一选择取费"
        '
        'RbtnGiveALL
        '
        Me.RbtnGiveALL.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RbtnGiveALL.Location = New System.Drawing.Point(24, 56)
        Me.RbtnGiveALL.Name = "RbtnGiveALL"
        Me.RbtnGiveALL.Size = New System.Drawing.Size(184, 24)
        Me.RbtnGiveALL.TabIndex = 1
        Me.RbtnGiveALL.Text = "统一撤销单价编辑权限"
        '
        'cboxAllFee
        '
        Me.cboxAllFee.Location = New System.Drawing.Point(184, 88)
        Me.cboxAllFee.Name = "cboxAllFee"
        Me.cboxAllFee.Size = New System.Drawing.Size(240, 20)
        Me.cboxAllFee.TabIndex = 2
        '
        'btnOK
        '
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(232, 128)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "确定"
        '
        'BtnCancel
        '
        Me.BtnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnCancel.Location = New System.Drawing.Point(344, 128)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.TabIndex = 4
        Me.BtnCancel.Text = "取消"
        '
        'PriceSetAll
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(458, 174)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.cboxAllFee)
        Me.Controls.Add(Me.RbtnGiveALL)
        Me.Controls.Add(Me.RbtnGetALL)
        Me.Controls.Add(Me.RbtnFeeAll)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PriceSetAll"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "统一设置单价"
        Me.ResumeLayout(False)

    End Sub

End Class
