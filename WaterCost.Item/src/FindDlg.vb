Imports WaterCost.Win

''' <summary>
''' Modeless find box: each "查找下一个" raises FindNext with the typed text; the owner does the search.
''' </summary>
Public Class FindDlg
    Inherits WaterCost.Win.InheritsForms

    ''' <summary>
    ''' Handlers receive this dialog as the sender and the typed text inside FindEventArgs. The
    ''' dialog stays open, so the event can fire many times.
    ''' </summary>
    Public Event FindNext As FindNextHandler

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub ButtonFind_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonFind.Click
        ' An empty box raises nothing, so handlers never see an empty search string.
        If TextBoxFind.Text.Length = 0 Then Return
        RaiseEvent FindNext(Me, New FindEventArgs(TextBoxFind.Text))
    End Sub

    Private Sub ButtonClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonClose.Click
        Close()
    End Sub

    Friend WithEvents TextBoxFind As System.Windows.Forms.TextBox
    ''' <summary>
    ''' ButtonFind is the AcceptButton, so pressing Enter in the text box also raises FindNext.
    ''' </summary>
    Friend WithEvents ButtonFind As System.Windows.Forms.Button
    Friend WithEvents ButtonClose As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim label As New System.Windows.Forms.Label
        Me.TextBoxFind = New System.Windows.Forms.TextBox
        Me.ButtonFind = New System.Windows.Forms.Button
        Me.ButtonClose = New System.Windows.Forms.Button
        Me.SuspendLayout()
        label.SetBounds(10, 15, 60, 16)
        label.Text = "查找内容"
        Me.TextBoxFind.SetBounds(72, 12, 200, 21)
        Me.TextBoxFind.TabIndex = 0
        Me.ButtonFind.SetBounds(282, 10, 90, 25)
        Me.ButtonFind.TabIndex = 1
        Me.ButtonFind.Text = "查找下一个(&F)"
        Me.ButtonClose.SetBounds(282, 42, 90, 25)
        Me.ButtonClose.TabIndex = 2
        Me.ButtonClose.Text = "关闭(&C)"
        Me.AcceptButton = Me.ButtonFind
        Me.CancelButton = Me.ButtonClose
        Me.ClientSize = New System.Drawing.Size(382, 76)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {label, Me.TextBoxFind, Me.ButtonFind, Me.ButtonClose})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "FindDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "查找"
        Me.TopMost = True
        Me.ResumeLayout(False)
    End Sub
End Class
