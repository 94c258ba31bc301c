' Dialog for six report options: three level counts, a time-fee flag with its text, and an add
' flag. The caller sets the public fields, Load copies them into the controls, and OK writes the
' controls back. Cancel closes without writing, so the fields keep their prior values.
Imports System.Windows.Forms

Public Class frmSumList

    Public level As Integer = 2
    Public levelC As Integer = 2
    Public levelQ As Integer = 2
    Public IsTimeFee As Boolean = False
    Public Str As String = ""
    Public IsAdd As Boolean = False
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        level = Convert.ToInt32(Me.NumericUpDown.Value)
        levelC = Convert.ToInt32(Me.NumericUpDownC.Value)
        levelQ = Convert.ToInt32(Me.NumericUpDownQ.Value)
        IsTimeFee = ckbIsShowTimeFees.Checked
        IsAdd = CkbAdd.Checked
        ' Concatenating with an empty string turns Nothing into an empty string.
        Str = Me.txtTimeFee.Text & ""
        Me.Close()
    End Sub


    Private Sub frmSumList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Setting Value throws if the field is outside the control's Minimum to Maximum range.
        NumericUpDown.Value = level
        NumericUpDownC.Value = levelC
        NumericUpDownQ.Value = levelQ
        ckbIsShowTimeFees.Checked = IsTimeFee
        txtTimeFee.Text = Str & ""
        CkbAdd.Checked = IsAdd
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class
