Imports System.Reflection

''' <summary>
''' The project window's import/export jobs and the semi-finished, mix-ratio, supplementary and
''' about pages (013 FormItem with its pages and dialogs, 014 ImportsDBTable/TablesFile).
''' </summary>
Public Class ItemFilesTests
    ''' <summary>
    ''' Each page that imports and exports: its tab and its tables, first the key table.
    ''' </summary>
    Private Shared ReadOnly Pages()() As String = {
        New String() {"PageManual", "PriceManual"},
        New String() {"PageMaterial", "PriceMaterial"},
        New String() {"PageAssort", "PriceAssort", "PriceAssortDetail"},
        New String() {"PageMachine", "PriceMachine", "PriceMachineDetail"},
        New String() {"PagePriceFee", "ItemFetchFeeSort", "ItemFetchFee"},
        New String() {"PageAppend", "AppendRation", "AppendRationDetail"},
        New String() {"PagePrice", "ProjPrice", "ProjPriceAndRation", "ProjRation", "ProjRationDetail"},
        New String() {"PageSemiPrice", "ProjSemiPrice", "ProjSemiRation", "ProjSemiRationDetail"}}

    ''' <summary>
    ''' A registered project (so 打开 lists it) with a row or two on each of those pages.
    ''' </summary>
    Private Shared Function SourceProject() As String
        ' The project is registered first, so the other-project picker can list it.
        Dim dbName As String = NewRegistered()
        Using item As New ItemModule(dbName, CanDoEnum.AllEnum)
            ' All inserts run as one batch. SCOPE_IDENTITY gives the id of the last insert in the
            ' same scope, so each insert using it must directly follow its parent row: the fee
            ' follows its sort, and the semi detail follows its ration. The literal 1s for PriceID
            ' and RationID rest on a fresh project handing out 1 as its first id.
            SqlHelper.ExecuteNonQuery(item.Connection, CommandType.Text,
                "INSERT dbo.PriceManual (ManualCode, Name, Unit, Price) VALUES ('R001', '工长', '工时', 12.5) " &
                "INSERT dbo.PriceMaterial (MaterialCode, Name, Unit, Price) VALUES ('C001', '水泥', 't', 300) " &
                "INSERT dbo.PriceAssort (AssortCode, Name, Unit, Price) VALUES ('H001', '混凝土C20', 'm3', 250) " &
                "INSERT dbo.PriceAssortDetail (AssortCode, DetailCode, Unit, Price, OldAmount, ChangeFormula, NewAmount) VALUES ('H001', 'C001', 't', 300, 0.3, '*1', 0.3) " &
                "INSERT dbo.PriceMachine (MachineCode, Name, Unit, Price) VALUES ('J001', '搅拌机', '台时', 30) " &
                "INSERT dbo.PriceMachineDetail (MachineCode, DetailCode, Unit, Price, OldAmount, ChangeFormula, NewAmount, Type) VALUES ('J001', 'R001', '工时', 12.5, 1.3, '*1', 1.3, 1) " &
                "INSERT dbo.ItemFetchFeeSort (FeeSort, CalFormula) VALUES ('建筑工程', '') " &
                "INSERT dbo.ItemFetchFee (FeeSortID, TreeCode, UserCode, Name, CalBase, Fee, IsShow) VALUES (SCOPE_IDENTITY(), '0001', '1', '直接费', '', 0, 1) " &
                "INSERT dbo.AppendRation (AppendRationCode, Name, Unit) VALUES ('B001', '补充定额', 'm3') " &
                "INSERT dbo.AppendRationDetail (AppendRationCode, DetailCode, Unit, Amount, GljType) VALUES ('B001', 'C001', 't', 0.5, 2) " &
                "INSERT dbo.ProjPrice (PriceCode, Name, Unit, Price, UserName) VALUES ('1', '土方开挖', 'm3', 10, 'admin') " &
                "INSERT dbo.ProjRation (RationCode, Name, Unit, UserName) VALUES ('10001', '挖土', '100m3', 'admin') " &
                "INSERT dbo.ProjPriceAndRation (PriceID, RationID, ChangeFormula, Amount) VALUES (1, 1, '*0.01', 0.01) " &
                "INSERT dbo.ProjRationDetail (RationID, SmallOrder, GljCode, Unit, Price, OldAmount, ChangeFormula, NewAmount, GljSort) VALUES (1, 1, 'R001', '工时', 12.5, 10, '*1', 10, 1) " &
                "INSERT dbo.ProjSemiPrice (PriceCode, Name, Unit, Price) VALUES ('Z001', '砂浆', 'm3', 50) " &
                "INSERT dbo.ProjSemiRation (PriceCode, RationCode, Name, Unit, ChangeFormula, Amount) VALUES ('Z001', 'B001', '补充定额', 'm3', '*1', 1) " &
                "INSERT dbo.ProjSemiRationDetail (RationID, SmallOrder, GljCode, Unit, Price, OldAmount, ChangeFormula, NewAmount, GljSort) VALUES (SCOPE_IDENTITY(), 1, 'C001', 't', 300, 0.5, '*1', 0.5, 2)")
        End Using
        Return dbName
    End Function

    Private Shared Function NewRegistered() As String
        Dim dbName As String = ModuleTests.NewProject()
        ' The name is "项目" plus 8 hex digits of a GUID, so projects made in one run never share a
        ' name.
        Dim name As String = "项目" & Guid.NewGuid.ToString("N").Substring(0, 8)
        ' Registration goes in under the connection's user with every right granted. The rename
        ' that follows sets the display name.
        DBUtility.TalreliaMasterDetailNew(dbName, DBUtility.GetDataDir(), name, 0, FoundationConnstr.UserName, CanDoEnum.AllEnum)
        ItemProperty.ReName(dbName, name)
        Return dbName
    End Function

    ''' <summary>
    ''' Runs a click of the window while each dialog it opens (not a message or input box) gets
    ''' the next of the answers.
    ''' </summary>
    Private Shared Function WithDialogs(ByVal click As Func(Of List(Of String)), ByVal ParamArray answers() As Action(Of Form)) As List(Of String)
        ' The list shown holds dialogs noticed once. The list seen holds dialogs already answered,
        ' so no dialog gets a second answer.
        Dim seen As New List(Of Form), shown As New List(Of Form)
        ' The Tick event is raised through the message loop, so the timer keeps firing inside the
        ' modal loops that the click opens.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                       ' Plain Form instances are ignored, because tests create
                                       ' those as grid hosts. Message boxes are ignored too, since
                                       ' CloseAll collects them.
                                       If f.Modal AndAlso f.Visible AndAlso f.GetType() IsNot GetType(Form) AndAlso f.GetType().Name <> "MessageBoxForm" AndAlso Not seen.Contains(f) Then
                                           ' Answered on the next tick, once its modal loop runs.
                                           If Not shown.Contains(f) Then
                                               ' On first sight the dialog is only recorded, and
                                               ' the answer waits one tick until its modal loop is
                                               ' running.
                                               shown.Add(f)
                                               Continue For
                                           End If
                                           seen.Add(f)
                                           ' Answers go out in the order dialogs appear. A dialog
                                           ' beyond the last answer is marked seen and left open.
                                           If seen.Count <= answers.Length Then answers(seen.Count - 1)(f)
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            ' The click's own result is returned, and it is usually the list of message texts from
            ' CloseAll.
            Return click()
        Finally
            ' Disposing in Finally stops the timer even when the click throws, so no stray answer
            ' reaches a later test.
            timer.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Answers a file dialog of the window's FormMain with the file, as typed into its name box.
    ''' </summary>
    Friend Shared Function PickFile(ByVal dialog As FileDialog, ByVal file As String) As Action(Of Form)
        Return Sub(f As Form)
                   ' The private instance fields are looked up on FileDialog itself and read from
                   ' the dialog object passed in, not from the form that the timer hands over.
                   Dim t As Type = GetType(FileDialog)
                   CType(t.GetField("fileNameComboBox", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialog), ComboBox).Text = file
                   ' The name is typed into the combo box first, so the open or save button acts
                   ' on that file.
                   CType(t.GetField("openSaveButton", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialog), Button).PerformClick()
               End Sub
    End Function

    ''' <summary>
    ''' Ticks every row of ImportsDlg and presses OK.
    ''' </summary>
    Private Shared Sub ImportAll(ByVal f As Form)
        ' All rows are ticked before OK is pressed, so every row in the file or project is
        ' imported.
        Press(f, "全选")
        Press(f, "确定")
    End Sub

    ''' <summary>
    ''' Chooses the project in OpenItemDlg.
    ''' </summary>
    Private Shared Function PickProject(ByVal dbName As String) As Action(Of Form)
        Return Sub(f As Form)
                   Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = CType(f.Controls.Find("ItemListGrid", True)(0), C1.Win.C1FlexGrid.C1FlexGrid)
                   ' Rows are matched on UserData, which holds the database name, and not on the
                   ' shown text. If several rows match, the last one wins; if none does, the
                   ' current row stays.
                   For i As Integer = grid.Rows.Fixed To grid.Rows.Count - 1
                       If dbName.Equals(grid.Rows(i).UserData) Then grid.Row = i
                   Next
                   ' A double click, as OK is enabled only on the next idle pass.
                   GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, New Object() {EventArgs.Empty})
               End Sub
    End Function

    Private Shared Sub Press(ByVal f As Form, ByVal text As String)
        ' Only direct children are searched. First throws when no button text starts with the
        ' given text.
        f.Controls.OfType(Of Button)().First(Function(b) b.Text.StartsWith(text)).PerformClick()
    End Sub

    Private Shared Function Counts(ByVal dbName As String, ByVal tables() As String) As Integer()
        ' The first entry of a page is its tab name, so Skip(1) leaves only tables. For example,
        ' the PageAssort entry gives two counts, one for PriceAssort and one for
        ' PriceAssortDetail.
        Return tables.Skip(1).Select(Function(t) ItemTests.Count(dbName, t)).ToArray()
    End Function

    ''' <summary>
    ''' The table's rows as text, without the ids the server gives and the price locks (UserName).
    ''' </summary>
    Private Shared Function Rows(ByVal dbName As String, ByVal table As String) As String()
        ' The database name is bracketed in a three-part name, so the query runs on the shared
        ' connection and not on a project connection.
        Dim dt As DataTable = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.Text, String.Format("SELECT * FROM [{0}].dbo.{1}", dbName, table)).Tables(0)
        Dim ids() As String = {"GljID", "RationID", "PriceID", "FeeSortID", "TreeID", "UserName"}
        ' Id and UserName columns are dropped without regard to case, each row is joined with "|",
        ' and the list is sorted. Two projects with the same data but different server ids
        ' therefore compare equal. For example, columns (PriceID, PriceCode, Name) holding (7,
        ' "1", "x") give "1|x".
        Return dt.Rows.Cast(Of DataRow)().Select(Function(r) String.Join("|", dt.Columns.Cast(Of DataColumn)().Where(Function(c) Not ids.Contains(c.ColumnName, StringComparer.OrdinalIgnoreCase)).Select(Function(c) r(c).ToString()))).OrderBy(Function(t) t).ToArray()
    End Function

    <Fact>
    Public Sub EachPageExportedToAFileImportsBackIntoAnotherProject()
        Dim source As String = SourceProject()
        Dim target As String = NewRegistered()
        Dim fs As FormItem = ItemTests.Open(source)
        Dim ft As FormItem = ItemTests.Open(target)
        For Each page As String() In Pages
            ' A new temp file per page is used, with the tab name as its extension.
            Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString("N") & "." & page(0))
            ItemTests.Show(fs, page(0))
            ' The export must raise no message. Its save dialog is answered with the temp file.
            Assert.Empty(WithDialogs(Function() ItemTests.Click(fs, "COMM_EXPORTFILE"), PickFile(CType(fs.MdiParent, FormMain).m_SaveFileDialog, file)))
            ItemTests.Show(ft, page(0))
            Dim before() As Integer = Counts(target, page)
            ' The import answers two dialogs in turn, the open-file dialog and then the import
            ' list. Exactly one message, 完成, is expected.
            Assert.Equal({"完成"}, WithDialogs(Function() ItemTests.Click(ft, "COMM_IMPORTFILE"), PickFile(CType(ft.MdiParent, FormMain).m_OpenFileDialog, file), AddressOf ImportAll))
            For Each table As String In page.Skip(1)
                ' Each table of the page must hold the same rows in both projects once the ids are
                ' set aside.
                Assert.Equal(Rows(source, table), Rows(target, table))
            Next
            ' Again: codes already there are asked about and, answered No, kept; fee sorts and
            ' prices get new ids and arrive a second time.
            Dim newIds As Boolean = page(1) = "ItemFetchFeeSort" OrElse page(1) = "ProjPrice"
            before = Counts(target, page)
            Assert.Equal(If(newIds, {"完成"}, {"确认", "完成"}), WithDialogs(Function() ItemTests.Click(ft, "COMM_IMPORTFILE"), PickFile(CType(ft.MdiParent, FormMain).m_OpenFileDialog, file), AddressOf ImportAll))
            ' Counts are compared table by table. For example, with 1 source price row and 1
            ' target row before the import, new-id pages expect 2, and the other pages expect no
            ' change.
            Assert.Equal(If(newIds, Counts(source, page).Zip(before, Function(a, b) a + b).ToArray(), before), Counts(target, page))
        Next
        ' Both windows are closed at the end, the target first.
        ItemTests.Close(ft)
        ItemTests.Close(fs)
    End Sub

    <Fact>
    Public Sub EachPageImportsRowsFromAnotherProjectOnce()
        Dim source As String = SourceProject()
        Dim target As String = NewRegistered()
        Dim ft As FormItem = ItemTests.Open(target)
        For Each page As String() In Pages
            ItemTests.Show(ft, page(0))
            Dim before() As Integer = Counts(target, page)
            ' The page name is put in front of both strings, so a failed assertion shows which
            ' page went wrong.
            Assert.Equal(page(0) & " 完成", page(0) & " " & String.Join(" ", WithDialogs(Function() ItemTests.Click(ft, "COMM_IMPORTOTHER"), PickProject(source), AddressOf ImportAll)))
            For Each table As String In page.Skip(1)
                Assert.Equal(Rows(source, table), Rows(target, table))
            Next
            ' Again: keys already there are asked about (fee sorts are not); answered No, codes are
            ' kept, while prices and fee sorts get new ids and arrive a second time.
            before = Counts(target, page)
            Dim fee As Boolean = page(1) = "ItemFetchFeeSort"
            ' The second import expects 确认 before 完成, except on the fee page, where no question is
            ' asked.
            Assert.Equal(page(0) & If(fee, "", " 确认") & " 完成", page(0) & " " & String.Join(" ", WithDialogs(Function() ItemTests.Click(ft, "COMM_IMPORTOTHER"), PickProject(source), AddressOf ImportAll)))
            ' Fee sorts and prices add the source counts again. Every other table keeps its count,
            ' because the repeats were answered No.
            Assert.Equal(If(fee OrElse page(1) = "ProjPrice", Counts(source, page).Zip(before, Function(a, b) a + b).ToArray(), before), Counts(target, page))
        Next
        ItemTests.Close(ft)
    End Sub

    <Fact>
    Public Sub OnlyOtherProjectsOfTheLibraryAreSources()
        Dim dbName As String = SourceProject()
        Dim f As FormItem = ItemTests.Open(dbName)
        ' Another project: the list holds it and leaves this one out.
        Dim other As String = NewRegistered()
        Dim listed As New List(Of Object)
        ' The answer only reads each row's UserData and closes the picker, so nothing is imported.
        WithDialogs(Function() ItemTests.Click(f, "COMM_IMPORTOTHER"),
                    Sub(d)
                        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = CType(d.Controls.Find("ItemListGrid", True)(0), C1.Win.C1FlexGrid.C1FlexGrid)
                        For i As Integer = grid.Rows.Fixed To grid.Rows.Count - 1
                            listed.Add(grid.Rows(i).UserData)
                        Next
                        d.Close()
                    End Sub)
        Assert.Contains(other, listed)
        Assert.DoesNotContain(dbName, listed)
        ' One on another ration library is refused (labour is no material or fee page).
        SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, String.Format("UPDATE [{0}].dbo.ItemSetup SET RationSort = 99", other))
        ' Picking that project must give only the 警告 message and import nothing.
        Assert.Equal({"警告"}, WithDialogs(Function() ItemTests.Click(f, "COMM_IMPORTOTHER"), PickProject(other)))
        ItemTests.Close(f)
    End Sub

    ''' <summary>
    ''' Fills an insert dialog's boxes by their names and saves once (连续添加 unticked).
    ''' </summary>
    Private Shared Function Save(ByVal ParamArray boxes() As String) As Action(Of Form)
        Return Sub(d As Form)
                   For i As Integer = 0 To boxes.Length - 1 Step 2
                       d.Controls.Find(boxes(i), True)(0).Text = boxes(i + 1)
                   Next
                   ' Unticking continuous add lets the dialog close after one save instead of
                   ' staying open for the next entry.
                   d.Controls.OfType(Of CheckBox)().First(Function(c) c.Text = "连续添加").Checked = False
                   Press(d, "保存")
               End Sub
    End Function

    ''' <summary>
    ''' Picks the resource of the code in DetailDlg and presses OK.
    ''' </summary>
    Private Shared Function Pick(ByVal code As String) As Action(Of Form)
        Return Sub(d As Form)
                   ' An empty grid name means the first grid placed directly on the dialog. The
                   ' code is matched in the column after the first non-fixed one.
                   Choose(d, "", code, 1)
                   Press(d, "确定")
               End Sub
    End Function

    ''' <summary>
    ''' Makes the row whose column (after the fixed ones) holds the text the current one.
    ''' </summary>
    Private Shared Sub Choose(ByVal owner As Control, ByVal gridName As String, ByVal text As String, Optional ByVal col As Integer = 0)
        ' With a name, the grid is searched among nested controls. Without one, only direct
        ' children are searched.
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = If(gridName = "", owner.Controls.OfType(Of C1.Win.C1FlexGrid.C1FlexGrid)().First(), CType(owner.Controls.Find(gridName, True)(0), C1.Win.C1FlexGrid.C1FlexGrid))
        Dim r As Integer = grid.FindRow(text, grid.Rows.Fixed, grid.Cols.Fixed + col, False, True, False)
        ' FindRow gives a row before the fixed rows when nothing matches, so the assertion fails
        ' with the text being searched for.
        Assert.True(r >= grid.Rows.Fixed, text)
        grid.Row = r
    End Sub

    Private Shared Function Lines(ByVal f As FormItem, ByVal sql As String) As String()
        ' Each row is its values joined with "|" in column order, with the rows in the query's
        ' order. Decimal columns come back with their stored scale, such as 300.0000.
        Return SqlHelper.ExecuteDataset(f.TheItem.Connection, CommandType.Text, sql).Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) String.Join("|", r.ItemArray)).ToArray()
    End Function

    <Fact>
    Public Sub SupplementaryRationIsAddedWithAResourceAndASemiPriceLine()
        Dim f As FormItem = ItemTests.Open(SourceProject())
        Dim page As Control = CType(ItemTests.Show(f, "PageAppend"), Control)
        ' The supplementary ration B002 is added through the window's add command and the insert
        ' dialog.
        Assert.Empty(WithDialogs(Function() ItemTests.Click(f, "COMM_ADD"), Save("VEditBoxCode", "B002", "VEditBoxName", "浆砌石", "VComboBoxUnit", "100m3")))
        ' B002 is made the current ration, so the detail commands that follow add to it.
        Choose(page, "m_GridRation", "B002")
        Assert.Empty(WithDialogs(Function() ItemTests.Click(f, "COMM_DETAIL_ADD"), Pick("R001")))
        ' COMM_ADDFROMSEMI is clicked on the page, not on the window.
        Assert.Empty(WithDialogs(Function() ItemTests.Click(page, "COMM_ADDFROMSEMI"), Pick("Z001")))
        Assert.Equal({"浆砌石|100m3"}, Lines(f, "SELECT Name, Unit FROM dbo.AppendRation WHERE AppendRationCode = 'B002'"))
        ' Ordering by GljId gives the order of insertion: the resource line first, then the
        ' semi-price line, with GljType 1 and 16 as written.
        Assert.Equal({"R001|工时|1", "Z001|m3|16"}, Lines(f, "SELECT DetailCode, Unit, GljType FROM dbo.AppendRationDetail WHERE AppendRationCode = 'B002' ORDER BY GljId"))
        ItemTests.Close(f)
    End Sub

    ''' <summary>
    ''' Adds the project's supplementary ration of the code in RationDlg (its 补充定额 tab, which the
    ''' licence does not filter) and presses OK.
    ''' </summary>
    Private Shared Function AddSupplementary(ByVal code As String) As Action(Of Form)
        Return Sub(d As Form)
                   Choose(d, "m_GridAdded", code)
                   Dim grid As Control = d.Controls.Find("m_GridAdded", True)(0)
                   ' The double click picks the row the way a user would. The dialog's OK handler
                   ' is then called directly, because the button is not yet enabled.
                   GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, New Object() {EventArgs.Empty})
                   ' OK is enabled only on the next idle pass.
                   d.GetType().GetMethod("ButtonOk_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(d, New Object() {Nothing, Nothing})
               End Sub
    End Function

    <Fact>
    Public Sub SemiPriceGetsARationWithItsLinesWhichMoveAndItsUseIsFound()
        Dim f As FormItem = ItemTests.Open(SourceProject())
        Dim page As Control = CType(ItemTests.Show(f, "PageSemiPrice"), Control)
        ' R901 is a new semi price. Choosing it on the next line makes the ration dialog act on
        ' it.
        Assert.Empty(WithDialogs(Function() ItemTests.Click(f, "COMM_ADD"), Save("VEditBoxGljCode", "R901", "VEditBoxName", "砂浆M10")))
        Choose(page, "m_GridPrice", "R901")
        ' 添加定额 as COMM_ADDRATION_Click does, up to the semi-price compute that follows it.
        Dim helper As Func(Of String, GridDataHelper) = Function(name) CType(page.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(page), GridDataHelper)
        Dim dlg As New RationDlg(helper("m_HelperRation"), helper("m_HelperDetail"), f, True, False, "")
        ' ShowDialog runs inside CloseAll, so any message box is gathered while the timer answers
        ' the RationDlg.
        Assert.Empty(WithDialogs(Function() MessageBoxes.CloseAll(Sub() Assert.Equal(DialogResult.OK, dlg.ShowDialog())), AddSupplementary("B001")))
        ' These are the two steps the page command runs after its dialog: renumber the detail
        ' order, then refresh the page.
        CType(helper("m_HelperDetail").Data, ProjSemiRationDetail).UpdateOrder()
        CType(page, IPageControls).XRefresh()
        ' The ration is copied from the project's B001 and marked {补} in its memo.
        Assert.Equal({"B001|补充定额|m3|{补}"}, Lines(f, "SELECT RationCode, Name, Unit, Memo FROM dbo.ProjSemiRation WHERE PriceCode = 'R901'"))
        ' The ration's line, then one more added after it and moved up: the two swap their order.
        Assert.Empty(WithDialogs(Function() ItemTests.Click(f, "COMM_DETAIL_ADD"), Pick("R001")))
        ' C001 with amount 0.5 came in with B001's own detail line. R001 was added afterwards with
        ' amount 0.
        Assert.Equal({"C001|t|300.0000|0.5000", "R001|工时|12.5000|0.0000"}, Lines(f, "SELECT D.GljCode, D.Unit, D.Price, D.NewAmount FROM dbo.ProjSemiRationDetail D, dbo.ProjSemiRation R WHERE D.RationID = R.RationID AND R.PriceCode = 'R901' ORDER BY D.GljID"))
        Choose(page, "m_GridDetail", "R001", 2)
        ' The up command runs on the current detail row, R001, and its line then takes the lower
        ' SmallOrder.
        ItemTests.Click(page, "COMM_UP")
        Assert.Equal({"R001|2", "C001|3"}, Lines(f, "SELECT D.GljCode, D.SmallOrder FROM dbo.ProjSemiRationDetail D, dbo.ProjSemiRation R WHERE D.RationID = R.RationID AND R.PriceCode = 'R901' ORDER BY D.SmallOrder"))
        ' Used by the unit price 1 (through its ration): 在清单或单价中查找 lists it.
        SqlHelper.ExecuteNonQuery(f.TheItem.Connection, CommandType.Text, "INSERT dbo.ProjRationDetail (RationID, GljCode, Unit, NewAmount, Team, CalState) VALUES (1, 'R901', 'm3', 1, '', 1)")
        Choose(page, "m_GridPrice", "R901")
        ItemTests.Click(page, "COMM_FINDINPROJ")
        ' The find window is not modal, so it is taken from the open forms. Exactly one must be
        ' open.
        Dim found As Form = Application.OpenForms.OfType(Of FindMateInProj)().Single()
        ' Choose asserts that price code 1 is listed, in the column after the first two non-fixed
        ' ones.
        Choose(found, "m_GridPrice", "1", 2)
        found.Close()
        ' A remark {C001} on a semi price gives that material its price.
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = CType(page.Controls.Find("m_GridPrice", True)(0), C1.Win.C1FlexGrid.C1FlexGrid)
        Choose(page, "m_GridPrice", "Z001")
        ' The edit is made in the column 11 places after the fixed ones. FinishEditing commits it,
        ' which sets off the price update.
        grid.StartEditing(grid.Row, grid.Cols.Fixed + 11)
        grid.Editor.Text = "{C001}"
        grid.FinishEditing()
        ' C001 was 300 in the material prices. After the remark it holds Z001's price, 50.
        Assert.Equal({"50.0000"}, Lines(f, "SELECT Price FROM dbo.PriceMaterial WHERE MaterialCode = 'C001'"))
        ItemTests.Close(f)
    End Sub

    <Fact>
    Public Sub MixPricesComeFromTheLibraryOrAreAddedAndTheirUseIsFound()
        Dim library As Integer = FoundationTests.NewLibrary()
        ' The mix and its one detail line go straight into the foundation database, under the new
        ' library id passed as a parameter.
        SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text,
            "INSERT dbo.GljAssort (RationSort, GljCode, Name, Unit, Price) VALUES (@RationSort, 'H101', '混凝土C25', 'm3', 260) " &
            "INSERT dbo.GljAssortDetail (RationSort, AssortCode, DetailCode, Unit, Amount) VALUES (@RationSort, 'H101', 'C001', 't', 0.35)", New SqlParameter("@RationSort", library))
        Dim dbName As String = SourceProject()
        ' The project is moved onto that library, so the picker built from its RationSort lists
        ' H101.
        SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, String.Format("UPDATE [{0}].dbo.ItemSetup SET RationSort = {1}", dbName, library))
        Dim f As FormItem = ItemTests.Open(dbName)
        Dim page As Control = CType(ItemTests.Show(f, "PageAssort"), Control)
        ' 从定额选择 as COMM_SEL_RATION_Click does, up to the mix-price compute that follows it.
        Dim dlg As New AssortListDlg(f.TheItem.TheProperty.RationSort)
        Assert.Empty(WithDialogs(Function() MessageBoxes.CloseAll(Sub() Assert.Equal(DialogResult.OK, dlg.ShowDialog())),
                                 Sub(d)
                                     Choose(d, "", "H101", 1)
                                     Dim list As C1.Win.C1FlexGrid.C1FlexGrid = d.Controls.OfType(Of C1.Win.C1FlexGrid.C1FlexGrid)().First()
                                     ' Ticking the cell in the first non-fixed column marks H101
                                     ' as selected before OK is pressed.
                                     list(list.Row, list.Cols.Fixed) = True
                                     Press(d, "确定")
                                 End Sub))
        ' ImportsRation returns the number of mixes brought in, here 1, with name, unit, price and
        ' detail amounts copied.
        Assert.Equal(1, New PriceAssort(f.TheItem.Connection).ImportsRation(dlg.SelectedCodes, f.TheItem.TheProperty.RationSort))
        Assert.Equal({"混凝土C25|m3|260.0000"}, Lines(f, "SELECT Name, Unit, Price FROM dbo.PriceAssort WHERE AssortCode = 'H101'"))
        Assert.Equal({"C001|t|0.3500"}, Lines(f, "SELECT DetailCode, Unit, NewAmount FROM dbo.PriceAssortDetail WHERE AssortCode = 'H101'"))
        ' Taken again, the mix already there is skipped.
        Assert.Equal(0, New PriceAssort(f.TheItem.Connection).ImportsRation(dlg.SelectedCodes, f.TheItem.TheProperty.RationSort))
        ' A mix can also be added by hand through the insert dialog, with no library row behind
        ' it.
        Assert.Empty(WithDialogs(Function() ItemTests.Click(f, "COMM_ADD"), Save("VEditBoxGljCode", "H102", "VEditBoxName", "砂浆M7.5")))
        Assert.Equal({"砂浆M7.5"}, Lines(f, "SELECT Name FROM dbo.PriceAssort WHERE AssortCode = 'H102'"))
        ' Used by the unit price 1 (through its ration): 在清单或单价中查找 lists it.
        SqlHelper.ExecuteNonQuery(f.TheItem.Connection, CommandType.Text, "INSERT dbo.ProjRationDetail (RationID, GljCode, Unit, NewAmount, Team, CalState) VALUES (1, 'H001', 'm3', 1, '', 1)")
        Choose(page, "m_GridAssort", "H001")
        ItemTests.Click(page, "COMM_FINDINPROJ")
        Dim found As Form = Application.OpenForms.OfType(Of FindMateInProj)().Single()
        Choose(found, "m_GridPrice", "1", 2)
        found.Close()
        ItemTests.Close(f)
    End Sub

    <Fact>
    Public Sub MaintenancePageOpensAndStaysLockedForAWrongPassword()
        ' The window opens on a new project that is not registered, which is all the maintenance
        ' page needs.
        Dim f As FormItem = ItemTests.Open(ModuleTests.NewProject())
        Dim page As Control = CType(ItemTests.Show(f, "PageTalrelia"), Control)
        Dim panel As Control = page.Controls.Find("Panel1", True)(0)
        ' The panel starts disabled. It is still disabled after the password is entered and the
        ' config button is pressed, so the wrong password unlocks nothing.
        Assert.False(panel.Enabled)
        page.Controls.Find("TextBoxPW", True)(0).Text = "admin"
        CType(page.Controls.Find("ButtonConfig", True)(0), Button).PerformClick()
        Assert.False(panel.Enabled)
        ItemTests.Close(f)
    End Sub
End Class
