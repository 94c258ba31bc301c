Imports System.Windows.Forms
Imports WaterCost.Win
Imports WaterCost.Module
Imports System.Threading

''' <summary>
''' Start of the project program: one copy only, settings, login, splash, then FormMain.
''' </summary>
Public Class theApp

    Private Shared _mutex As New Mutex()

    <STAThread()> _
    Public Shared Sub main()
        Dim autoOpen As Boolean

        '不允许重复启动
        Try
            _mutex = New Mutex(False, "Warter Cost Item")
            If Not _mutex.WaitOne(TimeSpan.Zero, False) Then
                Return
            End If
        Catch ex As Exception
            Return
        End Try

        Intial()

        '登录
        If Login(autoOpen) = False Then Return

        Dim fs As New FSplashScreen
        fs.Show()
        fs.Refresh()
        Dim f As New FormMain(autoOpen)
        fs.Close()

        Application.Run(f)
    End Sub

    ''' <summary>
    ''' As the foundation program's login, without its EditFoundation check.
    ''' </summary>
    Private Shared Function Login(ByRef autoOpen As Boolean) As Boolean
        Dim r As Boolean = False
        Dim config As LoginConfig = CType(ConfigManager.Read("LoginConfig"), LoginConfig)
        If config Is Nothing Then
            config = New LoginConfig
        End If

        If Not config.AutoLogin OrElse FoundationConnstr.Initial(config.SqlServName, config.SqlServUser, config.SqlServPass, "WaterCostFoundation") <> FoundationConnstr.DbConnetError.NoError OrElse _
           Not FoundationConnstr.LoginSql(config.DefaultUser, config.DefaultPass) Then
            Dim loginForm As New WaterCost.Win.Login(config, True)
            loginForm.ShowDialog()
            r = loginForm.LoginSuccess
            If r Then
                If Array.IndexOf(config.RecentUsers, config.DefaultUser) = -1 Then
                    CommonUtility.ArryInsertElement(config.RecentUsers, 0, config.DefaultUser)
                End If
                ConfigManager.Write("LoginConfig", config, True)
            End If
        Else
            r = True
        End If

        autoOpen = config.AutoOpenItem
        Return r
    End Function

    ''' <summary>
    ''' The grids' widths live in the width group "WidthGroupItem"; a grid without an entry gets
    ''' default widths (DataHelper).
    ''' </summary>
    Private Shared Sub Intial()
        ReadWidths()
        AddHandler Application.ThreadException, New ThreadExceptionEventHandler(AddressOf OnException)
        AddHandler Application.ApplicationExit, AddressOf ExitAppHandler
    End Sub

    ''' <summary>
    ''' The width group, with defaults for the dialogs that read their widths themselves and for the
    ''' bill page's grids, whose key columns are hidden.
    ''' </summary>
    Public Shared Sub ReadWidths()
        Setting.Read("WidthGroupItem")
        ' One width per column of their grid, the hidden ones 0.
        Dim defaults As New Hashtable()
        defaults("ITEM_PRICE_FEE") = New Integer() {16, 0, 60, 150, 50, 70, 70, 80, 40, 0, 0, 0, 0, 0, 0, 0}
        defaults("ITEM_RATION_FEE") = New Integer() {16, 70, 180, 50, 70, 70, 80, 0, 0, 0, 0, 0}
        defaults("BASE_RATION_CAPTION") = New Integer() {16, 0, 75, 240, 50, 60, 60, 0}
        defaults("ITEM_APPENDRATION") = New Integer() {16, 120, 400, 0, 100}
        defaults("ITEM_PROJTABLE") = New Integer() {16, 0, 0, 75, 75, 150, 50, 75, 75, 75, 75, 75, 75, 75, 75, 75, 90, 75, 60, 0}
        defaults("ITEM_PROJPRICE") = New Integer() {16, 40, 0, 60, 150, 50, 75, 75, 0}
        defaults("ITEM_PROJRATION") = New Integer() {16, 0, 0, 0, 75, 150, 0, 50, 80, 0, 60, 60, 60, 75, 50, 75, 50, 0}
        defaults("ITEM_PROJRATIONDETAIL") = New Integer() {16, 0, 0, 60, 120, 50, 75, 0, 75, 75, 75, 50, 0, 75, 50, 0}
        For Each key As String In defaults.Keys
            If Setting.WidthGroup(key) Is Nothing Then Setting.WidthGroup(key) = defaults(key)
        Next
    End Sub

    Private Shared Sub OnException(ByVal sender As Object, ByVal e As ThreadExceptionEventArgs)
        ExceptionManager.Show(e.Exception)
    End Sub

    Private Shared Sub ExitAppHandler(ByVal sender As Object, ByVal e As EventArgs)
        _mutex.ReleaseMutex()
        _mutex.Close()
        Setting.Save()
    End Sub

End Class
