Imports WaterCost.Win

''' <summary>
''' How copied list rows are pasted: as children or as siblings of the current row, with or
''' without their prices. isSelect is True only after OK.
''' </summary>
Public Class dlgTableCopyOption
    Inherits WaterCost.Win.InheritsForms

    ''' <summary>
    ''' These are written only in ButtonOk_Click, so after Cancel all four stay False whatever the
    ''' constructor was given.
    ''' </summary>
    Public isSelect As Boolean
    Public isChild As Boolean
    Public isBrother As Boolean
    Public WithPrice As Boolean

    ''' <summary>
    ''' withPrice is the initial state of the price option.
    ''' </summary>
    Public Sub New(ByVal withPrice As Boolean)
        ' Names are case-insensitive, so the parameter hides the WithPrice field here; only the
        ' check box receives the value.
        MyBase.New()
        InitializeComponent()
        CheckBoxPrice.Checked = withPrice
    End Sub

    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOk.Click
        ' RadioBrother starts checked and both radios sit in the same container, so after OK
        ' exactly one of isChild and isBrother is True.
        isChild = RadioChild.Checked
        isBrother = RadioBrother.Checked
        WithPrice = CheckBoxPrice.Checked
        isSelect = True
        DialogResult = DialogResult.OK
    End Sub

    Friend WithEvents RadioChild As System.Windows.Forms.RadioButton
    Friend WithEvents RadioBrother As System.Windows.Forms.RadioButton
    Friend WithEvents CheckBoxPrice As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.RadioChild = New System.Windows.Forms.RadioButton
        Me.RadioBrother = New System.Windows.Forms.RadioButton
        Me.CheckBoxPrice = New System.Windows.Forms.CheckBox
        Me.ButtonOk = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        Me.RadioBrother.SetBounds(16, 12, 200, 22)
        Me.RadioBrother.Checked = True
        Me.RadioBrother.TabIndex = 0
        Me.RadioBrother.Text = "粘贴为同级节点"
        Me.RadioChild.SetBounds(16, 38, 200, 22)
        Me.RadioChild.TabIndex = 1
        Me.RadioChild.Text = "粘贴为当前行的子节点"
        Me.CheckBoxPrice.SetBounds(16, 68, 200, 22)
        Me.CheckBoxPrice.TabIndex = 2
        Me.CheckBoxPrice.Text = "连同单价一起粘贴"
        Me.ButtonOk.SetBounds(64, 102, 75, 25)
        Me.ButtonOk.TabIndex = 3
        Me.ButtonOk.Text = "确定(&O)"
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.SetBounds(145, 102, 75, 25)
        Me.ButtonCancel.TabIndex = 4
        Me.ButtonCancel.Text = "取消(&C)"
        Me.AcceptButton = Me.ButtonOk
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(232, 138)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.RadioBrother, Me.RadioChild, Me.CheckBoxPrice, Me.ButtonOk, Me.ButtonCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgTableCopyOption"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "粘贴清单"
        Me.ResumeLayout(False)
    End Sub
End Class
