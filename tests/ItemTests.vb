Imports System.Reflection
Imports C1.Win.C1Command
Imports Crownwood.Magic.Controls

''' <summary>
''' The project window (013 FormItem in FormMain) on a project database made from Database/Item.sql.
''' </summary>
Public Class ItemTests
    ''' <summary>
    ''' What FormMain.OpenItem does (after theApp's Setting.Read and login, which stores the LoginConfig):
    ''' the project as an MDI child of the main window.
    ''' </summary>
    Friend Shared Function Open(ByVal dbName As String, Optional ByVal canDo As Integer = CanDoEnum.AllEnum) As FormItem
        WaterCost.Item.theApp.ReadWidths()
        If ConfigManager.Read("LoginConfig") Is Nothing Then ConfigManager.Write("LoginConfig", New LoginConfig(), True)
        Dim main As New FormMain(False)
        main.Show()
        Dim f As New FormItem(main, New ItemModule(dbName, canDo))
        f.MdiParent = main
        f.Show()
        Return f
    End Function

    ''' <summary>
    ''' Closes the main window; each project offers its backup first, answered No.
    ''' </summary>
    Friend Shared Sub Close(ByVal f As FormItem)
        Assert.Equal({"项目管理"}, MessageBoxes.CloseAll(Sub() f.MdiParent.Close(), DialogResult.No))
    End Sub

    Private Shared Function Tabs(ByVal f As FormItem) As TabControl
        Return CType(f.Controls.Find("TabControlItem", True)(0), TabControl)
    End Function

    Friend Shared Function Show(ByVal f As FormItem, ByVal name As String) As IPageControls
        Dim tab As TabPage = Tabs(f).TabPages.Cast(Of TabPage)().Single(Function(p) p.Name = name)
        Tabs(f).SelectedTab = tab
        Return Page(tab)
    End Function

    Private Shared Function Page(ByVal tab As TabPage) As IPageControls
        Return tab.Controls.OfType(Of IPageControls)().FirstOrDefault()
    End Function

    ''' <summary>
    ''' Clicks a command of the window (or of a page) as its menu link does, answering each input box
    ''' with the next of the answers and each message box with No; gives the message boxes' captions.
    ''' </summary>
    Friend Shared Function Click(ByVal owner As Object, ByVal command As String, ByVal ParamArray answers() As String) As List(Of String)
        Return ClickAnswering(DialogResult.No, owner, command, answers)
    End Function

    Friend Shared Function ClickAnswering(ByVal answer As DialogResult, ByVal owner As Object, ByVal command As String, ByVal ParamArray answers() As String) As List(Of String)
        Dim cmd As C1Command = CType(owner.GetType().GetProperty(command, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(owner), C1Command)
        Dim onClick As MethodInfo = GetType(C1Command).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim queue As New Queue(Of String)(answers)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each box As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                       Dim input As TextBox = box.Controls.OfType(Of TextBox)().FirstOrDefault()
                                       If box.GetType() Is GetType(Form) AndAlso input IsNot Nothing AndAlso box.Modal AndAlso queue.Count > 0 Then
                                           input.Text = queue.Dequeue()
                                           box.DialogResult = DialogResult.OK
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            Return MessageBoxes.CloseAll(Sub() onClick.Invoke(cmd, New Object() {Nothing}), answer)
        Finally
            timer.Dispose()
        End Try
    End Function

    Friend Shared Function Count(ByVal dbName As String, ByVal table As String) As Integer
        Return Convert.ToInt32(SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, String.Format("SELECT COUNT(*) FROM [{0}].dbo.{1}", dbName, table)))
    End Function

    <Fact>
    Public Sub ProjectOpensWithEveryPage()
        Dim f As FormItem = Open(ModuleTests.NewProject())
        Dim pages As TabPageCollection = Tabs(f).TabPages
        Assert.Equal(13, pages.Count)
        ' Each page holds its control and loads when chosen, without a message.
        For Each p As TabPage In pages
            Assert.NotNull(Page(p))
            Assert.Empty(MessageBoxes.CloseAll(Sub() Tabs(f).SelectedTab = p))
            Assert.True(Page(p).XAllowEdit, p.Title)
        Next
        Close(f)
    End Sub

    <Fact>
    Public Sub SaveAsMakesACopyAndATakenNameIsRefused()
        Dim dbName As String = ModuleTests.NewProject()
        Dim name As String = "项目" & Guid.NewGuid.ToString("N").Substring(0, 8)
        DBUtility.TalreliaMasterDetailNew(dbName, DBUtility.GetDataDir(), name, 0, FoundationConnstr.UserName, CanDoEnum.AllEnum)
        ItemProperty.ReName(dbName, name)
        Dim f As FormItem = Open(dbName)
        Dim copy As String = name & "副本"
        ' The project's own name is taken: one message, then the prompt again.
        Assert.Single(Click(f, "COMM_FILE_SAVEAS", name, copy))
        Assert.NotEqual(dbName, f.TheItem.DBName)
        Assert.Equal(copy, f.Text)
        Assert.Equal(copy, ItemProperty.GetItemName(f.TheItem.DBName))
        Assert.Equal(name, ItemProperty.GetItemName(dbName))
        ' The copy's name is taken now too; an empty answer then cancels.
        Dim copyDb As String = f.TheItem.DBName
        Assert.Single(Click(f, "COMM_FILE_SAVEAS", copy, ""))
        Assert.Equal(copyDb, f.TheItem.DBName)
        Close(f)
    End Sub

    <Fact>
    Public Sub ExportThenImportGivesTheSameRows()
        Dim dbName As String = ModuleTests.NewProject()
        ' A name no registered project has, so the import asks for none.
        ItemProperty.ReName(dbName, "项目" & Guid.NewGuid.ToString("N").Substring(0, 8))
        Using item As New ItemModule(dbName, CanDoEnum.AllEnum)
            Dim row As DataRow = FoundationTests.Add(New PriceManual(item.Connection), PriceManual.ColManualCode, "R001", PriceManual.ColName, "工长", PriceManual.ColPrice, 12.5D)
            Assert.False(row.HasErrors, row.RowError)
            ' Another user of the project: the import offers to clear the project's users (清除项目用户).
            SqlHelper.ExecuteNonQuery(item.Connection, CommandType.Text, "INSERT dbo.ItemUser (UserName, Ability) VALUES ('other', 1)")
        End Using
        Dim file As String = IO.Path.Combine(DBUtility.GetDataDir(), dbName & ".kyn")
        Assert.True(DBUtility.BackupDataBase(dbName, file))
        Dim imported As String = Nothing
        MessageBoxes.CloseAll(Sub() imported = OpenItemDlg.ImportItem(file, DBUtility.GetDataDir()), DialogResult.Yes)
        Assert.NotEqual("", imported)
        Assert.NotEqual(dbName, imported)
        For Each table As String In {"PriceManual", "ItemSetup", "ProjPrice", "ItemFetchFeeSort"}
            Assert.Equal(Count(dbName, table), Count(imported, table))
        Next
        Assert.Equal(1, Count(imported, "PriceManual"))
        ' Cleared, the project has its owner alone, registered once.
        Assert.Equal(1, Convert.ToInt32(SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, "SELECT COUNT(*) FROM master.dbo.TalreliaDetail WHERE ItemDBName = @db", New SqlParameter("@db", imported))))
    End Sub

    <Fact>
    Public Sub EditRightIsRefusedToASecondWindowWhileTheFirstHoldsIt()
        Dim dbName As String = ModuleTests.NewProject()
        Dim first As FormItem = Open(dbName)
        Assert.True(Show(first, "PageManual").XAllowEdit)
        ' The holder's own name always edits, so the second window is another user's.
        Dim other As String = "u" & Guid.NewGuid.ToString("N").Substring(0, 8)
        FoundationTests.Add(New SystemUser(), SystemUser.ColUserName, other, SystemUser.ColPassW, "pw")
        Assert.True(FoundationConnstr.LoginSql(other, "pw"))
        Try
            Dim second As FormItem = Open(dbName)
            Assert.False(Show(second, "PageManual").XAllowEdit)
            Close(second)
        Finally
            ModuleTests.Login()
            Close(first)
        End Try
    End Sub
End Class
