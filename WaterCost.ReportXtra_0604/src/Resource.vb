' Resource from WaterCost.ReportXtra/src/Resource.vb, cut to the members 011 calls, over 011's own string table.
Friend NotInheritable Class Resource
    Private Sub New()
        ' Strings come from the table embedded under that name in this assembly and are looked up
        ' under the current culture.
        m_resourcemanger = New Global.System.Resources.ResourceManager("WaterCost.ReportXtra_0604.strings", Me.GetType().Assembly)
    End Sub

    Private Shared m_resource As New Resource
    Private m_resourcemanger As System.Resources.ResourceManager = Nothing

    Public Shared ReadOnly Property Items() As Resource
        Get
            Return m_resource
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal key As String) As String
        Get
            Dim c As String = m_resourcemanger.GetString(key, System.Globalization.CultureInfo.CurrentCulture)
            ' A missing key gives an empty string instead of Nothing, so callers need no null
            ' check.
            If c Is Nothing Then Return ""
            Return c
        End Get
    End Property
End Class
