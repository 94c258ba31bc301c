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
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
        Dim p As PropertyInfo = owner.GetType().GetProperty(name, flags)
        If p IsNot Nothing Then Return CType(p.GetValue(owner), T)
        Return CType(owner.GetType().GetField(name, flags).GetValue(owner), T)
    End Function

    ''' <summary>
    ''' Until disposed, acts on the first dialog of type T that shows, as the user would.
    ''' </summary>
    Private Shared Function WhenShown(Of T As Form)(ByVal handle As Action(Of T)) As IDisposable
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim dlg As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(d) d.Visible)
                                   If dlg Is Nothing Then Return
                                   timer.Stop()
                                   handle(dlg)
                               End Sub
        timer.Start()
        Return timer
    End Function

    Private Shared Function Scalar(ByVal f As FormItem, ByVal sql As String, ByVal ParamArray ps() As SqlParameter) As Object
        Return SqlHelper.ExecuteScalar(f.TheItem.Connection, CommandType.Text, sql, ps)
    End Function

    ''' <summary>
    ''' A fee template of the foundation (tblFeeSort) under a new ration library: one category of
    ''' type 1 holding the items given as name/calculation-base pairs. Gives the library's id.
    ''' </summary>
    Private Shared Function FeeTemplate(ByVal category As String, ByVal ParamArray items() As String) As Integer
        Dim rationSort As Integer = New Random().Next(1000, 1000000)
        SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, "INSERT dbo.tblFeeSort (RationSort, Name, Memo) VALUES (@R, @N, '')",
                                  New SqlParameter("@R", rationSort), New SqlParameter("@N", "模板" & rationSort))
        Dim sort As DataRow = FoundationTests.Add(New FetchFeeSort(rationSort), FetchFeeSort.ColFeeSort, category, FetchFeeSort.ColCalFormula, "{" & items(items.Length - 2) & "}", FetchFeeSort.ColFeeSortType, 1)
        Dim fees As New FetchFee(sort(FetchFeeSort.ColFeeSortID))
        For i As Integer = 0 To items.Length - 1 Step 2
            FoundationTests.Add(fees, FetchFee.ColTreeCode, (i \ 2 + 1).ToString("0000"), FetchFee.ColName, items(i), FetchFee.ColUnit, "%", FetchFee.ColCalBase, items(i + 1))
        Next
        Return rationSort
    End Function

    ''' <summary>
    ''' Ticks the template of the given library in the picking dialog and presses OK.
    ''' </summary>
    Private Shared Sub PickTemplate(ByVal dlg As FeesortAdd, ByVal rationSort As Integer)
        Dim grid As C1FlexGrid = Member(Of C1FlexGrid)(dlg, "m_GridSort")
        Dim r As Integer = grid.FindRow(rationSort.ToString(), grid.Rows.Fixed, 2, False, True, False)
        grid(r, 1) = True
        Member(Of Button)(dlg, "btnOK").PerformClick()
    End Sub

    <Fact>
    Public Sub FeeCategoryIsAddedUnderTheNameTypedAndAnEmptyNameAddsNone()
        Dim f As FormItem = ItemTests.Open(ModuleTests.NewProject())
        ItemTests.Show(f, "PagePriceFee")
        Assert.Empty(ItemTests.Click(f, "COMM_ADD", "土方工程"))
        Assert.Equal(1, CInt(Scalar(f, "SELECT COUNT(*) FROM dbo.ItemFetchFeeSort WHERE FeeSort = '土方工程'")))
        Dim count As Integer = ItemTests.Count(f.TheItem.DBName, "ItemFetchFeeSort")
        Assert.Empty(ItemTests.Click(f, "COMM_ADD", ""))
        Assert.Equal(count, ItemTests.Count(f.TheItem.DBName, "ItemFetchFeeSort"))
        ItemTests.Close(f)
    End Sub

    <Fact>
    Public Sub FeeTemplateFromTheFoundationReplacesTheCategoriesWithItsOwnAndTheirItems()
        Dim rationSort As Integer = FeeTemplate("石方工程", "直接费", "{人工费}+{材料费}", "间接费", "直接费", "合计", "直接费+间接费")
        Dim f As FormItem = ItemTests.Open(ModuleTests.NewProject())
        Dim page As PFeeCtr = CType(ItemTests.Show(f, "PagePriceFee"), PFeeCtr)
        ItemTests.Click(f, "COMM_ADD", "旧类别")
        ' Replace, and delete the current categories: two questions answered Yes.
        Using WhenShown(Of FeesortAdd)(Sub(d) PickTemplate(d, rationSort))
            Assert.Equal(2, ItemTests.ClickAnswering(DialogResult.Yes, page, "COMM_ADDOTHER").Count)
        End Using
        Assert.Equal("石方工程", Scalar(f, "SELECT FeeSort FROM dbo.ItemFetchFeeSort"))
        Assert.Equal(3, ItemTests.Count(f.TheItem.DBName, "ItemFetchFee"))
        ' The page shows the loaded category and its items.
        Dim sorts As C1FlexGrid = Member(Of C1FlexGrid)(page, "m_GridSort")
        Assert.Equal("石方工程", sorts(sorts.Rows.Fixed, sorts.Cols.Fixed + 1))
        Assert.Equal(3, Member(Of C1FlexGrid)(page, "m_GridTree").Rows.Count - 1)
        ' Closing the dialog without a choice changes nothing.
        Using WhenShown(Of FeesortAdd)(Sub(d) Member(Of Button)(d, "btnCancel").PerformClick())
            Assert.Empty(ItemTests.Click(page, "COMM_ADDOTHER"))
        End Using
        Assert.Equal(1, ItemTests.Count(f.TheItem.DBName, "ItemFetchFeeSort"))
        ItemTests.Close(f)
    End Sub
End Class
