<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AutoGG
    Inherits WaterCost.Win.InheritsForms

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents LabelGGName As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents VEditBoxGGName As WaterCost.Win.VEditBox
    Friend WithEvents VEditBoxGG As WaterCost.Win.VEditBox
    Friend WithEvents VEditBoxStep As WaterCost.Win.VEditBox
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.VEditBoxGGName = New WaterCost.Win.VEditBox
        Me.LabelGGName = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.VEditBoxGG = New WaterCost.Win.VEditBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.VEditBoxStep = New WaterCost.Win.VEditBox
        Me.ButtonOk = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'VEditBoxGGName
        '
        Me.VEditBoxGGName.Location = New System.Drawing.Point(81, 15)
        Me.VEditBoxGGName.MaxLength = 50
        Me.VEditBoxGGName.Name = "VEditBoxGGName"
        Me.VEditBoxGGName.Size = New System.Drawing.Size(222, 21)
        Me.VEditBoxGGName.TabIndex = 5
        Me.VEditBoxGGName.Text = ""
        Me.VEditBoxGGName.XCanEmpty = True
        Me.VEditBoxGGName.XKey = "规格"
        Me.VEditBoxGGName.XRowIndex = 5
        '
        'LabelGGName
        '
        Me.LabelGGName.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.LabelGGName.Location = New System.Drawing.Point(11, 19)
        Me.LabelGGName.Name = "LabelGGName"
        Me.LabelGGName.Size = New System.Drawing.Size(62, 12)
        Me.LabelGGName.TabIndex = 6
        Me.LabelGGName.Text = "规格名称:"
        '
        'Label1
        '
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Location = New System.Drawing.Point(36, 53)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(37, 12)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "规格:"
        '
        'VEditBoxGG
        '
        Me.VEditBoxGG.Location = New System.Drawing.Point(81, 49)
        Me.VEditBoxGG.MaxLength = 50
        Me.VEditBoxGG.Name = "VEditBoxGG"
        Me.VEditBoxGG.Size = New System.Drawing.Size(76, 21)
        Me.VEditBoxGG.TabIndex = 7
        Me.VEditBoxGG.Text = ""
        Me.VEditBoxGG.XDataType = WaterCost.Win.VEditBox.DataTypeEnum.Number
        Me.VEditBoxGG.XDecimalDigits = 3
        Me.VEditBoxGG.XKey = "规格"
        Me.VEditBoxGG.XRowIndex = 5
        '
        'Label2
        '
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Location = New System.Drawing.Point(182, 53)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(58, 12)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "规格增量:"
        '
        'VEditBoxStep
        '
        Me.VEditBoxStep.Location = New System.Drawing.Point(247, 49)
        Me.VEditBoxStep.MaxLength = 50
        Me.VEditBoxStep.Name = "VEditBoxStep"
        Me.VEditBoxStep.Size = New System.Drawing.Size(56, 21)
        Me.VEditBoxStep.TabIndex = 10
        Me.VEditBoxStep.Text = ""
        Me.VEditBoxStep.XDataType = WaterCost.Win.VEditBox.DataTypeEnum.Number
        Me.VEditBoxStep.XDecimalDigits = 3
        Me.VEditBoxStep.XKey = "增量"
        Me.VEditBoxStep.XRowIndex = 5
        '
        'ButtonOk
        '
        Me.ButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonOk.Location = New System.Drawing.Point(142, 86)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.TabIndex = 11
        Me.ButtonOk.Text = "确定(&O)"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonCancel.Location = New System.Drawing.Point(228, 86)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.TabIndex = 12
        Me.ButtonCancel.Text = "取消(&C)"
        '
        'AutoGG
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(325, 116)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOk)
        Me.Controls.Add(Me.VEditBoxStep)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.VEditBoxGG)
        Me.Controls.Add(Me.LabelGGName)
        Me.Controls.Add(Me.VEditBoxGGName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AutoGG"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "自动填充规格"
        Me.ResumeLayout(False)

    End Sub

End Class
