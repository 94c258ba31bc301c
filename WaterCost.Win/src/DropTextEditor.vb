Namespace WaterCost.Win
    ''' <summary>
    ''' Drop-down of a C1DropDownControl for long text: a multi-line box with the control's text,
    ''' written back when the drop-down closes (Esc closes it without).
    ''' </summary>
    Public Class DropTextEditor
        Inherits C1.Win.C1Input.DropDownForm

        Private WithEvents m_Text As New TextBox
        Private m_Cancel As Boolean

        Public Sub New()
            m_Text.Multiline = True
            m_Text.ScrollBars = ScrollBars.Vertical
            m_Text.Dock = DockStyle.Fill
            Controls.Add(m_Text)
            Size = New Size(300, 120)
        End Sub

        Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
            If OwnerControl IsNot Nothing Then
                If Visible Then
                    m_Cancel = False
                    m_Text.Text = OwnerControl.Text
                    m_Text.SelectAll()
                ElseIf Not m_Cancel Then
                    OwnerControl.Text = m_Text.Text
                End If
            End If
            MyBase.OnVisibleChanged(e)
        End Sub

        Private Sub m_Text_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles m_Text.KeyDown
            If e.KeyCode = Keys.Escape Then
                m_Cancel = True
                CloseDropDown()
            End If
        End Sub
    End Class
End Namespace
