Imports WaterCost.Win
Partial Class GljMachineDlg
    Inherits WaterCost.Win.InsertDlgBase

    Friend WithEvents VComboBoxUnit As WaterCost.Win.VComboBox
    Friend WithEvents VEditBoxGljCode As WaterCost.Win.VEditBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents VEditBoxMemo As WaterCost.Win.VEditBox
    Friend WithEvents VEditBoxName As WaterCost.Win.VEditBox
    Dim components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.VComboBoxUnit = New WaterCost.Win.VComboBox
        Me.VEditBoxMemo = New WaterCost.Win.VEditBox
        Me.VEditBoxName = New WaterCost.Win.VEditBox
        Me.VEditBoxGljCode = New WaterCost.Win.VEditBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.PanelMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'Cancel
        '
        Me.Cancel.Name = "Cancel"
        '
        'SaveAdd
        '
        Me.SaveAdd.Name = "SaveAdd"
        '
        'CheckBoxAdd
        '
        Me.CheckBoxAdd.Name = "CheckBoxAdd"
        '
        'PanelMain
        '
        Me.PanelMain.Controls.Add(Me.VEditBoxGljCode)
        Me.PanelMain.Controls.Add(Me.VEditBoxName)
        Me.PanelMain.Controls.Add(Me.VComboBoxUnit)
        Me.PanelMain.Controls.Add(Me.VEditBoxMemo)
        Me.PanelMain.Name = "PanelMain"
        '
        'VComboBoxUnit
        '
        Me.VComboBoxUnit.Location = New System.Drawing.Point(7, 88)
        Me.VComboBoxUnit.MaxLength = 10
        Me.VComboBoxUnit.Name = "VComboBoxUnit"
        Me.VComboBoxUnit.Size = New System.Drawing.Size(99, 20)
        Me.VComboBoxUnit.TabIndex = 2
        Me.VComboBoxUnit.XKey = "单位"
        Me.VComboBoxUnit.XRefresh = False
        Me.VComboBoxUnit.XRowIndex = 4
        '
        'VEditBoxMemo
        '
        Me.VEditBoxMemo.Location = New System.Drawing.Point(7, 115)
        Me.VEditBoxMemo.MaxLength = 100
        Me.VEditBoxMemo.Multiline = True
        Me.VEditBoxMemo.Name = "VEditBoxMemo"
        Me.VEditBoxMemo.Size = New System.Drawing.Size(231, 50)
        Me.VEditBoxMemo.TabIndex = 3
        Me.VEditBoxMemo.Text = ""
        Me.VEditBoxMemo.XCanEmpty = True
        Me.VEditBoxMemo.XKey = "备注"
        Me.VEditBoxMemo.XRowIndex = 5
        '
        'VEditBoxName
        '
        Me.VEditBoxName.Location = New System.Drawing.Point(7, 41)
        Me.VEditBoxName.MaxLength = 50
        Me.VEditBoxName.Multiline = True
        Me.VEditBoxName.Name = "VEditBoxName"
        Me.VEditBoxName.Size = New System.Drawing.Size(231, 40)
        Me.VEditBoxName.TabIndex = 1
        Me.VEditBoxName.Text = ""
        Me.VEditBoxName.XKey = "名称"
        Me.VEditBoxName.XRowIndex = 2
        '
        'VEditBoxGljCode
        '
        Me.VEditBoxGljCode.Location = New System.Drawing.Point(7, 13)
        Me.VEditBoxGljCode.MaxLength = 20
        Me.VEditBoxGljCode.Name = "VEditBoxGljCode"
        Me.VEditBoxGljCode.Size = New System.Drawing.Size(99, 21)
        Me.VEditBoxGljCode.TabIndex = 0
        Me.VEditBoxGljCode.Text = ""
        Me.VEditBoxGljCode.XKey = "代号"
        Me.VEditBoxGljCode.XRowIndex = 0
        '
        'Label4
        '
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label4.Location = New System.Drawing.Point(78, 150)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(24, 16)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "备注"
        '
        'Label3
        '
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Location = New System.Drawing.Point(78, 122)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(24, 16)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "单位"
        '
        'Label2
        '
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Location = New System.Drawing.Point(78, 71)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(24, 16)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "名称"
        '
        'Label1
        '
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Location = New System.Drawing.Point(78, 48)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(24, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "代号"
        '
        'GljMachineDlg
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(406, 275)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.DockPadding.Left = 10
        Me.Name = "GljMachineDlg"
        Me.Controls.SetChildIndex(Me.PanelMain, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.PanelMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
