''' <summary>The price analysis reports of 011 (单价分析表 group), 002's 子单价分析表 and 015's 单价分析表 (清单计价报表).</summary>
Public Class PriceReportOtherTests
    ''' <summary>Price 1-1's lines per m3: the ration's 2 × (3 工时 at 10, 4 t at 5), and 利润 10 % of 直接费 100.</summary>
    Private Const Lines As String = "单价(元)：110.00;R001|工长|工时|6.000|10.00|60.00;M001|材料M001|t|8.000|5.00|40.00;0004|利润|%|10.000||10.00"

    ''' <summary>
    ''' Each report shows price 1-1 土方开挖 of ration 10001 (expected: lines of the sheet's text, split on ";"). The ration
    ''' gets a name and is marked a sub-price (子单价); B07 gets the setup its options dialogs save, a consumption line of R001.
    ''' </summary>
    <Theory>
    <InlineData("B04、价差明细", "单价编号：1-1|||定额编号：10001;" & Lines)>
    <InlineData("B04-05、价差明细(表尾增加主材)", Lines)>
    <InlineData("B04、价差明细（甲供材料明细）", Lines)>
    <InlineData("B06、价差明细(电价差,油料价差,不计费机械燃油价差,其他价差)及单耗表格 格式1", "单价分析表（主材价差）;" & Lines)>
    <InlineData("B07、价差明细(电价差,油料价差,不计费机械燃油价差,其他价差)及单耗表格 格式2", "单价(元)：110.00;R001|工长|工时|6.000|10.00|60.00;工长||6")>
    <InlineData("B10、单价分析表(定额单列，主材单列)", "10001|人工挖土方|m3|2.000|30.00|20.00|0.00|5.00|60.00|40.00|0.00|10.00;单价||||||||110.00")>
    <InlineData("B09、子单价分析表", "子目名称：人工挖土方;R001|工长|工时|3.000|10.00|30.00;M001|材料M001|t|4.000|5.00|20.00;0004|利润|%|50.000||5.00")>
    <InlineData("5.2.1-16、单价分析表", "项目编码：500101001001|||单价编号：1-1;" & Lines)>
    <InlineData("5.2.1-17、单价分析表(1)", "项目编码：500101001001|||单价编号：1-1;" & Lines)>
    Public Sub ReportShowsThePriceWithItsLines(ByVal name As String, ByVal expected As String)
        Dim f As FormItem = ReportTests.Open()
        ItemProperty.m_ItemType_ADll = 2
        SqlHelper.ExecuteNonQuery(f.TheItem.Connection, CommandType.Text, "UPDATE dbo.ProjRation SET Name = '人工挖土方', Unit = 'm3', SubPrice = 1")
        ReportTests.SaveOption(f, "B07、价差明细(电价差,油料价差,不计费机械燃油价差,其他价差)及单耗表格 格式2", "0@0@0@@0@0@0!工长|工时|R001")
        Dim text As String = ReportTests.Text(ReportTests.Generate(f, name))
        ItemTests.Close(f)
        For Each line As String In expected.Split(";"c)
            Assert.Contains(line, text)
        Next
    End Sub
End Class
