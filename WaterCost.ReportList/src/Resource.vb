''' <summary>
''' Looks up localized text from the "WaterCost.ReportList.strings" resource set in this assembly
''' for the current culture, either plain, formatted with arguments, or split into parts. Callers
''' use the single shared instance returned by Items. When a key is missing, each lookup returns an
''' empty result instead of Nothing. GetStream reads embedded files by their manifest name.
''' </summary>
Friend NotInheritable Class Resource
    ''' <summary>
    ''' Created once when the class is first used; the private constructor keeps this the only
    ''' instance.
    ''' </summary>
    Private Shared m_resource As Resource = New Resource()
    Private m_resourcemanger As System.Resources.ResourceManager = Nothing
    Private Sub New()
        m_resourcemanger = New System.Resources.ResourceManager("WaterCost.ReportList.strings", GetType(Resource).Assembly)
    End Sub
    Public Shared ReadOnly Property Items() As Resource
        Get
            Return Resource.m_resource
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal key As String) As String
        Get
            Dim stringr As String = Me.m_resourcemanger.GetString(key, System.Globalization.CultureInfo.CurrentCulture)
            If stringr Is Nothing Then Return ""
            Return stringr
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal key As String, ByVal ParamArray par() As Object) As String
        Get
            Dim format As String = Me.m_resourcemanger.GetString(key, System.Globalization.CultureInfo.CurrentCulture)
            If format Is Nothing Then Return ""
            ' For example, a resource "Rows: {0}" with par 5 gives "Rows: 5", with numbers
            ' formatted for the current culture.
            Dim stringr As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, format, par)
            If stringr Is Nothing Then Return ""
            Return stringr
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal key As String, ByVal separator As Char) As String()
        Get
            Dim str As String = Me.m_resourcemanger.GetString(key, System.Globalization.CultureInfo.CurrentCulture)
            ' A missing key gives a one-element array holding "", so callers can read element 0
            ' without checking the length.
            If str Is Nothing Then Return New String() {""}
            Dim spl() As String = str.Split(New Char() {separator})
            If spl Is Nothing Then Return New String() {""}
            Return spl
        End Get
    End Property

    Public Shared Function GetStream(ByVal name As String) As System.IO.Stream
        ' The name must be the full manifest resource name; if no resource matches, the stream is
        ' Nothing.
        Return System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(name)
    End Function
End Class
