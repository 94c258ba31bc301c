' Turns the report options on this form into one "@"-separated settings string, stored in the
' public field st when the configure button is clicked. Check boxes add "1" or "0" flags, and the
' radio buttons add a numeric mode. Only the fifth mode adds text typed by the user, and its text
' box is enabled only while that mode is selected.
Option Strict Off
Option Explicit On
Public Class frmReportProjPrice
    Inherits WaterCost.Win.InheritsForms

    Protected _item As WaterCost.Module.ItemModule

    ''' <summary>
    ''' Set only by btnConfig_Click. Until the first click it has its default value.
    ''' </summary>
    Public st As String

    Private Sub frmReportProjPrice_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub


    Private Sub btnConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfig.Click
        If CheckBox1.Checked Then
            st = "1"
        Else
            st = "0"
        End If
        If CheckBoxGlj.Checked Then
            st = st & "@1"
        Else
            st = st & "@0"
        End If

        ' Stays 0 if none of the five radio buttons is checked.
        Dim n As Integer
        Dim stSplit As String = "No"

        If btn1.Checked Then
            n = 10
        ElseIf btn2.Checked Then
            n = 20
        ElseIf btn3.Checked Then
            n = 30
        ElseIf btn4.Checked Then
            n = 40
        ElseIf btn5.Checked Then
            n = 50
            ' Removing "@" keeps the typed text from adding extra fields to the separated string.
            stSplit = Trim(TextBoxSplit.Text.Replace("@", ""))
            stSplit = stSplit.Replace("   ", " ")
            stSplit = stSplit.Replace("  ", " ")
        End If

        ' With both first boxes checked and btn2 selected, st becomes "1@1@20@No" at this point.
        st = st & "@" & n.ToString & "@" & stSplit


        If checkGljDetail.Checked Then
            st = st & "@1"
        Else
            st = st & "@0"
        End If

        If CheckNotShowFeeBase.Checked Then
            st = st & "@1"
        Else
            st = st & "@0"
        End If

        If CheckBoxChange.Checked Then
            st = st & "@1"
        Else
            st = st & "@0"
        End If

        If CkbTotalEnd.Checked Then
            st = st & "@1"
        Else
            st = st & "@0"
        End If

        If CkbPriceEnd.Checked Then
            st = st & "@1"
        Else
            st = st & "@0"
        End If

    End Sub

    Private Sub btn5_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn5.CheckedChanged
        TextBoxSplit.Enabled = btn5.Checked
        ' Clearing the box means the fifth mode starts with empty split text each time it is
        ' selected again.
        If TextBoxSplit.Enabled = False Then TextBoxSplit.Text = ""
    End Sub

End Class
