Imports Microsoft.Win32
Imports System.Security.Permissions
Namespace WaterCost.Win
    Partial Public Class FSplashScreen

#Region " SplashForm must have a special setting"

    'set the splash form property as following:
    '
    'FormBorderStyle = None
    'BackgroundImage = your image show in the first moment of starting;

    'when loading is done:
    'set HideSplash = True if need to close

#End Region

#Region " can be clear on the mode as followed a line "

    'its a demo show how to use splash form
    Private m_HideSplash As Boolean = False
    ''' <summary>
    ''' Closing waits for the next 500 ms timer tick, so a reset to False before then keeps the
    ''' splash open.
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
    ''' The Windows Forms timer ticks on the UI thread, so Close runs on the form's own thread.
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
