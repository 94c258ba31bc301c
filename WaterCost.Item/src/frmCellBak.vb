''' <summary>
''' 备份模板: asks for the memo stored with a backup of the template; the caller saves the sheet
''' into PROJREPORTBAK after OK.
''' </summary>
Public Class frmCellBak
    Inherits WaterCost.Win.InheritsForms

    ''' <summary>
    ''' templetFile is only shown. The memo starts as the current time in yyyy-MM-dd HH:mm form.
    ''' </summary>
    Public Sub New(ByVal templetFile As String)
        MyBase.New()
        InitializeComponent()
        LabelFile.Text = "模板: " & templetFile
        TextBoxMemo.Text = Now.ToString("yyyy-MM-dd HH:mm")
    End Sub

    Friend WithEvents LabelFile As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    ''' <summary>
    ''' The caller reads the memo, capped at 100 characters, from this Friend field.
    ''' </summary>
    Friend WithEvents TextBoxMemo As System.Windows.Forms.TextBox
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.LabelFile = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.TextBoxMemo = New System.Windows.Forms.TextBox
        Me.ButtonOk = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        Me.LabelFile.Location = New System.Drawing.Point(12, 12)
        Me.LabelFile.Size = New System.Drawing.Size(300, 16)
        Me.Label1.Location = New System.Drawing.Point(12, 40)
        Me.Label1.Size = New System.Drawing.Size(70, 16)
        Me.Label1.Text = "备份说明:"
        Me.TextBoxMemo.Location = New System.Drawing.Point(84, 37)
        Me.TextBoxMemo.MaxLength = 100
        Me.TextBoxMemo.Size = New System.Drawing.Size(228, 21)
        Me.TextBoxMemo.TabIndex = 0
        Me.ButtonOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonOk.Location = New System.Drawing.Point(144, 72)
        Me.ButtonOk.TabIndex = 1
        Me.ButtonOk.Text = "确定(&O)"
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonCancel.Location = New System.Drawing.Point(236, 72)
        Me.ButtonCancel.TabIndex = 2
        Me.ButtonCancel.Text = "取消(&C)"
        Me.AcceptButton = Me.ButtonOk
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(324, 108)
        Me.Controls.Add(Me.LabelFile)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TextBoxMemo)
        Me.Controls.Add(Me.ButtonOk)
        Me.Controls.Add(Me.ButtonCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCellBak"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "备份报表模板"
        Me.ResumeLayout(False)
    End Sub
End Class
