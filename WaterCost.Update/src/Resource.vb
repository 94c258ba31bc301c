Imports System.Globalization
Imports System.Resources

''' <summary>
''' 资源访问类,Singleton: the updater's texts from the embedded resource "WaterCost.Update.strings".
''' </summary>
Friend NotInheritable Class Resource
    ''' <summary>
    ''' Created once, when the type is first used; Items hands every caller this same instance, so
    ''' the ResourceManager below is built only once.
    ''' </summary>
    Private Shared m_resource As New Resource()
    Private m_resourcemanger As ResourceManager = Nothing

    Private Sub New()
        ' The base name must equal the embedded resource's name, and lookups search the assembly
        ' that holds this class.
        m_resourcemanger = New ResourceManager("WaterCost.Update.strings", Me.GetType().Assembly)
    End Sub

    Public Shared ReadOnly Property Items() As Resource
        Get
            Return m_resource
        End Get
    End Property

    ''' <summary>
    ''' 以索引名的方式访问资源,如果资源不存在将返回空字符串
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal key As String) As String
        Get
            ' The culture is read on every lookup, so a culture change made after startup still
            ' picks the matching texts.
            Dim result As String = m_resourcemanger.GetString(key, CultureInfo.CurrentCulture)
            If result Is Nothing Then
                Return ""
            End If
            Return result
        End Get
    End Property

    ''' <summary>
    ''' 以格式化的方式访问资源, e.g. "当前版本：{0}" with "2009.03".
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal key As String, ByVal ParamArray par() As Object) As String
        Get
            ' Item(key) yields "" for a missing key, so the result is then "" too; a placeholder
            ' beyond the end of par, such as {1} with one argument, makes String.Format throw.
            Return String.Format(CultureInfo.CurrentCulture, Item(key), par)
        End Get
    End Property

    Public Shared Sub ShowMessage(ByVal messageKey As String)
        ' A missing key shows an empty message, because the indexer returns "" rather than
        ' Nothing.
        MessageBox.Show(Items(messageKey), "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Shared Sub ShowError(ByVal messageKey As String)
        MessageBox.Show(Items(messageKey), "错误", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' Only OK returns True.
    ''' </summary>
    Public Shared Function ShowOkCancel(ByVal messageKey As String) As Boolean
        ' Closing the dialog without pressing OK also counts as Cancel, so callers should treat
        ' False as "do not proceed".
        Return MessageBox.Show(Items(messageKey), "警告", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = DialogResult.OK
    End Function
End Class
