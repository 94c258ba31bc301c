Imports AxCELL50Lib

''' <summary>
''' 表页尺寸: rows and columns of the current sheet of the Cell control that has the focus in the
''' active window (the callers pass nothing). Row 0 and column 0 are the headers, so the counts
''' shown leave them out.
''' </summary>
Public Class frmSetSize
    Inherits WaterCost.Win.InheritsForms

    Private m_Cell As AxCell

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Looked up while constructing, before this dialog is shown and becomes the active form,
        ' so the window the user was working in is still active.
        m_Cell = FocusedCell()
    End Sub

    Private Shared Function FocusedCell() As AxCell
        ' With no active form there is no Cell, and the dialog opens with both spinners disabled
        ' and OK does nothing.
        Dim f As Form = Form.ActiveForm
        If f Is Nothing Then Return Nothing
        ' In an MDI frame the focus lies in the active child, not in the frame.
        If f.ActiveMdiChild IsNot Nothing Then f = f.ActiveMdiChild
        Dim ctl As Control = f.ActiveControl
        ' Descends through nested containers to the innermost focused control.
        While TypeOf ctl Is ContainerControl AndAlso CType(ctl, ContainerControl).ActiveControl IsNot Nothing
            ctl = CType(ctl, ContainerControl).ActiveControl
        End While
        ' Climbs the parents until it reaches an AxCell; the result is Nothing if the focused
        ' control isn't inside one.
        While ctl IsNot Nothing AndAlso Not TypeOf ctl Is AxCell
            ctl = ctl.Parent
        End While
        Return CType(ctl, AxCell)
    End Function

    Private Sub frmSetSize_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If m_Cell Is Nothing Then
            NumRows.Enabled = False
            NumCols.Enabled = False
            Return
        End If
        Dim sheet As Integer = m_Cell.GetCurSheet
        ' GetRows counts the header row, so 31 rows are shown as 30; the result is clamped to the
        ' spinner's 1..65535, and columns work the same way against 1..1024.
        NumRows.Value = Math.Max(1, Math.Min(NumRows.Maximum, m_Cell.GetRows(sheet) - 1))
        NumCols.Value = Math.Max(1, Math.Min(NumCols.Maximum, m_Cell.GetCols(sheet) - 1))
    End Sub

    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOk.Click
        If m_Cell Is Nothing Then Return
        Dim sheet As Integer = m_Cell.GetCurSheet
        ' Adds the header row back, so 30 entered gives 31 rows on the current sheet; Cancel
        ' leaves the sheet unchanged.
        m_Cell.SetRows(CInt(NumRows.Value) + 1, sheet)
        m_Cell.SetCols(CInt(NumCols.Value) + 1, sheet)
    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents NumRows As System.Windows.Forms.NumericUpDown
    Friend WithEvents NumCols As System.Windows.Forms.NumericUpDown
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.NumRows = New System.Windows.Forms.NumericUpDown
        Me.NumCols = New System.Windows.Forms.NumericUpDown
        Me.ButtonOk = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        CType(Me.NumRows, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumCols, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.Label1.Location = New System.Drawing.Point(12, 18)
        Me.Label1.Size = New System.Drawing.Size(50, 16)
        Me.Label1.Text = "行数:"
        Me.NumRows.Location = New System.Drawing.Point(66, 15)
        Me.NumRows.Minimum = New Decimal(1)
        Me.NumRows.Maximum = New Decimal(65535)
        Me.NumRows.Size = New System.Drawing.Size(100, 21)
        Me.NumRows.TabIndex = 0
        Me.Label2.Location = New System.Drawing.Point(12, 46)
        Me.Label2.Size = New System.Drawing.Size(50, 16)
        Me.Label2.Text = "列数:"
        Me.NumCols.Location = New System.Drawing.Point(66, 43)
        Me.NumCols.Minimum = New Decimal(1)
        Me.NumCols.Maximum = New Decimal(1024)
        Me.NumCols.Size = New System.Drawing.Size(100, 21)
        Me.NumCols.TabIndex = 1
        Me.ButtonOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonOk.Location = New System.Drawing.Point(12, 78)
        Me.ButtonOk.TabIndex = 2
        Me.ButtonOk.Text = "确定(&O)"
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonCancel.Location = New System.Drawing.Point(100, 78)
        Me.ButtonCancel.TabIndex = 3
        Me.ButtonCancel.Text = "取消(&C)"
        Me.AcceptButton = Me.ButtonOk
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(190, 114)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.NumRows)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.NumCols)
        Me.Controls.Add(Me.ButtonOk)
        Me.Controls.Add(Me.ButtonCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSetSize"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "表页尺寸"
        CType(Me.NumRows, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumCols, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub
End Class
