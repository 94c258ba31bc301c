' Dialog with a level, b and b1, which the caller sets beforehand and reads after closing. Load
' pushes them into the controls and OK reads them back, while Cancel leaves them unchanged.
' chkLimit is enabled only while ckbDiffPrint is checked.
Option Strict Off
Option Explicit On 
Public Class frmClassList
    Inherits Win.InheritsForms

    Public level As Integer = 10
    Public b As Boolean = True
    Public b1 As Boolean = True
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click


        level = CInt(NumericUpDown.Value)

        b = ckbDiffPrint.Checked

        chkLimit.Enabled = ckbDiffPrint.Checked
        ' When the difference option is off, the limit option is cleared, so b1 can be True only
        ' when b is True.
        If b = False Then
            Me.chkLimit.Checked = False
        End If

        b1 = chkLimit.Checked

        Me.Close()
    End Sub

    Private Sub frmSumList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.NumericUpDown.Value = level

        ckbDiffPrint.Checked = b

        chkLimit.Checked = b1

        chkLimit.Enabled = ckbDiffPrint.Checked

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub


    Private Sub ckbDiffPrint_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbDiffPrint.CheckedChanged
        chkLimit.Enabled = ckbDiffPrint.Checked
    End Sub
End Class
