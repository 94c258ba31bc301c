Partial Class PriceMaterialDlg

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

    Friend WithEvents VEditBoxGljCode As WaterCost.Win.VEditBox
    Friend WithEvents VEditBoxName As WaterCost.Win.VEditBox
    Friend WithEvents VComboBoxUnit As WaterCost.Win.VComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents VEditBoxPrice As WaterCost.Win.VEditBox
    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.VEditBoxGljCode = New WaterCost.Win.VEditBox
        Me.VEditBoxName = New WaterCost.Win.VEditBox
        Me.VComboBoxUnit = New WaterCost.Win.VComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.VEditBoxPrice = New WaterCost.Win.VEditBox
        Me.PanelMain.SuspendLayout()
        Me.SuspendLayout()
        'PanelMain
        Me.PanelMain.Controls.Add(Me.VEditBoxGljCode)
        Me.PanelMain.Controls.Add(Me.VEditBoxName)
        Me.PanelMain.Controls.Add(Me.VEditBoxPrice)
        Me.PanelMain.Controls.Add(Me.VComboBoxUnit)
        Me.PanelMain.Name = "PanelMain"
        'CheckBoxAdd
        Me.CheckBoxAdd.Name = "CheckBoxAdd"
        'SaveAdd
        Me.SaveAdd.Name = "SaveAdd"
        'Cancel
        Me.Cancel.Name = "Cancel"
        'VEditBoxGljCode
        Me.VEditBoxGljCode.Location = New System.Drawing.Point(7, 16)
        Me.VEditBoxGljCode.MaxLength = 20
        Me.VEditBoxGljCode.Name = "VEditBoxGljCode"
        Me.VEditBoxGljCode.Size = New System.Drawing.Size(99, 21)
        Me.VEditBoxGljCode.TabIndex = 0
        Me.VEditBoxGljCode.Text = ""
        Me.VEditBoxGljCode.XKey = "代号"
        Me.VEditBoxGljCode.XRowIndex = 2
        'VEditBoxName
        Me.VEditBoxName.Location = New System.Drawing.Point(7, 58)
        Me.VEditBoxName.MaxLength = 50
        Me.VEditBoxName.Multiline = True
        Me.VEditBoxName.Name = "VEditBoxName"
        Me.VEditBoxName.Size = New System.Drawing.Size(233, 40)
        Me.VEditBoxName.TabIndex = 1
        Me.VEditBoxName.Text = ""
        Me.VEditBoxName.XKey = "名称"
        Me.VEditBoxName.XRowIndex = 3
        'VComboBoxUnit
        Me.VComboBoxUnit.Location = New System.Drawing.Point(7, 119)
        Me.VComboBoxUnit.MaxDropDownItems = 20
        Me.VComboBoxUnit.MaxLength = 10
        Me.VComboBoxUnit.Name = "VComboBoxUnit"
        Me.VComboBoxUnit.Size = New System.Drawing.Size(99, 20)
        Me.VComboBoxUnit.TabIndex = 2
        Me.VComboBoxUnit.XKey = "单位"
        Me.VComboBoxUnit.XRefresh = False
        Me.VComboBoxUnit.XRowIndex = 5
        'Label3
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Location = New System.Drawing.Point(75, 155)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(27, 16)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "单位"
        'Label2
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Location = New System.Drawing.Point(75, 96)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(27, 16)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "名称"
        'Label1
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Location = New System.Drawing.Point(75, 50)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(27, 16)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "代号"
        'Label5
        Me.Label5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label5.Location = New System.Drawing.Point(54, 198)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(48, 11)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "预算单价"
        'VEditBoxPrice
        Me.VEditBoxPrice.Location = New System.Drawing.Point(7, 160)
        Me.VEditBoxPrice.MaxLength = 20
        Me.VEditBoxPrice.Name = "VEditBoxPrice"
        Me.VEditBoxPrice.Size = New System.Drawing.Size(99, 21)
        Me.VEditBoxPrice.TabIndex = 11
        Me.VEditBoxPrice.Text = ""
        Me.VEditBoxPrice.XCanEmpty = True
        Me.VEditBoxPrice.XDataType = WaterCost.Win.VEditBox.DataTypeEnum.Number
        Me.VEditBoxPrice.XKey = "预算单价"
        Me.VEditBoxPrice.XRowIndex = 5
        'PriceMaterialDlg
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(406, 275)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label5)
        Me.DockPadding.Left = 10
        Me.Name = "PriceMaterialDlg"
        Me.Controls.SetChildIndex(Me.Label5, 0)
        Me.Controls.SetChildIndex(Me.PanelMain, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.PanelMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
