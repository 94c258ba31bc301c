Imports WaterCost.Module
Namespace WaterCost.Win
    ''' <summary>
    ''' 登录: the server, the SQL login and the application user. config is a LoginConfig (001's
    ''' C#, built on this library), used late-bound; OK writes the values back into it.
    ''' isItem False (the foundation program) also asks for the EditFoundation ability.
    ''' </summary>
    Public Class Login
        Inherits InheritsForms

        ''' <summary>
        ''' m_Config is typed Object, so every member used on it is resolved at run time, and a
        ''' config lacking one throws when that line runs.
        ''' </summary>
        Private m_Config As Object
        Private m_IsItem As Boolean
        Private m_LoginSuccess As Boolean
        Public TextBoxServer, TextBoxSqlUser, TextBoxSqlPass, TextBoxPass As TextBox
        Public ComboBoxUser As ComboBox
        Public CheckBoxAutoLogin As CheckBox

        ''' <summary>
        ''' The constructor reads SqlServName, SqlServUser, SqlServPass, RecentUsers, DefaultUser
        ''' and AutoLogin, so config must not be Nothing and must offer all of them.
        ''' </summary>
        Public Sub New(ByVal config As Object, ByVal isItem As Boolean)
            MyBase.New()
            m_Config = config
            m_IsItem = isItem
            InitializeComponent()
            TextBoxServer.Text = config.SqlServName
            TextBoxSqlUser.Text = config.SqlServUser
            TextBoxSqlPass.Text = config.SqlServPass
            ' Nothing and empty entries are skipped so the user list has no blank items.
            For Each user As String In config.RecentUsers
                If user IsNot Nothing AndAlso user.Length > 0 Then ComboBoxUser.Items.Add(user)
            Next
            ComboBoxUser.Text = config.DefaultUser
            CheckBoxAutoLogin.Checked = config.AutoLogin
        End Sub

        ''' <summary>
        ''' True only after CheckLogin passed all three checks, whether it was reached through OK or
        ''' called directly.
        ''' </summary>
        Public ReadOnly Property LoginSuccess() As Boolean
            Get
                Return m_LoginSuccess
            End Get
        End Property

        Private Sub InitializeComponent()
            Dim captions() As String = {"服务器：", "SQL用户：", "SQL密码：", "用户名：", "密码："}
            TextBoxServer = New TextBox
            TextBoxSqlUser = New TextBox
            TextBoxSqlPass = New TextBox With {.PasswordChar = "*"c}
            ComboBoxUser = New ComboBox
            TextBoxPass = New TextBox With {.PasswordChar = "*"c}
            Dim boxes() As Control = {TextBoxServer, TextBoxSqlUser, TextBoxSqlPass, ComboBoxUser, TextBoxPass}
            For i As Integer = 0 To boxes.Length - 1
                Controls.Add(New Label With {.Text = captions(i), .Location = New Point(12, 15 + i * 30), .Size = New Size(70, 20)})
                boxes(i).SetBounds(85, 12 + i * 30, 190, 21)
                boxes(i).TabIndex = i
                Controls.Add(boxes(i))
            Next
            CheckBoxAutoLogin = New CheckBox With {.Text = "自动登录", .Location = New Point(85, 162), .Size = New Size(190, 20), .TabIndex = 5}
            Dim ok As New Button With {.Text = "确定", .Location = New Point(119, 192), .Size = New Size(75, 23), .TabIndex = 6}
            Dim cancel As New Button With {.Text = "取消", .Location = New Point(200, 192), .Size = New Size(75, 23), .TabIndex = 7, .DialogResult = DialogResult.Cancel}
            AddHandler ok.Click, AddressOf ButtonOk_Click
            Controls.AddRange(New Control() {CheckBoxAutoLogin, ok, cancel})
            AcceptButton = ok
            CancelButton = cancel
            ClientSize = New Size(290, 227)
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            StartPosition = FormStartPosition.CenterScreen
            Text = "登录"
        End Sub

        Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As EventArgs)
            ' The dialog closes only on success; a failed check leaves it open for another try.
            If CheckLogin() Then DialogResult = DialogResult.OK
        End Sub

        ''' <summary>
        ''' Connects and checks the user as the boxes say; a failure is shown and gives False.
        ''' </summary>
        Public Function CheckLogin() As Boolean
            ' Finally restores the cursor on each early Return False and when an exception leaves
            ' the method.
            Cursor = Cursors.WaitCursor
            Try
                ' Server and SQL user are trimmed but the password is passed as typed; any result
                ' other than NoError stops here.
                If FoundationConnstr.Initial(TextBoxServer.Text.Trim(), TextBoxSqlUser.Text.Trim(), TextBoxSqlPass.Text, "WaterCostFoundation") <> FoundationConnstr.DbConnetError.NoError Then
                    Resource.ShowError("LOGIN_CONNECT_FAILED")
                    Return False
                End If
                If Not FoundationConnstr.LoginSql(ComboBoxUser.Text.Trim(), TextBoxPass.Text) Then
                    Resource.ShowError("LOGIN_USER_FAILED")
                    Return False
                End If
                ' Only the foundation program checks this flag: if UserAbility lacks the
                ' EditFoundation bit, the And gives 0 and the login is refused.
                If Not m_IsItem AndAlso (FoundationConnstr.UserAbility And FoundationConnstr.LoginAbility.EditFoundation) = 0 Then
                    Resource.ShowError("LOGIN_NO_EDITFOUNDATION")
                    Return False
                End If
            Finally
                Cursor = Cursors.Default
            End Try
            ' Values are written back only after every check passed, in the same trimmed or
            ' untrimmed form used to connect, so a failed attempt leaves the config unchanged.
            m_Config.SqlServName = TextBoxServer.Text.Trim()
            m_Config.SqlServUser = TextBoxSqlUser.Text.Trim()
            m_Config.SqlServPass = TextBoxSqlPass.Text
            m_Config.DefaultUser = ComboBoxUser.Text.Trim()
            m_Config.DefaultPass = TextBoxPass.Text
            m_Config.AutoLogin = CheckBoxAutoLogin.Checked
            m_LoginSuccess = True
            Return True
        End Function
    End Class
End Namespace
