Namespace WaterCost.Win
    ''' <summary>
    ''' 输入框: asks for one value in a small modal dialog.
    ''' </summary>
    Public Module GetInput
        ''' <summary>
        ''' The text typed, trimmed; "" when cancelled.
        ''' </summary>
        Public Function GetInputString(ByVal caption As String, ByVal description As String, ByVal defaultValue As String) As String
            ' Ask returns Nothing only when the dialog closes without OK, so a cancel and an empty
            ' entry both come back as "" and a caller cannot tell them apart.
            Dim text As String = Ask(caption, description, defaultValue, False)
            If text Is Nothing Then Return ""
            Return text
        End Function

        ''' <summary>
        ''' The number typed; Double.NaN when cancelled (a NaN default leaves the box empty). Text that
        ''' is no number keeps the dialog open.
        ''' </summary>
        Public Function GetInputDouble(ByVal caption As String, ByVal description As String, ByVal defaultValue As Double) As Double
            ' A NaN default becomes an empty box rather than the text "NaN", and True makes the OK
            ' handler refuse any text that Double.TryParse rejects.
            Dim text As String = Ask(caption, description, If(Double.IsNaN(defaultValue), "", defaultValue.ToString()), True)
            If text Is Nothing Then Return Double.NaN
            ' The OK handler already accepted this same trimmed text with Double.TryParse under
            ' the current culture, so Parse reads it the same way.
            Return Double.Parse(text)
        End Function

        Private Function Ask(ByVal caption As String, ByVal description As String, ByVal value As String, ByVal isNumber As Boolean) As String
            ' Using disposes the form and all four controls when the function returns, including
            ' on the early Return Nothing, so box.Text has to be read before leaving the block.
            Using f As New Form, label As New Label, box As New TextBox, ok As New Button, cancel As New Button
                f.Text = caption
                f.FormBorderStyle = FormBorderStyle.FixedDialog
                f.StartPosition = FormStartPosition.CenterParent
                f.MaximizeBox = False
                f.MinimizeBox = False
                f.ShowInTaskbar = False
                f.ClientSize = New Size(320, 110)
                label.SetBounds(10, 10, 300, 30)
                label.Text = description
                box.SetBounds(10, 45, 300, 21)
                box.Text = value
                ok.SetBounds(154, 78, 75, 23)
                ok.Text = "确定"
                cancel.SetBounds(235, 78, 75, 23)
                cancel.Text = "取消"
                ' Only cancel carries a DialogResult; ok has none, so Enter or a click on it just
                ' runs the handler below, which decides whether the dialog ends.
                cancel.DialogResult = DialogResult.Cancel
                f.Controls.AddRange(New Control() {label, box, ok, cancel})
                f.AcceptButton = ok
                f.CancelButton = cancel
                ' Setting f.DialogResult to OK is what ends ShowDialog; on a failed number check
                ' it stays unset, so the dialog stays open with the focus back in the box.
                AddHandler ok.Click, Sub()
                                         Dim d As Double
                                         If isNumber AndAlso Not Double.TryParse(box.Text.Trim(), d) Then
                                             Resource.ShowWarning("INPUT_NOT_NUMBER")
                                             box.Focus()
                                         Else
                                             f.DialogResult = DialogResult.OK
                                         End If
                                     End Sub
                ' Esc, the cancel button and the title-bar close all give a result other than OK
                ' and come back as Nothing.
                If f.ShowDialog() <> DialogResult.OK Then Return Nothing
                ' The text is trimmed here as in the number check, so "  12 " comes back as "12".
                Return box.Text.Trim()
            End Using
        End Function
    End Module
End Namespace
