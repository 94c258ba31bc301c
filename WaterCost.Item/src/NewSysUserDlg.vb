Imports WaterCost.Win

''' <summary>
''' A new application user: name, password (typed twice), memo and the two rights. OK only when the
''' name is given and both passwords agree.
''' </summary>
Public Class NewSysUserDlg
    Inherits WaterCost.Win.InheritsForms

    ''' <summary>
    ''' The base form constructor must run before InitializeComponent so the inherited form exists
    ''' when the controls are built and added.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Returns the first password box as typed, without trimming. After OK it equals the
    ''' confirmation box exactly, because the click handler closes only when the two match.
    ''' </summary>
    Public ReadOnly Property PassWord() As String
        Get
            Return TextBoxPass.Text
        End Get
    End Property

    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOk.Click
        ' The name is checked first, and a name made only of spaces counts as empty. The password
        ' comparison is exact and case-sensitive, and two empty boxes count as agreeing.
        If TextBoxUserName.Text.Trim.Length = 0 Then
            MessageBox.Show("请输入用户名！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            TextBoxUserName.Focus()
        ElseIf TextBoxPass.Text <> TextBoxPass2.Text Then
            MessageBox.Show("两次输入的口令不一致！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            TextBoxPass2.Focus()
        Else
            ' The trimmed name is written back before closing, so callers read it without
            ' surrounding spaces.
            TextBoxUserName.Text = TextBoxUserName.Text.Trim
            ' Setting DialogResult closes the modal dialog. The two failing branches leave it
            ' open, with focus on the box to correct.
            DialogResult = DialogResult.OK
        End If
    End Sub

    Friend WithEvents TextBoxUserName As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxPass As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxPass2 As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxMemo As System.Windows.Forms.TextBox
    Friend WithEvents CheckBoxChangePass As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxNewItem As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.TextBoxUserName = New System.Windows.Forms.TextBox
        Me.TextBoxPass = New System.Windows.Forms.TextBox
        Me.TextBoxPass2 = New System.Windows.Forms.TextBox
        Me.TextBoxMemo = New System.Windows.Forms.TextBox
        Me.CheckBoxChangePass = New System.Windows.Forms.CheckBox
        Me.CheckBoxNewItem = New System.Windows.Forms.CheckBox
        Me.ButtonOk = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        Dim captions() As String = {"用户名", "口令", "确认口令", "备注"}
        Dim boxes() As System.Windows.Forms.TextBox = {Me.TextBoxUserName, Me.TextBoxPass, Me.TextBoxPass2, Me.TextBoxMemo}
        For i As Integer = 0 To 3
            Dim label As New System.Windows.Forms.Label
            label.SetBounds(12, 17 + i * 30, 70, 16)
            label.Text = captions(i)
            boxes(i).SetBounds(86, 14 + i * 30, 180, 21)
            boxes(i).TabIndex = i
            Me.Controls.Add(label)
        Next
        Me.TextBoxUserName.MaxLength = 50
        Me.TextBoxPass.MaxLength = 50
        Me.TextBoxPass.PasswordChar = "*"c
        Me.TextBoxPass2.PasswordChar = "*"c
        Me.TextBoxMemo.MaxLength = 100
        Me.CheckBoxChangePass.SetBounds(86, 134, 180, 20)
        Me.CheckBoxChangePass.TabIndex = 4
        Me.CheckBoxChangePass.Text = "允许修改口令"
        Me.CheckBoxNewItem.SetBounds(86, 158, 180, 20)
        Me.CheckBoxNewItem.TabIndex = 5
        Me.CheckBoxNewItem.Text = "允许新建项目"
        Me.ButtonOk.SetBounds(110, 190, 75, 25)
        Me.ButtonOk.TabIndex = 6
        Me.ButtonOk.Text = "确定(&O)"
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.SetBounds(191, 190, 75, 25)
        Me.ButtonCancel.TabIndex = 7
        Me.ButtonCancel.Text = "取消(&C)"
        Me.AcceptButton = Me.ButtonOk
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(280, 226)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.TextBoxUserName, Me.TextBoxPass, Me.TextBoxPass2, Me.TextBoxMemo, _
            Me.CheckBoxChangePass, Me.CheckBoxNewItem, Me.ButtonOk, Me.ButtonCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NewSysUserDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "新建用户"
        Me.ResumeLayout(False)
    End Sub
End Class
