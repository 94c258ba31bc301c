Imports System.Reflection
Imports C1.Win.C1FlexGrid

''' <summary>
''' The jobs of the report page itself (013 PReport): the list, its order and print settings, options, batch making,
''' printing and export.
''' </summary>
Public Class ReportPageTests
    Private Shared Function Grid(ByVal p As PReport) As C1FlexGrid
        Return CType(BillTests.Member(p, "m_Flex"), C1FlexGrid)
    End Function

    ''' <summary>Clicks a command of the page as its toolbar link does.</summary>
    Private Shared Sub Run(ByVal p As PReport, ByVal command As String)
        Dim cmd As C1.Win.C1Command.C1Command = CType(BillTests.Member(p, command), C1.Win.C1Command.C1Command)
        GetType(C1.Win.C1Command.C1Command).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(cmd, New Object() {Nothing})
    End Sub

    ''' <summary>A left click on the report's name in the list, which makes it the current report.</summary>
    Private Shared Sub Pick(ByVal p As PReport, ByVal name As String)
        Dim list As C1FlexGrid = Grid(p)
        list.Row = list.FindRow(name, list.Rows.Fixed, 1, True, True, False)
        list.Col = 1
        p.GetType().GetMethod("m_Flex_MouseUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(p, New Object() {list, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)})
    End Sub

    ''' <summary>Answers a save dialog with the file, as typed into its name box.</summary>
    Private Shared Function SaveAs(ByVal file As String) As Action(Of Form)
        Return Sub(d) ItemFilesTests.PickFile(d.GetType().GetFields(BindingFlags.NonPublic Or BindingFlags.Instance).Select(Function(x) x.GetValue(d)).OfType(Of FileDialog)().First(), file)(d)
    End Function

    Private Shared Function Names(ByVal list As C1FlexGrid) As String()
        Return Enumerable.Range(list.Rows.Fixed, list.Rows.Count - list.Rows.Fixed).Select(Function(r) CStr(list(r, 1))).ToArray()
    End Function

    Private Shared Function Setting(ByVal f As FormItem, ByVal name As String) As String
        Dim r As DataRow = SqlHelper.ExecuteDataset(f.TheItem.Connection, CommandType.Text, "SELECT SmallOrder, IsPrint, PageBeginID, exportFileName FROM dbo.ItemReports WHERE Name = N'" & name & "'").Tables(0).Rows(0)
        Return String.Join(" ", r.ItemArray.Select(Function(v) Convert.ToString(v)))
    End Function

    <Fact>
    Public Sub ReportsAreListedMovedAndTheirPrintSettingsKept()
        Dim f As FormItem = ReportTests.Open()
        Dim p As PReport = ReportTests.Page(f)
        Dim list As C1FlexGrid = Grid(p)
        ' Every report class of the plug-ins, in SmallOrder order.
        Dim before As String() = Names(list)
        Assert.Equal(73, before.Length)
        ' 下移 swaps the first two, and their orders in ItemReports.
        Dim secondOrder As String = Setting(f, before(1)).Split(" "c)(0)
        list.Row = 1
        ItemTests.Click(p, "COMM_DOWN")
        Assert.Equal({before(1), before(0)}, Names(list).Take(2).ToArray())
        Assert.Equal(2, list.Row)
        ' 打印 off, 表前空页数 2 and 打印表页 "1,2" for the moved report are written at once.
        GetType(C1FlexGrid).GetMethod("ToggleCheck", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(list, New Object() {2, 2})
        list.StartEditing(2, 4) : list.Editor.Text = "2" : list.FinishEditing()
        list.StartEditing(2, 6) : list.Editor.Text = "1,2" : list.FinishEditing()
        Assert.Equal(secondOrder & " False 2 1,2", Setting(f, before(0)))
        ' 上移 on the first row does nothing. Built again, the tree (全部报表) shows every report under its group with its
        ' settings, and the flat list only those printed, in their order.
        list.Row = 1
        ItemTests.Click(p, "COMM_UP")
        Dim showAll As CheckBox = CType(BillTests.Member(p, "CkbShowAll"), CheckBox)
        showAll.Checked = True
        Dim row As Integer = list.FindRow(before(0), 1, 1, True, True, False)
        Assert.Equal({"单价分析表", before(0)}, {CStr(list(list.Rows(row).Node.GetNode(NodeTypeEnum.Parent).Row.Index, 1)), CStr(list(row, 1))})
        Assert.Equal({False, "2", "1,2"}, {list(row, 2), CStr(list(row, 4)), list(row, 6)})
        showAll.Checked = False
        Assert.Equal(before(1), Names(list)(0))
        Assert.DoesNotContain(before(0), Names(list))
        ItemTests.Close(f)
    End Sub

    ''' <summary>B04's format dialog shows the saved end rows, fields 8 and 9 of its ten, as the report reads them.</summary>
    <Fact>
    Public Sub FormatDialogShowsTheSavedEndRows()
        Dim f As FormItem = ReportTests.Open()
        Dim p As PReport = ReportTests.Page(f)
        Const name As String = "B04、价差明细"
        ReportTests.SaveOption(f, name, "0@0@10@@0@0@0@1@0@1")
        Pick(p, name)
        Dim ends As String = ""
        ReportTests.WithDialogs(Sub() Run(p, "COMM_OPTION"), Sub(d)
                                                               ends = CType(BillTests.Member(d, "CkbTotalEnd"), CheckBox).Checked & "," & CType(BillTests.Member(d, "CkbPriceEnd"), CheckBox).Checked
                                                               ReportTests.Accept(d)
                                                           End Sub, DialogResult.No)
        ItemTests.Close(f)
        Assert.Equal("False,True", ends)
    End Sub

    <Fact>
    Public Sub ReportOptionsAreSetFromThePageAndKept()
        Dim f As FormItem = ReportTests.Open()
        Dim p As PReport = ReportTests.Page(f)
        Const name As String = "D03、施工机械台(组)班(时)费用计算表"
        Pick(p, name)
        ' 选项 of the machine table: way 2 is stored for the report, and the rebuild it then offers is declined.
        Dim way As Integer = 0
        Dim choose As Action(Of Form) = Sub(d)
                                            way = {"RadioButton1", "RadioButton2", "RadioButton3"}.ToList().FindIndex(Function(b) CType(BillTests.Member(d, b), RadioButton).Checked) + 1
                                            CType(BillTests.Member(d, "RadioButton2"), RadioButton).Checked = True
                                            ReportTests.Accept(d)
                                        End Sub
        Assert.Equal({"确认"}, ReportTests.WithDialogs(Sub() Run(p, "COMM_OPTION"), choose, DialogResult.No))
        Assert.Equal(1, CInt(SqlHelper.ExecuteScalar(f.TheItem.Connection, CommandType.Text, "SELECT COUNT(*) FROM dbo.ItemReports WHERE OptionObject IS NOT NULL AND Name = N'" & name & "'")))
        ' Opened again it shows way 2; left as it is, nothing changed and no rebuild is offered.
        Assert.Empty(ReportTests.WithDialogs(Sub() Run(p, "COMM_OPTION"), choose, DialogResult.No))
        Assert.Equal(2, way)
        ItemTests.Close(f)
    End Sub

    <Fact>
    Public Sub BatchMakesEachReportMarkedForPrintingWhichIsThenPrintedAndExported()
        Dim f As FormItem = ReportTests.Open()
        Const name As String = "D01-1、人工单价表"
        SqlHelper.ExecuteNonQuery(f.TheItem.Connection, CommandType.Text, "UPDATE dbo.ItemReports SET IsPrint = 0 WHERE Name <> N'" & name & "'")
        Dim p As PReport = ReportTests.Page(f)
        Dim showAll As CheckBox = CType(BillTests.Member(p, "CkbShowAll"), CheckBox)
        showAll.Checked = True
        showAll.Checked = False
        Assert.Equal({name}, Names(Grid(p)))
        ' 批量生成 makes it into the project's copy and counts its pages.
        ReportTests.WithDialogs(Sub() CType(BillTests.Member(p, "BtnCreateBatch"), Button).PerformClick())
        Dim copy As String = CStr(SqlHelper.ExecuteScalar(f.TheItem.Connection, CommandType.Text, "SELECT TempDataFile FROM dbo.ItemReports WHERE PageSum = 1 AND Name = N'" & name & "'"))
        Assert.Contains("= R001", IO.File.ReadAllText(copy))
        Assert.Equal(1, CInt(Grid(p)(1, 3)))
        ' 批量打印 lists it as made and prints it; 批量导出 gathers its sheet and exports it to an .xls.
        Dim seen As New List(Of String)
        Dim xls As String = IO.Path.Combine(IO.Path.GetTempPath(), f.TheItem.DBName & ".xls")
        ReportTests.WithDialogs(Sub() CType(BillTests.Member(p, "btnPrint"), Button).PerformClick(),
                                Sub(d)
                                    Dim g As C1FlexGrid = CType(BillTests.Member(d, "m_Grid"), C1FlexGrid)
                                    seen.Add(g(1, 2).ToString & " " & g(1, 1).ToString)
                                    CType(BillTests.Member(d, "ButtonPrint"), Button).PerformClick()
                                End Sub)
        ReportTests.WithDialogs(Sub() CType(BillTests.Member(p, "btnExportbatch"), Button).PerformClick(),
                                Sub(d)
                                    If TypeOf d Is frmCellBatchExport Then
                                        seen.Add(ReportTests.Text(CType(BillTests.Member(d, "m_Grid"), AxCELL50Lib.AxCell)).Split(CChar(vbLf))(3))
                                        ' Clicked after this tick, so the save dialog it opens is answered too.
                                        d.BeginInvoke(New Action(AddressOf CType(BillTests.Member(d, "btnOK"), Button).PerformClick))
                                    Else
                                        SaveAs(xls)(d)
                                    End If
                                End Sub)
        Assert.Equal({name & " True", "1|R001|工长|工时|10.00"}, seen)
        Assert.Contains("工长", IO.File.ReadAllText(xls))
        ' 另存为 exports the report shown.
        Dim one As String = IO.Path.ChangeExtension(copy, ".xls")
        ReportTests.WithDialogs(Sub() Run(p, "COMM_SAVEAS"), SaveAs(one))
        Assert.Contains("人工单价表", IO.File.ReadAllText(one))
        ItemTests.Close(f)
    End Sub

    <Fact>
    Public Sub OrderAndPrintMarksAreTakenFromAnotherProject()
        Const name As String = "D01-1、人工单价表"
        Dim other As String = ModuleTests.NewProject()
        DBUtility.TalreliaMasterDetailNew(other, DBUtility.GetDataDir(), "报表" & other.Substring(4, 8), 0, FoundationConnstr.UserName, CanDoEnum.AllEnum)
        SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, "UPDATE " & other & ".dbo.ItemReports SET SmallOrder = 0 WHERE Name = N'" & name & "'")
        Dim f As FormItem = ReportTests.Open()
        SqlHelper.ExecuteNonQuery(f.TheItem.Connection, CommandType.Text, "UPDATE dbo.ItemReports SET IsPrint = 0 WHERE Name = N'" & name & "'")
        Dim p As PReport = ReportTests.Page(f)
        ' 引用同类项目报表列表: the chosen project's order, and its print mark where this one has none.
        ReportTests.WithDialogs(Sub() Run(p, "COMM_ListManage"), Sub(d)
                                                                    Dim g As C1FlexGrid = CType(BillTests.Member(d, "ItemListGrid"), C1FlexGrid)
                                                                    g.Row = Enumerable.Range(1, g.Rows.Count - 1).First(Function(r) CStr(g.Rows(r).UserData) = other)
                                                                    d.GetType().GetMethod("ItemListGrid_DoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(d, New Object() {g, EventArgs.Empty})
                                                                End Sub)
        Assert.Equal(name, Names(Grid(p))(0))
        ItemTests.Close(f)
    End Sub
End Class
