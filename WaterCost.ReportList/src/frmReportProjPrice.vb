''' <summary>
''' Builds a report-settings string from the form's check boxes and radio buttons when the config
''' button is clicked, and stores it in st with "@" between fields. The fields are, in order: two
''' flags, a type code, the split text, and five more flags. The fifth radio button alone enables
''' the split text box.
''' </summary>
Public Class frmReportProjPrice
    Inherits WaterCost.Win.InheritsForms
    Protected _item As WaterCost.[Module].ItemModule
    ''' <summary>
    ''' Nothing until btnConfig_Click runs; each click rebuilds the whole value.
    ''' </summary>
    Public st As String
#Region " Windows 窗体设计器生成的代码 "


#End Region

    Private Sub frmReportProjPrice_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


    End Sub

    Private Sub btnConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfig.Click
        If Me.CheckBox1.Checked = True Then
            Me.st = "1"
        Else
            Me.st = "0"
        End If
        If Me.CheckBoxGlj.Checked = True Then
            Me.st = Me.st & "@" & "1"
        Else
            Me.st = Me.st & "@" & "0"
        End If
        Dim ty As Integer
        Dim strGljSplit As String = "No"
        ' If no radio button is checked, ty stays 0 and the split field stays "No".
        If btn1.Checked = True Then
            ty = 10
        ElseIf btn2.Checked = True Then
            ty = 20
        ElseIf btn3.Checked = True Then
            ty = 30
        ElseIf btn4.Checked = True Then
            ty = 40
        ElseIf btn5.Checked = True Then
            ty = 50
            strGljSplit = Trim(TextBoxSplit.Text)
            ' Shortens runs of spaces, so three spaces become one.
            strGljSplit = strGljSplit.Replace("   ", " ")
            strGljSplit = strGljSplit.Replace("  ", " ")
        End If
        ' Example: first box and btn2 checked, all else clear gives "1@0@20@No@0@0@0@0@0".
        Me.st = Me.st & "@" & ty.ToString & "@" & strGljSplit

        If checkGljDetail.Checked = True Then
            Me.st = Me.st & "@" & "1"
        Else
            Me.st = Me.st & "@" & "0"
        End If

        If Me.CheckNotShowFeeBase.Checked = True Then
            Me.st = Me.st & "@" & "1"
        Else
            Me.st = Me.st & "@" & "0"
        End If
        If Me.CheckBoxChange.Checked = True Then
            Me.st = Me.st & "@" & "1"
        Else
            Me.st = Me.st & "@" & "0"
        End If
        If Me.CkbTotalEnd.Checked = True Then
            Me.st = Me.st & "@" & "1"
        Else
            Me.st = Me.st & "@" & "0"
        End If
        If Me.CkbPriceEnd.Checked = True Then
            Me.st = Me.st & "@" & "1"
        Else
            Me.st = Me.st & "@" & "0"
        End If
    End Sub

    Private Sub btn5_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn5.CheckedChanged
        ' Unchecking btn5 clears the text.
        TextBoxSplit.Enabled = btn5.Checked
        If TextBoxSplit.Enabled = False Then
            TextBoxSplit.Text = ""
        End If
    End Sub
End Class
