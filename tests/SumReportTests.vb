''' <summary>The reports of the 分组工程报价组成表及工程单价汇总表 group (008) and the 015 工程单价汇总表 family.</summary>
Public Class SumReportTests
    ''' <summary>
    ''' ReportTests' project with its bill row filled as the bill page leaves it, its fee category a 建筑工程 kind, and a semi-price
    ''' 砂浆 (m3: 2 工时 of R001 and 1 t of M001, 人工费 20, 材料费 5, 利润 2.5) priced into material M009 of 100 m3 (memo {M009}); electricity, air and water at 0.8, 0.15, 0.5.
    ''' </summary>
    Friend Shared Function Open() As FormItem
        Dim f As FormItem = ReportTests.Open()
        SqlHelper.ExecuteNonQuery(f.TheItem.Connection, CommandType.Text,
            "UPDATE dbo.ProjTable SET ItemCode = '', Memo = '', FixtureTotal = 0, DriveTotal = 0, OtherTotal = 0 " &
            "UPDATE dbo.ItemFetchFeeSort SET FetchFeeSortType = 1 " &
            "INSERT dbo.PriceMaterial (MaterialCode, Name, NameNew, NameSort, Unit, Price, Memo) SELECT 'M009', '砂浆', '砂浆', 'M7.5', '100m3', 0, '' " &
            "UNION ALL SELECT 'C110010', '电', '电', '', 'kW·h', 0.8, '' UNION ALL SELECT 'C110020', '风', '风', '', 'm3', 0.15, '' " &
            "UNION ALL SELECT 'C110030', '水', '水', '', 'm3', 0.5, '' " &
            "INSERT dbo.ProjSemiPrice (PriceCode, Name, Unit, FeeSortID, Memo) SELECT 'S001', '砂浆', 'm3', FeeSortID, '{M009}' FROM dbo.ItemFetchFeeSort " &
            "INSERT dbo.ProjSemiRation (PriceCode, RationCode, Amount) VALUES ('S001', '20001', 1) " &
            "INSERT dbo.ProjSemiRationDetail (RationID, SmallOrder, GljCode, Unit, NewAmount, GljSort) " &
            "SELECT RationID, 1, 'R001', '工时', 2, 1 FROM dbo.ProjSemiRation UNION ALL SELECT RationID, 2, 'M001', 't', 1, 2 FROM dbo.ProjSemiRation")
        ProjFee.ComputeAllSemiPriceFee(f.TheItem.Connection)
        Return f
    End Function

    ''' <summary>The fee-column dialogs are saved as they open (their default columns).</summary>
    Friend Shared Sub Save(ByVal d As Form)
        Dim b As Button = d.Controls.Find("btnConfig", True).OfType(Of Button)().FirstOrDefault()
        If b IsNot Nothing Then b.PerformClick() Else ReportTests.Accept(d)
    End Sub

    Private Shared Sub Check(ByVal f As FormItem, ByVal name As String, ByVal expected As String, Optional ByVal fill As Action(Of Form) = Nothing)
        Dim cell As AxCELL50Lib.AxCell = ReportTests.Generate(f, name, If(fill, AddressOf Save))
        Assert.Contains(expected, ReportTests.Text(cell))
        ItemTests.Close(f)
    End Sub

    ' Per unit of the price 人工费 60, 材料费 40, 利润 10 (110); on the bill row (quantity 4) 240, 160, 40 and the total 440.
    <Theory>
    <InlineData("C01、分组工程报价组成表(按清单分组)", "1|建筑工程|240.00|160.00|||40.00")>
    <InlineData("C02、分组工程报价组成表(按清单打印)", "500101001001|土方开挖|10001|m3|4.00|240.00|160.00|||40.00|440.00")>
    <InlineData("C03、工程单价汇总表(全部清单)", "500101001001||土方开挖|4.000|m3|60|40|||10")>
    <InlineData("C04、工程单价汇总表(套单价清单)", "1-1||土方开挖||m3|60|40|||10")>
    <InlineData("C05、中间单价汇总表", "1||砂浆||m3|20|5|||2.5")>
    <InlineData("C02-2、分部(分项)工程单价分析表", "1|500101001001|土方开挖|m3|4.00|0|60|40|0|0|240|160|400|40")>
    Public Sub SumReportSplitsThePriceIntoItsFees(ByVal name As String, ByVal expected As String)
        Check(Open(), name, expected)
    End Sub

    ' 格式2 and 格式3 with every fee of the category as a column (人工费, 材料费, 直接费, 利润).
    <Theory>
    <InlineData("C02-1、分组工程报价组成表(按清单打印)格式2", "500101001001|土方开挖|m3|4.00|240.00|240.00|||160.00|160.00|||||240.00|160.00|400.00|40.00|||440.00")>
    <InlineData("C02-1、分组工程报价组成表(按清单打印)格式3", "500101001001|土方开挖|m3|4.00|240.00||160.00")>
    Public Sub SumReportByPowerAndMachineColumns(ByVal name As String, ByVal expected As String)
        Check(Open(), name, expected, Sub(d)
                                          Dim list As CheckedListBox = CType(d.Controls.Find("chkLst", True)(0), CheckedListBox)
                                          For i As Integer = 0 To list.Items.Count - 1
                                              list.SetItemChecked(i, True)
                                          Next
                                          Save(d)
                                      End Sub)
    End Sub

    ' The list-pricing (清单计价) reports; a semi-price in its material's unit (100 m3) costs 100 times its own.
    <Theory>
    <InlineData("5.2.1-08、工程单价汇总表", "", "500101001001||土方开挖|10001|m3|110.00|60|40|||10")>
    <InlineData("5.2.1-08、工程单价汇总表（仅安装）", "UPDATE dbo.ProjTableSort SET IsFixture = 1", "500101001001||土方开挖|10001|m3|110.00|60|40|||10")>
    <InlineData("5.2.1-08、工程量清单单价组合表", "", "1|500101001001|土方开挖|m3|4.00|110.00|440.00")>
    <InlineData("5.2.1-09、工程单价费(税)率汇总表", "", "|建筑工程||||10")>
    <InlineData("5.2.1-09、工程单价费(税)率汇总表(格式1)", "", "利润|直接费|10")>
    <InlineData("5.2.1-10、投标人生产电、风、水、砂石基础单价汇总表", "", "1|砂浆|M7.5||100m3|2000|500|||250")>
    Public Sub ListSumReportSplitsThePriceIntoItsFees(ByVal name As String, ByVal setup As String, ByVal expected As String)
        Dim f As FormItem = Open()
        ItemProperty.m_ItemType_ADll = 2
        If setup <> "" Then SqlHelper.ExecuteNonQuery(f.TheItem.Connection, CommandType.Text, setup)
        Check(f, name, expected)
    End Sub
End Class
