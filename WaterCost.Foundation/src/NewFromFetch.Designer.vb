<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NewFromFetch

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ButtonOk = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.TextBoxName = New System.Windows.Forms.TextBox
        Me.LableSort = New System.Windows.Forms.Label
        Me.LabelFrom = New System.Windows.Forms.Label
        Me.ComboBoxFrom = New System.Windows.Forms.ComboBox
        Me.ButtonClear = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'ButtonOk
        '
        Me.ButtonOk.Enabled = False
        Me.ButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonOk.Location = New System.Drawing.Point(121, 122)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(103, 23)
        Me.ButtonOk.TabIndex = 3
        Me.ButtonOk.Text = "确定(&O)"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonCancel.Location = New System.Drawing.Point(245, 122)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(103, 23)
        Me.ButtonCancel.TabIndex = 4
        Me.ButtonCancel.Text = "取消(&C)"
        '
        'TextBoxName
        '
        Me.TextBoxName.Location = New System.Drawing.Point(16, 31)
        Me.TextBoxName.Name = "TextBoxName"
        Me.TextBoxName.Size = New System.Drawing.Size(321, 21)
        Me.TextBoxName.TabIndex = 0
        Me.TextBoxName.Text = ""
        '
        'LableSort
        '
        Me.LableSort.Location = New System.Drawing.Point(16, 14)
        Me.LableSort.Name = "LableSort"
        Me.LableSort.Size = New System.Drawing.Size(87, 12)
        Me.LableSort.TabIndex = 3
        Me.LableSort.Text = "取费类别名称"
        '
        'LabelFrom
        '
        Me.LabelFrom.Location = New System.Drawing.Point(16, 64)
        Me.LabelFrom.Name = "LabelFrom"
        Me.LabelFrom.Size = New System.Drawing.Size(80, 12)
        Me.LabelFrom.TabIndex = 4
        Me.LabelFrom.Text = "从此处复制"
        '
        'ComboBoxFrom
        '
        Me.ComboBoxFrom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxFrom.Location = New System.Drawing.Point(16, 80)
        Me.ComboBoxFrom.Name = "ComboBoxFrom"
        Me.ComboBoxFrom.Size = New System.Drawing.Size(321, 20)
        Me.ComboBoxFrom.TabIndex = 1
        '
        'ButtonClear
        '
        Me.ButtonClear.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonClear.Location = New System.Drawing.Point(347, 79)
        Me.ButtonClear.Name = "ButtonClear"
        Me.ButtonClear.Size = New System.Drawing.Size(23, 20)
        Me.ButtonClear.TabIndex = 2
        '
        'NewFromFetch
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(382, 158)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOk)
        Me.Controls.Add(Me.ButtonClear)
        Me.Controls.Add(Me.ComboBoxFrom)
        Me.Controls.Add(Me.LabelFrom)
        Me.Controls.Add(Me.TextBoxName)
        Me.Controls.Add(Me.LableSort)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NewFromFetch"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "新建取费类别"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents TextBoxName As System.Windows.Forms.TextBox
    Friend WithEvents LableSort As System.Windows.Forms.Label
    Friend WithEvents LabelFrom As System.Windows.Forms.Label
    Friend WithEvents ComboBoxFrom As System.Windows.Forms.ComboBox
    Friend WithEvents ButtonClear As System.Windows.Forms.Button
End Class
