' Dialog for choosing a price precision of zero to four decimal places from five radio buttons,
' themed on load. The choice is stored in the public m_Precision field, which the caller reads
' after the form closes.
Imports WaterCost.Win.Setting
Imports WaterCost.Win
Public Class SetPricePrecision
    Inherits InheritsForms
    Public m_Precision As Integer
#Region " Windows 窗体设计器生成的代码 "
    Private Sub SetPricePrecision_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If UITheme = UIConfig.UIThemeEnum.OfficeXPBlue Then
            Me.BackColor = Color.WhiteSmoke
        End If
    End Sub
    ''' <summary>
    ''' Shared by all five buttons: the checked one sets m_Precision, and if none is checked the
    ''' field keeps its previous value. The form then closes on the first change event.
    ''' </summary>
    Private Sub Rbtn4_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Rbtn4.CheckedChanged, Rbtn3.CheckedChanged, Rbtn2.CheckedChanged, Rbtn1.CheckedChanged, Rbtn0.CheckedChanged
        If Rbtn4.Checked = True Then
            m_Precision = 4
        End If
        If Rbtn3.Checked = True Then
            m_Precision = 3
        End If
        If Rbtn2.Checked = True Then
            m_Precision = 2
        End If
        If Rbtn1.Checked = True Then
            m_Precision = 1
        End If
        If Rbtn0.Checked = True Then
            m_Precision = 0
        End If
        Me.Close()
    End Sub
#End Region
End Class
