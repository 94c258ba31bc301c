Imports System.Reflection
Imports C1.Win.C1FlexGrid

''' <summary>
''' The jobs of the project window's fee, day-work, resource-summary and price pages, run as a
''' person does them (ItemTests opens the window and clicks its commands).
''' </summary>
Public Class ItemPagesTests
    ''' <summary>
    ''' A control or command of a page or dialog by its field name.
    ''' </summary>
    Private Shared Function Member(Of T)(ByVal owner As Object, ByVal name As String) As T
        ' Non-public members are searched too, because a form's controls are normally private
        ' fields that the designer generated.
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
        ' A property of that name is taken first and a field only if no property matches. If
        ' neither exists, GetField gives Nothing and the GetValue call on it throws, so a misspelt
        ' name fails the test at once.
        Dim p As PropertyInfo = owner.GetType().GetProperty(name, flags)
        ' CType converts the member's value to the type the caller asked for, so asking for the
        ' wrong control type throws InvalidCastException instead of returning Nothing.
        If p IsNot Nothing Then Return CType(p.GetValue(owner), T)
        Return CType(owner.GetType().GetField(name, flags).GetValue(owner), T)
    End Function

    ''' <summary>
    ''' Until disposed, acts on the first dialog of type T that shows, as the user would.
    ''' </summary>
    Private Shared Function WhenShown(Of T As Form)(ByVal handle As Action(Of T)) As IDisposable
        ' This is a Windows Forms timer, since it raises Tick and is started and stopped. Its
        ' ticks arrive through the message loop, so they keep firing while the command under test
        ' holds a modal dialog open. Every 50 ms it looks for the dialog.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   ' Only a visible form counts, so an instance of T that sits
                                   ' hidden in OpenForms is skipped until one actually shows.
                                   Dim dlg As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(d) d.Visible)
                                   If dlg Is Nothing Then Return
                                   ' The timer stops before the handler runs, so the handler acts
                                   ' only once. Without this, a handler that opens a message box
                                   ' or a nested dialog would pump messages, and the timer could
                                   ' call it again on the same dialog.
                                   timer.Stop()
                                   handle(dlg)
                               End Sub
        timer.Start()
        ' The timer itself is the IDisposable, so the caller's End Using stops it even when no
        ' dialog of type T ever appeared.
        Return timer
    End Function

    ''' <summary>
    ''' Reads the first column of every result row as text, in the order the query returns them. A
    ''' NULL in that column makes CStr throw. The test of machine coefficients also uses this and
    ''' turns the text back into decimals.
    ''' </summary>
    Private Shared Function Codes(ByVal f As FormItem, ByVal sql As String) As String()
        Return SqlHelper.ExecuteDataset(f.TheItem.Connection, CommandType.Text, sql).Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0))).ToArray()
    End Function

    ''' <summary>
    ''' Returns the first column of the first row of the query on the project's connection. The
    ''' parameters are passed through unchanged.
    ''' </summary>
    Private Shared Function Scalar(ByVal f As FormItem, ByVal sql As String, ByVal ParamArray ps() As SqlParameter) As Object
        Return SqlHelper.ExecuteScalar(f.TheItem.Connection, CommandType.Text, sql, ps)
    End Function

    ''' <summary>
    ''' A fee template of the foundation (tblFeeSort) under a new ration library: one category of
    ''' type 1 holding the items given as name/calculation-base pairs. Gives the library's id.
    ''' </summary>
    Private Shared Function FeeTemplate(ByVal category As String, ByVal ParamArray items() As String) As Integer
        ' A random library number between 1000 and 999999 makes it unlikely that repeated runs on
        ' the same foundation database reuse a RationSort that already exists.
        Dim rationSort As Integer = New Random().Next(1000, 1000000)
        SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, "INSERT dbo.tblFeeSort (RationSort, Name, Memo) VALUES (@R, @N, '')",
                                  New SqlParameter("@R", rationSort), New SqlParameter("@N", "模板" & rationSort))
        ' The category's formula is the second-to-last argument in braces, which is the name of
        ' the last item. For the pairs ("直接费", …, "合计", "直接费+间接费") that gives "{合计}".
        Dim sort As DataRow = FoundationTests.Add(New FetchFeeSort(rationSort), FetchFeeSort.ColFeeSort, category, FetchFeeSort.ColCalFormula, "{" & items(items.Length - 2) & "}", FetchFeeSort.ColFeeSortType, 1)
        ' The item table is bound to the id of the category row just inserted, so every item below
        ' goes under that one category.
        Dim fees As New FetchFee(sort(FetchFeeSort.ColFeeSortID))
        For i As Integer = 0 To items.Length - 1 Step 2
            ' Tree codes come from the pair index: i = 0, 2, 4 give "0001", "0002", "0003". An odd
            ' number of arguments makes items(i + 1) go out of range on the last pass.
            FoundationTests.Add(fees, FetchFee.ColTreeCode, (i \ 2 + 1).ToString("0000"), FetchFee.ColName, items(i), FetchFee.ColUnit, "%", FetchFee.ColCalBase, items(i + 1))
        Next
        ' Returns the library number that the picking dialog shows, not the id of the category.
        Return rationSort
    End Function

    ''' <summary>
    ''' Ticks the template of the given library in the picking dialog and presses OK.
    ''' </summary>
    Private Shared Sub PickTemplate(ByVal dlg As FeesortAdd, ByVal rationSort As Integer)
        Dim grid As C1FlexGrid = Member(Of C1FlexGrid)(dlg, "m_GridSort")
        ' Searches column 2 for the exact library number as text. If no row matches, FindRow
        ' returns -1 and the assignment on the next line fails.
        Dim r As Integer = grid.FindRow(rationSort.ToString(), grid.Rows.Fixed, 2, False, True, False)
        ' Column 1 holds the tick box of each row, and setting it to True marks that library as
        ' chosen.
        grid(r, 1) = True
        Member(Of Button)(dlg, "btnOK").PerformClick()
    End Sub

    <Fact>
    Public Sub FeeCategoryIsAddedUnderTheNameTypedAndAnEmptyNameAddsNone()
        Dim f As FormItem = ItemTests.Open(ModuleTests.NewProject())
        ItemTests.Show(f, "PagePriceFee")
        ' The command is clicked with the category name typed in. The test expects Click to return
        ' an empty result, which means the command asked no question.
        Assert.Empty(ItemTests.Click(f, "COMM_ADD", "土方工程"))
        Assert.Equal(1, CInt(Scalar(f, "SELECT COUNT(*) FROM dbo.ItemFetchFeeSort WHERE FeeSort = '土方工程'")))
        ' The row count is taken after the first add, so that the empty-name case below is
        ' measured against it.
        Dim count As Integer = ItemTests.Count(f.TheItem.DBName, "ItemFetchFeeSort")
        ' An empty name must neither add a row nor produce anything in Click's result.
        Assert.Empty(ItemTests.Click(f, "COMM_ADD", ""))
        Assert.Equal(count, ItemTests.Count(f.TheItem.DBName, "ItemFetchFeeSort"))
        ItemTests.Close(f)
    End Sub

    <Fact>
    Public Sub FeeTemplateFromTheFoundationReplacesTheCategoriesWithItsOwnAndTheirItems()
        ' Builds a template with three items. Its last pair makes the category formula "{合计}".
        Dim rationSort As Integer = FeeTemplate("石方工程", "直接费", "{人工费}+{材料费}", "间接费", "直接费", "合计", "直接费+间接费")
        Dim f As FormItem = ItemTests.Open(ModuleTests.NewProject())
        Dim page As PFeeCtr = CType(ItemTests.Show(f, "PagePriceFee"), PFeeCtr)
        ' This category exists only so the template has something to replace. The delete question
        ' is answered Yes below.
        ItemTests.Click(f, "COMM_ADD", "旧类别")
        ' Replace, and delete the current categories: two questions answered Yes.
        Using WhenShown(Of FeesortAdd)(Sub(d) PickTemplate(d, rationSort))
            ' The picking dialog is handled by the timer while COMM_ADDOTHER waits on it. Both
            ' questions that follow are answered Yes, and the count checks that exactly two were
            ' asked.
            Assert.Equal(2, ItemTests.ClickAnswering(DialogResult.Yes, page, "COMM_ADDOTHER").Count)
        End Using
        ' Scalar reads only one row, so this check together with the count of one category at the
        ' end shows that "旧类别" is gone.
        Assert.Equal("石方工程", Scalar(f, "SELECT FeeSort FROM dbo.ItemFetchFeeSort"))
        ' All three template items were copied into the project's item table.
        Assert.Equal(3, ItemTests.Count(f.TheItem.DBName, "ItemFetchFee"))
        ' The page shows the loaded category and its items.
        Dim sorts As C1FlexGrid = Member(Of C1FlexGrid)(page, "m_GridSort")
        ' This is the first data row, one column past the fixed columns, where the grid shows the
        ' category's name.
        Assert.Equal("石方工程", sorts(sorts.Rows.Fixed, sorts.Cols.Fixed + 1))
        ' One fixed row is subtracted from the count, so three data rows remain, one for each
        ' template item.
        Assert.Equal(3, Member(Of C1FlexGrid)(page, "m_GridTree").Rows.Count - 1)
        ' Closing the dialog without a choice changes nothing.
        Using WhenShown(Of FeesortAdd)(Sub(d) Member(Of Button)(d, "btnCancel").PerformClick())
            ' With Cancel the command ends without any question, and the category count checked
            ' next stays at one.
            Assert.Empty(ItemTests.Click(page, "COMM_ADDOTHER"))
        End Using
        Assert.Equal(1, ItemTests.Count(f.TheItem.DBName, "ItemFetchFeeSort"))
        ItemTests.Close(f)
    End Sub
    ''' <summary>
    ''' A fee category of the project added on the page, with items given as name/calculation-base
    ''' pairs (rate 8%) added through the page's table class; the page shows them after F5.
    ''' </summary>
    Private Shared Function FeeCategory(ByVal f As FormItem, ByVal name As String, ByVal ParamArray items() As String) As Integer
        ' The category is added through the window's command, just as in the first test, so its id
        ' must be looked up by name afterwards. With two categories of the same name, the query's
        ' first row wins.
        ItemTests.Click(f, "COMM_ADD", name)
        Dim id As Integer = CInt(Scalar(f, "SELECT FeeSortID FROM dbo.ItemFetchFeeSort WHERE FeeSort = @N", New SqlParameter("@N", name)))
        ' Items are written through the project's table class for this category id. Each gets unit
        ' "%" and rate 8, which later tests read back.
        Dim fees As New ItemFetchFee(f.TheItem.Connection, id)
        For i As Integer = 0 To items.Length - 1 Step 2
            FoundationTests.Add(fees, ItemFetchFee.ColTreeCode, (i \ 2 + 1).ToString("0000"), ItemFetchFee.ColName, items(i), ItemFetchFee.ColUnit, "%",
                                ItemFetchFee.ColCalBase, items(i + 1), ItemFetchFee.ColFee, 8D)
        Next
        ' Refresh makes the page reload its grids, so they show the items that were written
        ' outside the page.
        ItemTests.Click(f, "COMM_VIEW_REFRESH")
        Return id
    End Function

    <Fact>
    Public Sub FeeTemplateOfAnEngineeringTypeLoadsThatTypeAndItsPartner()
        Dim f As FormItem = ItemTests.Open(ModuleTests.NewProject())
        Dim page As PFeeCtr = CType(ItemTests.Show(f, "PagePriceFee"), PFeeCtr)
        ' The fee rows are tied to the project's own library, so that the engineering-type dialog
        ' lists them.
        Dim rationSort As Integer = f.TheItem.TheProperty.RationSort
        Dim egType As Integer = New Random().Next(1000, 1000000)
        ' The dictionary row links the random type with egType + 1, its partner, under the name
        ' "枢纽工程".
        SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, "INSERT dbo.FetchFeeEgTypeDic VALUES (@R, @E, @S, '枢纽工程')",
                                  New SqlParameter("@R", rationSort), New SqlParameter("@E", egType), New SqlParameter("@S", egType + 1))
        ' Three categories are created, one for each of egType, egType + 1 and egType + 2. The
        ' third has a type that the dictionary row does not name, so it serves as a control that
        ' must not load.
        For Each t As Integer In {egType, egType + 1, egType + 2}
            Dim sort As DataRow = FoundationTests.Add(New FetchFeeSort(rationSort), FetchFeeSort.ColFeeSort, "类别" & t, FetchFeeSort.ColFeeSortType, 1)
            ' EgType is set with a separate update after the row has been added through the table
            ' class.
            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, "UPDATE dbo.FetchFeeSort SET EgType = @E WHERE FeeSortID = @ID",
                                      New SqlParameter("@E", t), New SqlParameter("@ID", sort(FetchFeeSort.ColFeeSortID)))
        Next
        Using WhenShown(Of FeeSortEtypeAdd)(Sub(d)
                                                 Dim grid As C1FlexGrid = Member(Of C1FlexGrid)(d, "m_GridSort")
                                                 ' The dialog row is found by the type number in
                                                 ' column 2, and column 1 is ticked before OK.
                                                 grid(grid.FindRow(egType.ToString(), grid.Rows.Fixed, 2, False, True, False), 1) = True
                                                 Member(Of Button)(d, "btnOK").PerformClick()
                                             End Sub)
            ' Exactly one question comes up, and it is answered Yes.
            Assert.Single(ItemTests.ClickAnswering(DialogResult.Yes, page, "COMM_ADDOTHER_E"))
        End Using
        ' Only the chosen type and its partner end up in the project. The third category is left
        ' out.
        Assert.Equal({"类别" & egType, "类别" & (egType + 1)}, Codes(f, "SELECT FeeSort FROM dbo.ItemFetchFeeSort ORDER BY FeeSort"))
        ItemTests.Close(f)
    End Sub

    <Fact>
    Public Sub FeeCheckFindsANameNoItemDefinesAndPassesOnceItIsDefined()
        Dim f As FormItem = ItemTests.Open(ModuleTests.NewProject())
        Dim page As PFeeCtr = CType(ItemTests.Show(f, "PagePriceFee"), PFeeCtr)
        ' The second item's base uses "利润", which no item of the category defines. That gives the
        ' check something to report.
        FeeCategory(f, "土方工程", "直接费", "{人工费}+{材料费}", "间接费", "直接费+利润")
        Assert.Empty(ItemTests.Click(page, "COMM_CHECKFEE"))
        Dim check As C1FlexGrid = Member(Of C1FlexGrid)(page, "m_GridCheck")
        ' The check grid has one header row and one finding.
        Assert.Equal(2, check.Rows.Count)
        ' Column 1 names the category, and column 2 holds the message with the formula and the
        ' undefined name.
        Assert.Equal("土方工程", check(1, 1))
        Assert.Equal("取费基础【直接费+利润】中用到的【利润】没有定义", check(1, 2))
        ' The base is rewritten so it uses only "直接费", which is defined, so the next check finds
        ' nothing.
        SqlHelper.ExecuteNonQuery(f.TheItem.Connection, CommandType.Text, "UPDATE dbo.ItemFetchFee SET CalBase = '直接费*0.1' WHERE Name = '间接费'")
        ' When the check passes, it shows a single message and hides the panel of findings.
        Assert.Single(ItemTests.Click(page, "COMM_CHECKFEE"))
        Assert.False(Member(Of Panel)(page, "PanelCheck").Visible)
        ItemTests.Close(f)
    End Sub

    <Fact>
    Public Sub UnitPriceFormulaTakesTheCategorysItemsAndRefusesAnUnknownName()
        Dim f As FormItem = ItemTests.Open(ModuleTests.NewProject())
        Dim page As PFeeCtr = CType(ItemTests.Show(f, "PagePriceFee"), PFeeCtr)
        ' The category's items are "直接费" and "合计", so "合计" is a name the formula dialog accepts
        ' and "税金" is not.
        Dim id As Integer = FeeCategory(f, "土方工程", "直接费", "{人工费}", "合计", "直接费*1.1")
        Dim calc As Button = Member(Of Button)(page, "ButtonCal")
        ' An unknown name is refused with a message and the dialog stays; Cancel keeps the formula.
        Dim refused As New List(Of String)
        Using WhenShown(Of FormulaEditDlg)(Sub(d)
                                                Member(Of TextBox)(d, "m_TextBoxFormula").Text = "合计+税金"
                                                ' OK is pressed inside CloseAll, which closes each
                                                ' message box with OK and collects them. The
                                                ' collected list shows how many refusals were shown.
                                                refused = MessageBoxes.CloseAll(Sub() Member(Of Button)(d, "ButtonOk").PerformClick(), DialogResult.OK)
                                                ' The dialog is then closed with Cancel, so nothing
                                                ' is saved.
                                                d.DialogResult = DialogResult.Cancel
                                            End Sub)
            calc.PerformClick()
        End Using
        Assert.Single(refused)
        ' Convert.ToString turns a database NULL into "", so both an empty and a missing formula
        ' count as unchanged.
        Assert.Equal("", Convert.ToString(Scalar(f, "SELECT CalFormula FROM dbo.ItemFetchFeeSort WHERE FeeSortID = " & id)))
        Using WhenShown(Of FormulaEditDlg)(Sub(d)
                                                Member(Of TextBox)(d, "m_TextBoxFormula").Text = "合计"
                                                Member(Of Button)(d, "ButtonOk").PerformClick()
                                            End Sub)
            calc.PerformClick()
        End Using
        ' A valid formula is written to the category and also shown in the page's formula box.
        Assert.Equal("合计", Scalar(f, "SELECT CalFormula FROM dbo.ItemFetchFeeSort WHERE FeeSortID = " & id))
        Assert.Equal("合计", Member(Of TextBox)(page, "TextBoxCal").Text)
        ItemTests.Close(f)
    End Sub

    <Fact>
    Public Sub BuildingTypeAndSyncGiveTheSelectedCategorysRatesToTheOthersOfItsType()
        Dim f As FormItem = ItemTests.Open(ModuleTests.NewProject())
        Dim page As PFeeCtr = CType(ItemTests.Show(f, "PagePriceFee"), PFeeCtr)
        ' Both categories get the same single item at rate 8, so that syncing has a matching item
        ' to overwrite.
        Dim first As Integer = FeeCategory(f, "土方工程", "间接费", "{人工费}")
        Dim second As Integer = FeeCategory(f, "石方工程", "间接费", "{人工费}")
        Dim sorts As C1FlexGrid = Member(Of C1FlexGrid)(page, "m_GridSort")
        ' Both categories become building works (1), the first installation works (2) and back.
        sorts.Select(sorts.Rows.Fixed, 1, sorts.Rows.Count - 1, 1)
        ItemTests.Click(page, "COMM_ALLFOUND")
        Assert.Equal(2, CInt(Scalar(f, "SELECT COUNT(*) FROM dbo.ItemFetchFeeSort WHERE FetchFeeSortType = 1")))
        ' Only the first category row is selected, so COMM_ALLFIX changes that one alone.
        sorts.Select(sorts.Rows.Fixed, 1, sorts.Rows.Fixed, 1)
        ItemTests.Click(page, "COMM_ALLFIX")
        Assert.Equal(2, CInt(Scalar(f, "SELECT FetchFeeSortType FROM dbo.ItemFetchFeeSort WHERE FeeSortID = " & first)))
        ' The first category is switched back to type 1, so both are of the same type again before
        ' the sync.
        ItemTests.Click(page, "COMM_ALLFOUND")
        ' The first category's rate and formula are changed directly in the database, so that they
        ' differ from the second's.
        SqlHelper.ExecuteNonQuery(f.TheItem.Connection, CommandType.Text, "UPDATE dbo.ItemFetchFee SET Fee = 12 WHERE FeeSortID = " & first)
        SqlHelper.ExecuteNonQuery(f.TheItem.Connection, CommandType.Text, "UPDATE dbo.ItemFetchFeeSort SET CalFormula = '间接费' WHERE FeeSortID = " & first)
        ' The page sets BtnMatch when the message loop goes idle.
        Idle()
        Dim match As Button = Member(Of Button)(page, "BtnMatch")
        Assert.True(match.Enabled)
        ' The sync asks once and is answered Yes. It copies the selected category's rate and
        ' formula to the other category of the same type.
        Assert.Single(MessageBoxes.CloseAll(Sub() match.PerformClick(), DialogResult.Yes))
        ' 12 replaces the second category's 8.
        Assert.Equal(12D, CDec(Scalar(f, "SELECT Fee FROM dbo.ItemFetchFee WHERE FeeSortID = " & second)))
        Assert.Equal("间接费", Scalar(f, "SELECT CalFormula FROM dbo.ItemFetchFeeSort WHERE FeeSortID = " & second))
        ItemTests.Close(f)
    End Sub

    <Fact>
    Public Sub SpecialItemsShowEachCategorysRatesAndSaveAnEditedOne()
        Dim f As FormItem = ItemTests.Open(ModuleTests.NewProject())
        Dim page As PFeeCtr = CType(ItemTests.Show(f, "PagePriceFee"), PFeeCtr)
        Dim id As Integer = FeeCategory(f, "土方工程", "直接费", "{人工费}", "利润", "直接费")
        Using WhenShown(Of FetchFeeShowSpecial)(Sub(d)
                                                     Dim grid As C1FlexGrid = Member(Of C1FlexGrid)(d, "m_Grid")
                                                     ' The dialog's rows are keyed by category id in
                                                     ' column 1, and its columns are keyed by item name.
                                                     Dim r As Integer = grid.FindRow(id.ToString(), grid.Rows.Fixed, 1, False, True, False)
                                                     Dim c As Integer = grid.Cols("利润").Index
                                                     ' The dialog starts from the rate that FeeCategory
                                                     ' gave every item.
                                                     Assert.Equal(8D, CDec(grid(r, c)))
                                                     grid(r, c) = 7D
                                                     ' Saving shows exactly one message, which CloseAll
                                                     ' closes and counts.
                                                     Assert.Single(MessageBoxes.CloseAll(Sub() Member(Of Button)(d, "BtnSave").PerformClick()))
                                                     d.Close()
                                                 End Sub)
            Member(Of Button)(page, "BtnSetAll").PerformClick()
        End Using
        ' Only the edited "利润" item takes 7. The item "直接费" of the same category keeps 8.
        Assert.Equal(7D, CDec(Scalar(f, "SELECT Fee FROM dbo.ItemFetchFee WHERE Name = '利润'")))
        Assert.Equal(8D, CDec(Scalar(f, "SELECT Fee FROM dbo.ItemFetchFee WHERE Name = '直接费'")))
        ItemTests.Close(f)
    End Sub
    ''' <summary>
    ''' Lets the message loop go idle once, as it does between a user's clicks: the window and its
    ''' pages set their commands' states then.
    ''' </summary>
    Private Shared Sub Idle()
        ' The empty message box holds a modal message loop open until CloseAll closes it, so the
        ' test never waits on a user.
        MessageBoxes.CloseAll(Sub() MessageBox.Show(""))
    End Sub

    <Fact>
    Public Sub DayworkRowsAreAddedFromTheResourceListMovedAndPricedByACoefficient()
        Dim f As FormItem = ItemTests.Open(ModuleTests.NewProject())
        ' Two labour resources priced at 10 are added to the project, so the resource list has two
        ' rows to pick from.
        For Each code As String In {"A001", "A002"}
            FoundationTests.Add(New PriceManual(f.TheItem.Connection), PriceManual.ColManualCode, code, PriceManual.ColName, "工" & code, PriceManual.ColPrice, 10D)
        Next
        Dim page As PTimeManul = CType(ItemTests.Show(f, "PageTimeManul"), PTimeManul)
        Dim list As C1FlexGrid = Member(Of C1FlexGrid)(page, "m_GridGlj")
        ' The first two data rows of the resource list are selected, then the loop goes idle so
        ' the page can enable ButtonAdd.
        list.Select(list.Rows.Fixed, 1, list.Rows.Fixed + 1, 1)
        Idle()
        Member(Of Button)(page, "ButtonAdd").PerformClick()
        ' Day-work rows are ordered by SmallOrderID and then GljID, which is the order that moving
        ' a row changes.
        Dim order As String = "SELECT Code FROM dbo.PriceTime ORDER BY SmallOrderID, GljID"
        Assert.Equal({"A001", "A002"}, Codes(f, order))
        ' The added row takes the resource's price of 10.
        Assert.Equal(10D, CDec(Scalar(f, "SELECT Price FROM dbo.PriceTime WHERE Code = 'A001'")))

        ' The second row moves up.
        Dim grid As C1FlexGrid = Member(Of C1FlexGrid)(page, "m_GridTimeManual")
        ' The second day-work row is selected, and idle processing then sets the state of the move
        ' commands.
        grid.Select(grid.Rows.Fixed + 1, 3, grid.Rows.Fixed + 1, 3)
        Idle()
        ItemTests.Click(page, "COMM_UP")
        Assert.Equal({"A002", "A001"}, Codes(f, order))

        ' A coefficient prices the selected row only.
        grid.Select(grid.Rows.Fixed, 3, grid.Rows.Fixed, 3)
        Idle()
        ' With coefficient 1.2, A002's price of 10 gives a TimePrice of 10 × 1.2 = 12. The
        ' coefficient itself is kept in AdjustNum.
        ItemTests.Click(page, "COMM_SETNUM", "1.2")
        Assert.Equal(12D, CDec(Scalar(f, "SELECT TimePrice FROM dbo.PriceTime WHERE Code = 'A002'")))
        Assert.Equal(1.2D, CDec(Scalar(f, "SELECT AdjustNum FROM dbo.PriceTime WHERE Code = 'A002'")))
        ' A001 was not selected, so its TimePrice stays 0.
        Assert.Equal(0D, CDec(Scalar(f, "SELECT TimePrice FROM dbo.PriceTime WHERE Code = 'A001'")))
        ItemTests.Close(f)
    End Sub
    ''' <summary>
    ''' A bill row of amount 4 priced by a unit price whose one ration uses 2.5 of material C001 per
    ''' unit, as the bill page leaves them; C002 is another material of the project.
    ''' </summary>
    Private Shared Sub BillUsingCement(ByVal dbName As String)
        ' The project is opened through its own module, and the Using block closes that connection
        ' before the window opens the project.
        Using item As New ItemModule(dbName, CanDoEnum.AllEnum)
            ' The inserts rely on a new project's tables starting empty, so the sort, unit price
            ' and ration get id 1, which the later rows refer to. C001 is used at 4 × 1 × 2.5 =
            ' 10. C002 is used nowhere.
            SqlHelper.ExecuteNonQuery(item.Connection, CommandType.Text,
                "INSERT dbo.PriceMaterial (MaterialCode, Name, Unit, Price) VALUES ('C001', '水泥', 't', 300) " &
                "INSERT dbo.PriceMaterial (MaterialCode, Name, Unit, Price) VALUES ('C002', '砂', 'm3', 50) " &
                "INSERT dbo.ProjTableSort (SortName) VALUES ('清单') " &
                "INSERT dbo.ProjPrice (PriceCode, Name, Unit) VALUES ('1', '混凝土浇筑', 'm3') " &
                "INSERT dbo.ProjRation (RationCode, Name, Unit) VALUES ('40001', '混凝土', 'm3') " &
                "INSERT dbo.ProjPriceAndRation (PriceID, RationID, Amount) VALUES (1, 1, 1) " &
                "INSERT dbo.ProjRationDetail (RationID, GljCode, Unit, NewAmount, GljSort, Team, CalState) VALUES (1, 'C001', 't', 2.5, 2, '', 1) " &
                "INSERT dbo.ProjTable (SortID, TreeCode, Code, Name, Unit, Amount, PriceID) VALUES (1, '0001', '1', '浇筑', 'm3', 4, 1)")
        End Using
    End Sub

    <Fact>
    Public Sub ResourceSummaryListsTheMaterialsARationUsesAndAReplacedCodeGoesIntoEveryTable()
        Dim dbName As String = ModuleTests.NewProject()
        BillUsingCement(dbName)
        Dim f As FormItem = ItemTests.Open(dbName)
        Dim page As PGljSum = CType(ItemTests.Show(f, "PageGljSum"), PGljSum)
        ' The first kind of summary is selected before COMM_CREAT builds the list.
        Dim kinds As C1FlexGrid = Member(Of C1FlexGrid)(page, "m_GridSumType")
        kinds.Select(kinds.Rows.Fixed, 1, kinds.Rows.Fixed, 1)
        ItemTests.Click(page, "COMM_CREAT")
        Dim grid As C1FlexGrid = Member(Of C1FlexGrid)(page, "m_Grid")
        ' The grid has one header row and only C001, because C002 is not used by any ration.
        Assert.Equal(2, grid.Rows.Count)
        Assert.Equal("C001", grid(1, 1))
        ' Column 6 holds the total: 4 units of the bill × 1 ration × 2.5 of C001 = 10.
        Assert.Equal(10D, CDec(grid(1, 6)))

        ' Where C001 is used: the bill row and the unit price.
        grid.Select(1, 1, 1, 1)
        ' COMM_FIND leaves a window open, so the test takes it from OpenForms and closes it
        ' itself.
        ItemTests.Click(page, "COMM_FIND")
        Dim found As FindMateInProj = Application.OpenForms.OfType(Of FindMateInProj)().Single()
        ' In both grids, column 4 holds the name of the user: the bill row in one and the unit
        ' price in the other.
        Assert.Equal("浇筑", Member(Of C1FlexGrid)(found, "m_GridList")(1, 4))
        Assert.Equal("混凝土浇筑", Member(Of C1FlexGrid)(found, "m_GridPrice")(1, 4))
        found.Close()

        ' C001 replaced by C002: not when the confirmation is cancelled, then everywhere.
        Dim pickSand As Action(Of DetailDlg) = Sub(d)
                                                   Dim list As C1FlexGrid = Member(Of C1FlexGrid)(d, "m_Grid")
                                                   ' FindRow searches the first column after the fixed
                                                   ' columns for the exact code.
                                                   list.Row = list.FindRow("C002", list.Rows.Fixed, list.Cols.Fixed + 1, False, True, False)
                                                   Member(Of Button)(d, "ButtonOk").PerformClick()
                                               End Sub
        Using WhenShown(pickSand)
            ' The confirmation answered with Cancel leaves every table unchanged.
            Assert.Single(ItemTests.ClickAnswering(DialogResult.Cancel, page, "COMM_REPLACE"))
        End Using
        Assert.Equal("C001", Scalar(f, "SELECT GljCode FROM dbo.ProjRationDetail"))
        Using WhenShown(pickSand)
            ' With OK, C001 in the ration details becomes C002.
            Assert.Single(ItemTests.ClickAnswering(DialogResult.OK, page, "COMM_REPLACE"))
        End Using
        Assert.Equal("C002", Scalar(f, "SELECT GljCode FROM dbo.ProjRationDetail"))
        ' The summary has to be built again before the grid shows the new code.
        ItemTests.Click(page, "COMM_CREAT")
        Assert.Equal("C002", grid(1, 1))
        ItemTests.Close(f)
    End Sub
    ''' <summary>
    ''' Types text into a cell of a grid and leaves it, as the user does.
    ''' </summary>
    Private Shared Sub Edit(ByVal grid As C1FlexGrid, ByVal row As Integer, ByVal col As Integer, ByVal text As String)
        ' StartEditing returns False if the cell cannot be edited, and the assertion makes that a
        ' failure instead of a silent no-op.
        Assert.True(grid.StartEditing(row, col))
        grid.Editor.Text = text
        ' FinishEditing commits the text the same way leaving the cell does, so the grid's edit
        ' handling runs.
        grid.FinishEditing()
    End Sub

    <Fact>
    Public Sub PropertiesEditedOnTheirPageAreSavedWhenThePageIsLeft()
        Dim f As FormItem = ItemTests.Open(ModuleTests.NewProject())
        Dim page As PPropertyCtr = CType(ItemTests.Show(f, "PageProperty"), PPropertyCtr)
        ' Label and box per field: the name (read-only), ..., 建设单位 third, 清单合价小数位数 eighth.
        Dim boxes As Control.ControlCollection = Member(Of TableLayoutPanel)(page, "PanelFields").Controls
        Assert.True(CType(boxes(1), TextBox).ReadOnly)
        boxes(5).Text = "某水利局"
        boxes(15).Text = "3"
        ' Showing another page makes the property page save.
        ItemTests.Show(f, "PageManual")
        Assert.Equal("某水利局", Scalar(f, "SELECT ConstructUnit FROM dbo.ItemSetup"))
        ' The decimal places are read back from the project's loaded properties, not from the
        ' database.
        Assert.Equal(3, f.TheItem.TheProperty.TableDig)
        ItemTests.Close(f)
    End Sub

    <Fact>
    Public Sub MaterialAddedInItsDialogTakesItsNewUnitAndItsPriceEditedOnThePageIsSaved()
        Dim f As FormItem = ItemTests.Open(ModuleTests.NewProject())
        Dim page As PMaterialCtr = CType(ItemTests.Show(f, "PageMaterial"), PMaterialCtr)
        Dim fill As Action(Of PriceMaterialDlg) = Sub(d)
                                                      ' The add-another tick box is cleared before the
                                                      ' fields are filled.
                                                      Member(Of CheckBox)(d, "CheckBoxAdd").Checked = False
                                                      ' An empty list proposes no code.
                                                      Member(Of Control)(d, "VEditBoxGljCode").Text = "C0001"
                                                      Member(Of Control)(d, "VEditBoxName").Text = "水泥"
                                                      Member(Of Control)(d, "VComboBoxUnit").Text = "袋"
                                                      Member(Of Control)(d, "VEditBoxPrice").Text = "300"
                                                      Member(Of Button)(d, "SaveAdd").PerformClick()
                                                      ' If saving did not close the dialog with OK, the
                                                      ' handler closes it, so that COMM_ADD returns and
                                                      ' the test goes on.
                                                      If d.DialogResult <> DialogResult.OK Then d.Close()
                                                  End Sub
        Using WhenShown(fill)
            ' The first add raises no message.
            Assert.Empty(ItemTests.Click(f, "COMM_ADD"))
        End Using
        ' The same name and unit a second time: a message, and the dialog stays.
        Using WhenShown(fill)
            ' The second run with the same name and unit raises one message, and the count below
            ' shows that no second row was stored.
            Assert.Single(ItemTests.Click(f, "COMM_ADD"))
        End Using
        Assert.Equal("C0001", Scalar(f, "SELECT MaterialCode FROM dbo.PriceMaterial WHERE Name = '水泥' AND Unit = '袋'"))
        Assert.Equal(1, ItemTests.Count(f.TheItem.DBName, "PriceMaterial"))
        ' The new unit "袋" is added to the page's own unit list.
        Assert.Contains("袋", Member(Of ComboBox)(page, "VComboBoxUnit").Items.Cast(Of String)())

        Dim grid As C1FlexGrid = Member(Of C1FlexGrid)(page, "m_GridMaterial")
        ' The price column is the table class's ColPrice offset by the fixed columns. Committing
        ' the edit saves the price.
        Edit(grid, grid.Rows.Fixed, grid.Cols.Fixed + Member(Of PriceMaterial)(page, "m_Material").ColPrice, "320")
        Assert.Equal(320D, CDec(Scalar(f, "SELECT Price FROM dbo.PriceMaterial WHERE Name = '水泥'")))
        ItemTests.Close(f)
    End Sub

    <Fact>
    Public Sub LabourAddedInItsDialogAndItsPriceEditedOnThePageAreSaved()
        Dim f As FormItem = ItemTests.Open(ModuleTests.NewProject())
        Dim page As PManualCtr = CType(ItemTests.Show(f, "PageManual"), PManualCtr)
        Using WhenShown(Of PriceManualDlg)(Sub(d)
                                                Member(Of CheckBox)(d, "CheckBoxAdd").Checked = False
                                                Member(Of Control)(d, "VEditBoxGljCode").Text = "A0001"
                                                Member(Of Control)(d, "VEditBoxName").Text = "工长"
                                                Dim unit As ComboBox = Member(Of ComboBox)(d, "VComboBoxUnit")
                                                ' The first entry of the unit list is chosen,
                                                ' instead of typing a unit.
                                                unit.SelectedIndex = 0
                                                ' The dialog's price box takes whole numbers only.
                                                Member(Of Control)(d, "VEditBoxPrice").Text = "12"
                                                Member(Of Button)(d, "SaveAdd").PerformClick()
                                                If d.DialogResult <> DialogResult.OK Then d.Close()
                                            End Sub)
            Assert.Empty(ItemTests.Click(f, "COMM_ADD"))
        End Using
        Assert.Equal(12D, CDec(Scalar(f, "SELECT Price FROM dbo.PriceManual WHERE ManualCode = 'A0001' AND Name = '工长'")))
        Dim grid As C1FlexGrid = Member(Of C1FlexGrid)(page, "m_GridManual")
        ' The labour grid takes its price column from the shared ColPrice of PriceManual. A
        ' decimal is accepted here even though the dialog took a whole number.
        Edit(grid, grid.Rows.Fixed, grid.Cols.Fixed + PriceManual.ColPrice, "12.5")
        Assert.Equal(12.5D, CDec(Scalar(f, "SELECT Price FROM dbo.PriceManual WHERE Name = '工长'")))
        ItemTests.Close(f)
    End Sub

    <Fact>
    Public Sub MachineAddedInItsDialogAndACategoryCoefficientGoesToItsSubcategories()
        Dim dbName As String = ModuleTests.NewProject()
        Using item As New ItemModule(dbName, CanDoEnum.AllEnum)
            ' Two categories are inserted, "0001" and "0002". Under "0001" are two subcategories
            ' whose tree codes extend its own.
            SqlHelper.ExecuteNonQuery(item.Connection, CommandType.Text,
                "INSERT dbo.PriceMachineSort VALUES (1, '0001', '土石方机械', 1) INSERT dbo.PriceMachineSort VALUES (2, '00010001', '挖掘机', 1) " &
                "INSERT dbo.PriceMachineSort VALUES (3, '00010002', '推土机', 1) INSERT dbo.PriceMachineSort VALUES (4, '0002', '混凝土机械', 1)")
        End Using
        Dim f As FormItem = ItemTests.Open(dbName)
        Dim page As PMachineCtr = CType(ItemTests.Show(f, "PageMachine"), PMachineCtr)
        Using WhenShown(Of PriceMachineDlg)(Sub(d)
                                                 Member(Of CheckBox)(d, "CheckBoxAdd").Checked = False
                                                 Member(Of Control)(d, "VEditBoxGljCode").Text = "J0001"
                                                 Member(Of Control)(d, "VEditBoxName").Text = "挖掘机 1m3"
                                                 Member(Of ComboBox)(d, "VComboBoxUnit").SelectedIndex = 0
                                                 Member(Of Button)(d, "SaveAdd").PerformClick()
                                                 If d.DialogResult <> DialogResult.OK Then d.Close()
                                             End Sub)
            Assert.Empty(ItemTests.Click(f, "COMM_ADD"))
        End Using
        Assert.Equal("挖掘机 1m3", Scalar(f, "SELECT Name FROM dbo.PriceMachine WHERE MachineCode = 'J0001'"))

        Using WhenShown(Of PriceMachineSortDlg)(Sub(d)
                                                     Dim grid As C1FlexGrid = Member(Of C1FlexGrid)(d, "m_Grid")
                                                     ' The first data row's coefficient, in the fourth
                                                     ' column after the fixed columns, is set to 1.1, and
                                                     ' the dialog is closed to finish COMM_SORT.
                                                     Edit(grid, grid.Rows.Fixed, grid.Cols.Fixed + 3, "1.1")
                                                     d.Close()
                                                 End Sub)
            ' Asked whether the subcategories take it too: Yes.
            Assert.Single(ItemTests.ClickAnswering(DialogResult.Yes, page, "COMM_SORT"))
        End Using
        ' The coefficients come back through Codes as text, in TreeID order, and are turned into
        ' decimals for the comparison.
        Assert.Equal({1D, 1.1D, 1.1D, 1D}, Codes(f, "SELECT ItemPriceNum FROM dbo.PriceMachineSort ORDER BY TreeID").Select(Function(v) CDec(v)))
        ItemTests.Close(f)
    End Sub
    <Fact>
    Public Sub ProjectUsersAreAddedGivenARightAndRemovedOnlyByTheOwner()
        Dim dbName As String = ModuleTests.NewProject()
        ' A fresh user name from the first eight hex digits of a GUID keeps runs from clashing in
        ' the foundation's user table.
        Dim other As String = "u" & Guid.NewGuid.ToString("N").Substring(0, 8)
        FoundationTests.Add(New SystemUser(), SystemUser.ColUserName, other, SystemUser.ColPassW, "pw")
        ' Anyone but the owner is refused.
        Dim f As FormItem = ItemTests.Open(dbName, CanDoEnum.ManualEnum)
        Assert.Single(ItemTests.Click(f, "COMM_FILE_USERS"))
        ItemTests.Close(f)

        f = ItemTests.Open(dbName)
        Using WhenShown(Of ItemUserDlg)(Sub(d)
                                             ' A second timer watches for the add-user dialog that
                                             ' ButtonAdd opens from inside the users dialog. The
                                             ' inner Using stops it once ButtonAdd returns.
                                             Using WhenShown(Of AddItemUser)(Sub(a)
                                                                                 Dim users As C1FlexGrid = Member(Of C1FlexGrid)(a, "m_Grid")
                                                                                 ' The search starts at row 0, column 0, for the
                                                                                 ' exact user name.
                                                                                 Dim r As Integer = users.FindRow(other, 0, 0, False, True, False)
                                                                                 users.Select(r, 0, r, 0)
                                                                                 Member(Of Button)(a, "ButtonOk").PerformClick()
                                                                             End Sub)
                                                 Member(Of Button)(d, "ButtonAdd").PerformClick()
                                             End Using
                                             ' The right of the material page (third column of rights).
                                             Dim grid As C1FlexGrid = Member(Of C1FlexGrid)(d, "m_Grid")
                                             Dim row As Integer = grid.FindRow(other, grid.Rows.Fixed, 1, False, True, False)
                                             ' Ticked as a click on its check box does.
                                             grid.GetType().GetMethod("ToggleCheck", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, New Object() {row, 4})
                                             d.Close()
                                         End Sub)
            Assert.Empty(ItemTests.Click(f, "COMM_FILE_USERS"))
        End Using
        ' The stored Ability equals the material right alone, since it is the only right ticked.
        Assert.Equal(CInt(CanDoEnum.MaterialEnum), CInt(Scalar(f, "SELECT Ability FROM dbo.ItemUser WHERE UserName = @U", New SqlParameter("@U", other))))
        Using WhenShown(Of ItemUserDlg)(Sub(d)
                                             Dim grid As C1FlexGrid = Member(Of C1FlexGrid)(d, "m_Grid")
                                             ' ButtonDelete removes the current row, so the user's
                                             ' row is made current first.
                                             grid.Row = grid.FindRow(other, grid.Rows.Fixed, 1, False, True, False)
                                             Member(Of Button)(d, "ButtonDelete").PerformClick()
                                             d.Close()
                                         End Sub)
            ItemTests.Click(f, "COMM_FILE_USERS")
        End Using
        ' After the delete, the project's user table is empty.
        Assert.Equal(0, ItemTests.Count(dbName, "ItemUser"))
        ItemTests.Close(f)
    End Sub

    <Fact>
    Public Sub RefreshShowsRowsAnotherWindowAddedAndTitlesHideAndShow()
        Dim dbName As String = ModuleTests.NewProject()
        Dim f As FormItem = ItemTests.Open(dbName)
        Dim page As PTimeManul = CType(ItemTests.Show(f, "PageTimeManul"), PTimeManul)
        Dim list As C1FlexGrid = Member(Of C1FlexGrid)(page, "m_GridGlj")
        ' Before the other connection adds labour, the resource list has only its header row.
        Assert.Equal(1, list.Rows.Count)
        ' The labour row is written through a separate module, so the open page knows nothing of
        ' it until the refresh.
        Using item As New ItemModule(dbName, CanDoEnum.AllEnum)
            FoundationTests.Add(New PriceManual(item.Connection), PriceManual.ColManualCode, "A001", PriceManual.ColName, "工长", PriceManual.ColPrice, 10D)
        End Using
        ItemTests.Click(f, "COMM_VIEW_REFRESH")
        Assert.Equal(2, list.Rows.Count)

        Dim title As Panel = Member(Of Panel)(page, "PanelRightTop")
        Assert.True(title.Visible)
        ' COMM_TOOL_TITLE toggles the title panel, so a second click shows it again.
        ItemTests.Click(f, "COMM_TOOL_TITLE")
        Assert.False(title.Visible)
        ItemTests.Click(f, "COMM_TOOL_TITLE")
        Assert.True(title.Visible)
        ItemTests.Close(f)
    End Sub
End Class
