''' <summary>The reports of the 单价分析表 group (008): a page for price 1-1 with its fees and their lines.</summary>
Public Class PriceReportTests
    ''' <summary>M001 made a main material (the B05 lists and B01's loss memo); ration lines keep their first amounts (B02 耗量提效系数).</summary>
    <Theory>
    <InlineData("B01、常规格式1", "M001|材料M001|t|8.000|5.00|40.00|0.08%")>
    <InlineData("B01、常规格式1(人工及材料补差单列)", "0001|人工费|元|100.000||60.00")>
    <InlineData("B01、常规格式1(葛洲坝国外标特殊格式)", "0003|直接费|元|100.000||100.00")>
    <InlineData("B02、常规格式2", "R001|工长|工时|6.000|10.00|60.00")>
    <InlineData("B02、常规格式2（耗量提效系数）", "R001|工长|工时|6.000|1.00|6.000|10.00|60.00")>
    <InlineData("B03、设备安装(主材明细)", "主要耗用材料名称||单位|数量")>
    <InlineData("B05、表尾增加主材列表", "|合    计")>
    <InlineData("B05-1、表尾增加主材列表", "材料M001||t|8.0000")>
    <InlineData("B05-1、表尾增加主材列表(格式1)", "主材耗量：|材料M001||t|8.0000")>
    <InlineData("B05-2、表尾增加主材列表(格式2)", "材料M001（kg）||8.0000")>
    <InlineData("B05、表尾增加主材列表(混凝土拌合物特殊格式)", "|材料M001|t|8.000")>
    <InlineData("B05、表尾增加主材列表(混凝土拌合物特殊格式02)", "|材料M001|t|8.000")>
    Public Sub PriceAnalysisShowsThePriceItsFeesAndLines(ByVal name As String, ByVal expected As String)
        Dim f As FormItem = ReportTests.Open()
        SqlHelper.ExecuteNonQuery(f.TheItem.Connection, CommandType.Text, "UPDATE dbo.PriceMaterial SET IsMainMaterial = 1 UPDATE dbo.ProjRationDetail SET OldAmount = NewAmount")
        Dim text As String = ReportTests.Text(ReportTests.Generate(f, name))
        ItemTests.Close(f)
        Assert.Contains("项目名称：土方开挖", text)
        Assert.Contains("单价(元)：110.00", text)
        Assert.Contains(expected, text)
    End Sub

    ''' <summary>
    ''' Numbering style 50 with two labels: each line takes the label of its number (B01 numbers on across fee rows, B04
    ''' starts again under each fee row).
    ''' </summary>
    <Theory>
    <InlineData("B01、常规格式1", "0@1@50@甲 乙@0@0@0", "甲|工长;乙|材料M001")>
    <InlineData("B04、价差明细", "0@0@50@甲 乙@0@0@0@0@1@1", "甲|工长;甲|材料M001")>
    Public Sub LabelsNumberTheLines(ByVal name As String, ByVal options As String, ByVal expected As String)
        Dim f As FormItem = ReportTests.Open()
        ReportTests.SaveOption(f, name, options)
        Dim text As String = ReportTests.Text(ReportTests.Generate(f, name))
        ItemTests.Close(f)
        For Each line As String In expected.Split(";"c)
            Assert.Contains(line, text)
        Next
    End Sub

    ''' <summary>B05 listing every main material, not only the used ones; a material without a memo is listed too.</summary>
    <Fact>
    Public Sub AllMainMaterialsAreListedWithoutAMemo()
        Dim f As FormItem = ReportTests.Open()
        SqlHelper.ExecuteNonQuery(f.TheItem.Connection, CommandType.Text, "UPDATE dbo.PriceMaterial SET IsMainMaterial = 1, Memo = NULL")
        Dim text As String = ReportTests.Text(ReportTests.Generate(f, "B05、表尾增加主材列表", Sub(d)
                                                                                                   If d.Name = "frmPriceZCSetup" Then CType(BillTests.Member(d, "CkbOnlyUsed"), CheckBox).Checked = False
                                                                                                   ReportTests.Accept(d)
                                                                                               End Sub))
        ItemTests.Close(f)
        Assert.Contains(Environment.NewLine & "|材料M001|t|8.000", text)
    End Sub
End Class
