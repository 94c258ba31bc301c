Namespace WaterCost.Win
    ''' <summary>
    ''' A small borderless window showing a text at a screen point; it closes when it loses the
    ''' focus or is clicked.
    ''' </summary>
    Public Class DropForm
        Inherits Form

        Private WithEvents m_Label As New Label

        Public Sub New(ByVal location As Point, ByVal text As String)
            FormBorderStyle = FormBorderStyle.FixedSingle
            ControlBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.Manual
            BackColor = SystemColors.Info
            m_Label.AutoSize = True
            m_Label.Padding = New Padding(4)
            m_Label.Text = text
            Controls.Add(m_Label)
            AutoSize = True
            AutoSizeMode = AutoSizeMode.GrowAndShrink
            Me.Location = location
        End Sub

        Protected Overrides Sub OnDeactivate(ByVal e As EventArgs)
            MyBase.OnDeactivate(e)
            Close()
        End Sub

        Private Sub m_Label_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_Label.Click
            Close()
        End Sub
    End Class
End Namespace
