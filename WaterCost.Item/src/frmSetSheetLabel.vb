''' <summary>
''' 表页名称: the caller sets str to the current label and writes str back after ShowDialog; only OK
''' with a non-empty name changes it.
''' </summary>
Public Class frmSetSheetLabel
    Inherits WaterCost.Win.InheritsForms

    Public str As String = ""

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub frmSetSheetLabel_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Load runs only on the first showing, so str must be set before ShowDialog.
        TextBoxLabel.Text = str
    End Sub

    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOk.Click
        ' A blank or all-space entry keeps the old name although the dialog still closes with OK;
        ' outer spaces are trimmed, so " 表1 " becomes "表1".
        If TextBoxLabel.Text.Trim <> "" Then str = TextBoxLabel.Text.Trim
    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBoxLabel As System.Windows.Forms.TextBox
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.TextBoxLabel = New System.Windows.Forms.TextBox
        Me.ButtonOk = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        Me.Label1.Location = New System.Drawing.Point(12, 18)
        Me.Label1.Size = New System.Drawing.Size(70, 16)
        Me.Label1.Text = "表页名称:"
        Me.TextBoxLabel.Location = New System.Drawing.Point(84, 15)
        Me.TextBoxLabel.Size = New System.Drawing.Size(180, 21)
        Me.TextBoxLabel.TabIndex = 0
        Me.ButtonOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonOk.Location = New System.Drawing.Point(84, 50)
        Me.ButtonOk.TabIndex = 1
        Me.ButtonOk.Text = "确定(&O)"
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonCancel.Location = New System.Drawing.Point(176, 50)
        Me.ButtonCancel.TabIndex = 2
        Me.ButtonCancel.Text = "取消(&C)"
        Me.AcceptButton = Me.ButtonOk
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(280, 86)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TextBoxLabel)
        Me.Controls.Add(Me.ButtonOk)
        Me.Controls.Add(Me.ButtonCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSetSheetLabel"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "表页改名"
        Me.ResumeLayout(False)
    End Sub
End Class
