Namespace WaterCost.Win
    ''' <summary>
    ''' 登录 page of the option dialog: the start-up settings of the LoginConfig that ConfigManager
    ''' stores under "LoginConfig" (LoginConfig is 001's C#, used late-bound). isItem shows the
    ''' project program's settings, otherwise the foundation program's.
    ''' </summary>
    Public Class Option_Login
        Inherits UserControl
        Implements ISubOption

        ''' <summary>
        ''' Stays Nothing until LoadOption runs; SaveOption relies on that to tell a page that was
        ''' never loaded.
        ''' </summary>
        Private m_Config As Object
        Private CheckBoxAutoLogin, CheckBoxAutoOpenRation, CheckBoxAutoOpenItem, CheckBoxNotBackup As CheckBox

        Public Sub New(ByVal isItem As Boolean)
            CheckBoxAutoLogin = New CheckBox With {.Text = "启动时自动登录", .Location = New Point(12, 12), .Size = New Size(300, 20)}
            ' AutoOpenRation and AutoOpenItem share one position, and isItem makes exactly one of
            ' them visible; NotBackup shows only for the project program.
            CheckBoxAutoOpenRation = New CheckBox With {.Text = "启动时自动打开定额库", .Location = New Point(12, 42), .Size = New Size(300, 20), .Visible = Not isItem}
            CheckBoxAutoOpenItem = New CheckBox With {.Text = "启动时自动打开项目", .Location = New Point(12, 42), .Size = New Size(300, 20), .Visible = isItem}
            CheckBoxNotBackup = New CheckBox With {.Text = "关闭项目时不提示备份", .Location = New Point(12, 72), .Size = New Size(300, 20), .Visible = isItem}
            Controls.AddRange(New Control() {CheckBoxAutoLogin, CheckBoxAutoOpenRation, CheckBoxAutoOpenItem, CheckBoxNotBackup})
            Size = New Size(422, 271)
            Visible = False
        End Sub

        Public Sub LoadOption() Implements ISubOption.LoadOption
            m_Config = ConfigManager.Read("LoginConfig")
            ' When nothing is stored under "LoginConfig", a fresh LoginConfig is made by type
            ' name; the True argument makes Type.GetType throw rather than give Nothing if that
            ' assembly or type cannot be found.
            If m_Config Is Nothing Then m_Config = Activator.CreateInstance(Type.GetType("WaterCost.Win.LoginConfig, WaterCost.Win.CS", True))
            CheckBoxAutoLogin.Checked = m_Config.AutoLogin
            CheckBoxAutoOpenRation.Checked = m_Config.AutoOpenRation
            CheckBoxAutoOpenItem.Checked = m_Config.AutoOpenItem
            CheckBoxNotBackup.Checked = m_Config.NotAutoBackup
        End Sub

        ''' <summary>
        ''' A page never shown keeps the stored settings.
        ''' </summary>
        Public Sub SaveOption() Implements ISubOption.SaveOption
            ' Without an earlier LoadOption nothing is written, so the stored settings stay as
            ' they are.
            If m_Config Is Nothing Then Return
            ' Hidden boxes are written too, and since they cannot be changed they carry back the
            ' values LoadOption put in them.
            m_Config.AutoLogin = CheckBoxAutoLogin.Checked
            m_Config.AutoOpenRation = CheckBoxAutoOpenRation.Checked
            m_Config.AutoOpenItem = CheckBoxAutoOpenItem.Checked
            m_Config.NotAutoBackup = CheckBoxNotBackup.Checked
            ' The whole object goes back under the same key it was read from.
            ConfigManager.Write("LoginConfig", m_Config, True)
        End Sub
    End Class
End Namespace
