Imports Microsoft.Win32
Imports System.Security.Permissions
Namespace WaterCost.Win
    Partial Friend Class SplashFormEx

#Region " SplashForm must have a special setting"

    'set the splash form property as following:
    '
    'FormBorderStyle = None
    'Size = (640, 480)
    'BackgroundImage = your image show in the first moment of starting;

    'when loading is done:
    'set HideSplash = True if need to close

#End Region

#Region " can be clear on the mode as followed a line "

    'its a demo show how to use splash form
    Private m_HideSplash As Boolean = False
    ''' <summary>
    ''' Setting this does not close the form at once; the next timer tick does, up to 500 ms later.
    ''' </summary>
    Public Property HideSplash() As Boolean
        Get
            Return m_HideSplash
        End Get
        Set(ByVal Value As Boolean)
            m_HideSplash = Value
        End Set
    End Property

    ''' <summary>
    ''' The timer is stopped before Close so no later tick tries to close the form again.
    ''' </summary>
    Private Sub SplashTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SplashTimer.Tick
        If (m_HideSplash = True) Then 'close the splash form
            SplashTimer.Enabled = False
            Me.Close()
        End If
    End Sub

#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

End Class
End Namespace
