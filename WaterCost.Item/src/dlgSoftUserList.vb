Imports WaterCost.Win

''' <summary>
''' Picks one of the given user names ("a|b|c"). After OK isSet is True and userName holds the pick.
''' </summary>
Public Class dlgSoftUserList
    Inherits WaterCost.Win.InheritsForms

    ''' <summary>
    ''' Only ButtonOk_Click sets isSet, so it stays False after Cancel or closing the window.
    ''' </summary>
    Public isSet As Boolean
    Public userName As String = ""

    Public Sub New(ByVal users As String)
        MyBase.New()
        InitializeComponent()
        ' An empty string adds no names. Split keeps empty pieces, so "a||b" adds an empty name
        ' between a and b.
        If users.Length > 0 Then ComboBoxUser.Items.AddRange(users.Split("|"c))
        If ComboBoxUser.Items.Count > 0 Then ComboBoxUser.SelectedIndex = 0
    End Sub

    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOk.Click
        ' With no names nothing is selected, so OK does nothing and the dialog stays open.
        If ComboBoxUser.SelectedItem Is Nothing Then Return
        userName = ComboBoxUser.SelectedItem.ToString
        isSet = True
        DialogResult = DialogResult.OK
    End Sub

    Friend WithEvents ComboBoxUser As System.Windows.Forms.ComboBox
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim label As New System.Windows.Forms.Label
        Me.ComboBoxUser = New System.Windows.Forms.ComboBox
        Me.ButtonOk = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        label.SetBounds(10, 18, 50, 16)
        label.Text = "用户"
        Me.ComboBoxUser.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxUser.SetBounds(62, 15, 180, 21)
        Me.ComboBoxUser.TabIndex = 0
        Me.ButtonOk.SetBounds(86, 52, 75, 25)
        Me.ButtonOk.TabIndex = 1
        Me.ButtonOk.Text = "确定(&O)"
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.SetBounds(167, 52, 75, 25)
        Me.ButtonCancel.TabIndex = 2
        Me.ButtonCancel.Text = "取消(&C)"
        Me.AcceptButton = Me.ButtonOk
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(254, 88)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {label, Me.ComboBoxUser, Me.ButtonOk, Me.ButtonCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgSoftUserList"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "设置用户"
        Me.ResumeLayout(False)
    End Sub
End Class
