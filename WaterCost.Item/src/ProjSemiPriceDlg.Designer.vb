Partial Class ProjSemiPriceDlg

    'Windows 窗体设计器需要
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents VEditBoxName As WaterCost.Win.VEditBox
    Friend WithEvents VEditBoxMemo As WaterCost.Win.VEditBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents VEditBoxGljCode As WaterCost.Win.VEditBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents VEditBox1 As WaterCost.Win.VEditBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.VEditBoxName = New WaterCost.Win.VEditBox
        Me.VEditBoxMemo = New WaterCost.Win.VEditBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.VEditBoxGljCode = New WaterCost.Win.VEditBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.VEditBox1 = New WaterCost.Win.VEditBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.PanelMain.SuspendLayout()
        Me.SuspendLayout()
        'PanelMain
        Me.PanelMain.Controls.Add(Me.VEditBoxGljCode)
        Me.PanelMain.Controls.Add(Me.VEditBoxName)
        Me.PanelMain.Controls.Add(Me.VEditBox1)
        Me.PanelMain.Controls.Add(Me.VEditBoxMemo)
        Me.PanelMain.Name = "PanelMain"
        'CheckBoxAdd
        Me.CheckBoxAdd.Name = "CheckBoxAdd"
        Me.CheckBoxAdd.TabIndex = 0
        'Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.TabIndex = 2
        'SaveAdd
        Me.SaveAdd.Name = "SaveAdd"
        Me.SaveAdd.TabIndex = 1
        'VEditBoxName
        Me.VEditBoxName.Location = New System.Drawing.Point(8, 41)
        Me.VEditBoxName.MaxLength = 50
        Me.VEditBoxName.Multiline = True
        Me.VEditBoxName.Name = "VEditBoxName"
        Me.VEditBoxName.Size = New System.Drawing.Size(255, 33)
        Me.VEditBoxName.TabIndex = 1
        Me.VEditBoxName.Text = ""
        Me.VEditBoxName.XKey = "名称"
        Me.VEditBoxName.XRowIndex = 1
        'VEditBoxMemo
        Me.VEditBoxMemo.Location = New System.Drawing.Point(7, 134)
        Me.VEditBoxMemo.MaxLength = 250
        Me.VEditBoxMemo.Multiline = True
        Me.VEditBoxMemo.Name = "VEditBoxMemo"
        Me.VEditBoxMemo.Size = New System.Drawing.Size(255, 52)
        Me.VEditBoxMemo.TabIndex = 4
        Me.VEditBoxMemo.Text = ""
        Me.VEditBoxMemo.XCanEmpty = True
        Me.VEditBoxMemo.XKey = "备注"
        Me.VEditBoxMemo.XRowIndex = 11
        'Label4
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label4.Location = New System.Drawing.Point(74, 169)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(26, 16)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "备注"
        'Label2
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Location = New System.Drawing.Point(74, 80)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(26, 16)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "名称"
        'VEditBoxGljCode
        Me.VEditBoxGljCode.Location = New System.Drawing.Point(7, 7)
        Me.VEditBoxGljCode.MaxLength = 20
        Me.VEditBoxGljCode.Name = "VEditBoxGljCode"
        Me.VEditBoxGljCode.Size = New System.Drawing.Size(99, 21)
        Me.VEditBoxGljCode.TabIndex = 0
        Me.VEditBoxGljCode.Text = ""
        Me.VEditBoxGljCode.XKey = "代号"
        Me.VEditBoxGljCode.XRefresh = False
        Me.VEditBoxGljCode.XRowIndex = 0
        'Label1
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Location = New System.Drawing.Point(73, 43)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(27, 16)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "代号"
        'VEditBox1
        Me.VEditBox1.Location = New System.Drawing.Point(7, 87)
        Me.VEditBox1.MaxLength = 250
        Me.VEditBox1.Multiline = True
        Me.VEditBox1.Name = "VEditBox1"
        Me.VEditBox1.Size = New System.Drawing.Size(255, 34)
        Me.VEditBox1.TabIndex = 3
        Me.VEditBox1.Text = ""
        Me.VEditBox1.XCanEmpty = True
        Me.VEditBox1.XKey = "备注"
        Me.VEditBox1.XRowIndex = 7
        'Label5
        Me.Label5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label5.Location = New System.Drawing.Point(51, 123)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(49, 27)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "施工方法工作内容"
        'ProjSemiPriceDlg
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(406, 275)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.DockPadding.Left = 10
        Me.Name = "ProjSemiPriceDlg"
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.PanelMain, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.Label5, 0)
        Me.PanelMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
