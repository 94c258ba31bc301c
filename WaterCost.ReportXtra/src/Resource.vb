Imports System.IO
Imports System.Reflection


''' <summary>
''' Single shared wrapper over the "WaterCost.ReportXtra.string" resource table. Lookups use the
''' current culture.
''' </summary>
Friend NotInheritable Class Resource
    Private Sub New()
        m_resourcemanger = New Global.System.Resources.ResourceManager("WaterCost.ReportXtra.string", Me.GetType().Assembly)
    End Sub

    ''' <summary>
    ''' The only instance, built on first use. New is private, so callers reach it through
    ''' Items.
    ''' </summary>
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
            ' A missing key gives an empty string instead of Nothing.
            If c Is Nothing Then Return ""
            Return c
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal key As String, ByVal ParamArray par() As Object) As String
        Get
            ' The format uses the current culture. For example, "{0:N2}" with 1234.5 gives
            ' "1,234.50" under en-US.
            Dim str As String = _
                m_resourcemanger.GetString(key, System.Globalization.CultureInfo.CurrentCulture)
            If str IsNot Nothing Then str = String.Format(System.Globalization.CultureInfo.CurrentCulture, str, par)
            If str Is Nothing Then Return ""
            Return str
        End Get
    End Property

    ''' <summary>
    ''' Splits the looked-up text on the single separator. For example, "a,b,c" with "," gives
    ''' three items.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal key As String, ByVal separator As Char) As String()
        Get
            Dim str As String = _
                m_resourcemanger.GetString(key, System.Globalization.CultureInfo.CurrentCulture)

            Dim c As Char() = New Char(0) {}
            c(0) = separator
            Dim arr As String() = If(str Is Nothing, Nothing, str.Split(c))
            If arr Is Nothing Then
                Dim defaultVal As String() = New String(0) {}
                defaultVal(0) = ""
                Return defaultVal
            End If
            Return arr
        End Get
    End Property
    ''' <summary>
    ''' The name must be the full manifest resource name. Returns Nothing when this assembly
    ''' embeds no such resource.
    ''' </summary>
    Public Shared Function GetStream(ByVal name As String) As Stream
        Dim asm As [Assembly] = [Assembly].GetExecutingAssembly()
        Return asm.GetManifestResourceStream(name)
    End Function

End Class
