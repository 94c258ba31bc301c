''' <summary>
''' Copies the text box contents to the clipboard when OK is clicked, then closes.
''' </summary>
Public Class GetBatforReplace
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        System.Windows.Forms.Clipboard.SetDataObject(RtBoxSql.Text)
        Me.Close()
    End Sub
End Class
