''' <summary>
''' The Foundation program's jobs (006 with 014's classes, as its pages join them) on a new ration
''' library in the stand-in's WaterCostFoundation.
''' </summary>
Public Class FoundationTests
    ''' <summary>
    ''' A row filled from (column, value) pairs and added as the pages add them; AutoSave writes it.
    ''' </summary>
    Public Shared Function Add(ByVal table As TableBase, ByVal ParamArray cells() As Object) As DataRow
        ' The cells must come in pairs: even slots are column indexes, read with CInt, and odd
        ' slots are their values. For example, (ColName, "x") sets only the cell at ColName. An
        ' odd count throws once i + 1 runs past the end. The row comes from the table's own
        ' GetNextEmptyRow, so it already has that table's columns.
        Dim row As DataRow = table.GetNextEmptyRow()
        For i As Integer = 0 To cells.Length - 1 Step 2
            row(CInt(cells(i))) = cells(i + 1)
        Next
        ' Adding the row to MouduleTable is the step that stores it. The tests then read any
        ' refusal from HasErrors and RowError, so a rejected row is expected to come back marked
        ' rather than throw.
        table.MouduleTable.Rows.Add(row)
        Return row
    End Function

    Public Shared Function NewLibrary() As Integer
        ' Login runs first because every table the tests build needs a logged-in session behind
        ' it.
        ModuleTests.Login()
        ' The name is "库" plus the first 8 hex digits of a new GUID, so repeated calls in one
        ' database never clash on the name.
        Dim row As DataRow = Add(New RationSort(), RationSort.ColName, "库" & Guid.NewGuid.ToString("N").Substring(0, 8))
        Assert.False(row.HasErrors, row.RowError)
        ' The id column is read straight after the add, so the add must fill in the key that the
        ' server assigns.
        Return CInt(row(RationSort.ColRationSort))
    End Function

    Private Shared Function Rows(ByVal table As TableBase, ByVal column As Integer, ByVal value As Object) As DataRow()
        ' ReLoad comes before the filter, so the rows come from storage and not from edits still
        ' in memory.
        table.ReLoad()
        ' The filter is built from the column's real name and a quoted value. For example, a
        ' column named RationSort and the value 42 give "[RationSort] = '42'".
        Return table.MouduleTable.Select(String.Format("[{0}] = '{1}'", table.MouduleTable.Columns(column).ColumnName, value))
    End Function

    ''' <summary>
    ''' Fills an insert dialog's boxes by their names and presses 保存; gives the messages shown.
    ''' </summary>
    Private Shared Function SaveInDialog(ByVal dlg As InsertDlgBase, ByVal ParamArray boxes() As String) As List(Of String)
        ' The dialog is shown non-modally, so the code keeps running and can fill the boxes
        ' itself.
        dlg.Show()
        For i As Integer = 0 To boxes.Length - 1 Step 2
            ' Find searches nested controls. A box name that matches nothing makes the (0) index
            ' throw, which fails the test at the wrong name.
            dlg.Controls.Find(boxes(i), True)(0).Text = boxes(i + 1)
        Next
        ' Only direct children of the dialog are searched. StartsWith also matches a label with
        ' text after 保存.
        Dim save As Button = dlg.Controls.OfType(Of Button)().First(Function(b) b.Text.StartsWith("保存"))
        ' CloseAll runs the click, closes each message box it raises and returns their texts. An
        ' empty list therefore means the save raised no message.
        Return MessageBoxes.CloseAll(Sub() save.PerformClick())
    End Function

    <Fact>
    Public Sub LibraryIsCreatedRenamedAndDeleted()
        Dim id As Integer = NewLibrary()
        Dim sorts As New RationSort()
        ' A fresh RationSort instance already holds the new library's row, so the filter on the
        ' key finds exactly one.
        Dim row As DataRow = sorts.MouduleTable.Select("RationSort = " & id).Single()
        ' Only the in-memory cell is set here. The Rows call on the next line reloads, so its
        ' assertion passes only if the edit was written to storage.
        row(RationSort.ColMemo) = "水利建筑工程"
        Assert.Equal("水利建筑工程", Rows(sorts, RationSort.ColRationSort, id).Single()(RationSort.ColMemo))
        ' Deleting the row is expected to reach storage too, because Rows reloads before it
        ' filters.
        sorts.MouduleTable.Select("RationSort = " & id).Single().Delete()
        Assert.Empty(Rows(sorts, RationSort.ColRationSort, id))
    End Sub

    <Fact>
    Public Sub LabourIsAddedThroughItsDialogAndACodeOrAnEmptyNameIsRefused()
        ' The saved settings are read before any dialog or grid is built.
        Setting.Read("WidthGroupTests")
        Dim manual As New GljManual(NewLibrary())
        Using dlg As New GljManualDlg(manual)
            dlg.Show()
            ' The first unit is picked so that the unit box is not what stops the save.
            CType(dlg.Controls.Find("VComboBoxUnit", True)(0), ComboBox).SelectedIndex = 0
            ' An empty list of messages is the sign of a clean save. The next line then checks
            ' that exactly one A001 row was stored.
            Assert.Empty(SaveInDialog(dlg, "VEditBoxGljCode", "A001", "VEditBoxName", "工长"))
            Assert.Single(Rows(manual, GljManual.ColGljCode, "A001"))
            ' An empty name is pointed out at its box, and nothing is saved.
            SaveInDialog(dlg, "VEditBoxGljCode", "A002", "VEditBoxName", "")
            ' A002 is absent after the empty-name save, so a refused save writes nothing.
            Assert.Empty(Rows(manual, GljManual.ColGljCode, "A002"))
        End Using
        ' The same code is added a second time, this time straight through the table and not the
        ' dialog.
        Dim twin As DataRow = Add(manual, GljManual.ColGljCode, "A001", GljManual.ColName, "初级工")
        Assert.True(twin.HasErrors)
        ' The refused duplicate leaves the first row's name, 工长, in place.
        Assert.Equal("工长", Rows(manual, GljManual.ColGljCode, "A001").Single()(GljManual.ColName))
    End Sub

    <Fact>
    Public Sub MaterialIsFiledUnderItsCategory()
        ModuleTests.Login()
        Dim sorts As New GljMaterialSort()
        ' The category is added first, because the material row takes its TreeId from it.
        Dim category As DataRow = Add(sorts, GljMaterialSort.ColName, "钢材")
        Assert.False(category.HasErrors, category.RowError)
        ' The code is "C" plus 6 hex digits of a GUID, so reruns against the same data do not
        ' collide.
        Dim code As String = "C" & Guid.NewGuid.ToString("N").Substring(0, 6)
        Dim materials As New GljMaterial(-1)
        Dim row As DataRow = Add(materials, GljMaterial.ColGljCode, code, GljMaterial.ColTreeId, category(GljMaterialSort.ColTreeId), _
                                 GljMaterial.ColName, "钢筋", GljMaterial.ColUnit, "t", GljMaterial.ColPrice, 4200D)
        Assert.False(row.HasErrors, row.RowError)
        Dim saved As DataRow = Rows(materials, GljMaterial.ColGljCode, code).Single()
        ' The stored TreeId must equal the category's own, which shows the material was filed
        ' under it.
        Assert.Equal(category(GljMaterialSort.ColTreeId), saved(GljMaterial.ColTreeId))
        ' CDec turns the stored value into a Decimal before the comparison, so 4200D matches
        ' whatever numeric column type comes back.
        Assert.Equal(4200D, CDec(saved(GljMaterial.ColPrice)))
    End Sub

    <Fact>
    Public Sub CalculationTemplateKeepsItsItemsAndFormula()
        ModuleTests.Login()
        Dim sorts As New GljMaterialCalTempletSort()
        Dim sort As DataRow = Add(sorts, GljMaterialCalTempletSort.ColCalSort, "钢材运杂费", GljMaterialCalTempletSort.ColPriceFormula, "原价+运杂费")
        Assert.False(sort.HasErrors, sort.RowError)
        ' The item table is scoped by the id that the template's add produced.
        Dim items As New GljMaterialCalTemplet(sort(GljMaterialCalTempletSort.ColCalSortId))
        Add(items, GljMaterialCalTemplet.ColItemName, "原价", GljMaterialCalTemplet.ColUnit, "元")
        Add(items, GljMaterialCalTemplet.ColItemName, "运杂费", GljMaterialCalTemplet.ColUnit, "元")
        ' Reloading makes the count reflect the two items as stored, not just the rows added in
        ' memory.
        items.ReLoad()
        Assert.Equal(2, items.MouduleTable.Rows.Count)
        ' The formula is read back after a reload, to show it was kept alongside the items.
        Assert.Equal("原价+运杂费", Rows(sorts, GljMaterialCalTempletSort.ColCalSortId, sort(GljMaterialCalTempletSort.ColCalSortId)).Single()(GljMaterialCalTempletSort.ColPriceFormula))
    End Sub

    <Fact>
    Public Sub MixProportionHasTwoMaterialLines()
        Dim id As Integer = NewLibrary()
        ' The category is created under the new library id, so the mix data stays apart from other
        ' libraries.
        Dim sort As DataRow = Add(New GljAssortSort(id), GljAssortSort.ColName, "混凝土")
        Dim mixes As New GljAssort(id, sort(GljAssortSort.ColTreeId))
        Dim mix As DataRow = Add(mixes, GljAssort.ColGljCode, "H001", GljAssort.ColTreeId, sort(GljAssortSort.ColTreeId), GljAssort.ColName, "C20混凝土", GljAssort.ColUnit, "m3")
        Assert.False(mix.HasErrors, mix.RowError)
        ' The detail table is opened for this library and the mix code H001, and both lines carry
        ' H001 as their owner.
        Dim lines As New GljAssortDetail(id, "H001")
        Add(lines, GljAssortDetail.ColAssortCode, "H001", GljAssortDetail.ColDetailCode, "C001", GljAssortDetail.ColUnit, "t", GljAssortDetail.ColAmount, 0.3D)
        Add(lines, GljAssortDetail.ColAssortCode, "H001", GljAssortDetail.ColDetailCode, "C002", GljAssortDetail.ColUnit, "m3", GljAssortDetail.ColAmount, 0.5D)
        ' The count comes from storage. Two means each line was stored as its own row.
        Assert.Equal(2, Rows(lines, GljAssortDetail.ColAssortCode, "H001").Length)
    End Sub

    <Fact>
    Public Sub MachineHasItsCompositionAndAdjustmentNumbers()
        Dim id As Integer = NewLibrary()
        Dim sort As DataRow = Add(New GljMachineSort(id), GljMachineSort.ColName, "土石方机械")
        Dim machines As New GljMachine(id, sort(GljMachineSort.ColTreeId))
        Dim machine As DataRow = Add(machines, GljMachine.ColGljCode, "J001", GljMachine.ColTreeId, sort(GljMachineSort.ColTreeId), GljMachine.ColName, "挖掘机", GljMachine.ColUnit, "台时")
        Assert.False(machine.HasErrors, machine.RowError)
        Dim lines As New GljMachineDetail(id, "J001")
        ' The composition line adds a type value to the fields the mix test sets. HasErrors on the
        ' next line shows the row was accepted.
        Dim line As DataRow = Add(lines, GljMachineDetail.ColMachineCode, "J001", GljMachineDetail.ColDetailCode, "A001", GljMachineDetail.ColUnit, "工时", GljMachineDetail.ColAmount, 2.7D, GljMachineDetail.ColType, 2)
        Assert.False(line.HasErrors, line.RowError)
        Assert.Equal(2.7D, CDec(Rows(lines, GljMachineDetail.ColDetailCode, "A001").Single()(GljMachineDetail.ColAmount)))

        Dim sets As New GljMachineOneNumSort(id)
        Dim oneNumSet As DataRow = Add(sets, GljMachineOneNumSort.ColOneNumSort, "高原系数")
        Assert.False(oneNumSet.HasErrors, oneNumSet.RowError)
        Dim numbers As New GljMachineOneNum(id, oneNumSet(GljMachineOneNumSort.ColOneNumSortID))
        ' No row is added for J001 here. Opening the number table for the new set is expected to
        ' list the library's machine already, and Single requires exactly one such row.
        Dim number As DataRow = numbers.MouduleTable.Select("MachineCode = 'J001'").Single()
        ' Assigning the cell is the whole edit. The assertion that follows reloads, so it checks
        ' the value stored.
        number(GljMachineOneNum.ColOneNum) = 1.1D
        Assert.Equal(1.1D, CDec(Rows(numbers, GljMachineOneNum.ColMachineCode, "J001").Single()(GljMachineOneNum.ColOneNum)))
    End Sub

    <Fact>
    Public Sub OtherItemIsKeptPerLibrary()
        Dim id As Integer = NewLibrary()
        Dim semis As New GljSemi(id)
        Add(semis, GljSemi.ColGljCode, "Q001", GljSemi.ColName, "其他材料费", GljSemi.ColUnit, "%")
        Assert.Single(Rows(semis, GljSemi.ColGljCode, "Q001"))
        ' A second new library has no Q001, so rows of this table are kept per library id.
        Assert.Empty(Rows(New GljSemi(NewLibrary()), GljSemi.ColGljCode, "Q001"))
    End Sub

    <Fact>
    Public Sub ChapterMovesDownInTheTree()
        Setting.Read("WidthGroupTests")
        Dim chapters As New FoundationRationChapter(NewLibrary())
        ' The grid is hosted on a form that is shown, because the tree helper edits it as a live
        ' control.
        Using form As New Form(), grid As New C1.Win.C1FlexGrid.C1FlexGrid()
            form.Controls.Add(grid)
            form.Show()
            Dim tree As New TreeDataHelper("FOUNDATION_FOUNDATIONRATIONCHAPTER", {"", "TreeId", "TreeCode", "名称", "范围", "内容"}, 1, 2, 0)
            tree.BeginBinding(grid, chapters)
            ' Inserting a node makes it the grid's current row. The next line writes the name into
            ' that row, at the column offset by the fixed columns.
            tree.InsertNode(C1.Win.C1FlexGrid.NodeTypeEnum.LastChild)
            grid(grid.Row, grid.Cols.Fixed + FoundationRationChapter.ColName) = "第一章 土方工程"
            tree.InsertNode(C1.Win.C1FlexGrid.NodeTypeEnum.NextSibling)
            grid(grid.Row, grid.Cols.Fixed + FoundationRationChapter.ColName) = "第二章 石方工程"
            ' The first chapter is made current again, so MoveDown acts on it. MoveDown returns
            ' True when it actually moves the node.
            grid.Row = grid.FindRow("第一章 土方工程", grid.Rows.Fixed, grid.Cols.Fixed + FoundationRationChapter.ColName, False)
            Assert.True(tree.MoveDown())
        End Using
        ' Reloading drops the grid's copy. The TreeCode comparison that follows uses stored values
        ' only.
        chapters.ReLoad()
        Dim first As DataRow = chapters.MouduleTable.Select("Name = '第一章 土方工程'").Single()
        Dim second As DataRow = chapters.MouduleTable.Select("Name = '第二章 石方工程'").Single()
        ' After the move, the second chapter's TreeCode must sort first under ordinal order. For
        ' example, codes "0001" and "0002" before the move end with the second chapter holding the
        ' lower one.
        Assert.True(String.CompareOrdinal(CStr(second(FoundationRationChapter.ColTreeCode)), CStr(first(FoundationRationChapter.ColTreeCode))) < 0)
    End Sub

    <Fact>
    Public Sub RationHasTwoDetailLines()
        Dim id As Integer = NewLibrary()
        ' The ration table is opened on the new library. Its second argument, -1, is passed as it
        ' stands.
        Dim rations As New FoundationRation(id, -1)
        Dim ration As DataRow = Add(rations, FoundationRation.ColRationCode, "10001", FoundationRation.ColName, "人工挖土方", FoundationRation.ColUnit, "100m3")
        Assert.False(ration.HasErrors, ration.RowError)
        Dim details As New FoundationRationDetail(id, "10001")
        ' Both detail lines hang on the ration code 10001. They differ in code, unit, amount and
        ' GljType, which is 1 here and 64 on the next line.
        Add(details, FoundationRationDetail.ColRationCode, "10001", FoundationRationDetail.ColDetailCode, "A001", FoundationRationDetail.ColUnit, "工时", FoundationRationDetail.ColAmount, 120D, FoundationRationDetail.ColGljType, 1)
        Add(details, FoundationRationDetail.ColRationCode, "10001", FoundationRationDetail.ColDetailCode, "Q001", FoundationRationDetail.ColUnit, "%", FoundationRationDetail.ColAmount, 5D, FoundationRationDetail.ColGljType, 64)
        Assert.Equal(2, Rows(details, FoundationRationDetail.ColRationCode, "10001").Length)
        ' A second ration with code 10001 must come back marked with an error. The unique code is
        ' enforced on add.
        Dim twin As DataRow = Add(rations, FoundationRation.ColRationCode, "10001", FoundationRation.ColName, "重复")
        Assert.True(twin.HasErrors)
    End Sub

    <Fact>
    Public Sub RationAdjustmentHasMethodNumberAndRange()
        Dim id As Integer = NewLibrary()
        Dim sort As DataRow = Add(New RationAdjustSort(id), RationAdjustSort.ColName, "运距调整")
        Assert.False(sort.HasErrors, sort.RowError)
        ' Each level is scoped by the id of the row above it. Methods hang on the sort's ChangeId
        ' and numbers on the method's MethodId, so each Add must fill its key.
        Dim method As DataRow = Add(New RationAdjustMethod(sort(RationAdjustSort.ColChangeId)), RationAdjustMethod.ColName, "每增运1km")
        Assert.False(method.HasErrors, method.RowError)
        Dim numbers As New RationAdjustNumber(method(RationAdjustMethod.ColMethodId))
        Dim number As DataRow = Add(numbers, RationAdjustNumber.ColGljCodeOld, "A001", RationAdjustNumber.ColName, "工长")
        ' No sign was given when adding. The stored row must carry the value that ChangeSign gives
        ' for Add, which the add is expected to supply.
        Assert.Equal(ModuleUtility.ChangeSign(ChangeSignEnum.Add), Rows(numbers, RationAdjustNumber.ColGljCodeOld, "A001").Single()(RationAdjustNumber.ColSign))
        ' The range is scoped by the sort, not the method, and takes a first and a last ration
        ' code.
        Dim range As DataRow = Add(New RationAdjustRange(sort(RationAdjustSort.ColChangeId)), RationAdjustRange.ColRationBegin, "10001", RationAdjustRange.ColRationEnd, "10009")
        Assert.False(range.HasErrors, range.RowError)
    End Sub

    <Fact>
    Public Sub FeeTemplateItemsAndFormulaOverThem()
        Dim id As Integer = NewLibrary()
        Dim sorts As New FetchFeeSort(id)
        Dim sort As DataRow = Add(sorts, FetchFeeSort.ColFeeSort, "建筑工程")
        Assert.False(sort.HasErrors, sort.RowError)
        Dim fees As New FetchFee(sort(FetchFeeSort.ColFeeSortID))
        Add(fees, FetchFee.ColUserCode, "1", FetchFee.ColName, "直接费", FetchFee.ColCalBase, "{人工费}+{材料费}", FetchFee.ColFee, 100D)
        Add(fees, FetchFee.ColUserCode, "2", FetchFee.ColName, "间接费", FetchFee.ColCalBase, "直接费", FetchFee.ColFee, 5D)
        ' Each name is looked up on its own in storage, and the two counts must sum to 2.
        Assert.Equal(2, Rows(fees, FetchFee.ColName, "直接费").Length + Rows(fees, FetchFee.ColName, "间接费").Length)
        Dim names As New Specialized.StringCollection()
        ' The names come from the in-memory table, which holds both rows added above. They are the
        ' only names the formula check accepts.
        For Each fee As DataRow In fees.MouduleTable.Rows
            names.Add(CStr(fee(FetchFee.ColName)))
        Next
        ' A formula built only from known names passes. The next check fails because 利润 is not
        ' among them.
        Assert.True(FormulaEditDlg.ValidateFormula("直接费+间接费", names))
        Assert.False(FormulaEditDlg.ValidateFormula("直接费+利润", names))
        ' A new template copied from this one takes its items.
        Dim copy As DataRow = sorts.GetNextEmptyRow()
        ' The new row carries the source template's id in its key column before it is added.
        copy(FetchFeeSort.ColFeeSortID) = sort(FetchFeeSort.ColFeeSortID)
        copy(FetchFeeSort.ColFeeSort) = "建筑工程(复制)"
        sorts.MouduleTable.Rows.Add(copy)
        ' The item count is read under whatever id the copy holds after its add. Two means the
        ' copy came with both items.
        Assert.Equal(2, New FetchFee(copy(FetchFeeSort.ColFeeSortID)).MouduleTable.Rows.Count)
    End Sub

    <Fact>
    Public Sub FoundationWindowOpensWithItsPagesAfterLogin()
        ModuleTests.Login()
        Setting.Read("WidthGroupTests")
        ' The window is built after login and after the settings are read. Its controls are
        ' searched recursively, because the tab control sits inside containers.
        Using f As New FormFoundation(False, New FSplashScreen())
            Dim tabs As Crownwood.Magic.Controls.TabControl = WinTests.AllControls(f).OfType(Of Crownwood.Magic.Controls.TabControl)().Single()
            ' Single demands exactly one tab control, and it must hold 7 pages.
            Assert.Equal(7, tabs.TabPages.Count)
            ' A status-bar panel must show admin, the user the login step uses.
            Assert.Contains(WinTests.AllControls(f).OfType(Of StatusBar)().Single().Panels.Cast(Of StatusBarPanel)(), Function(p) p.Text.Contains("admin"))
        End Using
    End Sub
End Class
