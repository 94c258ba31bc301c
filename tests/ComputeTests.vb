Imports C1.Win.C1FlexGrid

''' <summary>
''' The compute chain behind FormItem's compute commands (their dongle gate stays closed), the price analysis, mixes, semi-prices
''' and FSD, on data entered through the 014 table classes as the pages do.
''' </summary>
Public Class ComputeTests
    ''' <summary>
    ''' Every row added in this file passes through here, so a row the table class rejects fails the
    ''' test where it was entered, with its RowError as the message. It returns the row so callers
    ''' can read its new id column in the same expression.
    ''' </summary>
    Private Shared Function Ok(ByVal row As DataRow) As DataRow
        Assert.False(row.HasErrors, row.RowError)
        Return row
    End Function

    Private Shared Sub AddMaterial(ByVal item As ItemModule, ByVal code As String, ByVal unit As String, ByVal price As Decimal)
        Dim m As New PriceMaterial(item, False, False)
        ' The name is built as "材料" & code, so M001 becomes 材料M001, which is the line name the
        ' price analysis grid is expected to show. The price column is read from the instance
        ' (m.ColPrice), while the other column names are shared.
        Ok(FoundationTests.Add(m, PriceMaterial.ColMaterialCode, code, PriceMaterial.ColName, "材料" & code, PriceMaterial.ColUnit, unit, m.ColPrice, price))
    End Sub

    Private Shared Function Scalar(ByVal item As ItemModule, ByVal sql As String) As Decimal
        ' ExecuteScalar yields the first column of the first row. The queries in this file that
        ' have no WHERE clause rely on their table holding exactly one row.
        Return Convert.ToDecimal(SqlHelper.ExecuteScalar(item.Connection, CommandType.Text, sql))
    End Function

    ''' <summary>
    ''' Labour R001 at 10 and material M001 at 5; a fee category whose 人工费 and 材料费 are the line totals, 直接费 their sum
    ''' and 利润 10 % of it, the price being 直接费 + 利润; gives its id.
    ''' </summary>
    Friend Shared Function NewProject(ByVal item As ItemModule) As Integer
        ' R001's price of 10 matches the price NewPrice writes on its R001 line, so both paths
        ' give labour the same cost.
        Ok(FoundationTests.Add(New PriceManual(item.Connection), PriceManual.ColManualCode, "R001", PriceManual.ColName, "工长", PriceManual.ColUnit, "工时", PriceManual.ColPrice, 10D))
        AddMaterial(item, "M001", "t", 5D)
        ' The category's formula "直接费+利润" is what makes the price the sum of those two fees. The
        ' category id is read back from the new row.
        Dim sortId As Integer = CInt(Ok(FoundationTests.Add(New ItemFetchFeeSort(item.Connection), ItemFetchFeeSort.ColFeeSort, "建筑工程",
                                                            ItemFetchFeeSort.ColCalFormula, "直接费+利润"))(ItemFetchFeeSort.ColFeeSortID))
        Dim fees As New ItemFetchFee(item.Connection, sortId)
        ' Each array is tree code, name, unit, calculation base and fee, and the code is written
        ' to both the tree and user code columns. With NewPrice's lines this gives 人工费 60, 材料费 40
        ' and 直接费 100. 利润, with unit % and fee 10, comes to 10, so the price is 110.
        For Each fee As Object() In {New Object() {"0001", "人工费", "元", "{人工费}", 100D}, New Object() {"0002", "材料费", "元", "{材料费}", 100D},
                                     New Object() {"0003", "直接费", "元", "人工费+材料费", 100D}, New Object() {"0004", "利润", "%", "直接费", 10D}}
            Ok(FoundationTests.Add(fees, ItemFetchFee.ColTreeCode, fee(0), ItemFetchFee.ColUserCode, fee(0), ItemFetchFee.ColName, fee(1),
                                   ItemFetchFee.ColUnit, fee(2), ItemFetchFee.ColCalBase, fee(3), ItemFetchFee.ColFee, fee(4)))
        Next
        Return sortId
    End Function

    ''' <summary>
    ''' A price of the category with one ration of amount 2 whose lines are 3 of R001 and 4 of M001 (a new empty ration and its
    ''' lines, as the bill page enters them): 2 × (3 × 10 + 4 × 5) = 100, with 利润 110. Gives the price's id.
    ''' </summary>
    Friend Shared Function NewPrice(ByVal item As ItemModule, ByVal sortId As Integer) As Integer
        Dim priceId As Integer = CInt(Ok(FoundationTests.Add(New ProjPrice(item.Connection, False), ProjPrice.ColPriceCode, "1-1", ProjPrice.ColName, "土方开挖",
                                                             ProjPrice.ColUnit, "m3", ProjPrice.ColFeeSortID, sortId))(ProjPrice.ColPriceID))
        ' Amount 2 scales every line of the ration. The id stays an Object because
        ' ProjRationDetail's constructor takes it as it is.
        Dim rationId As Object = Ok(FoundationTests.Add(New ProjRation(item.Connection, priceId), ProjRation.ColRationCode, "10001", ProjRation.ColAmount, 2D))(ProjRation.ColRationID)
        Dim details As New ProjRationDetail(item.Connection, rationId)
        ' The line's sort decides which fee it feeds. 人工 lines appear under 人工费 and 材料 lines under
        ' 材料费 in the analysis grid, giving 2 × 3 × 10 = 60 and 2 × 4 × 5 = 40.
        Ok(FoundationTests.Add(details, ProjRationDetail.ColGljCode, "R001", ProjRationDetail.ColUnit, "工时", ProjRationDetail.ColPrice, 10D,
                               ProjRationDetail.ColNewAmount, 3D, ProjRationDetail.ColGljSort, CInt(ItemDataItemFeeType.人工)))
        Ok(FoundationTests.Add(details, ProjRationDetail.ColGljCode, "M001", ProjRationDetail.ColUnit, "t", ProjRationDetail.ColPrice, 5D,
                               ProjRationDetail.ColNewAmount, 4D, ProjRationDetail.ColGljSort, CInt(ItemDataItemFeeType.材料)))
        Return priceId
    End Function

    <Fact>
    Public Sub ComputeAllGivesEachPriceAndRationItsFeesAndNamesPricesWithoutFees()
        Using item As New ItemModule(ModuleTests.NewProject(), CanDoEnum.AllEnum)
            Dim priceId As Integer = NewPrice(item, NewProject(item))
            ' ColFeeSortID is left unset, so this price belongs to no category. It must still
            ' survive the whole chain and be the only one GetNoFeeSortList reports.
            Ok(FoundationTests.Add(New ProjPrice(item.Connection, False), ProjPrice.ColPriceCode, "1-2", ProjPrice.ColName, "无取费", ProjPrice.ColUnit, "m3"))
            ' The chain compute all runs once its gates pass (FormItem.vb:1586-1598; ProjTable.ComputeAllPrice is the native part).
            PriceAssort.ComputeAllPrice(item.Connection)
            PriceMachine.ComputeAllPrice(item.Connection)
            ProjFee.ComputeAllSemiPriceFee(item.Connection)
            PriceAssort.ComputeAllPrice(item.Connection)
            ProjFee.ComputeAllSemiPriceFee(item.Connection)
            PriceTime.ComputeAllPrice(item.Connection)
            ProjRationDetail.UpdateDetailPrice(item.Connection)
            ProjFee.ComputeAllPriceFee(item.Connection)
            ProjFee.ComputeAllRationFee(item.Connection)
            ' 直接费 100 plus 利润 10 % of it gives 110.
            Assert.Equal(110D, Scalar(item, "SELECT Price FROM dbo.ProjPrice WHERE PriceID = " & priceId))
            ' The ration's own fee sum equals the price here because the price has a single
            ' ration.
            Assert.Equal(110D, Scalar(item, "SELECT RationSumFee FROM dbo.ProjRation"))
            ' The price without a fee category is named for WAR_NOT_SET_FEESORT.
            Assert.Equal("1-2 无取费" & Environment.NewLine, ProjTable.GetNoFeeSortList(item.Connection))
        End Using
    End Sub

    <Fact>
    Public Sub PriceAnalysisShowsTheFeesWithTheirLinesAndKeepsAFeeEnteredByHand()
        Dim f As FormItem = ItemTests.Open(ModuleTests.NewProject())
        Dim sortId As Integer = NewProject(f.TheItem)
        Dim priceId As Integer = NewPrice(f.TheItem, sortId)
        ' As the one-price compute (PPriceCtr.Commands.vb:60) and the analysis command build it.
        Dim dlg As New PriceFeeDlg(priceId, "土方开挖", sortId, f)
        ' The dialog computes its result when it is constructed, so 110 is available before it is
        ' shown.
        Assert.Equal(110D, dlg.ResultPrice)
        ' Find with True searches nested controls as well, and the first match is taken as the
        ' grid.
        Dim grid As C1FlexGrid = CType(dlg.Controls.Find("m_Grid", True)(0), C1FlexGrid)
        Dim names As New List(Of String)
        ' Row 0 is the header. Column 3 holds the name and column 7 the value, formatted "0.##" so
        ' that 60.00 reads as "60".
        For r As Integer = 1 To grid.Rows.Count - 1
            names.Add(grid(r, 3).ToString & "=" & Convert.ToDecimal(grid(r, 7)).ToString("0.##"))
        Next
        ' Each fee row is followed by its own line rows. 直接费 and 利润 have no lines, so 利润 ends up
        ' at grid row 6.
        Assert.Equal({"人工费=60", "工长=60", "材料费=40", "材料M001=40", "直接费=100", "利润=10"}, names)
        ' 利润's base entered by hand is kept, and compute all keeps it too.
        dlg.Show()
        ' Column 5 of row 6 is 利润's base. At 200 its 10 % is 20, so the price becomes 100 + 20 =
        ' 120.
        grid(6, 5) = 200D
        ' Checking column 8 marks the base as entered by hand. That is what the later
        ' ComputeAllPriceFee must respect instead of recomputing 10.
        grid.SetCellCheck(6, 8, CheckEnum.Checked)
        CType(dlg.Controls.Find("ButtonSave", True)(0), Button).PerformClick()
        Assert.Equal(120D, dlg.ResultPrice)
        dlg.Close()
        ' The full recompute keeps the hand-entered base, so the stored price stays 120 rather
        ' than returning to 110.
        ProjFee.ComputeAllPriceFee(f.TheItem.Connection)
        Assert.Equal(120D, Scalar(f.TheItem, "SELECT Price FROM dbo.ProjPrice WHERE PriceID = " & priceId))
        ' A category whose fees are all hidden shows nothing and says so; hidden fees still count.
        SqlHelper.ExecuteNonQuery(f.TheItem.Connection, CommandType.Text, "UPDATE dbo.ItemFetchFee SET IsShow = 0")
        dlg = New PriceFeeDlg(priceId, "土方开挖", sortId, f)
        Assert.Equal("部分取费项目已隐藏", dlg.Controls.Find("LabelWar", True)(0).Text)
        Assert.Equal(120D, dlg.ResultPrice)
        dlg.Dispose()
        ItemTests.Close(f)
    End Sub

    <Fact>
    Public Sub ZeroPricedMaterialsOfAPriceAreListedAndSet()
        Dim f As FormItem = ItemTests.Open(ModuleTests.NewProject())
        Dim priceId As Integer = NewPrice(f.TheItem, NewProject(f.TheItem))
        ' M002 is priced at 0, which is what puts it in the dialog's list.
        AddMaterial(f.TheItem, "M002", "kg", 0D)
        ' The line is added to the only ration, with no price, so its cost comes from M002's
        ' material price.
        Ok(FoundationTests.Add(New ProjRationDetail(f.TheItem.Connection, Scalar(f.TheItem, "SELECT RationID FROM dbo.ProjRation")), ProjRationDetail.ColGljCode, "M002",
                               ProjRationDetail.ColUnit, "kg", ProjRationDetail.ColNewAmount, 1D, ProjRationDetail.ColGljSort, CInt(ItemDataItemFeeType.材料)))
        Dim dlg As New SetMaterialPriceDlg(priceId, f.TheItem.Connection)
        dlg.Show()
        Dim grid As C1FlexGrid = CType(dlg.Controls.Find("m_Grid", True)(0), C1FlexGrid)
        ' The header plus one row: M001, priced at 5, is not listed.
        Assert.Equal(2, grid.Rows.Count)
        Assert.Equal("M002", grid(1, 1))
        ' Column 4 takes the new price, which the OK button writes back to PriceMaterial.
        grid(1, 4) = 8D
        CType(dlg.Controls.Find("ButtonOk", True)(0), Button).PerformClick()
        Assert.Equal(DialogResult.OK, dlg.DialogResult)
        Assert.Equal(8D, Scalar(f.TheItem, "SELECT Price FROM dbo.PriceMaterial WHERE MaterialCode = 'M002'"))
        ItemTests.Close(f)
    End Sub

    <Fact>
    Public Sub SemiPriceComesFromItsRationAndPricesTheMaterialOfItsMemo()
        Using item As New ItemModule(ModuleTests.NewProject(), CanDoEnum.AllEnum)
            Dim sortId As Integer = NewProject(item)
            ' The unit 100m3 against the semi-price's m3 is why the material ends up at 100 times
            ' the semi-price.
            AddMaterial(item, "M009", "100m3", 0D)
            ' The memo "{M009}" names the material whose price the semi-price computation writes.
            Ok(FoundationTests.Add(New ProjSemiPrice(item.Connection), ProjSemiPrice.ColPriceCode, "S001", ProjSemiPrice.ColName, "砂浆", ProjSemiPrice.ColUnit, "m3",
                                   ProjSemiPrice.ColFeeSortID, sortId, ProjSemiPrice.ColMemo, "{M009}"))
            ' The ration is tied to the semi-price by its code "S001" rather than by an id. No
            ' amount is set on it.
            Dim rationId As Object = Ok(FoundationTests.Add(New ProjSemiRation(item.Connection, "S001"), ProjSemiRation.ColRationCode, "20001"))(ProjSemiRation.ColRationID)
            Dim details As New ProjSemiRationDetail(item.Connection, rationId)
            ' These lines carry no price, so their costs come from R001 at 10 and M001 at 5 in the
            ' price tables: 2 × 10 + 1 × 5 = 25.
            Ok(FoundationTests.Add(details, ProjSemiRationDetail.ColGljCode, "R001", ProjSemiRationDetail.ColUnit, "工时", ProjSemiRationDetail.ColNewAmount, 2D,
                                   ProjSemiRationDetail.ColGljSort, CInt(ItemDataItemFeeType.人工)))
            Ok(FoundationTests.Add(details, ProjSemiRationDetail.ColGljCode, "M001", ProjSemiRationDetail.ColUnit, "t", ProjSemiRationDetail.ColNewAmount, 1D,
                                   ProjSemiRationDetail.ColGljSort, CInt(ItemDataItemFeeType.材料)))
            ProjFee.ComputeAllSemiPriceFee(item.Connection)
            ' (2 × 10 + 5) × 1.1; the material of its memo costs it per 100 m3.
            Assert.Equal(27.5D, Scalar(item, "SELECT Price FROM dbo.ProjSemiPrice"))
            ' 27.5 per m3 times 100 gives 2750 for M009.
            Assert.Equal(2750D, Scalar(item, "SELECT Price FROM dbo.PriceMaterial WHERE MaterialCode = 'M009'"))
        End Using
    End Sub

    <Fact>
    Public Sub MixPriceIsTheSumOfItsLines()
        Using item As New ItemModule(ModuleTests.NewProject(), CanDoEnum.AllEnum)
            AddMaterial(item, "M001", "t", 5D)
            AddMaterial(item, "M002", "m3", 2D)
            Ok(FoundationTests.Add(New PriceAssort(item.Connection), PriceAssort.ColAssortCode, "H001", PriceAssort.ColName, "C20混凝土", PriceAssort.ColUnit, "m3"))
            Dim details As New PriceAssortDetail(item.Connection, "H001")
            ' 0.3 × 5 + 0.5 × 2 = 1.5 + 1 = 2.5.
            Ok(FoundationTests.Add(details, PriceAssortDetail.ColDetailCode, "M001", PriceAssortDetail.ColUnit, "t", PriceAssortDetail.ColNewAmount, 0.3D))
            Ok(FoundationTests.Add(details, PriceAssortDetail.ColDetailCode, "M002", PriceAssortDetail.ColUnit, "m3", PriceAssortDetail.ColNewAmount, 0.5D))
            PriceAssort.ComputeAllPrice(item.Connection)
            Assert.Equal(2.5D, Scalar(item, "SELECT Price FROM dbo.PriceAssort"))
            ' The limit price comes out equal to the computed price for this mix.
            Assert.Equal(2.5D, Scalar(item, "SELECT LimitPrice FROM dbo.PriceAssort"))
        End Using
    End Sub

    <Fact>
    Public Sub FsdWritesTheElectricityPriceFromItsInputs()
        Using item As New ItemModule(ModuleTests.NewProject(), CanDoEnum.AllEnum)
            AddMaterial(item, "C001", "kg", 5D)
            ' The electricity material starts at 0, so any price found afterwards was written by
            ' the FSD computation.
            AddMaterial(item, "C110010", "kW·h", 0D)
            ' A diesel generator using 20 kg an hour (100 an hour), two of them on the electricity page.
            Ok(FoundationTests.Add(New PriceMachine(item.Connection), PriceMachine.ColMachineCode, "J001", PriceMachine.ColName, "柴油发电机", PriceMachine.ColUnit, "台时"))
            ' Type 2 marks this line as the generator's consumption: 20 kg an hour at 5 gives 100
            ' an hour, and two machines give 200.
            Ok(FoundationTests.Add(New PriceMachineDetail(item.Connection, "J001"), PriceMachineDetail.ColDetailCode, "C001", PriceMachineDetail.ColUnit, "kg",
                                   PriceMachineDetail.ColNewAmount, 20D, PriceMachineDetail.ColType, 2))
            ' Two generators of capacity 50 on the electricity page, so 2 × 50 = 100 is the
            ' installed capacity.
            Ok(FoundationTests.Add(New FSDDetail(item.Connection, "D", ""), FSDDetail.ColMachineCode, "J001", FSDDetail.ColAmount, 2D, FSDDetail.ColCapablity, 50D))
            For Each p As Object() In {New Object() {"D_EDZH", 50D}, New Object() {"D_FDCL", 1D}, New Object() {"D_CYDL", 20D}, New Object() {"D_DLSH", 0D},
                                       New Object() {"D_DLXH", 0.5D}, New Object() {"D_WXTX", 0.5D}, New Object() {"D_DFEE_BASE", 0.8D}, New Object() {"D_GYSL", 20D},
                                       New Object() {"D_35SH", 0D}, New Object() {"D_TXF", 0.2D}, New Object() {"D_CY_PERC", 50D}, New Object() {"D_DW_PERC", 50D}}
                ' Each parameter is saved under its key before the form opens, so the form reads
                ' all of them from the database.
                FSDPara.SaveToDB(item.Connection, CStr(p(0)), CDec(p(1)))
            Next
            ' As compute all runs it. Generators 200 / (50 × 1) / 0.8 + 1 = 6; grid 0.8 / 0.8 + 0.2 = 1.2; half each.
            Using fsd As New WaterCost.FSD.FormFSD(item.Connection, False)
                ' The first compute writes the price, 6 × 0.5 + 1.2 × 0.5 = 3.6, into C110010.
                fsd.ComputeFSD()
                ' A manual price box left empty is reported, and the computed price stays.
                CType(BillTests.Member(fsd, "CheckBoxManual"), CheckBox).Checked = True
                CType(BillTests.Member(fsd, "TextBoxDPrice"), TextBox).Text = ""
                ' Manual is checked but the box is empty, so exactly one message box is raised,
                ' and MessageBoxes.CloseAll closes it. The earlier computed price must not be
                ' overwritten.
                Assert.Single(MessageBoxes.CloseAll(Sub() fsd.ComputeFSD()))
            End Using
            ' This is read after the form is disposed, so 3.6 is what the first compute stored and
            ' the failed manual attempt left in place.
            Assert.Equal(3.6D, Scalar(item, "SELECT Price FROM dbo.PriceMaterial WHERE MaterialCode = 'C110010'"))
        End Using
    End Sub
End Class
