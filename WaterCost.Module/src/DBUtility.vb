Imports System.Data.SqlClient
Imports System.Windows.Forms

''' <summary>
''' 工料机数据库操作类
''' </summary>
Public Class DBUtility
    ''' <summary>
    ''' Returns True at once when the server name points to this machine. Otherwise each project
    ''' database listed by PR_OPEN_ITEMS is checked, and the result stays True only if that
    ''' database's .mdf path, as the server reports it, exists as a file here. An empty list gives
    ''' True, and any query error gives False.
    ''' </summary>
    Public Shared Function IsLocal() As Boolean
        If FoundationConnstr.IsLocal Then
            Return True
        End If
        Dim _islocal As Boolean = True
        ' The reader stays open while the loop runs a second command for each row. It is closed in
        ' Finally, even when the loop exits early or throws.
        Dim dr As SqlDataReader = SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, CommandType.Text, Resource.Items("PR_OPEN_ITEMS"))
        Try
            Do While dr.Read
                ' The database name is bracket-quoted before it goes into the three-part name, so
                ' a "]" inside it is doubled rather than ending the identifier.
                Dim filename As String = Convert.ToString(SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, String.Format("select rtrim(filename) from {0}..sysfiles where right(rtrim(filename),4)='.mdf'", QuoteDbName(dr.GetString(0)))))
                If Not System.IO.File.Exists(filename) Then
                    _islocal = False
                    ' One missing file is enough to decide False, so the remaining databases are
                    ' not queried.
                    Exit Do
                End If
            Loop
        Catch
            _islocal = False
        Finally
            dr.Close()
        End Try
       
        Return _islocal
    End Function
    ''' <summary>
    ''' 备份数据库
    ''' </summary>
    ''' <param name="dbName"></param>
    ''' <param name="fileName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function BackupDataBase(ByVal dbName As String, ByVal fileName As String) As Boolean
        Try
            ' The backup script comes from the resource with the database and target file filled
            ' in, and success returns True.
            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, Resource.Items("BACKUP_DATABSE", dbName, fileName))
            Return True
        Catch ex As Exception
            ' After the message the function ends without a Return, so VB hands back False.
            MessageBox.Show("项目[" & fileName & "]导出失败！错误信息：" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 还原数据库
    ''' </summary>
    ''' <param name="dbName"></param>
    ''' <param name="fromFileName"></param>
    ''' <param name="toDir"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function RestoreDataBase(ByRef dbName As String, ByVal fromFileName As String, ByVal toDir As String) As Boolean
        ' With no name given, a fresh one is made from "ITEM" plus a 32-digit hex GUID, 36
        ' characters in all. That is the shape TalreliaMasterDetailInsertfromSysDatabase picks up
        ' from sysdatabases. Because dbName is ByRef, the caller receives the name used.
        If dbName Is Nothing OrElse dbName.Length = 0 Then
            dbName = "ITEM" & Guid.NewGuid.ToString("N")
        End If
        Dim logical_name_data, logical_name_log As String
        Dim reader As SqlDataReader
        Try
            ' The backup's file list supplies the logical names the restore must move. The first
            ' row is taken as the data file and the second as the log, so the order in which
            ' GET_LOGICALNAME returns them matters.
            reader = SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, CommandType.Text, _
                Resource.Items("GET_LOGICALNAME", fromFileName))
            reader.Read()
            logical_name_data = reader.GetString(0)
            reader.Read()
            logical_name_log = reader.GetString(0)
        Finally
            ' Closes the reader even when reading a name throws. That exception still reaches the
            ' caller, since this block has no Catch.
            If Not reader Is Nothing Then reader.Close()
        End Try
        Try
            ' Restores into toDir under the chosen name, moving both logical files.
            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, _
                Resource.Items("RESTORE_DATABASE", dbName, fromFileName, toDir, logical_name_data, logical_name_log))
            Dim oldusername As String = ""
            ' IsSameUsers reports False when the restored project holds user rows for the current
            ' login. It then fills oldusername with the first such name, which is shown in the
            ' prompt.
            If Not (IsSameUsers(dbName, oldusername)) Then
                If MessageBox.Show(String.Format("清除项目用户【{0}】的操作权限?", oldusername), "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
                    ClearUsers(dbName)
                End If
            End If
            ' Any exception from the restore or the user check is caught below, and the method
            ' returns False without a message.
            Return True
        Catch ex As Exception
        End Try
        Return False
    End Function
    ''' <summary>
    ''' 得到工料机数据库的大小
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetFileSize() As Integer
        ' sysaltfiles counts sizes in 8 KB pages, so the sum times 8 divided by 1024 is megabytes
        ' across every database on the server. For 12800 pages that is 12800*8/1024 = 100, and
        ' integer division drops any fraction.
        Return Convert.ToInt32(SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, "SELECT SUM(SIZE)*8/1024  FROM MASTER..SYSALTFILES"))
    End Function
    ''' <summary>
    ''' 得到第一个数据库的编制单位
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetAllItemComp() As String
        Dim bm_Dw As String = ""
        Dim collect As Specialized.StringCollection = New Specialized.StringCollection
        Dim dr As SqlDataReader
        ' Collects every project name first and closes the reader before the second query runs.
        dr = SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, CommandType.Text, Resource.Items("PR_OPEN_ITEMS"))
        While dr.Read
            collect.Add(dr.GetString(0))
        End While
        dr.Close()
        bm_Dw = ""
        ' No projects means an empty unit.
        If collect.Count <= 0 Then Return ""
        Try
            Dim str As String = ""
            ' Only the first project's ITEMSETUP is read, and appending "" turns a Nothing result
            ' into "".
            str = CType(SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, String.Format("SELECT EditUnit FROM {0}..ITEMSETUP", QuoteDbName(collect.Item(0)))), String) & ""
            bm_Dw = str
        Catch ex As Exception
            ' A missing table or any other error also yields "".
            Return bm_Dw
        End Try
        Return bm_Dw
    End Function
    ''' <summary>
    ''' 检查工程名是否存在
    ''' </summary>
    ''' <param name="itemName">工程名</param>
    ''' <param name="dbName">排除的数据库名</param>
    ''' <returns>如果存在则返回True</returns>
    ''' <remarks></remarks>
    Public Shared Function ExistsItemName(ByVal itemName As String, ByVal dbName As String) As Boolean
        Dim dr As SqlDataReader
        Dim collect As Specialized.StringCollection = New Specialized.StringCollection
        dr = SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, CommandType.Text, Resource.Items("PR_OPEN_ITEMS"))
        While dr.Read
            collect.Add(dr.GetString(0))
        End While
        dr.Close()

        ' All project rows are read in one query and matched in memory below, rather than with one
        ' query per database.
        Dim dataTable As DataTable = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.Text, "SELECT ITEMNAME,-1 as ITEMTYPE,RationSort,ItemDbName FROM Master..TalreliaMain where   left(ItemDbName,4) ='Item' ").Tables(0)
        For i As Integer = 0 To collect.Count - 1
            Dim dvs() As DataRow
            Try
                ' When a database has no TalreliaMain row, dvs is empty and dvs(0) throws, and the
                ' empty Catch skips that database.
                dvs = dataTable.Select(String.Format("ItemDbName='{0}'", collect(i)))

                ' The comparison is exact and case-sensitive. With dbName Nothing any match
                ' counts. Otherwise the named database is excluded, so a project keeping its own
                ' name is not reported as a clash.
                If CType(dvs(0).Item(0), String).Equals(itemName) Then
                    If dbName Is Nothing Then
                        Return True
                    Else
                        If Not collect(i).Equals(dbName) Then
                            Return True
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try
        Next
        ' No other listed project uses the name.
        Return False
    End Function
    ''' <summary>
    ''' 检查数据库名是否存在
    ''' </summary>
    ''' <param name="dbName">数据库名</param>
    ''' <returns>返回True则已存在</returns>
    ''' <remarks></remarks>
    Public Shared Function ExistsDbName(ByVal dbName As String) As Boolean
        ' The name goes in as a parameter, with Nothing sent as "". COUNT(*) comes back as a boxed
        ' Integer, and only exactly 1 counts as existing.
        If (SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, "SELECT COUNT(*) FROM MASTER..sysdatabases WHERE NAME=@DbName", New SqlParameter("@DbName", If(dbName, ""))).Equals(1)) Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' 附加一个数据库
    ''' </summary>
    ''' <param name="dbName">在附加后的数据库名</param>
    ''' <param name="fileName">数据库的全路径</param>
    ''' <remarks></remarks>
    Public Shared Sub RestoreOneDb(ByVal dbName As String, ByVal fileName As String)
        ' sp_attach_single_file_db attaches a database from its data file alone, with the server
        ' building a new log for it.
        SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, "EXEC sp_attach_single_file_db @dbname = @DbName, @physname = @PhysName", _
            New SqlParameter("@DbName", If(dbName, "")), New SqlParameter("@PhysName", If(fileName, "")))
    End Sub
    ''' <summary>
    ''' 清除用户(管理员)
    ''' </summary>
    ''' <param name="dbName"></param>
    ''' <remarks></remarks>
    Public Shared Sub ClearUsers(ByVal dbName As String)
        Try
            ' Runs CLEAR_USERS with the project, the logged-in user and 4095. Any error is
            ' ignored, so callers can't tell whether it ran.
            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, Resource.Items("CLEAR_USERS", dbName, FoundationConnstr.UserName, Convert.ToInt32(4095)))
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' 清除用户(管理员)
    ''' </summary>
    ''' <param name="dbName"></param>
    ''' <remarks></remarks>
    Public Shared Sub InsertUsers(ByVal dbName As String)
        Try
            ' Runs the same CLEAR_USERS script with the same arguments as ClearUsers, and likewise
            ' ignores errors.
            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, Resource.Items("CLEAR_USERS", dbName, FoundationConnstr.UserName, Convert.ToInt32(4095)))
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' 用户和工程项目中的用户是否相同，如果不相同则返回False(管理员)
    ''' </summary>
    ''' <param name="dbName"></param>
    ''' <param name="oldUserName">原用户名</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsSameUsers(ByVal dbName As String, ByRef oldUserName As String) As Boolean
        ' Starts as True, so a failed query counts as the same users and no prompt is shown.
        Dim _isSame As Boolean = True
        Try
            Dim dtbUser As DataTable = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.Text, Resource.Items("SELECT_USERS", dbName, FoundationConnstr.UserName)).Tables(0)
            ' Any row that SELECT_USERS returns marks the users as different, and only the first
            ' row's name is passed back.
            If dtbUser.Rows.Count >= 1 Then
                oldUserName = CType(dtbUser.Rows(0).Item(0), String) & ""
                _isSame = False
            End If
        Catch ex As Exception
        End Try
        Return _isSame
    End Function

    Public Shared Function GetDataDir() As String
        ' Takes the master database's primary file path from sysdatabases.
        Dim filename As String = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, "select filename from master..sysdatabases where name='master'").ToString
        ' Cuts the last 11 characters, which is the length of "\master.mdf". For
        ' "C:\Data\master.mdf" the result is "C:\Data", with no trailing backslash.
        Return filename.Substring(0, filename.Length - 11)
    End Function
    Public Shared Sub DeleteFile(ByVal fileName As String)
        Try
            ' The delete runs on the server through xp_cmdshell, so the path is read as a server
            ' path. The file name is a parameter wrapped in double quotes, so a path with spaces
            ' stays one argument.
            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, _
                "declare @cmd nvarchar(4000) set @cmd = N'del ""' + @FileName + N'""' exec master..xp_cmdshell @cmd", _
                New SqlParameter("@FileName", If(fileName, "")))
        Catch ex As Exception
            Try
                ' When the server command fails, the file is deleted from this machine instead,
                ' and a failure here is also ignored.
                System.IO.File.Delete(fileName)
            Catch ex1 As Exception
            End Try
        End Try
    End Sub
    Public Shared Function GetOption(ByVal key As String) As String
        ' object_id is resolved in the database the connection string names, which is the
        ' foundation database.
        Dim tableId As Object = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, "select object_id('Options')")
        If tableId Is Nothing OrElse tableId Is DBNull.Value Then
            ' The first call on a database without Options creates the table and returns ""
            ' without looking up the key.
            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, Resource.Items("CREATE_OPTIONS"))
            Return ""
        End If
        tableId = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, "SELECT OptionValue FROM DBO.Options WHERE OptionKey=@OptionKey", New SqlParameter("@OptionKey", If(key, "")))
        ' A missing key and a NULL value both give "".
        If tableId Is Nothing OrElse tableId Is DBNull.Value Then
            Return ""
        End If
        Return tableId.ToString
    End Function
    Public Shared Sub SetOption(ByVal key As String, ByVal value As String)
        ' Updates first, and a zero row count means the key is absent, so it is inserted. These
        ' are two separate calls, and a Nothing key or value is stored as "".
        Dim ix As Integer = SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, "UPDATE dbo.Options SET OptionValue=@OptionValue WHERE OptionKey=@OptionKey", _
            New SqlParameter("@OptionValue", If(value, "")), New SqlParameter("@OptionKey", If(key, "")))
        If ix <= 0 Then
            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, "INSERT dbo.Options (OptionKey, OptionValue) VALUES (@OptionKey,@OptionValue)", _
                New SqlParameter("@OptionKey", If(key, "")), New SqlParameter("@OptionValue", If(value, "")))
        End If
    End Sub

    '****************************工程文件版本（3.10.0得版本）的工作 ***************************************************
    Public Shared Sub TalreliaMasterDetailUpdateItemNameNull()
        Try
            ' Runs the resource script and ignores any error.
            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, Resource.Items("20160123_TalreliaMaster"))
        Catch ex As Exception

        End Try
    End Sub
    Public Shared Sub TalreliaMasterDetailInsertfromSysDatabase()
        Try
            ' Both table scripts run first, so the statements below have tables to work on.
            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, Resource.Items("20160123_CreateTalreliaDetail"))
            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, Resource.Items("20160123_CreateTalreliaMain"))

            ' Adds a TalreliaMain row for each 36-character ITEM database that has no row yet,
            ' recording its file path.
            Dim str_cmd As String = "INSERT INTO MASTER.dbo.TalreliaMain(ItemDBName, ItemDir) " & _
  "select  NAME, FILENAME FROM MASTER..SYSDATABASES WHERE LEN(NAME)=36 AND LEFT(NAME, 4)='ITEM' AND NAME not in (select ItemDBName from MASTER.dbo.TalreliaMain where  LEFT(ItemDBName, 4)='ITEM' )"

            ' Removes main rows whose ITEM database is no longer on the server. Rows whose name
            ' doesn't start with ITEM are kept.
            Dim str_cmd_delete As String = "DELETE FROM MASTER..TalreliaMain where ItemDBName not in (select  NAME FROM MASTER..SYSDATABASES WHERE LEN(NAME)=36 AND LEFT(NAME, 4)='ITEM' ) and  LEFT(ItemDBName, 4)='ITEM'"

            ' Refreshes each row's path from sysdatabases, which covers databases whose files
            ' moved after they were recorded.
            Dim str_Updatedir As String = "UPDATE A SET A.ItemDir=B.FILENAME FROM  MASTER.dbo.TalreliaMain A , MASTER..SYSDATABASES B WHERE A.ItemDBName=B.NAME"

            ' Detail rows of vanished ITEM databases are removed by the same test.
            Dim str_TalreliaDetaildelete As String = "DELETE FROM MASTER..TalreliaDetail where ItemDBName not in (select  NAME FROM MASTER..SYSDATABASES WHERE LEN(NAME)=36 AND LEFT(NAME, 4)='ITEM' ) and  LEFT(ItemDBName, 4)='ITEM'"

            ' The order is insert, prune, refresh paths, then prune details. A failing statement
            ' skips the rest, and the error is swallowed.
            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, str_cmd)
            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, str_cmd_delete)
            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, str_Updatedir)
            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, str_TalreliaDetaildelete)
        Catch ex As Exception

        End Try
    End Sub
    Public Shared Sub TalreliaMasterDetailDEletefromSysDatabase(ByVal dbName As String)
        Try
            Dim str_TalreliaMaindelete As String = "DELETE FROM MASTER..TalreliaMain where ItemDBName=@ItemDBName"
            Dim str_TalreliaDetaildelete As String = "DELETE FROM MASTER..TalreliaDetail where ItemDBName=@ItemDBName"
            ' A project's main and detail rows are removed in two separate statements. An error in
            ' the first skips the second, and errors are ignored.
            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, str_TalreliaMaindelete, New SqlParameter("@ItemDBName", If(dbName, "")))
            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, str_TalreliaDetaildelete, New SqlParameter("@ItemDBName", If(dbName, "")))
        Catch ex As Exception

        End Try
    End Sub
    Public Shared Sub TalreliaMasterDetailNew(ByVal dbName As String, ByVal itemDir As String, ByVal ItemName As String, ByVal ItemTypeId As Integer, ByVal UserName As String, ByVal ability As Integer)
        Try
            ' ItemType and ability are Integer arguments formatted into the text, so only digits
            ' go in there. Names and paths are sent as parameters.
            Dim str_TalreliaMain As String = "Insert into  Master..TalreliaMain( ItemDBName, ItemDir, ItemName, ItemType) values(@ItemDBName, @ItemDir, @ItemName, {0} )"
            Dim str_TalreliaDetail As String = "Insert into  Master..TalreliaDetail( ItemDbName, UserName, ability) values(@ItemDBName, @UserName,  {0} )"

            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, String.Format(str_TalreliaMain, ItemTypeId), _
                New SqlParameter("@ItemDBName", If(dbName, "")), New SqlParameter("@ItemDir", If(itemDir, "")), New SqlParameter("@ItemName", If(ItemName, "")))
            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, String.Format(str_TalreliaDetail, ability), _
                New SqlParameter("@ItemDBName", If(dbName, "")), New SqlParameter("@UserName", If(UserName, "")))
        Catch ex As Exception
            ' Errors are rethrown to the caller, unlike in the other TalreliaMaster methods. A
            ' failure after the first insert leaves the main row in place.
            Throw

        End Try
    End Sub

    Public Shared Sub TalreliaMasterDetailImportSaveAs(ByVal dbName As String, ByVal itemDir As String, ByVal ItemName As String, ByVal ItemTypeId As Integer)
        Try
            Dim str_TalreliaMain As String = "Insert into  Master..TalreliaMain( ItemDBName, ItemDir, ItemName, ItemType) values(@ItemDBName, @ItemDir, @ItemName, {0} )"
            ' Detail rows are copied from the project's own itemUser table, so its users and
            ' abilities come with the imported project.
            Dim str_TalreliaDetail As String = "Insert into  Master..TalreliaDetail( ItemDbName, UserName, ability) select   @ItemDBName,UserName ,ability from  {0}..itemUser "

            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, String.Format(str_TalreliaMain, ItemTypeId), _
                New SqlParameter("@ItemDBName", If(dbName, "")), New SqlParameter("@ItemDir", If(itemDir, "")), New SqlParameter("@ItemName", If(ItemName, "")))
            ' The project name is bracket-quoted for the FROM clause and also sent as a parameter
            ' for the column value.
            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, String.Format(str_TalreliaDetail, QuoteDbName(dbName)), _
                New SqlParameter("@ItemDBName", If(dbName, "")))
        Catch ex As Exception
            Throw

        End Try
    End Sub

    ''' <summary>
    ''' Wraps a name in brackets and doubles any "]", so "a]b" becomes "[a]]b]" and Nothing becomes
    ''' "[]".
    ''' </summary>
    Private Shared Function QuoteDbName(ByVal name As String) As String
        Return "[" & If(name, "").Replace("]", "]]") & "]"
    End Function

End Class
