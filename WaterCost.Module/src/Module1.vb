Imports System.Windows.Forms

Public Module Module1
    ''' <summary>
    ''' Shows the resource text of messageKey as an information message.
    ''' </summary>
    Public Sub ShowMessage(ByVal messageKey As String)
        MessageBox.Show(Resource.Items(messageKey), Resource.Items("KEY_CAPTION_MESSAGE"), MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
End Module
