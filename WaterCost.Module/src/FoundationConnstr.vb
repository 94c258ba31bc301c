Imports System.Data.SqlClient
Imports WaterCost.UpdateVer

''' <summary>
''' 基础数据库连接: the server, SQL login and foundation database chosen at login, and the
''' application user who logged in (table SoftUser).
''' </summary>
Public Class FoundationConnstr
    Public Enum DbConnetError
        NoError
        ConnectError
    End Enum

    ''' <summary>
    ''' SoftUser.Ability bits.
    ''' </summary>
    <Flags()> _
    Public Enum LoginAbility
        EditFoundation = 1
        ChangePassWord = 2
        NewItem = 4
    End Enum

    Private Shared m_ConnStr As String = ""
    Private Shared m_ServName As String = ""
    Private Shared m_SqlUser As String = ""
    Private Shared m_SqlPass As String = ""
    Private Shared m_Ability As Integer
    Public Shared UserName As String = ""
    ''' <summary>
    ''' Set when the A0 dongle library is the one in use; nothing here selects it.
    ''' </summary>
    Public Shared ReadOnly IsS As Boolean

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property ConnStr() As String
        Get
            Return m_ConnStr
        End Get
    End Property
    Public Shared ReadOnly Property SqlServName() As String
        Get
            Return m_ServName
        End Get
    End Property
    Public Shared ReadOnly Property SqlUserName() As String
        Get
            Return m_SqlUser
        End Get
    End Property
    Public Shared ReadOnly Property SqlPassWord() As String
        Get
            Return m_SqlPass
        End Get
    End Property
    Public Shared ReadOnly Property UserAbility() As Integer
        Get
            Return m_Ability
        End Get
    End Property

    ''' <summary>
    ''' True when the server runs on this machine, so its database files are this machine's.
    ''' </summary>
    Public Shared ReadOnly Property IsLocal() As Boolean
        Get
            Dim host As String = m_ServName.Split(","c, "\"c)(0).Trim().ToLower()
            Return host = "." OrElse host = "(local)" OrElse host = "localhost" OrElse host = "127.0.0.1" _
                OrElse host = Environment.MachineName.ToLower()
        End Get
    End Property

    ''' <summary>
    ''' Connects to the foundation database and brings it to the current version.
    ''' </summary>
    Public Shared Function Initial(ByVal servName As String, ByVal sqlUser As String, ByVal sqlPass As String, ByVal dbName As String) As DbConnetError
        Dim connStr As String
        If sqlUser Is Nothing OrElse sqlUser.Length = 0 Then
            connStr = String.Format("Server={0}; Database={1}; Integrated Security=SSPI; Pooling=false", servName, dbName)
        Else
            connStr = String.Format("Server={0}; Database={1}; User Id={2}; Password={3}; Pooling=false", servName, dbName, sqlUser, sqlPass)
        End If
        Try
            ' Its first command fails when the server or database can't be reached.
            VerInfo.UpdateFoundation(connStr)
        Catch ex As Exception
            Return DbConnetError.ConnectError
        End Try
        m_ConnStr = connStr
        m_ServName = servName
        m_SqlUser = sqlUser
        m_SqlPass = sqlPass
        Return DbConnetError.NoError
    End Function

    ''' <summary>
    ''' Checks an application user's password; on success the user and his abilities are kept.
    ''' </summary>
    Public Shared Function LoginSql(ByVal user As String, ByVal passWord As String) As Boolean
        Dim ability As Object = SqlHelper.ExecuteScalar(m_ConnStr, CommandType.Text, _
            "SELECT Ability FROM dbo.SoftUser WHERE UserName = @UserName AND PassW = @PassW", _
            New SqlParameter("@UserName", SqlDbType.VarChar, 50) With {.Value = user}, _
            New SqlParameter("@PassW", SqlDbType.VarChar, 50) With {.Value = passWord})
        If ability Is Nothing OrElse ability Is DBNull.Value Then Return False
        UserName = user
        m_Ability = CInt(ability)
        Return True
    End Function
End Class
