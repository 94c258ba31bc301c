''' <summary>
''' 删除行/列: flag "row" or "col"; r1..r2 come in as the selected range. The last one can be
''' changed; the caller deletes r2 - r1 + 1, so closing without OK sets r2 = r1 - 1 and nothing is deleted.
''' </summary>
Public Class frmDelColRow
    Inherits WaterCost.Win.InheritsForms

    Public flag As String = ""
    Public r1 As Integer
    Public r2 As Integer

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub frmDelColRow_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim kind As String = IIf(flag = "col", "列", "行").ToString
        Me.Text = "删除" & kind
        Label1.Text = "从第 " & r1 & " " & kind & "删除到第"
        Label2.Text = kind
        ' The end can't be below the start, so at least one row or column is deleted after OK.
        NumEnd.Minimum = r1
        ' Leaves room to extend past the selection; with r1 = 3 and r2 = 5 the end starts at 5 and
        ' can go up to 10005.
        NumEnd.Maximum = Math.Max(r1, r2) + 10000
        NumEnd.Value = Math.Max(r1, r2)
    End Sub

    Private Sub frmDelColRow_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Closed
        If Me.DialogResult = DialogResult.OK Then
            r2 = CInt(NumEnd.Value)
        Else
            ' Makes r2 - r1 + 1 zero, so Cancel, Esc or closing from the title bar deletes
            ' nothing.
            r2 = r1 - 1
        End If
    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents NumEnd As System.Windows.Forms.NumericUpDown
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.NumEnd = New System.Windows.Forms.NumericUpDown
        Me.ButtonOk = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        CType(Me.NumEnd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.Label1.Location = New System.Drawing.Point(12, 18)
        Me.Label1.Size = New System.Drawing.Size(120, 16)
        Me.NumEnd.Location = New System.Drawing.Point(134, 15)
        Me.NumEnd.Size = New System.Drawing.Size(70, 21)
        Me.NumEnd.TabIndex = 0
        Me.Label2.Location = New System.Drawing.Point(208, 18)
        Me.Label2.Size = New System.Drawing.Size(20, 16)
        Me.ButtonOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonOk.Location = New System.Drawing.Point(50, 50)
        Me.ButtonOk.TabIndex = 1
        Me.ButtonOk.Text = "确定(&O)"
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonCancel.Location = New System.Drawing.Point(138, 50)
        Me.ButtonCancel.TabIndex = 2
        Me.ButtonCancel.Text = "取消(&C)"
        Me.AcceptButton = Me.ButtonOk
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(240, 86)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.NumEnd)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ButtonOk)
        Me.Controls.Add(Me.ButtonCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDelColRow"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        CType(Me.NumEnd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub
End Class
