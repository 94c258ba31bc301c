Imports System.Reflection
Imports C1.Win.C1Command
Imports C1.Win.C1FlexGrid

''' <summary>
''' The bill of quantities page (013 PPriceCtr) in the project window: lists, their rows, unit prices,
''' rations and their resource details, through the page's commands and dialogs.
''' </summary>
Public Class BillTests
    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance

    ''' <summary>A member of a page or dialog (a field, or the property of a WithEvents field).</summary>
    Friend Shared Function Member(ByVal o As Object, ByVal name As String) As Object
        Dim p As PropertyInfo = o.GetType().GetProperty(name, Flags)
        If p IsNot Nothing Then Return p.GetValue(o)
        Return o.GetType().GetField(name, Flags).GetValue(o)
    End Function

    Private Shared Function Grid(ByVal page As PPriceCtr, ByVal name As String) As C1FlexGrid
        Return CType(Member(page, name), C1FlexGrid)
    End Function

    ''' <summary>
    ''' Clicks a command of the page or window; each dialog of type T that opens is handed to fill (which
    ''' closes it); message boxes get answer. Gives the message boxes' captions.
    ''' </summary>
    Private Shared Function Drive(Of T As Form)(ByVal owner As Object, ByVal command As String, ByVal fill As Action(Of T), Optional ByVal answer As DialogResult = DialogResult.No) As List(Of String)
        Dim cmd As C1Command = CType(Member(owner, command), C1Command)
        Return Drive(Sub() GetType(C1Command).GetMethod("OnClick", Flags).Invoke(cmd, New Object() {Nothing}), fill, answer)
    End Function

    Private Shared Function Drive(Of T As Form)(ByVal run As Action, ByVal fill As Action(Of T), Optional ByVal answer As DialogResult = DialogResult.No) As List(Of String)
        Dim seen As New List(Of Form)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                       If TypeOf f Is T AndAlso f.Visible AndAlso f.Modal AndAlso Not seen.Contains(f) Then
                                           seen.Add(f)
                                           fill(CType(f, T))
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            Return MessageBoxes.CloseAll(run, answer)
        Finally
            timer.Dispose()
        End Try
    End Function

    Private Shared Function Answer(ByVal owner As Object, ByVal command As String, ByVal result As DialogResult) As List(Of String)
        Return Drive(Of Form)(owner, command, Sub(d) d.Tag = d.Tag, result)
    End Function

    Private Shared Sub Press(ByVal dlg As Form, ByVal button As String)
        CType(Member(dlg, button), Button).PerformClick()
    End Sub

    ''' <summary>Types text into a cell as the grid's editor does: BeforeEdit, ValidateEdit, AfterEdit; False when refused.</summary>
    Private Shared Function Edit(ByVal g As C1FlexGrid, ByVal row As Integer, ByVal col As Integer, ByVal text As String) As Boolean
        If Not g.StartEditing(row, col) Then Return False
        g.Editor.Text = text
        g.FinishEditing()
        Return True
    End Function

    ''' <summary>A click on a check box cell.</summary>
    Private Shared Sub Toggle(ByVal g As C1FlexGrid, ByVal row As Integer, ByVal col As Integer)
        GetType(C1FlexGrid).GetMethod("ToggleCheck", Flags).Invoke(g, New Object() {row, col})
    End Sub

    Private Shared Function Count(ByVal f As FormItem, ByVal table As String, Optional ByVal where As String = "1 = 1") As Integer
        Return Convert.ToInt32(SqlHelper.ExecuteScalar(f.TheItem.Connection, CommandType.Text, "SELECT COUNT(*) FROM dbo." & table & " WHERE " & where))
    End Function

    ''' <summary>A project open on the bill page.</summary>
    Private Shared Function OpenBill(ByRef f As FormItem) As PPriceCtr
        f = ItemTests.Open(ModuleTests.NewProject())
        Return CType(ItemTests.Show(f, "PagePrice"), PPriceCtr)
    End Function

    ''' <summary>Job 14: a new list through NewListDlg, with its first row.</summary>
    Private Shared Sub AddList(ByVal page As PPriceCtr, ByVal name As String)
        Drive(Of NewListDlg)(page, "COMM_LISTADD", Sub(d)
                                                       CType(Member(d, "TextBoxCode"), TextBox).Text = "1"
                                                       CType(Member(d, "TextBoxName"), TextBox).Text = name
                                                       CType(Member(d, "CheckBoxIsFixture"), CheckBox).Checked = True
                                                       Press(d, "ButtonOk")
                                                   End Sub)
    End Sub

    <Fact>
    Public Sub ListIsMadeWithAFirstRowAndDeletedInListManagement()
        Dim f As FormItem = Nothing
        Dim page As PPriceCtr = OpenBill(f)
        ' A list needs a name: the dialog says so and stays; cancelled, nothing is made.
        Assert.Equal({"提示"}, Drive(Of NewListDlg)(page, "COMM_LISTADD", Sub(d)
                                                                             Press(d, "ButtonOk")
                                                                             Press(d, "ButtonCancel")
                                                                         End Sub))
        Assert.Equal(0, Count(f, "ProjTableSort"))
        AddList(page, "建筑工程")
        Assert.Equal(1, Count(f, "ProjTableSort", "SortName = '建筑工程' AND IsFixture = 1"))
        Assert.Equal(1, Count(f, "ProjTable"))
        Dim combo As ComboBox = CType(Member(page, "COMBO_LIST"), ComboBox)
        Assert.Equal("建筑工程", CType(combo.SelectedItem, PPriceCtr.CListSort).Row(4))
        Assert.Equal(2, Grid(page, "m_GridList").Rows.Count)
        ' Job 15: in the list management a second list moves up, and the first is deleted with its rows.
        AddList(page, "安装工程")
        Assert.Equal({"建筑工程", "安装工程"}, combo.Items.Cast(Of PPriceCtr.CListSort)().Select(Function(l) l.Name).ToArray())
        Drive(Of ListMangeDlg)(page, "COMM_LISTMANAGE", Sub(d)
                                                            Dim g As C1FlexGrid = CType(Member(d, "m_Grid"), C1FlexGrid)
                                                            g.Row = 2
                                                            Press(d, "ButtonUp")
                                                            g.Row = 2
                                                            Press(d, "ButtonDelete")
                                                            Press(d, "ButtonClose")
                                                        End Sub, DialogResult.OK)
        Assert.Equal(0, Count(f, "ProjTableSort", "SortName = '建筑工程'"))
        Assert.Equal(1, Count(f, "ProjTable"))
        Assert.Equal({"安装工程"}, combo.Items.Cast(Of PPriceCtr.CListSort)().Select(Function(l) l.Name).ToArray())
        ItemTests.Close(f)
    End Sub

    Private Shared Function Codes(ByVal f As FormItem) As String
        Dim t As DataTable = SqlHelper.ExecuteDataset(f.TheItem.Connection, CommandType.Text, "SELECT TreeID, TreeCode FROM dbo.ProjTable ORDER BY TreeCode").Tables(0)
        Return String.Join(" ", t.Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString & ":" & r(1).ToString))
    End Function

    <Fact>
    Public Sub TreeEditsInsertMoveIndentAndDeleteListRows()
        Dim f As FormItem = Nothing
        Dim page As PPriceCtr = OpenBill(f)
        AddList(page, "建筑工程")
        Assert.Equal("1:0001", Codes(f))
        ItemTests.Click(f, "COMM_INSERT_SUBFIRST")
        Assert.Equal("1:0001 2:00010001", Codes(f))
        ItemTests.Click(f, "COMM_INSERT_BROTHERFIRST")
        Assert.Equal("1:0001 3:00010001 2:00010002", Codes(f))
        ItemTests.Click(f, "COMM_MOVEDOWN")
        Assert.Equal("1:0001 2:00010001 3:00010002", Codes(f))
        ItemTests.Click(f, "COMM_MOVERIGHT")
        Assert.Equal("1:0001 2:00010001 3:000100010001", Codes(f))
        ItemTests.Click(f, "COMM_MOVELEFT")
        Assert.Equal("1:0001 2:00010001 3:00010002", Codes(f))
        Assert.Equal(4, Grid(page, "m_GridList").Rows.Count)
        ' Expand level: all levels, then the top level only.
        ItemTests.Click(f, "COMM_TREELEVEL")
        Dim shown As Integer = page.XTreeHelper.ShowLevel
        ItemTests.Click(f, "COMM_TREELEVEL")
        Assert.NotEqual(shown, page.XTreeHelper.ShowLevel)
        ' Deleting a node asks first; No keeps it.
        Answer(f, "COMM_DELETE_NODE", DialogResult.No)
        Assert.Equal(3, Count(f, "ProjTable"))
        Grid(page, "m_GridList").Row = 1
        Answer(f, "COMM_DELETE_NODE", DialogResult.Yes)
        Assert.Equal(0, Count(f, "ProjTable"))
        ItemTests.Close(f)
    End Sub

    <Fact>
    Public Sub PricesAreAddedEditedLockedAndDeleted()
        Dim f As FormItem = Nothing
        Dim page As PPriceCtr = OpenBill(f)
        Dim g As C1FlexGrid = Grid(page, "m_GridPrice")
        ' Job 8 / 18: the window's add makes an empty price the user holds.
        Assert.Empty(ItemTests.Click(f, "COMM_ADD"))
        Assert.Empty(ItemTests.Click(f, "COMM_ADD"))
        Assert.Equal(3, g.Rows.Count)
        Assert.True(Edit(g, 1, g.Cols.Fixed + ProjPrice.ColPriceCode, "P001"))
        Assert.True(Edit(g, 1, g.Cols.Fixed + ProjPrice.ColName, "土方开挖"))
        Assert.Equal(1, Count(f, "ProjPrice", "PriceCode = 'P001' AND Name = '土方开挖'"))
        ' A refresh (here to the all-prices view) lets the user's prices go: they cannot be edited until locked again.
        ItemTests.Click(page, "COMM_SHOWPRICE_ALL")
        Assert.Equal(0, Count(f, "ProjPrice", "UserName = 'admin'"))
        Assert.False(Edit(g, 2, g.Cols.Fixed + ProjPrice.ColName, "x"))
        Toggle(g, 1, g.Cols.Fixed)
        Assert.Equal(1, Count(f, "ProjPrice", "PriceID = 1 AND UserName = 'admin'"))
        ' Another user takes it: locking it again is refused with a message.
        SqlHelper.ExecuteNonQuery(f.TheItem.Connection, CommandType.Text, "UPDATE dbo.ProjPrice SET UserName = 'other' WHERE PriceID = 2")
        Assert.Equal({"提示"}, MessageBoxes.CloseAll(Sub() Toggle(g, 2, g.Cols.Fixed)))
        Assert.Equal(CheckEnum.Unchecked, g.GetCellCheck(2, g.Cols.Fixed))
        ' The window's delete removes the selected price.
        g.Row = 1
        Answer(f, "COMM_DELETE", DialogResult.Yes)
        Assert.Equal(0, Count(f, "ProjPrice", "PriceID = 1"))
        ItemTests.Close(f)
    End Sub
    ''' <summary>Resources and a supplementary ration (B001: 2 工日 R001, 3 t M001) in the project.</summary>
    Private Shared Sub AddResources(ByVal f As FormItem)
        SqlHelper.ExecuteNonQuery(f.TheItem.Connection, CommandType.Text, _
            "INSERT dbo.PriceManual (ManualCode, Name, Unit, Price) VALUES ('R001', '工长', '工日', 12.5) " & _
            "INSERT dbo.PriceMaterial (MaterialCode, Name, Unit, Price) VALUES ('M001', '水泥', 't', 300) " & _
            "INSERT dbo.AppendRation VALUES ('B001', '土方开挖', 'tfkw', '100m3') " & _
            "INSERT dbo.AppendRationDetail (AppendRationCode, DetailCode, Unit, Amount, GljType) VALUES ('B001', 'R001', '工日', 2, 1) " & _
            "INSERT dbo.AppendRationDetail (AppendRationCode, DetailCode, Unit, Amount, GljType) VALUES ('B001', 'M001', 't', 3, 2)")
    End Sub

    ''' <summary>
    ''' Job 20 behind the dongle gate of the add-ration command: what it shows next, RationDlg, here
    ''' taking the supplementary ration B001.
    ''' </summary>
    Private Shared Sub AddRation(ByVal page As PPriceCtr, ByVal f As FormItem)
        Dim dlg As New RationDlg(CType(Member(page, "m_HelperRation"), GridDataHelper), CType(Member(page, "m_HelperDetail"), GridDataHelper), f, False, False, "")
        Drive(Of RationDlg)(Sub() Assert.Equal(DialogResult.OK, dlg.ShowDialog()), _
                            Sub(d)
                                Dim added As C1FlexGrid = CType(Member(d, "m_GridAdded"), C1FlexGrid)
                                added.Row = added.FindRow("B001", added.Rows.Fixed, added.Cols.Fixed, False)
                                d.GetType().GetMethod("InsertAppend", Flags).Invoke(d, Nothing)
                                ' OK is enabled on an idle pass once a ration is chosen.
                                Application.RaiseIdle(EventArgs.Empty)
                                Press(d, "ButtonOk")
                            End Sub)
        For Each load As String In {"LoadRation", "LoadDetail"}
            page.GetType().GetMethod(load, Flags).Invoke(page, New Object() {True})
        Next
    End Sub

    ''' <summary>A project on the bill page with one price, shown among all prices and locked by the user.</summary>
    Private Shared Function OpenPrice(ByRef f As FormItem) As PPriceCtr
        Dim page As PPriceCtr = OpenBill(f)
        AddResources(f)
        ItemTests.Click(f, "COMM_ADD")
        ItemTests.Click(page, "COMM_SHOWPRICE_ALL")
        Dim prices As C1FlexGrid = Grid(page, "m_GridPrice")
        Toggle(prices, 1, prices.Cols.Fixed)
        Return page
    End Function

    <Fact>
    Public Sub RationsAreAddedEditedAndDeleted()
        Dim f As FormItem = Nothing
        Dim page As PPriceCtr = OpenPrice(f)
        ' The add-ration command stays behind the key's version check (the stand-in key refuses).
        Assert.Equal({"提示"}, ItemTests.Click(page, "COMM_ADDRATION"))
        AddRation(page, f)
        Assert.Equal(1, Count(f, "ProjPriceAndRation", "PriceID = 1"))
        Assert.Equal(1, Count(f, "ProjRation", "RationCode = 'B001' AND Name = '土方开挖' AND UserName = 'admin'"))
        Assert.Equal(2, Count(f, "ProjRationDetail"))
        Dim rations As C1FlexGrid = Grid(page, "m_GridRation")
        Assert.Equal(2, rations.Rows.Count)
        Assert.Equal(3, Grid(page, "m_GridDetail").Rows.Count)
        ' A new empty ration.
        Assert.Empty(ItemTests.Click(page, "COMM_NEWRATION"))
        Assert.Equal(3, rations.Rows.Count)
        ' The quantity is refused while the price is locked, and taken once it is let go.
        Assert.False(Edit(rations, 1, rations.Cols.Fixed + ProjRation.ColChangeFormula, "2.5"))
        Dim prices As C1FlexGrid = Grid(page, "m_GridPrice")
        Toggle(prices, 1, prices.Cols.Fixed)
        Assert.True(Edit(rations, 1, rations.Cols.Fixed + ProjRation.ColChangeFormula, "2.5"))
        Assert.Equal(1, Count(f, "ProjPriceAndRation", "Amount = 2.5"))
        ' Deleted: the ration and its lines go.
        Toggle(prices, 1, prices.Cols.Fixed)
        rations.Row = 1
        Answer(page, "COMM_DELETERATION", DialogResult.Yes)
        Assert.Equal(0, Count(f, "ProjRation", "RationCode = 'B001'"))
        Assert.Equal(0, Count(f, "ProjRationDetail"))
        Assert.Equal(2, rations.Rows.Count)
        ItemTests.Close(f)
    End Sub
    ''' <summary>The ration's lines as the detail grid shows them: code × quantity.</summary>
    Private Shared Function Lines(ByVal page As PPriceCtr) As String
        Dim g As C1FlexGrid = Grid(page, "m_GridDetail")
        Return String.Join(" ", Enumerable.Range(g.Rows.Fixed, g.Rows.Count - g.Rows.Fixed).Select( _
            Function(r) g(r, g.Cols.Fixed + ProjRationDetail.ColGljCode).ToString & "×" & Convert.ToDecimal(g(r, g.Cols.Fixed + ProjRationDetail.ColNewAmount)).ToString("0.##")))
    End Function

    <Fact>
    Public Sub DetailsAreAddedEditedMovedReplacedCopiedDeletedAndRestored()
        Dim f As FormItem = Nothing
        Dim page As PPriceCtr = OpenPrice(f)
        AddRation(page, f)
        ' A refresh lets the price and its ration go; locking the price again takes both.
        ItemTests.Click(page, "COMM_SHOWPRICE_ALL")
        Assert.Equal(0, Count(f, "ProjRation", "UserName = 'admin'"))
        Dim prices As C1FlexGrid = Grid(page, "m_GridPrice")
        Toggle(prices, 1, prices.Cols.Fixed)
        Assert.Equal(1, Count(f, "ProjRation", "UserName = 'admin'"))
        Dim details As C1FlexGrid = Grid(page, "m_GridDetail")
        Assert.Equal("R001×2 M001×3", Lines(page))
        ' Job 13: a material line through DetailDlg.
        Drive(Of DetailDlg)(f, "COMM_DETAIL_ADD", Sub(d)
                                                      CType(Member(d, "ComboBoxKind"), ComboBox).SelectedIndex = 1
                                                      CType(Member(d, "m_Grid"), C1FlexGrid).Row = 1
                                                      Press(d, "ButtonOk")
                                                  End Sub)
        Assert.Equal(1, Count(f, "ProjRationDetail", "GljCode = 'M001' AND Unit = 't' AND Price = 300 AND GljSort = 2 AND RationID = 1 AND GljID = 3"))
        Assert.Equal(4, details.Rows.Count)
        ' Job 21: a factor on the labour line, then it moves below the cement.
        Assert.True(Edit(details, 1, details.Cols.Fixed + ProjRationDetail.ColChangeFormula, "1.5"))
        details.Row = 1
        ItemTests.Click(page, "COMM_DOWN")
        Assert.Equal(2, details.Row)
        Assert.Equal("M001×3 R001×3 M001×0", Lines(page))
        ' Replaced in this line only: the new cement line becomes labour.
        details.Row = 3
        Drive(Of DetailDlg)(f, "COMM_DETAIL_REPLACE", Sub(d)
                                                          CType(Member(d, "ComboBoxKind"), ComboBox).SelectedIndex = 0
                                                          CType(Member(d, "m_Grid"), C1FlexGrid).Row = 1
                                                          Press(d, "ButtonOk")
                                                      End Sub)
        Assert.Equal("M001×3 R001×3 R001×0", Lines(page))
        ' Job 8: the window's copy and paste repeat the selected line.
        details.Row = 1
        ItemTests.Click(f, "COMM_COPY")
        ItemTests.Click(f, "COMM_PASTE")
        Assert.Equal(2, Count(f, "ProjRationDetail", "GljCode = 'M001' AND NewAmount = 3 AND Symbol = 0"))
        ' Deleted lines are kept for the change log, where they are restored.
        details.Row = 1
        Answer(f, "COMM_DETAIL_DEL", DialogResult.Yes)
        Assert.Equal(1, Count(f, "ProjRationDetail", "GljCode = 'M001' AND NewAmount = 3 AND Symbol = 0"))
        Assert.Equal(4, details.Rows.Count)
        Drive(Of DetailLogDlg)(page, "COMM_LOG", Sub(d)
                                                     Dim tabs As TabControl = CType(Member(d, "TabControlLog"), TabControl)
                                                     Assert.Equal(1, CType(Member(d, "m_GridEdit"), C1FlexGrid).Rows.Count - 2)
                                                     tabs.SelectedIndex = 2
                                                     CType(Member(d, "m_GridDelete"), C1FlexGrid).Row = 1
                                                     Press(d, "ButtonRestore")
                                                     Press(d, "ButtonClose")
                                                 End Sub)
        Assert.Equal(0, Count(f, "ProjRationDetail", "Symbol = 4"))
        Assert.Equal(5, details.Rows.Count)
        ItemTests.Close(f)
    End Sub
    <Fact>
    Public Sub MixRatioOfALineIsReplacedAndRemembered()
        Dim c20 As String = "H" & Guid.NewGuid.ToString("N").Substring(0, 8), c25 As String = "H" & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim f As FormItem = Nothing
        Dim page As PPriceCtr = OpenPrice(f)
        SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, String.Format( _
            "INSERT WaterCostFoundation.dbo.GljAssort (RationSort, GljCode, Name, Unit) VALUES (0, '{0}', 'C20混凝土', 'm3') " & _
            "INSERT WaterCostFoundation.dbo.GljAssort (RationSort, GljCode, Name, Unit) VALUES (0, '{1}', 'C25混凝土', 'm3') " & _
            "INSERT WaterCostFoundation.dbo.GljAssortDetail VALUES (0, '{1}', 'M001', 't', 0.35)", c20, c25))
        SqlHelper.ExecuteNonQuery(f.TheItem.Connection, CommandType.Text, "INSERT dbo.AppendRationDetail (AppendRationCode, DetailCode, Unit, Amount, GljType) VALUES ('B001', '" & c20 & "', 'm3', 1.03, 2)")
        AddRation(page, f)
        Dim refused As List(Of String) = Drive(Of ReplaceAssort)(page, "COMM_RATION_REPLACEASSORT", Sub(d)
                                                                       ' The ration's one mix-ratio line, none chosen for it yet.
                                                                       Dim g As C1FlexGrid = CType(Member(d, "m_Grid"), C1FlexGrid)
                                                                       Assert.Equal(2, g.Rows.Count)
                                                                       Assert.Equal(c20, g(1, g.Cols.Fixed + ReplaceAssort.ColAssortCodeNow))
                                                                       Assert.Equal("C20混凝土", g(1, g.Cols.Fixed + ReplaceAssort.ColAssortNameNow))
                                                                       Assert.Equal(DBNull.Value, g(1, g.Cols.Fixed + ReplaceAssort.ColAssortCodeChange))
                                                                       g(1, g.Cols.Fixed + ReplaceAssort.ColIsSelect) = True
                                                                       ' A ticked line with no mix chosen is refused with a message, and the dialog stays open.
                                                                       Press(d, "ButtonOk")
                                                                       Assert.True(d.Visible)
                                                                       g(1, g.Cols.Fixed + ReplaceAssort.ColAssortCodeChange) = c25
                                                                       Press(d, "ButtonOk")
                                                                   End Sub)
        Assert.Single(refused)
        ' The line takes the new mix, which the project gets from the library with its lines; the choice is kept.
        Assert.Equal(1, Count(f, "ProjRationDetail", "GljCode = '" & c25 & "'"))
        Assert.Equal(0, Count(f, "ProjRationDetail", "GljCode = '" & c20 & "'"))
        Assert.Equal(1, Count(f, "PriceAssort", "AssortCode = '" & c25 & "' AND Name = 'C25混凝土'"))
        Assert.Equal(1, Count(f, "PriceAssortDetail", "AssortCode = '" & c25 & "' AND DetailCode = 'M001' AND NewAmount = 0.35"))
        Assert.Equal(1, Count(f, "ItemAssortChange", "RationSort = 0 AND RationCode = 'B001' AND AssortCode = '" & c20 & "' AND AssortCodeChange = '" & c25 & "'"))
        Assert.Equal(c25, Lines(page).Split(" "c)(2).Split("×"c)(0))
        ' The same ration in another price is offered the kept choice.
        ItemTests.Click(f, "COMM_ADD")
        Dim prices As C1FlexGrid = Grid(page, "m_GridPrice")
        prices.Row = 2
        SqlHelper.ExecuteNonQuery(f.TheItem.Connection, CommandType.Text, "DELETE dbo.ProjRationDetail WHERE GljCode = '" & c25 & "'")
        AddRation(page, f)
        Drive(Of ReplaceAssort)(page, "COMM_RATION_REPLACEASSORT", Sub(d)
                                                                       Dim g As C1FlexGrid = CType(Member(d, "m_Grid"), C1FlexGrid)
                                                                       Assert.Equal(c25, g(1, g.Cols.Fixed + ReplaceAssort.ColAssortCodeChange))
                                                                       Assert.Equal("C25混凝土", g(1, g.Cols.Fixed + ReplaceAssort.ColAssortNameChange))
                                                                       Press(d, "ButtonOk")
                                                                   End Sub)
        ItemTests.Close(f)
    End Sub
    <Fact>
    Public Sub PriceIsAppliedToAListRowAndCancelledAndRefusedOnSumRows()
        Dim f As FormItem = Nothing
        Dim page As PPriceCtr = OpenPrice(f)
        SqlHelper.ExecuteNonQuery(f.TheItem.Connection, CommandType.Text, "UPDATE dbo.ProjPrice SET PriceCode = 'P001', Unit = 'm3', Price = 12.5")
        page.XRefresh()
        AddList(page, "建筑工程")
        Dim list As C1FlexGrid = Grid(page, "m_GridList")
        list.Row = 1
        ' Job 17: the row's name, unit and quantity.
        Assert.True(Edit(list, 1, list.Cols.Fixed + 4, "土方开挖"))
        Assert.True(Edit(list, 1, list.Cols.Fixed + 5, "m3"))
        Assert.True(Edit(list, 1, list.Cols.Fixed + 7, "100"))
        ' Job 19: the price goes into the row; the row and the list total follow.
        Grid(page, "m_GridPrice").Row = 1
        Assert.Empty(ItemTests.Click(page, "COMM_MATCHFEE"))
        Assert.Equal(1, Count(f, "ProjTable", "Name = '土方开挖' AND PriceID = 1 AND Price = 12.5 AND Total = 1250"))
        Assert.Equal(1250D, Convert.ToDecimal(CType(CType(Member(page, "COMBO_LIST"), ComboBox).SelectedItem, PPriceCtr.CListSort).Row(5)))
        ' Applying again asks first; No keeps it.
        Assert.Equal({"确认"}, ItemTests.Click(page, "COMM_MATCHFEE"))
        ' Cancelled with the row's button.
        Dim cancel As MethodInfo = page.GetType().GetMethod("m_GridList_CellButtonClick", Flags)
        MessageBoxes.CloseAll(Sub() cancel.Invoke(page, New Object() {list, New RowColEventArgs(1, list.Cols.Fixed + 20)}), DialogResult.Yes)
        Assert.Equal(1, Count(f, "ProjTable", "PriceID = -1 AND Price = 0 AND Total = 0"))
        ' Its fee-base column: "..." opens the price types (CommDialogDic), where a new one is added and picked.
        Drive(Of CommDialogDic)(Sub() Edit(list, 1, list.Cols.Fixed + 19, "..."), _
                                Sub(d)
                                    Press(d, "ButtonAdd")
                                    Dim g As C1FlexGrid = CType(Member(d, "m_Grid"), C1FlexGrid)
                                    g.Editor.Text = "土石方"
                                    g.FinishEditing()
                                    Press(d, "ButtonOk")
                                End Sub)
        Assert.Equal(1, Count(f, "PriceType", "TypeName = '土石方' AND Sort = 1"))
        Assert.Equal(1, Count(f, "ProjTable", "Sort = (SELECT PriceType FROM dbo.PriceType WHERE TypeName = '土石方')"))
        ' A sum row (after asking) takes no price.
        Answer(page, "COMM_LISTSETSUM", DialogResult.Yes)
        Assert.Equal(1, Count(f, "ProjTable", "IsSum = 1"))
        Assert.Equal({"提示"}, ItemTests.Click(page, "COMM_MATCHFEE"))
        Assert.Equal(0, Count(f, "ProjTable", "PriceID = 1"))
        ItemTests.Close(f)
    End Sub
    Private Shared Sub Handler(ByVal page As PPriceCtr, ByVal name As String, ByVal answer As DialogResult)
        MessageBoxes.CloseAll(Sub() page.GetType().GetMethod(name, Flags).Invoke(page, New Object() {Nothing, EventArgs.Empty}), answer)
    End Sub

    Private Shared Function Column(ByVal f As FormItem, ByVal col As String) As String
        Dim t As DataTable = SqlHelper.ExecuteDataset(f.TheItem.Connection, CommandType.Text, "SELECT " & col & " FROM dbo.ProjTable ORDER BY TreeCode").Tables(0)
        Return String.Join(" ", t.Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString))
    End Function

    <Fact>
    Public Sub ListRowsArePastedRenumberedSwappedFoundFilteredAndSplit()
        Dim f As FormItem = Nothing
        Dim page As PPriceCtr = OpenBill(f)
        AddList(page, "建筑工程")
        ItemTests.Click(f, "COMM_INSERT_SUBFIRST")
        Dim list As C1FlexGrid = Grid(page, "m_GridList")
        For Each cell As String() In {New String() {"1", "2", "一"}, New String() {"2", "2", "2"}, New String() {"2", "3", "500101001"}, New String() {"2", "4", "土方开挖"}}
            Assert.True(Edit(list, CInt(cell(0)), list.Cols.Fixed + CInt(cell(1)), cell(2)))
        Next
        ' The child is copied and pasted as its sibling (dlgTableCopyOption).
        list.Row = 2
        ItemTests.Click(page, "COMM_LIST_COPY")
        Drive(Of dlgTableCopyOption)(page, "COMM_LIST_PASTE", Sub(d)
                                                                  CType(Member(d, "RadioBrother"), RadioButton).Checked = True
                                                                  Press(d, "ButtonOk")
                                                              End Sub)
        Assert.Equal("0001 00010001 00010002", Column(f, "TreeCode"))
        Assert.Equal("一 2 2", Column(f, "Code"))
        ' Tree codes from the code column: "2" is a top-level row, "2.1" its child.
        list.Row = 3
        Assert.True(Edit(list, 3, list.Cols.Fixed + 2, "2.1"))

        Handler(page, "btnSetTree_Click", DialogResult.Yes)
        Assert.Equal("一 2 2.1", Column(f, "Code"))
        Assert.Equal("0001 0002 00020001", Column(f, "TreeCode"))
        ' 编号 and 项目编号 swap.
        Handler(page, "BtnChangePostion_Click", DialogResult.Yes)
        Assert.Equal("500101001", Column(f, "Code").Split(" "c)(1))
        ' The filter hides rows without the text; find selects the next row holding it.
        CType(Member(page, "TextBoxFilter"), TextBox).Text = "土方"
        CType(Member(page, "CkbboxFilter"), CheckBox).Checked = True
        Assert.Equal({False, True, True}, Enumerable.Range(1, 3).Select(Function(r) list.Rows(r).Visible).ToArray())
        CType(Member(page, "CkbboxFilter"), CheckBox).Checked = False
        list.Row = 1
        ItemTests.Click(page, "COMM_FINDLIST")
        Dim find As FindDlg = Application.OpenForms.OfType(Of FindDlg)().Single()
        CType(Member(find, "TextBoxFind"), TextBox).Text = "土方"
        Press(find, "ButtonFind")
        Assert.Equal(2, list.Row)
        find.Close()
        ' Split: the second top-level row becomes a list of its own, with its child.
        list.Row = 2
        Answer(page, "COMM_LIST_DISMERGE", DialogResult.Yes)
        Assert.Equal(1, Count(f, "ProjTableSort", "SortID = 2 AND SortName = '土方开挖'"))
        Assert.Equal("1 2 2", Column(f, "SortID"))
        ' Job 15: choosing the new list shows its rows.
        CType(Member(page, "COMBO_LIST"), ComboBox).SelectedIndex = 1
        Assert.Equal(3, list.Rows.Count)
        ItemTests.Close(f)
    End Sub
    <Fact>
    Public Sub PricesAreSetInBulkLocatedInListsAndMerged()
        Dim f As FormItem = Nothing
        Dim page As PPriceCtr = OpenPrice(f)
        ' With a fee category a price computes at each change (another part's procedures): off here.
        CType(Member(page, "COMM_JUST_COMPUTED"), C1Command).Checked = False
        ItemTests.Click(f, "COMM_ADD")
        SqlHelper.ExecuteNonQuery(f.TheItem.Connection, CommandType.Text, "UPDATE dbo.ProjPrice SET PriceCode = 'P00' + CAST(PriceID AS varchar), Unit = 'm3', " & _
            "Price = 10 * PriceID INSERT dbo.ItemFetchFeeSort (FeeSort) VALUES ('建筑工程')")
        page.XRefresh()
        Dim prices As C1FlexGrid = Grid(page, "m_GridPrice")
        ' Bulk set: both prices locked, then given the fee category.
        prices.Select(1, 1, 2, 1)
        Drive(Of PriceSetAll)(page, "COMM_ADJUST_SELECTALL", Sub(d) Press(d, "btnOK"))
        Assert.Equal(2, Count(f, "ProjPrice", "UserName = 'admin'"))
        prices.Select(1, 1, 2, 1)
        Drive(Of PriceSetAll)(page, "COMM_ADJUST_SELECTALL", Sub(d)
                                                                 CType(Member(d, "RbtnFeeAll"), RadioButton).Checked = True
                                                                 CType(Member(d, "cboxAllFee"), ComboBox).SelectedIndex = 0
                                                                 Press(d, "btnOK")
                                                             End Sub)
        Assert.Equal(2, Count(f, "ProjPrice", "FeeSortID = 1"))
        ' The construction plan of the current price is kept when the box is left.
        prices.Row = 1
        CType(Member(page, "TextBoxConsPlane"), TextBox).Text = "人工配合挖掘机开挖"
        page.GetType().GetMethod("TextBoxConsPlane_Leave", Flags).Invoke(page, New Object() {Nothing, EventArgs.Empty})
        Assert.Equal(1, Count(f, "ProjPrice", "PriceID = 1 AND ConstructPlan = '人工配合挖掘机开挖'"))
        ' P002 goes into a list row, which another row then precedes.
        AddList(page, "建筑工程")
        Dim list As C1FlexGrid = Grid(page, "m_GridList")
        Assert.True(Edit(list, 1, list.Cols.Fixed + 7, "3"))
        prices.Row = 2
        ItemTests.Click(page, "COMM_MATCHFEE")
        ItemTests.Click(f, "COMM_INSERT_BROTHERFIRST")
        ' Locate: the row using the price is selected.
        list.Row = 1
        ItemTests.Click(page, "COMM_FINDPRICEINLIST")
        Assert.Equal(2, list.Row)
        ' Views: the prices of this list, the unused ones, all in small order; find selects by code.
        ItemTests.Click(page, "COMM_SHOWPRICE_NOWLIST")
        Assert.Equal({"P002"}, Enumerable.Range(1, prices.Rows.Count - 1).Select(Function(r) prices(r, prices.Cols.Fixed + 2).ToString).ToArray())
        ItemTests.Click(page, "COMM_SHOWPRICE_NOTUSED")
        Assert.Equal({"P001"}, Enumerable.Range(1, prices.Rows.Count - 1).Select(Function(r) prices(r, prices.Cols.Fixed + 2).ToString).ToArray())
        ItemTests.Click(page, "COMM_SHOWPRICE_ALL")
        CType(Member(page, "CheckBoxSmallorder"), CheckBox).Checked = True
        Assert.Equal(3, prices.Rows.Count)
        prices.Row = 1
        ItemTests.Click(page, "COMM_FINDPRICE")
        Dim find As FindDlg = Application.OpenForms.OfType(Of FindDlg)().Single()
        CType(Member(find, "TextBoxFind"), TextBox).Text = "P002"
        Press(find, "ButtonFind")
        Assert.Equal(2, prices.Row)
        find.Close()
        ' Merge P002 into P001: the list row takes P001 and P002 goes.
        prices.Row = 1
        Drive(Of MergePriceDlg)(page, "COMM_PRICE_MERGE", Sub(d)
                                                              CType(Member(d, "m_Table"), DataTable).Rows(0)(0) = True
                                                              Press(d, "ButtonOk")
                                                          End Sub, DialogResult.OK)
        Assert.Equal(0, Count(f, "ProjPrice", "PriceID = 2"))
        Assert.Equal(1, Count(f, "ProjTable", "PriceID = 1 AND Price = 10 AND Total = 30"))
        ItemTests.Close(f)
    End Sub
    <Fact>
    Public Sub TeamIsPickedAndAMaterialReplacedInEveryPrice()
        Dim f As FormItem = Nothing
        Dim page As PPriceCtr = OpenPrice(f)
        AddRation(page, f)
        ' A second price with the same ration.
        ItemTests.Click(f, "COMM_ADD")
        Dim prices As C1FlexGrid = Grid(page, "m_GridPrice")
        prices.Row = 2
        AddRation(page, f)
        ' Two labour lines of ration 1 form team T1, the first one counted.
        SqlHelper.ExecuteNonQuery(f.TheItem.Connection, CommandType.Text, "INSERT dbo.PriceManual (ManualCode, Name, Unit, Price) VALUES ('R002', '普工', '工日', 8) " & _
            "UPDATE dbo.ProjRationDetail SET Team = 'T1', CalState = 1 WHERE GljID = 1 " & _
            "INSERT dbo.ProjRationDetail (RationID, SmallOrder, GljCode, Unit, Price, NewAmount, ChangeFormula, Team, CalState, GljSort) VALUES (1, 3, 'R002', '工日', 8, 2, '*1', 'T1', 0, 1)")
        prices.Row = 1
        page.GetType().GetMethod("LoadDetail", Flags).Invoke(page, New Object() {True})
        Dim details As C1FlexGrid = Grid(page, "m_GridDetail")
        Assert.Equal("R001×2 M001×3 R002×2", Lines(page))
        ' A click on the team cell drops the team's lines; picking R002 makes it the counted one.
        Dim mouse As Action(Of String, Integer) = Sub(name, v) GetType(C1FlexGrid).GetField(name, Flags).SetValue(details, v)
        mouse("mouseRow", 1)
        mouse("mouseCol", details.Cols.Fixed + 3)
        page.GetType().GetMethod("m_GridDetail_Click", Flags).Invoke(page, New Object() {details, EventArgs.Empty})
        Dim drop As DropGridDlg = Application.OpenForms.OfType(Of DropGridDlg)().Single()
        Dim teamGrid As C1FlexGrid = CType(Member(drop, "m_Grid"), C1FlexGrid)
        Assert.Equal(3, teamGrid.Rows.Count)
        Assert.Equal(1, teamGrid.Row)
        teamGrid.Row = 2
        drop.GetType().GetMethod("Pick", Flags).Invoke(drop, Nothing)
        Assert.Equal(1, Count(f, "ProjRationDetail", "GljCode = 'R002' AND CalState = 1"))
        Assert.Equal(1, Count(f, "ProjRationDetail", "GljCode = 'R001' AND Team = 'T1' AND CalState = 0"))
        ' The cement of this price is replaced by R002 in every price.
        details.Row = 2
        Drive(Of Form)(f, "COMM_DETAIL_REPLACE", Sub(d)
                                                     If TypeOf d Is DetailDlg Then
                                                         CType(Member(d, "ComboBoxKind"), ComboBox).SelectedIndex = 0
                                                         CType(Member(d, "m_Grid"), C1FlexGrid).Row = 2
                                                         Press(d, "ButtonAll")
                                                     ElseIf TypeOf d Is dlgReplaceContent Then
                                                         CType(Member(d, "Rbtn02"), RadioButton).Checked = True
                                                         Press(d, "BtnOk")
                                                     End If
                                                 End Sub)
        Assert.Equal(0, Count(f, "ProjRationDetail", "GljCode = 'M001'"))
        Assert.Equal(2, Count(f, "ProjRationDetail", "GljCode = 'R002' AND Unit = '工日' AND Price = 8 AND Team = ''"))
        ItemTests.Close(f)
    End Sub
    <Fact>
    Public Sub BillIsImportedFromAnExcelSheetAndShownAgain()
        Dim f As FormItem = Nothing
        Dim page As PPriceCtr = OpenBill(f)
        Dim book As String = "<?xml version=""1.0""?><Workbook xmlns=""urn:schemas-microsoft-com:office:spreadsheet"" " & _
            "xmlns:ss=""urn:schemas-microsoft-com:office:spreadsheet""><Worksheet ss:Name=""清单""><Table>" & _
            "<Row><Cell ss:MergeAcross=""4""><Data ss:Type=""String"">分类分项工程量清单</Data></Cell></Row>" & _
            "<Row><Cell><Data ss:Type=""String"">编号</Data></Cell><Cell><Data ss:Type=""String"">名称</Data></Cell><Cell><Data ss:Type=""String"">单位</Data></Cell>" & _
            "<Cell><Data ss:Type=""String"">数量</Data></Cell><Cell><Data ss:Type=""String"">单价</Data></Cell></Row>" & _
            "<Row><Cell><Data ss:Type=""String"">1</Data></Cell><Cell><Data ss:Type=""String"">土方开挖</Data></Cell><Cell><Data ss:Type=""String"">m3</Data></Cell>" & _
            "<Cell><Data ss:Type=""Number"">100</Data></Cell><Cell><Data ss:Type=""Number"">12.5</Data></Cell></Row>" & _
            "<Row><Cell><Data ss:Type=""String"">2</Data></Cell><Cell><Data ss:Type=""String"">石方开挖</Data></Cell><Cell><Data ss:Type=""String"">m3</Data></Cell>" & _
            "<Cell><Data ss:Type=""Number"">20</Data></Cell><Cell><Data ss:Type=""Number"">40</Data></Cell></Row></Table></Worksheet></Workbook>"
        ' The title row is found (row 2); the rows under it make a new list named as the sheet's file.
        Assert.Equal({"提示"}, Drive(Of ExcelDlg)(page, "COMM_LISTEXCEL", Sub(d)
                                                                               d.GetType().GetMethod("OpenBook", Flags).Invoke(d, New Object() {Text.Encoding.UTF8.GetBytes(book), "开挖"})
                                                                               Assert.Equal(3D, CType(Member(d, "NumBegin"), NumericUpDown).Value)
                                                                               Press(d, "ButtonImport")
                                                                           End Sub, DialogResult.OK))
        Assert.Equal(1, Count(f, "ProjTableSort", "SortName = '开挖' AND RowBegin = 3 AND RowEnd = 4"))
        Assert.Equal("0001 0002", Column(f, "TreeCode"))
        Assert.Equal(1, Count(f, "ProjTable", "Name = '石方开挖' AND Amount = 20 AND Price = 40 AND Total = 800"))
        Assert.Equal(3, Grid(page, "m_GridList").Rows.Count)
        ' Opened again on that list, the dialog shows the kept sheet and rows.
        Drive(Of ExcelDlg)(page, "COMM_LISTEXCEL", Sub(d)
                                                       Assert.Equal(5, CType(Member(d, "m_Grid"), C1FlexGrid).Rows.Count)
                                                       Assert.Equal(4D, CType(Member(d, "NumEnd"), NumericUpDown).Value)
                                                       d.Close()
                                                   End Sub)
        ItemTests.Close(f)
    End Sub
    <Fact>
    Public Sub RoadProjectSummaryListGetsItsFormulaRows()
        Dim f As FormItem = Nothing
        Dim page As PPriceCtr = OpenBill(f)
        ' What the key gives a road project (ADLL.Itemtype); the summary type is then offered once.
        Dim keyType As Integer = ItemProperty.m_ItemType_ADll
        ItemProperty.m_ItemType_ADll = 4
        Try
            Drive(Of NewListDlg)(page, "COMM_LISTADD", Sub(d)
                                                           CType(Member(d, "TextBoxName"), TextBox).Text = "投标报价汇总"
                                                           Dim types As ComboBox = CType(Member(d, "CboxSortType"), ComboBox)
                                                           types.SelectedIndex = types.Items.Count - 1
                                                           Press(d, "ButtonOk")
                                                       End Sub)
            Assert.Equal(1, Count(f, "ProjTableSort", "SortType = 10"))
            ' The five formula rows stay; the empty first row is removed.
            Assert.Equal("{专项暂定小计} {合计减去专项暂定} {计日工合计} {不可预见费} {投标价}", Column(f, "Name"))
            Drive(Of NewListDlg)(page, "COMM_LISTADD", Sub(d)
                                                           Assert.Equal(3, CType(Member(d, "CboxSortType"), ComboBox).Items.Count)
                                                           Press(d, "ButtonCancel")
                                                       End Sub)
        Finally
            ItemProperty.m_ItemType_ADll = keyType
        End Try
        ItemTests.Close(f)
    End Sub
End Class
