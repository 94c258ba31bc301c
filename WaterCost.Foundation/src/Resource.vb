' Provides localized strings and message boxes for this assembly through one shared instance. The
' shared constructor creates that instance, whose private constructor binds a ResourceManager to
' the "WaterCost.Foundation.strings" resources of this assembly. Callers reach it through Items
' and its default indexers, which look up, format or split strings. The shared Show helpers read
' message text straight from the same ResourceManager and captions through the indexer, and the
' Yes/No and OK/Cancel forms return the user's choice. GetStream stands apart, opening an embedded
' manifest resource by name.
Imports System.Globalization
Imports System.Resources

''' <summary>
''' 资源管理类,Singleton
''' </summary>
''' <remarks></remarks>
Friend NotInheritable Class Resource

''' <summary>
''' Private, so the shared constructor below is the only place an instance is made.
''' </summary>
Private Sub New()
    m_resourcemanger = New ResourceManager("WaterCost.Foundation.strings", Me.GetType().Assembly)
End Sub

#Region "Singleton"
'单例加载
Shared Sub New()
    ' Runs once before the first use of any shared member, so m_resource is set by the time Items
    ' or a Show helper reads it.
    m_resource = New Resource()
End Sub

Public Shared ReadOnly Property Items() As Resource
    Get
        Return m_resource
    End Get
End Property
Private Shared m_resource As Resource

#End Region


#Region "获得各种资源"
Default Public ReadOnly Property Item(ByVal key As String) As String
    Get
        ' A missing key yields an empty string rather than Nothing, so the overloads below can
        ' call string methods on the result.
        Dim result As String = m_resourcemanger.GetString(key, CultureInfo.CurrentCulture)
        If result Is Nothing Then
            Return ""
        Else
            Return result
        End If
    End Get
End Property

Default Public ReadOnly Property Item(ByVal key As String, ByVal ParamArray par() As Object) As String
    Get
        ' The template comes from the single-key indexer, so a missing key formats "" and gives
        ' "". A placeholder such as {2} with only two arguments throws FormatException.
        Dim result As String = String.Format(CultureInfo.CurrentCulture, Me.Item(key), par)
        If result Is Nothing Then
            Return ""
        Else
            Return result
        End If
    End Get
End Property

'以分隔符拆分
Default Public ReadOnly Property Item(ByVal key As String, ByVal separator As Char) As String()
    Get
        ' Split always returns at least one element: a missing key gives {""}, and "m,kg" split on
        ' "," gives {"m","kg"}.
        Dim strList As String() = Me.Item(key).Split(separator)
        If strList Is Nothing Then
            Dim strBuffer(0) As String
            strBuffer(0) = ""
            Return strBuffer
        Else
            Return strList
        End If
    End Get
End Property

''' <summary>
''' 按名获取文件流
''' </summary>
''' <param name="name"></param>
''' <returns></returns>
''' <remarks></remarks>
Public Shared Function GetStream(ByVal name As String) As System.IO.Stream
    ' The name must match the full manifest resource name; when no resource has that name the call
    ' returns Nothing.
    Return System.Reflection.Assembly.GetExecutingAssembly().
            GetManifestResourceStream(name)
End Function

''' <summary>
''' 显示消息
''' </summary>
''' <param name="messageKey">消息key</param>
''' <remarks></remarks>
Public Shared Sub ShowMessage(ByVal messageKey As String)
    ' The message text skips the indexer's empty-string fallback, while the caption goes through
    ' it, so a missing caption key shows a blank title.
    System.Windows.Forms.MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey),
                                         Items("KEY_CAPTION_MESSAGE"),
                                         MessageBoxButtons.OK,
                                         MessageBoxIcon.Information)
End Sub

''' <summary>
''' 显示警告
''' </summary>
''' <param name="messageKey"></param>
''' <remarks></remarks>
Public Shared Sub ShowWarning(ByVal messageKey As String)
    System.Windows.Forms.MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey),
                                         Items("KEY_CAPTION_WARNING"),
                                         MessageBoxButtons.OK,
                                         MessageBoxIcon.Warning)
End Sub

''' <summary>
''' 显示错误
''' </summary>
''' <param name="messageKey"></param>
''' <remarks></remarks>
Public Shared Sub ShowError(ByVal messageKey As String)
    System.Windows.Forms.MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey),
                                         Items("KEY_CAPTION_ERROR"),
                                         MessageBoxButtons.OK,
                                         MessageBoxIcon.Error)
End Sub

''' <summary>
''' 显示提示选择对话框
''' </summary>
''' <param name="messageKey"></param>
''' <returns>真是用户选择是</returns>
''' <remarks></remarks>
Public Shared Function ShowYesNo(ByVal messageKey As String, Optional ByVal dFirstButton As Boolean = True) As Boolean
    ' With dFirstButton True, Yes is the default button; False makes No (Button2) the default, so
    ' pressing Enter answers No.
    If dFirstButton Then
        Return System.Windows.Forms.MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey),
                                         Items("KEY_CAPTION_YESNO"),
                                         MessageBoxButtons.YesNo,
                                         MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes
    Else
        Return System.Windows.Forms.MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey),
                                         Items("KEY_CAPTION_YESNO"), MessageBoxButtons.YesNo,
                                         MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes
    End If
End Function

''' <summary>
''' 显示提示选择对话框
''' </summary>
''' <param name="messageKey"></param>
''' <returns>真是用户选择是</returns>
''' <remarks></remarks>
Public Shared Function ShowOkCancel(ByVal messageKey As String) As Boolean
    ' Only OK returns True; Cancel or closing the box returns False.
    Return System.Windows.Forms.MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey),
                                         Items("KEY_CAPTION_OKCANCLE"),
                                         MessageBoxButtons.OKCancel,
                                         MessageBoxIcon.Warning) = Windows.Forms.DialogResult.OK
End Function


#End Region


#Region "资源管理器"

''' <summary>
''' Set once in the private constructor; the shared helpers reach it through m_resource.
''' </summary>
Private m_resourcemanger As ResourceManager = Nothing

#End Region

End Class
