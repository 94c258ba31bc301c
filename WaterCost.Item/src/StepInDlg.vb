' Progress dialog whose StepIn advances a bar and pumps pending window messages so it repaints
' during long work.
Imports WaterCost.Win
Public Class StepInDlg
    Inherits InheritsForms
#Region " Windows 窗体设计器生成的代码 "
    Public Sub StepIn(ByVal i As Integer)
        ' A negative step fills the bar completely; a step that would pass Maximum is skipped
        ' rather than clamped.
        If i < 0 Then
            ProgressBarIn.Value = ProgressBarIn.Maximum
        ElseIf (ProgressBarIn.Value + i) <= ProgressBarIn.Maximum Then
            ProgressBarIn.Increment(i)
        End If
        Application.DoEvents()
    End Sub
    Private Sub StepInDlg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Setting.UITheme = UIConfig.UIThemeEnum.OfficeXPBlue Then
            Me.BackColor = Color.WhiteSmoke
        End If
    End Sub
#End Region

End Class
