''' <summary>
''' 插入行/列: flag "row", "col" or "appcol" (append columns); count holds how many to insert after
''' OK, and 0 otherwise so the caller inserts nothing.
''' </summary>
Public Class frmInsertColRow
    Inherits WaterCost.Win.InheritsForms

    Public flag As String = ""
    Public count As Integer

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ' Some callers show the same instance twice, so the fields are read each time it is shown.
    Private Sub frmInsertColRow_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.VisibleChanged
        ' Hiding also raises VisibleChanged; only a showing refreshes the dialog.
        If Not Me.Visible Then Return
        ' Clears the result of an earlier showing of this instance, so Closed judges only this
        ' one.
        Me.DialogResult = DialogResult.None
        Select Case flag
            Case "row"
                Me.Text = "插入行"
                Label1.Text = "插入行数:"
            Case "appcol"
                Me.Text = "追加列"
                Label1.Text = "追加列数:"
            ' Any flag other than "row" or "appcol", the empty default included, is shown as
            ' inserting columns.
            Case Else
                Me.Text = "插入列"
                Label1.Text = "插入列数:"
        End Select
        ' Clamped to the spinner's 1..1000 because it throws outside that range; a count of 0 left
        ' by an earlier Cancel shows as 1.
        NumCount.Value = Math.Max(1, Math.Min(NumCount.Maximum, count))
    End Sub

    Private Sub frmInsertColRow_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Closed
        If Me.DialogResult = DialogResult.OK Then
            count = CInt(NumCount.Value)
        Else
            ' Zero tells the caller to insert nothing.
            count = 0
        End If
    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents NumCount As System.Windows.Forms.NumericUpDown
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.NumCount = New System.Windows.Forms.NumericUpDown
        Me.ButtonOk = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        CType(Me.NumCount, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.Label1.Location = New System.Drawing.Point(12, 18)
        Me.Label1.Size = New System.Drawing.Size(70, 16)
        Me.NumCount.Location = New System.Drawing.Point(86, 15)
        Me.NumCount.Minimum = New Decimal(1)
        Me.NumCount.Maximum = New Decimal(1000)
        Me.NumCount.Size = New System.Drawing.Size(80, 21)
        Me.NumCount.TabIndex = 0
        Me.ButtonOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonOk.Location = New System.Drawing.Point(12, 50)
        Me.ButtonOk.TabIndex = 1
        Me.ButtonOk.Text = "确定(&O)"
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonCancel.Location = New System.Drawing.Point(100, 50)
        Me.ButtonCancel.TabIndex = 2
        Me.ButtonCancel.Text = "取消(&C)"
        Me.AcceptButton = Me.ButtonOk
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(190, 86)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.NumCount)
        Me.Controls.Add(Me.ButtonOk)
        Me.Controls.Add(Me.ButtonCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmInsertColRow"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        CType(Me.NumCount, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub
End Class
