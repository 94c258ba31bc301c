''' <summary>
''' Loads localized text from the assembly's "WaterCost.Item.strings" resources through one shared
''' Resource instance and shows it in standard message boxes. The shared constructor builds that
''' instance once, and its private constructor creates the ResourceManager that every indexer and
''' Show helper reads from. Indexers return plain, formatted or split strings, while the Show
''' helpers pair a message key with a caption key and report the user's choice. The four small
''' classes each pair a display name with an integer id, and ToString returns the name.
''' </summary>
Friend NotInheritable Class Resource
    ''' <summary>
    ''' Created by the shared constructor before any shared member runs; the Show helpers read its
    ''' resource manager directly.
    ''' </summary>
    Private Shared m_resource As Resource
    Private m_resourcemanger As System.Resources.ResourceManager = Nothing

    Shared Sub New()
        m_resource = New Resource()
    End Sub
    Private Sub New()
        ' Resolves the base name against the assembly that declares this class, so lookups use
        ' that assembly's embedded strings resources.
        m_resourcemanger = New System.Resources.ResourceManager("WaterCost.Item.strings", Me.GetType().Assembly)
    End Sub

    Public Shared ReadOnly Property Items() As Resource
        Get
            Return m_resource
        End Get
    End Property

    ''' <summary>
    ''' Turns a missing key into an empty string, so callers can format or split the result without
    ''' a null check.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal key As String) As String
        Get
            Dim val As String = m_resourcemanger.GetString(key, System.Globalization.CultureInfo.CurrentCulture)
            If val Is Nothing Then
                Return ""
            End If
            Return val
        End Get
    End Property

    ''' <summary>
    ''' Formats the looked-up text with current-culture rules; e.g. resource text "{0} of {1}" with
    ''' par 3, 5 gives "3 of 5", and a missing key formats to an empty string.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal key As String, ByVal ParamArray par() As Object) As String
        Get
            Dim val As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, Me.Item(key), par)
            If val Is Nothing Then
                Return ""
            End If
            Return val
        End Get
    End Property
    ''' <summary>
    ''' Splits on separator; e.g. "A;B;;C" with ';' gives four entries including one empty, and a
    ''' missing key gives a single empty entry.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal key As String, ByVal separator As Char) As String()
        Get
            Dim str As String() = Me.Item(key).Split(separator)
            If str Is Nothing Then
                Dim res(0) As String
                res(0) = ""
                Return res
            End If
            Return str
        End Get
    End Property

    ''' <summary>
    ''' Looks up a manifest resource by full name in this class's assembly and returns Nothing when
    ''' no resource has that name; the caller owns and disposes the stream.
    ''' </summary>
    Public Shared Function GetStream(ByVal name As String) As System.IO.Stream
        Return System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(name)
    End Function
    ''' <summary>
    ''' Message text comes straight from the resource manager, without the empty-string fallback the
    ''' indexers give; only the caption goes through the indexer.
    ''' </summary>
    Public Shared Sub ShowMessage(ByVal messageKey As String)
        MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Resource.Items("KEY_CAPTION_MESSAGE"), MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
    ''' <summary>
    ''' The looked-up text serves as the composite format string for par.
    ''' </summary>
    Public Shared Sub ShowMessage(ByVal messageKey As String, ByVal ParamArray par() As Object)
        MessageBox.Show(String.Format(m_resource.m_resourcemanger.GetString(messageKey), par), Resource.Items("KEY_CAPTION_MESSAGE"), MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Shared Sub ShowWarning(ByVal messageKey As String)
        MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Resource.Items("KEY_CAPTION_WARNING"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    Public Shared Sub ShowError(ByVal messageKey As String, ByVal ParamArray par() As Object)
        MessageBox.Show(String.Format(m_resource.m_resourcemanger.GetString(messageKey), par), Resource.Items("KEY_CAPTION_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub
    Public Shared Sub ShowError(ByVal messageKey As String)
        MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Resource.Items("KEY_CAPTION_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub
    ''' <summary>
    ''' Returns True only when the user picks Yes; passing False makes No the default button, so
    ''' pressing Enter answers No.
    ''' </summary>
    Public Shared Function ShowYesNo(ByVal messageKey As String, Optional ByVal dFirstButton As Boolean = True) As Boolean
        If (dFirstButton) Then
            Return (MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Resource.Items("KEY_CAPTION_YESNO"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes)
        Else
            Return (MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Resource.Items("KEY_CAPTION_YESNO"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes)
        End If
    End Function

    ''' <summary>
    ''' Returns the raw DialogResult so the caller can tell Cancel apart from No.
    ''' </summary>
    Public Shared Function ShowYesNoCancel(ByVal messageKey As String, Optional ByVal dFirstButton As Boolean = True) As DialogResult
        Return MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Resource.Items("KEY_CAPTION_YESNO"), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, If(dFirstButton, MessageBoxDefaultButton.Button1, MessageBoxDefaultButton.Button2))

    End Function

    Public Shared Function ShowYesNoCancel(ByVal messageKey As String, ByVal ParamArray par() As Object) As DialogResult
        Return MessageBox.Show(String.Format(m_resource.m_resourcemanger.GetString(messageKey), par), Resource.Items("KEY_CAPTION_YESNO"), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
    End Function

    ''' <summary>
    ''' Formats through the instance indexer, so a missing key yields an empty message, and No is
    ''' always the default button here.
    ''' </summary>
    Public Shared Function ShowYesNo(ByVal key As String, ByVal ParamArray par() As Object) As Boolean
        Return MessageBox.Show(m_resource(key, par), Resource.Items("KEY_CAPTION_YESNO"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes
    End Function
    ''' <summary>
    ''' Returns True only for OK; closing the box any other way counts as Cancel.
    ''' </summary>
    Public Shared Function ShowOkCancel(ByVal messageKey As String) As Boolean
        Return (MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Resource.Items("KEY_CAPTION_OKCANCLE"), MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = DialogResult.OK)

    End Function

End Class


''' <Remarks>
''' 物价类型
''' </Remarks>
Public Class CMaterialPriceType
    Private _Name As String
    Private _Id As Int32
    ''' <summary>
    ''' The name is what ToString shows, for example when an instance sits in a list control; ID
    ''' carries the numeric key.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal id As Int32)
        _Name = name
        _Id = id
    End Sub
    Public Overrides Function ToString() As String
        Return _Name
    End Function

    Public ReadOnly Property ID() As Int32
        Get
            Return _Id
        End Get
    End Property
End Class
''' <Remarks>
''' 排序类型
''' </Remarks>
Public Class CRationSort
    Private _Name As String
    Private _Id As Int32
    ''' <summary>
    ''' Same name-and-id pairing as the price type: ToString gives the name, ID the number.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal id As Int32)
        _Name = name
        _Id = id
    End Sub
    Public Overrides Function ToString() As String
        Return _Name
    End Function

    Public ReadOnly Property ID() As Int32
        Get
            Return _Id
        End Get
    End Property
End Class

Public Class CItemType
    Private _Name As String
    Private _Id As Int32
    ''' <summary>
    ''' Name is returned by ToString for display; the id is fixed at construction and read through
    ''' ID.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal id As Int32)
        _Name = name
        _Id = id
    End Sub
    Public Overrides Function ToString() As String
        Return _Name
    End Function

    Public ReadOnly Property ID() As Int32
        Get
            Return _Id
        End Get
    End Property
End Class

Public Class CSortType
    Private _Name As String
    Private _Id As Int32
    ''' <summary>
    ''' Both values are set once here and never change afterwards.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal id As Int32)
        _Name = name
        _Id = id
    End Sub
    Public Overrides Function ToString() As String
        Return _Name
    End Function

    Public ReadOnly Property ID() As Int32
        Get
            Return _Id
        End Get
    End Property
End Class
