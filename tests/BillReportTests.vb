''' <summary>
''' The reports of the 工程量清单 group (008) and the bill reports of 清单计价报表 (015), on ReportTests' project with a
''' lump-sum item 施工临时工程 (1000, broken down into 施工导流) beside row 0001 土方开挖 (4 × 110 = 440): list total 1440.
''' </summary>
Public Class BillReportTests
    Private Shared Function OpenBill() As FormItem
        Dim f As FormItem = ReportTests.Open()
        ItemProperty.m_ItemType_ADll = 2
        SqlHelper.ExecuteNonQuery(f.TheItem.Connection, CommandType.Text,
            "UPDATE dbo.ProjTable SET FixtureTotal = 0, DriveTotal = 0, OtherTotal = 0, Contract = 0 " &
            "INSERT dbo.ProjTable (SortID, TreeCode, Code, Name, Unit, Amount, Price, Total, FixtureTotal, DriveTotal, OtherTotal, Contract) " &
            "SELECT SortID, '0002', '500103001001', '施工临时工程', '项', 1, 1000, 1000, 0, 0, 0, 1 FROM dbo.ProjTableSort " &
            "INSERT dbo.ProjTable (SortID, TreeCode, Code, Name, Unit, Amount, Price, Total, FixtureTotal, DriveTotal, OtherTotal, Contract) " &
            "SELECT SortID, '00020001', '1', '施工导流', '项', 1, 1000, 1000, 0, 0, 0, 0 FROM dbo.ProjTableSort " &
            "UPDATE dbo.ProjTableSort SET SortTotalProce = 1440, IsFixture = 1 " &
            "UPDATE dbo.ItemSetup SET ItemName = '某水库工程', TotalFee = 1440 " &
            "INSERT dbo.PriceTime (Code, Name, Unit, Price, TimePrice, Amount) VALUES ('R001', '工长', '工时', 10, 12, 10)")
        Return f
    End Function

    Private Shared Sub Check(ByVal name As String, ByVal expected() As String, Optional ByVal setup As String = Nothing)
        Dim f As FormItem = OpenBill()
        Dim text As String
        Try
            If setup IsNot Nothing Then SqlHelper.ExecuteNonQuery(f.TheItem.Connection, CommandType.Text, setup)
            text = ReportTests.Text(ReportTests.Generate(f, name))
        Finally
            ItemTests.Close(f)
        End Try
        For Each line As String In expected
            Assert.Contains(line, text)
        Next
    End Sub

    ''' <summary>The 008 bill tables: the summary of the lists, and a block per list (per lump-sum item for A05).</summary>
    <Theory>
    <InlineData("A02、工程量清单汇总表(含设备价)", "1|1|建筑工程|1440.00||1440.00", "合计|||1440.00")>
    <InlineData("A03、工程量清单表", "500101001001|土方开挖|m3|4.00|110.00|440.00", "500103001001|施工临时工程|项|1.00|1000.00|1000.00", "合计|||||1440.00")>
    <InlineData("A04、工程量清单(含设备价)", "500101001001|土方开挖|m3|4.00|110.00||440.00", "合计||||||1440.00")>
    <InlineData("A05、总价承包项目分解表", "500103001001|施工临时工程||||建筑工程", "1|施工导流|项|1.00|1000.00|1000.00", "合计|||||1000.00")>
    Public Sub BillTables(ByVal name As String, ByVal ParamArray expected() As String)
        Check(name, expected)
    End Sub

    ''' <summary>The 015 bill reports (behind the list-pricing key m_ItemType_ADll = 2).</summary>
    <Theory>
    <InlineData("5.2.1-01、工程量清单报价总表", "工程名称：|某水库工程", "投标总价(元)：|1560.00")>
    <InlineData("5.2.1-02、总说明", "工程名称：某水库工程")>
    <InlineData("5.2.1-03、工程项目总价表", "1|500101001001|土方开挖|440.00", "||合计：|1440.00")>
    <InlineData("5.2.1-03-1、工程项目总价表", "1|1|建筑工程|1440.00")>
    <InlineData("5.2.1-03、工程项目总价表(格式2)", "1|500101001001|土方开挖|440.00", "合计|||1440", "投标总价(取整到百元)|||1500")>
    <InlineData("5.2.1-18、措施项目分解表", "1|施工导流|项|1.00|1000.00|1000.00", "合计|||||1000.00")>
    <InlineData("5.2.1-19、措施项目清单表(总价承包)", "1|500103001001|施工临时工程|项|1.00|1000.00|1000.00")>
    Public Sub ListReports(ByVal name As String, ByVal ParamArray expected() As String)
        Check(name, expected)
    End Sub

    ''' <summary>5.2.1-18 with a lump-sum item that has no code: its name and category still fill the block's head.</summary>
    <Fact>
    Public Sub HeadIsFilledPastAFieldWithoutValue()
        Check("5.2.1-18、措施项目分解表", {"|施工临时工程||||建筑工程"}, "UPDATE dbo.ProjTable SET Code = NULL WHERE Contract = 1")
    End Sub

    ''' <summary>A category's other fee counts in its total on 5.2.1-03-1, as it does in the 合计 of the other bill reports.</summary>
    <Fact>
    Public Sub CategoryTotalTakesItsOtherFee()
        Check("5.2.1-03-1、工程项目总价表", {"1|1|建筑工程|1540.00"}, "UPDATE dbo.ProjTableSort SET SortOtherTotal = 100")
    End Sub
End Class
