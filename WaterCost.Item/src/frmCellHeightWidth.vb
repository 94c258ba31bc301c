''' <summary>
''' 行高/列宽: flag "rowheight" or "colwidth"; h comes in as the current size and holds the size to
''' set after OK (Cancel leaves it as it came).
''' </summary>
Public Class frmCellHeightWidth
    Inherits WaterCost.Win.InheritsForms

    Public flag As String = ""
    Public h As Integer

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub frmCellHeightWidth_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If flag = "colwidth" Then
            Me.Text = "列宽"
            Label1.Text = "列宽:"
        Else
            Me.Text = "行高"
            Label1.Text = "行高:"
        End If
        ' Clamped into the spinner's range, which is 0 to 2000 as set up below, because a
        ' NumericUpDown throws when given a Value outside Minimum..Maximum. For example, a current
        ' size of 2500 is shown as 2000.
        NumSize.Value = Math.Max(NumSize.Minimum, Math.Min(NumSize.Maximum, h))
    End Sub

    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOk.Click
        ' The button's DialogResult is OK, so the form closes after this handler and the caller
        ' reads the new size; Cancel never writes h.
        h = CInt(NumSize.Value)
    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents NumSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.NumSize = New System.Windows.Forms.NumericUpDown
        Me.ButtonOk = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        CType(Me.NumSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.Label1.Location = New System.Drawing.Point(12, 18)
        Me.Label1.Size = New System.Drawing.Size(60, 16)
        Me.NumSize.Location = New System.Drawing.Point(76, 15)
        Me.NumSize.Maximum = New Decimal(2000)
        Me.NumSize.Size = New System.Drawing.Size(90, 21)
        Me.NumSize.TabIndex = 0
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
        Me.Controls.Add(Me.NumSize)
        Me.Controls.Add(Me.ButtonOk)
        Me.Controls.Add(Me.ButtonCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCellHeightWidth"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        CType(Me.NumSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub
End Class
