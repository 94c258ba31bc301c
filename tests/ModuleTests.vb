''' <summary>
''' The data layer (010, 014) against the SQL Server stand-in that .ci/run starts on port 14330 with
''' Database/master.sql and Database/WaterCostFoundation.sql.
''' </summary>
Public Class ModuleTests
    ' The port is 14330 unless SQL_PORT names another stand-in.
    Public Shared ReadOnly Server As String = "127.0.0.1," & If(Environment.GetEnvironmentVariable("SQL_PORT"), "14330")

    ''' <summary>
    ''' Connects as sa to the WaterCostFoundation database on Server, then logs in as admin with an
    ''' empty password. NewProject and every test here call it first, because they use the
    ''' FoundationConnstr.ConnStr and logged-in user it sets.
    ''' </summary>
    Public Shared Sub Login()
        Assert.Equal(FoundationConnstr.DbConnetError.NoError, FoundationConnstr.Initial(Server, "sa", "sa", "WaterCostFoundation"))
        Assert.True(FoundationConnstr.LoginSql("admin", ""))
    End Sub

    ''' <summary>
    ''' A new project database made from Database/Item.sql, as a project at version 201606 is.
    ''' </summary>
    Public Shared Function NewProject() As String
        Login()
        ' The "N" format gives 32 hex digits without hyphens, so the name is unique and can be
        ' used unquoted in CREATE DATABASE.
        Dim dbName As String = "ITEM" & Guid.NewGuid.ToString("N")
        SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, "CREATE DATABASE " & dbName)
        Dim script As String = IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "Database", "Item.sql"))
        ' Swapping the foundation name for the new database name keeps the server and credentials
        ' from Login.
        Using conn As New SqlConnection(FoundationConnstr.ConnStr.Replace("WaterCostFoundation", dbName))
            conn.Open()
            ' GO is a client batch separator, not T-SQL, so the script is split on lines holding
            ' only GO (any case). Blank pieces, such as the one after a final GO, are skipped.
            For Each batch As String In Regex.Split(script, "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                If batch.Trim().Length > 0 Then SqlHelper.ExecuteNonQuery(conn, CommandType.Text, batch)
            Next
        End Using
        Return dbName
    End Function

    <Fact>
    Public Sub LoginAcceptsTheSeededUserAndRefusesAWrongPassword()
        Login()
        ' UserAbility is a bit set, and admin must carry the EditFoundation bit.
        Assert.NotEqual(0, FoundationConnstr.UserAbility And FoundationConnstr.LoginAbility.EditFoundation)
        Assert.False(FoundationConnstr.LoginSql("admin", "wrong"))
        Assert.False(FoundationConnstr.LoginSql("nobody", ""))
        ' A foundation database that does not exist gives ConnectError rather than NoError.
        Assert.Equal(FoundationConnstr.DbConnetError.ConnectError, FoundationConnstr.Initial(Server, "sa", "sa", "NoSuchFoundation"))
    End Sub

    <Fact>
    Public Sub TableClassSavesAddedChangedAndDeletedRows()
        Login()
        Dim users As New SystemUser()
        ' The row from GetNextEmptyRow is saved when it joins MouduleTable. No row error means the
        ' save was accepted.
        Dim row As DataRow = users.GetNextEmptyRow()
        row(SystemUser.ColUserName) = "tester"
        row(SystemUser.ColPassW) = "pw"
        users.MouduleTable.Rows.Add(row)
        Assert.False(row.HasErrors)
        row(SystemUser.ColMemo) = "memo"
        Assert.False(row.HasErrors)

        ' ReLoad reads back from the database, so finding the memo proves the change was written
        ' and not only held in memory.
        users.ReLoad()
        Dim saved As DataRow = users.MouduleTable.Select("UserName = 'tester'").Single()
        Assert.Equal("memo", saved(SystemUser.ColMemo))
        Assert.True(FoundationConnstr.LoginSql("tester", "pw"))

        ' A second row under the same name is refused and keeps its error.
        Dim twin As DataRow = users.GetNextEmptyRow()
        twin(SystemUser.ColUserName) = "tester"
        users.MouduleTable.Rows.Add(twin)
        ' The duplicate user name is refused on add, and the error stays on the row.
        Assert.True(twin.HasErrors)

        saved.Delete()
        users.ReLoad()
        Assert.Empty(users.MouduleTable.Select("UserName = 'tester'"))
    End Sub

    <Fact>
    Public Sub WithoutAutoSaveSaveAllWritesThePendingRows()
        Login()
        Dim users As New SystemUser()
        users.AutoSave = False
        Dim row As DataRow = users.GetNextEmptyRow()
        row(SystemUser.ColUserName) = "pending"
        users.MouduleTable.Rows.Add(row)
        ' A fresh SystemUser reads the database, so the pending row is absent until SaveAll writes
        ' it.
        Assert.Empty(New SystemUser().MouduleTable.Select("UserName = 'pending'"))
        Assert.True(users.SaveAll())
        row.Delete()
        ' Without AutoSave, the deletion is also only pending, and the saved row stays until the
        ' next SaveAll.
        Assert.Single(New SystemUser().MouduleTable.Select("UserName = 'pending'"))
        Assert.True(users.SaveAll())
        Assert.Empty(New SystemUser().MouduleTable.Select("UserName = 'pending'"))
    End Sub

    <Fact>
    Public Sub BackupRestoresUnderANewName()
        Dim dbName As String = NewProject()
        Dim file As String = IO.Path.Combine(DBUtility.GetDataDir(), dbName & ".kyn")
        Assert.True(DBUtility.BackupDataBase(dbName, file))
        Dim newName As String = Nothing
        ' RestoreDataBase fills newName with the restored database's name, which must differ from
        ' the source.
        Assert.True(DBUtility.RestoreDataBase(newName, file, DBUtility.GetDataDir()))
        Assert.NotEqual(dbName, newName)
        Assert.True(DBUtility.ExistsDbName(newName))
        Assert.False(DBUtility.ExistsDbName("ITEM" & Guid.NewGuid.ToString("N")))
    End Sub

    <Fact>
    Public Sub ItemModuleOpensAProjectAtTheCurrentVersion()
        Dim dbName As String = NewProject()
        Using item As New ItemModule(dbName, CanDoEnum.AllEnum)
            ' The module's Version and ItemSetup.VerInfo must both be 201606.
            Assert.Equal(201606, item.Version)
            Assert.Equal(201606, Convert.ToInt32(SqlHelper.ExecuteScalar(item.Connection, CommandType.Text, "SELECT VerInfo FROM dbo.ItemSetup")))
            Assert.Equal(dbName, item.TheProperty.DBName)
        End Using
    End Sub

    <Fact>
    Public Sub EditRightIsHeldByOneProjectWindowAtATime()
        Dim dbName As String = NewProject()
        ' first is outside the Using, so that it can be closed midway to release its edit right.
        Dim first As New ItemModule(dbName, CanDoEnum.AllEnum)
        Using second As New ItemModule(dbName, CanDoEnum.AllEnum)
            Assert.True(first.EnableCanDo(CanDoEnum.EditPrice))
            ' While first holds EditPrice, second is refused ProjPriceEnum and is told the holder
            ' is admin, yet MaterialEnum is still granted.
            Assert.False(second.EnableCanDo(CanDoEnum.ProjPriceEnum))
            Assert.Equal("admin", second.GetCanDoUser(CanDoEnum.ProjPriceEnum))
            Assert.True(second.EnableCanDo(CanDoEnum.MaterialEnum))
            first.Close()
            Assert.True(second.EnableCanDo(CanDoEnum.ProjPriceEnum))
        End Using
    End Sub

    <Fact>
    Public Sub FormulaParserEvaluatesAFormulaAndRefusesBadSyntax()
        Dim parser As New FormulaParser()
        ' SetFormula returns the braced names in order. GetResult takes values in that order: (100
        ' + 200) × 1.1 = 330, checked to 6 places.
        Assert.Equal({"{人工费}", "{材料费}"}, parser.SetFormula("({人工费}+{材料费})*1.1"))
        Assert.Equal(330.0, parser.GetResult({100.0, 200.0}), 6)
        ' A trailing operator or an unclosed parenthesis makes SetFormula return Nothing.
        Assert.Null(parser.SetFormula("{人工费}+"))
        Assert.Null(parser.SetFormula("({人工费}"))
    End Sub
End Class
