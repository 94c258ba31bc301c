' Looks up localized text from the assembly's "WaterCost.Win.strings" resources and shows it in
' standard message boxes. A single instance is built by the shared constructor and reached through
' Items; every lookup goes through its one ResourceManager. The Item overloads return plain,
' formatted or split text, substituting an empty string when a key is missing. The Show helpers
' read the message by key, take the caption from a fixed caption key through Item, and turn the
' clicked button into a Boolean.
Option Strict On
Option Explicit On 
Imports System.Resources
Imports System.Reflection
Namespace WaterCost.Win
    Friend NotInheritable Class Resource
        ''' <summary>
        ''' Built once by the shared constructor, so Items never returns Nothing.
        ''' </summary>
        Private Shared m_resource As Resource
        Private m_resourcemanger As ResourceManager = Nothing
        Shared Sub New()
            m_resource = New Resource
        End Sub

        Private Sub New()
            ' The lookup base name is fixed, so keys are looked up only in the
            ' WaterCost.Win.strings resources.
            m_resourcemanger = New ResourceManager("WaterCost.Win.strings", Me.GetType().Assembly)
        End Sub

        Public Shared ReadOnly Property Items() As Resource
            Get
                Return m_resource
            End Get
        End Property

        Public ReadOnly Property Item(ByVal key As String) As String
            Get
                Dim str As String
                ' A missing key gives Nothing from GetString, which becomes "" here so callers can
                ' skip null checks.
                str = m_resourcemanger.GetString(key, System.Globalization.CultureInfo.CurrentCulture)
                If str Is Nothing Then
                    Return ""
                Else
                    Return str
                End If
            End Get
        End Property
        Public ReadOnly Property Item(ByVal key As String, ByVal ParamArray par() As Object) As String
            Get
                Dim str As String
                str = m_resourcemanger.GetString(key, System.Globalization.CultureInfo.CurrentCulture)
                ' Formatting runs only when the key exists; placeholders {0}, {1}… are filled from
                ' par in order, e.g. "Row {0}" with 5 gives "Row 5".
                If str IsNot Nothing Then str = String.Format(System.Globalization.CultureInfo.CurrentCulture, str, par)
                If str Is Nothing Then
                    Return ""
                Else
                    Return str
                End If
            End Get
        End Property
        Public ReadOnly Property Item(ByVal key As String, ByVal separator As Char) As String()
            Get
                Dim str As String
                Dim str1 As String()
                str = m_resourcemanger.GetString(key, System.Globalization.CultureInfo.CurrentCulture)
                ' Splitting "" yields one empty element, so a missing key returns a one-item array
                ' rather than an empty one; "a,b" with ',' yields {"a","b"}.
                If str Is Nothing Then str = ""
                str1 = str.Split(separator)
                If str1 Is Nothing Then
                    Dim strr(0) As String
                    strr(0) = ""
                    Return strr
                Else
                    Return str1
                End If
            End Get
        End Property
        Public Shared Function GetStream(ByVal name As String) As System.IO.Stream
            ' Name must be the full manifest resource name; an unmatched name gives Nothing.
            Return Assembly.GetExecutingAssembly.GetManifestResourceStream(name)
        End Function
        Public Shared Sub ShowMessage(ByVal messageKey As String)
            ' Message text comes straight from the manager without the empty-string substitution;
            ' only the caption goes through Item.
            System.Windows.Forms.MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Resource.Items.Item("KEY_CAPTION_MESSAGE"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Sub
        Public Shared Sub ShowWarning(ByVal messageKey As String)
            System.Windows.Forms.MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Resource.Items.Item("KEY_CAPTION_WARNING"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Sub
        Public Shared Sub ShowError(ByVal messageKey As String)
            System.Windows.Forms.MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Resource.Items.Item("KEY_CAPTION_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Sub
        Public Shared Function ShowYesNo(ByVal messageKey As String) As Boolean
            ' Button2 makes No the default, so pressing Enter does not confirm; True only when Yes
            ' is clicked.
            Return (System.Windows.Forms.MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Resource.Items.Item("KEY_CAPTION_YESNO"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes)
        End Function
        Public Shared Function ShowYesNo(ByVal messageKey As String, ByVal icon As System.Windows.Forms.MessageBoxIcon) As Boolean
            Return (System.Windows.Forms.MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Resource.Items.Item("KEY_CAPTION_YESNO"), MessageBoxButtons.YesNo, icon, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes)
        End Function
        Public Shared Function ShowYesNo(ByVal title As String, ByVal selected As String) As Boolean
            ' Chosen over the icon overload when the second argument is a String; title fills {0}
            ' and selected fills {1} of the SURE_DELETE_SELECTED text.
            Return (System.Windows.Forms.MessageBox.Show(String.Format(m_resource.m_resourcemanger.GetString("SURE_DELETE_SELECTED"), title, selected), Resource.Items.Item("KEY_CAPTION_YESNO"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes)
        End Function
        Public Shared Function ShowOkCancel(ByVal messageKey As String) As Boolean
            ' True only for OK; Cancel or closing the box gives False.
            Return (System.Windows.Forms.MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Resource.Items.Item("KEY_CAPTION_OKCANCLE"), MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = System.Windows.Forms.DialogResult.OK)
        End Function
    End Class
End Namespace
