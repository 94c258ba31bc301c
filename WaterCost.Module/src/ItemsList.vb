Imports System.Collections.Specialized
Imports System.Data.SqlClient

''' <summary>
''' 项目列表: the projects a user may open, from the registry in master (TalreliaMain,
''' TalreliaDetail) sorted by name. Only databases that PR_OPEN_ITEMS lists are kept.
''' </summary>
Public Class ItemsList
    Private m_ItemNames As New StringCollection
    Private m_DbNames As New StringCollection
    Private m_Dirs As New StringCollection
    Private m_CanDo As New ArrayList

    Public ReadOnly Property ItemNameList() As StringCollection
        Get
            Return m_ItemNames
        End Get
    End Property

    Public ReadOnly Property DBNameList() As StringCollection
        Get
            Return m_DbNames
        End Get
    End Property

    Public ReadOnly Property DBDirs() As StringCollection
        Get
            Return m_Dirs
        End Get
    End Property

    Public Sub Open(ByVal userName As String)
        m_ItemNames.Clear()
        m_DbNames.Clear()
        m_Dirs.Clear()
        m_CanDo.Clear()
        Dim dbs As New Hashtable(StringComparer.OrdinalIgnoreCase)
        Dim dr As SqlDataReader = SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, CommandType.Text, Resource.Items("PR_OPEN_ITEMS"))
        Try
            While dr.Read
                dbs(dr.GetString(0)) = True
            End While
        Finally
            dr.Close()
        End Try
        Dim table As DataTable = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.Text, _
            "SELECT M.ItemName, M.ItemDbName, M.ItemDir, D.Ability FROM MASTER..TalreliaMain M, MASTER..TalreliaDetail D " & _
            "WHERE M.ItemDbName=D.ItemDbName AND D.UserName=@UserName ORDER BY M.ItemName", _
            New SqlParameter("@UserName", If(userName, ""))).Tables(0)
        For Each row As DataRow In table.Rows
            Dim db As String = CStr(row(1))
            If Not dbs.ContainsKey(db) OrElse m_DbNames.Contains(db) Then Continue For
            m_ItemNames.Add(Convert.ToString(row(0)))
            m_DbNames.Add(db)
            m_Dirs.Add(Convert.ToString(row(2)))
            m_CanDo.Add(If(row.IsNull(3), 0, Convert.ToInt32(row(3))))
        Next
    End Sub

    ''' <summary>Database of the named project; Nothing when the list has no such project.</summary>
    Public Function DbName(ByVal itemName As String) As String
        Dim i As Integer = m_ItemNames.IndexOf(itemName)
        If i < 0 Then Return Nothing
        Return m_DbNames(i)
    End Function

    ''' <summary>The user's CanDoEnum rights on the named project.</summary>
    Public Function CanDo(ByVal itemName As String) As Integer
        Dim i As Integer = m_ItemNames.IndexOf(itemName)
        If i < 0 Then Return 0
        Return CInt(m_CanDo(i))
    End Function

    ''' <summary>
    ''' Whether the key with user id workId may open the project: the bands of ADLL.Itemtype,
    ''' read from the project's ItemSetup. The callers always pass False for the last argument.
    ''' </summary>
    Public Function GetItemType(ByVal dbName As String, ByVal workId As Integer, ByVal flag As Boolean) As Boolean
        Dim itemType As Integer
        Try
            itemType = Convert.ToInt32(SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, _
                String.Format("SELECT ISNULL(ITEMTYPE, 0) FROM [{0}].DBO.ITEMSETUP", dbName.Replace("]", "]]"))))
        Catch ex As Exception
            Return False
        End Try
        If itemType = ADLL.TalreliaUserID_Cost2List Then Return True
        If workId <= ADLL.TalreliaUserID_Begn OrElse workId >= ADLL.TalreliaUserID_Iend Then Return True
        Select Case CInt(CStr(workId).Substring(0, 5))
            Case ADLL.TalreliaUserID_ListPre
                Return itemType >= ADLL.TalreliaUserID_List AndAlso itemType < ADLL.TalreliaUserID_Road
            Case ADLL.TalreliaUserID_RoadPre
                Return itemType >= ADLL.TalreliaUserID_Road AndAlso itemType < ADLL.TalreliaUserID_Wind
            Case ADLL.TalreliaUserID_WindPre
                Return itemType >= ADLL.TalreliaUserID_Wind AndAlso itemType < ADLL.TalreliaUserID_Grou
            Case ADLL.TalreliaUserID_GrouPre
                Return itemType >= ADLL.TalreliaUserID_Grou AndAlso itemType < ADLL.TalreliaUserID_Iend
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Takes the user out of every project's user list. False, and nothing removed, when the user
    ''' holds all rights (4095) on a project.
    ''' </summary>
    Public Shared Function RemoveUser(ByVal userName As String) As Boolean
        userName = If(userName, "")
        If CInt(SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, _
            "SELECT COUNT(*) FROM MASTER..TalreliaDetail WHERE UserName=@UserName AND Ability=4095", _
            New SqlParameter("@UserName", userName))) > 0 Then Return False
        Dim dbs As DataTable = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.Text, _
            "SELECT DISTINCT ItemDbName FROM MASTER..TalreliaDetail WHERE UserName=@UserName", _
            New SqlParameter("@UserName", userName)).Tables(0)
        For Each row As DataRow In dbs.Rows
            Try
                SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, _
                    String.Format("DELETE FROM [{0}].DBO.ItemUser WHERE UserName=@UserName", CStr(row(0)).Replace("]", "]]")), _
                    New SqlParameter("@UserName", userName))
            Catch ex As SqlException
                ' A project database that is gone keeps only its registry rows, removed below.
            End Try
        Next
        SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, _
            "DELETE FROM MASTER..TalreliaDetail WHERE UserName=@UserName", New SqlParameter("@UserName", userName))
        Return True
    End Function
End Class
