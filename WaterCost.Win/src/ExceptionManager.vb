Namespace WaterCost.Win
    Public NotInheritable Class ExceptionManager
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Shows an exception nobody caught (Application.ThreadException), with its stack trace.
        ''' </summary>
        Public Shared Sub Show(ByVal ex As Exception)
            MessageBox.Show(ex.ToString(), Resource.Items.Item("KEY_CAPTION_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Sub
    End Class
End Namespace
