''' <summary>
''' 资源访问类,可以访问每个资源项目.
''' </summary>
Friend NotInheritable Class Resource
    ''' <summary>
    ''' 用于保存资源管理器访问的资源项目.
    ''' </summary>
    Shared m_resource As New Resource()
    ''' <summary>
    ''' 资源管理器,用于对资源进行访问
    ''' </summary>
    Dim m_resourcemanger As System.Resources.ResourceManager = Nothing

    ''' <summary>
    ''' 私有的构造函数,用于隐藏公共的构造函数.
    ''' </summary>
    Private Sub New()
        ' The lookup uses the base name "WaterCost.Module.strings" in the assembly that defines
        ' this class. This constructor runs once, through the shared field initializer.
        m_resourcemanger = New System.Resources.ResourceManager("WaterCost.Module.strings", Me.GetType().Assembly)
    End Sub

    ''' <summary>
    ''' 获取资源访问类,并通过该类的实例进行不同的访问
    ''' </summary>
    Public Shared ReadOnly Property Items() As Resource
        Get
            ' Every caller gets the one shared instance, so all lookups go through the same
            ' ResourceManager.
            Return m_resource
        End Get
    End Property

    ''' <summary>
    ''' 以索引名的方式访问资源,如果资源不存在将返回空字符串
    ''' </summary>
    ''' <param name="key">资源名</param>
    ''' <returns>资源文本或空字符串</returns>
    Default Public ReadOnly Property Item(ByVal key As String) As String
        Get

            ' The lookup uses the current culture at the moment of each call. ResourceManager
            ' falls back through parent cultures to the neutral resources.
            Dim resource As String = m_resourcemanger.GetString(key, System.Globalization.CultureInfo.CurrentCulture)

            ' A missing key gives Nothing, which is turned into an empty string so callers need no
            ' null check.
            If resource Is Nothing Then
                Return ""
            End If

            Return resource

        End Get
    End Property

    ''' <summary>
    ''' 以非确定数目参数的方式获取字符串资源,用于格式化时使用
    ''' </summary>
    ''' <param name="key">资源名</param>
    ''' <param name="par">非确定数目的参数列表</param>
    ''' <returns>格式化后的文本,如果资源不存在将返回空字符串</returns>
    Default Public ReadOnly Property Item(ByVal key As String, ByVal ParamArray par() As Object) As String
        Get

            Dim format As String = m_resourcemanger.GetString(key, System.Globalization.CultureInfo.CurrentCulture)

            If format Is Nothing Then
                Return ""
            End If

            ' Numbers and dates are formatted with the current culture. A placeholder index past
            ' the end of par throws a FormatException.
            Dim resource As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, format, par)

            Return resource

        End Get
    End Property

    ''' <summary>
    ''' 访问指定的字符串资源,并将的分割为数组类型,如果资源不存在返回只有一个长度且内容为空的数组.
    ''' </summary>
    ''' <param name="key">资源名</param>
    ''' <param name="separator">分割符</param>
    ''' <returns>分割符分割后的资源数组,如果资源不存在返回只有一个长度且内容为空的数组.</returns>
    ''' <remarks>空字符串被分割后返回的数组的长度依然为1,内容为空,如资源</remarks>
    Default Public ReadOnly Property Item(ByVal key As String, ByVal separator As Char) As String()
        Get
            Dim text As String = m_resourcemanger.GetString(key, System.Globalization.CultureInfo.CurrentCulture)

            If text Is Nothing Then
                ' A missing key gives a one-element array holding an empty string, the same shape
                ' as splitting an empty resource.
                Return New String() {""}
            End If

            ' Adjacent separators produce empty entries; for example, "a||b" split on "|" gives
            ' three items.
            Dim resource As String() = text.Split(New Char() {separator})

            Return resource
        End Get
    End Property

    ''' <summary>
    ''' 获取内嵌的资源,进行更复杂的访问.
    ''' </summary>
    ''' <param name="name">资源名</param>
    ''' <returns>对应的资源流</returns>
    Public Shared Function GetStream(ByVal name As String) As System.IO.Stream
        ' The name is a manifest resource name, not a key in the strings table, and the result is
        ' Nothing when no such resource exists.
        Return System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(name)
    End Function
End Class
