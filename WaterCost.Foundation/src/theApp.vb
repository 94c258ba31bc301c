' Starts the desktop application as a single instance, signs the user in, and runs the main form.
' main holds a named mutex so that a second copy returns at once. It then calls Intial to seed
' default column widths and hook the exception and exit events, and calls Login. Only after a
' successful login does it build FormFoundation with the splash screen and the auto-open flag. The
' shared _mutex is taken in main and released in ExitAppHandler, so the exit handler depends on
' main having acquired it.
Imports System.Windows.Forms
Imports WaterCost.Win
Imports WaterCost.Module
Imports System.Threading

Public Class theApp

    ''' <summary>
    ''' This unnamed instance is replaced in main by the named one, and that named mutex is the one
    ''' ExitAppHandler releases.
    ''' </summary>
    Private Shared _mutex As New Mutex()

    ''' <summary>
    ''' Set to True in main before login and not changed anywhere else in this class; callers read
    ''' it through CanNewRation.
    ''' </summary>
    Private Shared _CanNewRation As Boolean '可以新建预算
    <STAThread()> _
    Public Shared Sub main()

        Dim AutoOpen As Boolean

        '不允许重复启动
        Try
            ' A named mutex is visible to other processes, so two copies share it. Passing
            ' initiallyOwned False means ownership comes only from the WaitOne call below.
            _mutex = New Mutex(False, "Warter Cost Foundation")

            ' A zero timeout makes WaitOne return at once; False means another process already
            ' holds the name, so this copy ends without showing anything.
            If Not _mutex.WaitOne(TimeSpan.Zero, False) Then
                Return
            End If
        Catch ex As Exception
            ' Any exception while creating or waiting on the mutex also ends startup silently.
            Return
        End Try

        _CanNewRation = True

        '初始一些配置
        Intial()

        '登录
        If Login(AutoOpen) = False Then Return

        ' The splash screen is created here and handed to the main form, which decides when to
        ' show and close it.
        Dim fs As New FSplashScreen

        ' AutoOpen holds the value Login wrote through its ByRef parameter.
        Dim f As Form = New FormFoundation(AutoOpen, fs)


        ' Application.Run blocks until the main form closes, after which ApplicationExit fires and
        ' ExitAppHandler runs.
        Application.Run(f)


    End Sub

    ''' <summary>
    ''' Returns True when either the silent auto-login or the login dialog succeeds. autoOpen is
    ''' written from the config on both paths.
    ''' </summary>
    Private Shared Function Login(ByRef autoOpen As Boolean) As Boolean
        Dim r As Boolean = False

        ' If no saved login config is found, a default LoginConfig is used, so the silent path
        ' depends on whatever defaults it carries.
        Dim config As LoginConfig = CType(ConfigManager.Read("LoginConfig"), LoginConfig)

        If config Is Nothing Then
            config = New LoginConfig
        End If

        ' OrElse short-circuits, so each check runs only if the ones before it passed: AutoLogin
        ' must be set, the server connection must report NoError, the stored user must log in, and
        ' the user's abilities must include EditFoundation. If any check fails, the dialog is
        ' shown. For example, when the AND with EditFoundation gives 0, the user is sent to the
        ' dialog even though the credentials worked.
        If Not config.AutoLogin OrElse FoundationConnstr.Initial(config.SqlServName, config.SqlServUser, config.SqlServPass, "WaterCostFoundation") <> FoundationConnstr.DbConnetError.NoError OrElse _
           Not FoundationConnstr.LoginSql(config.DefaultUser, config.DefaultPass) OrElse _
           (FoundationConnstr.UserAbility And FoundationConnstr.LoginAbility.EditFoundation) = 0 Then

            ' The dialog gets this same config instance, so the lines below read the config as it
            ' stands after the dialog closes.
            Dim loginForm As New WaterCost.Win.Login(config, False)
            loginForm.ShowDialog()
            If loginForm.LoginSuccess Then
                r = True
            End If

            If r Then

                ' The default user is put at the front of the recent list only if it is absent; a
                ' name already in the list keeps its place.
                If Array.IndexOf(config.RecentUsers, config.DefaultUser) = -1 Then
                    CommonUtility.ArryInsertElement(config.RecentUsers, 0, config.DefaultUser)
                End If


                ' The config is saved only after a dialog login succeeds; the silent path writes
                ' nothing.
                ConfigManager.Write("LoginConfig", config, True)
            End If


        Else
            ' Every silent check passed, so no dialog is shown.
            r = True
        End If

        ' Assigned even when login failed, but main returns before using it in that case.
        autoOpen = config.AutoOpenRation
        Return r
    End Function

    ''' <summary>
    ''' Seeds the default width groups only when Setting.Read reports none saved, then registers the
    ''' exception and exit handlers on every call.
    ''' </summary>
    Private Shared Sub Intial()
        Dim tempSet As System.Collections.Hashtable
        If Setting.Read("WidthGroupFoundation") = False Then
            ' Entries are added to the table returned by Setting.WidthGroup. Hashtable.Add throws
            ' on a duplicate key, so every key added below must be unique.
            tempSet = Setting.WidthGroup

            ' Most entries begin with 1 << 4, which is 16, followed by the per-column values.
            tempSet.Add("FOUNDATION_RATIONSORT", New Integer() {1 << 4 _
                                                                    , 0 _
                                                                    , 0 _
                                                                    , 200 _
                                                                    , 150})

            tempSet.Add("FOUNDATION_ADJUSTMETHOD", New Integer() {1 << 4 _
                                                                , 0 _
                                                                , 259 _
                                                                , 30})
            tempSet.Add("FOUNDATION_FETCHFEE", New Integer() {1 << 4 _
                                                                , 0 _
                                                                , 0 _
                                                                , 75 _
                                                                , 170 _
                                                                , 60 _
                                                                , 300 _
                                                                , 90 _
                                                                , 30})

            tempSet.Add("FOUNDATION_GLJSEMI", New Integer() {1 << 4 _
                                                                , 142 _
                                                                , 687 _
                                                                , 0 _
                                                                , 40})

            tempSet.Add("FOUNDATION_GLJMATERIAL", New Integer() {1 << 4 _
                                                            , 80 _
                                                            , 0 _
                                                            , 200 _
                                                            , 150 _
                                                            , 80 _
                                                            , 0 _
                                                            , 60 _
                                                            , 100})

            tempSet.Add("FOUNDATION_GLJASSORT", New Integer() {1 << 4 _
                                                            , 67 _
                                                            , 0 _
                                                            , 139 _
                                                            , 0 _
                                                            , 57 _
                                                            , 54 _
                                                            , 52 _
                                                            , 40 _
                                                            , 34 _
                                                            , 49 _
                                                            , 38 _
                                                            , 37 _
                                                            , 44 _
                                                            , 38 _
                                                            , 27})


            ' Keys are matched as exact strings, so any lookup must use this spelling as it
            ' stands; the same holds for FOUDNATION_GLJCONST.
            tempSet.Add("FOUDNATION_ADJUSTRANGE", New Integer() {1 << 4 _
                                                                , 0 _
                                                                , 209 _
                                                                , 30})


            tempSet.Add("FOUNDATION_GLJMACHINESORT", New Integer() {1 << 4 _
                                                          , 0 _
                                                          , 0 _
                                                          , 200})


            tempSet.Add("FOUNDATION_FOUNDATIONRATIONCHAPTER", New Integer() {1 << 4 _
                                                          , 0 _
                                                          , 0 _
                                                          , 178 _
                                                          , 111 _
                                                          , 123})

            tempSet.Add("FOUNDATION_FETCHFEESORT", New Integer() {1 << 4 _
                                                          , 0 _
                                                          , 150 _
                                                          , 0 _
                                                          , 50})

            tempSet.Add("FOUNDATION_GLJMACHINE", New Integer() {1 << 4 _
                                                          , 78 _
                                                          , 0 _
                                                          , 200 _
                                                          , 150 _
                                                          , 60 _
                                                          , 60 _
                                                          , 0 _
                                                          , 55 _
                                                          , 0 _
                                                          , 100})


            tempSet.Add("FOUNDATION_GLJMACHINEDETAIL", New Integer() {1 << 4 _
                                            , 0 _
                                            , 90 _
                                            , 347 _
                                            , 71 _
                                            , 82 _
                                            , 30})

            tempSet.Add("FOUNDATION_FOUNDATIONRATION", New Integer() {1 << 4 _
                                            , 0 _
                                            , 52 _
                                            , 185 _
                                            , 94 _
                                            , 86 _
                                            , 39 _
                                            , 0})


            tempSet.Add("FOUNDATION_ADJUSTNUMBER", New Integer() {1 << 4 _
                                                                , 0 _
                                                                , 56 _
                                                                , 70 _
                                                                , 111 _
                                                                , 61 _
                                                                , 30})


            tempSet.Add("FOUNDATION_FOUNDATIONRATIONDETAIL", New Integer() {1 << 4 _
                                           , 0 _
                                           , 0 _
                                           , 76 _
                                           , 153 _
                                           , 49 _
                                           , 62 _
                                           , 130 _
                                           , 0})


            tempSet.Add("FOUNDATION_GLJASSORTSORT", New Integer() {1 << 4 _
                                          , 0 _
                                          , 0 _
                                          , 100})

            tempSet.Add("FOUNDATION_GLJASSORTDETAIL", New Integer() {1 << 4 _
                                          , 0 _
                                          , 156 _
                                          , 340 _
                                          , 88 _
                                          , 30})


            tempSet.Add("FOUNDATION_GLJMANUAL", New Integer() {1 << 4 _
                                , 100 _
                                , 230 _
                                , 118 _
                                , 0 _
                                , 300})


            tempSet.Add("FOUNDATION_GLJMATERIALSORT", New Integer() {1 << 4 _
                                            , 0 _
                                            , 0 _
                                            , 200})

            tempSet.Add("FOUNDATION_GLJMATERIALCALTEMPLET", New Integer() {1 << 4 _
                               , 0 _
                               , 220 _
                               , 69})




            ' Unlike the other entries, this one has no leading 1 << 4 and carries four values.
            tempSet.Add("FORMBEGIN", New Integer() {1032 _
                                                      , 776 _
                                                      , -4 _
                                                       , -4})


            tempSet.Add("FOUDNATION_GLJCONST", New Integer() {1 << 4 _
                                                                 , 0 _
                                                                 , 80 _
                                                                 , 200 _
                                                                 , 30})

            tempSet.Add("FOUNDATION_ADJUSTSORT", New Integer() {1 << 4 _
                                                                , 0 _
                                                                , 52})

            ' Only the local reference is cleared; the entries stay in the table obtained from
            ' Setting.WidthGroup.
            tempSet = Nothing
        End If


        ' Unhandled exceptions on the UI thread are sent to ExceptionManager.Show, and the message
        ' loop keeps running. The handler is added before Application.Run starts the loop.
        AddHandler Application.ThreadException, New ThreadExceptionEventHandler(AddressOf OnException)
        AddHandler Application.ApplicationExit, AddressOf ExitAppHandler


    End Sub

    ''' <summary>
    ''' Passes the exception to ExceptionManager.Show; nothing here decides whether the application
    ''' should exit.
    ''' </summary>
    Private Shared Sub OnException(ByVal sender As Object, ByVal e As ThreadExceptionEventArgs)

        ExceptionManager.Show(e.Exception)

    End Sub

    ''' <summary>
    ''' Runs when the application exits. It releases the single-instance lock so a new copy can
    ''' start, then saves settings.
    ''' </summary>
    Private Shared Sub ExitAppHandler(ByVal sender As Object, ByVal e As EventArgs)
        '释放Mutex
        _mutex.ReleaseMutex()
        ' The handle is closed only after ReleaseMutex, because releasing needs an open handle.
        _mutex.Close()

        ' Saves the settings, including any width groups seeded in Intial, at exit.
        Setting.Save()
    End Sub
    '是否可以创建新标准
    Public Shared ReadOnly Property CanNewRation() As Boolean
        Get
            ' Returns the value fixed at startup; this class has no setter for it.
            Return _CanNewRation
        End Get
    End Property

End Class
