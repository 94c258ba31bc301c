''' <summary>
''' The reports of the 基础单价计算表 group (008) and the mix, material and machine reports of 清单计价报表 (015), on ReportTests'
''' project with labour-calculation lines, a mix, machines and daywork added.
''' </summary>
Public Class BasePriceReportTests
    ''' <summary>
    ''' Adds J001 单斗挖掘机 (折旧费 20 × 1, R001 2 × 10, 柴油 10 × 6: 100) and J002 自卸汽车 from the employer (R001 1 × 10), both
    ''' on the ration; mix H001 C20 (M001 0.3 × 5 = 1.5, 砂 0.5 × 50 = 25: 26.5) on the ration; R001's calculation 8 + 2; daywork
    ''' R001 12 × 5, M001 6 × 10, J001 110 × 2. Opens the project as a list-pricing one.
    ''' </summary>
    Private Shared Function Open() As FormItem
        ' The SQL below references M001, R001 and dbo.ProjRation rows that it does not insert, so
        ' it relies on the project ReportTests.Open returns.
        Dim f As FormItem = ReportTests.Open()
        ' Set to 2 before the reports are generated, as BillReportTests also does for the 015
        ' reports.
        ItemProperty.m_ItemType_ADll = 2
        ' The figures trace through the reports. J001 is 20 × 1 + 2 × 10 + 10 × 6 = 100 (fee item,
        ' labour, diesel), and J002 is 1 × 10 = 10. MasterGive 1 puts 砂 on the employer-supplied
        ' list 5.2.1-12, while 柴油 (0) goes on 5.2.1-13. The UPDATE has no WHERE, so it also marks
        ' the project's existing materials as main materials.
        SqlHelper.ExecuteNonQuery(f.TheItem.Connection, CommandType.Text,
            "INSERT dbo.PriceMaterial (MaterialCode, Name, Unit, Price, MasterGive) VALUES ('M002', '柴油', 'kg', 6, 0) " &
            "INSERT dbo.PriceMaterial (MaterialCode, Name, Unit, Price, MasterGive) VALUES ('M003', '砂', 'm3', 50, 1) " &
            "INSERT dbo.PriceMaterial (MaterialCode, Name, Unit, Price, MasterGive) VALUES ('M101', '折旧费', '元', 1, 0) " &
            "UPDATE dbo.PriceMaterial SET NameNew = Name, NameSort = '', Memo = '', IsMainMaterial = 1 " &
            "INSERT dbo.PriceManualCal (TreeCode, GljCode, UserCode, Name, Unit, CalBase, Price) VALUES ('1', 'R001', '1', '基本工资', '元', '800×12÷250', 8) " &
            "INSERT dbo.PriceManualCal (TreeCode, GljCode, UserCode, Name, Unit, CalBase, Price) VALUES ('2', 'R001', '2', '辅助工资', '元', '基本工资×25%', 2) " &
            "INSERT dbo.PriceMachine (MachineCode, Name, GGName, GGNumberName, Unit, Memo) VALUES ('J001', '单斗挖掘机', '单斗挖掘机', '1m3', '台时', '') " &
            "INSERT dbo.PriceMachine (MachineCode, Name, GGName, GGNumberName, Unit, Memo) VALUES ('J002', '自卸汽车', '自卸汽车', '5t', '台时', '{招标人提供机械}') " &
            "INSERT dbo.PriceMachineDetail (MachineCode, DetailCode, Unit, NewAmount, Type) VALUES ('J001', 'M101', '元', 20, 1) " &
            "INSERT dbo.PriceMachineDetail (MachineCode, DetailCode, Unit, NewAmount, Type) VALUES ('J001', 'R001', '工时', 2, 2) " &
            "INSERT dbo.PriceMachineDetail (MachineCode, DetailCode, Unit, NewAmount, Type) VALUES ('J001', 'M002', 'kg', 10, 2) " &
            "INSERT dbo.PriceMachineDetail (MachineCode, DetailCode, Unit, NewAmount, Type) VALUES ('J002', 'R001', '工时', 1, 2) " &
            "INSERT dbo.PriceAssort (AssortCode, Name, EngineerDepart, ConcreteGrade, CementGrade, MixtureRatio, WaterCementRatio, DiposeRatio, Unit, Price, Memo) " &
            "VALUES ('H001', 'C20混凝土', '大坝', 'C20', '42.5', '二级配', '0.5', '', 'm3', 26.5, '') " &
            "INSERT dbo.PriceAssortDetail (AssortCode, DetailCode, Unit, Price, NewAmount) VALUES ('H001', 'M001', 't', 5, 0.3) " &
            "INSERT dbo.PriceAssortDetail (AssortCode, DetailCode, Unit, Price, NewAmount) VALUES ('H001', 'M003', 'm3', 50, 0.5) " &
            "INSERT dbo.ProjRationDetail (RationID, GljCode, Unit, NewAmount, Team) SELECT RationID, 'J001', '台时', 1, '' FROM dbo.ProjRation " &
            "INSERT dbo.ProjRationDetail (RationID, GljCode, Unit, NewAmount, Team) SELECT RationID, 'J002', '台时', 1, '' FROM dbo.ProjRation " &
            "INSERT dbo.ProjRationDetail (RationID, GljCode, Unit, NewAmount, Team) SELECT RationID, 'H001', 'm3', 1, '' FROM dbo.ProjRation " &
            "INSERT dbo.PriceTime (SmallOrderID, Code, Name, Unit, Price, TimePrice, Amount, GljSort) VALUES (1, 'R001', '工长', '工时', 10, 12, 5, 1) " &
            "INSERT dbo.PriceTime (SmallOrderID, Code, Name, Unit, Price, TimePrice, Amount, GljSort) VALUES (2, 'M001', '材料M001', 't', 5, 6, 10, 2) " &
            "INSERT dbo.PriceTime (SmallOrderID, Code, Name, Unit, Price, TimePrice, Amount, GljSort) VALUES (3, 'J001', '单斗挖掘机', '台时', 100, 110, 2, 4)")
        ' Runs after the batch so the machine prices are computed from the detail rows just
        ' inserted, which the machine reports then show.
        PriceMachine.ComputeAllPrice(f.TheItem.Connection)
        Return f
    End Function

    Private Shared Sub Shows(ByVal name As String, ByVal expected As String)
        ' Each case opens a fresh project, so the cases of a theory share no data.
        Dim f As FormItem = Open()
        ' D02's formula-column dialog saves with 保存; the other dialogs take 确定.
        Dim text As String = ReportTests.Text(ReportTests.Generate(f, name, Sub(d)
                                                                              ' The 保存 button is found by its text prefix; when a
                                                                              ' dialog has none, it is accepted through
                                                                              ' ReportTests.Accept.
                                                                              Dim save As Button = d.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text.StartsWith("保存"))
                                                                              If save Is Nothing Then ReportTests.Accept(d) Else save.PerformClick()
                                                                          End Sub))
        ' Closed before the assertion, so the project is closed even when the match fails.
        ItemTests.Close(f)
        ' A substring match, so one expected row of the report is enough.
        Assert.Contains(expected, text)
    End Sub

    ''' <summary>Reports that list a table's rows under the template's field row.</summary>
    <Theory>
    <InlineData("D01-1、人工单价表", "1|R001|工长|工时|10.00")>
    <InlineData("D01、人工预算单价计算表", "2|辅助工资||基本工资×25%||2.00")>
    <InlineData("D02、材料单价计算表", "2|M002|柴油|kg|6.00")>
    <InlineData("D07、计日工人工单价计算表", "1|工长|工时|10.00|12.00|5.00|60.00")>
    <InlineData("D08、计日工材料单价计算表", "1|材料M001|t|5.00|6.00|10.00|60.00")>
    <InlineData("D09、计日工机械单价计算表", "1|单斗挖掘机|台时|100.00|110.00|2.00|220.00")>
    <InlineData("5.2.1-12、招标人供应材料价格汇总表", "1|砂||m3|50.00")>
    <InlineData("5.2.1-13、投标人自行采购主要材料预算价格汇总表", "2|柴油||kg|6.00")>
    Public Sub ListReportsShowEachRow(ByVal name As String, ByVal expected As String)
        ' Each daywork row ends with the daywork price times its amount: 12 × 5 = 60, 6 × 10 = 60
        ' and 110 × 2 = 220. Labour shows its unit price 10.00, and 柴油 shows its price of 6.
        Shows(name, expected)
    End Sub

    ''' <summary>Mix reports: a mix a row, a quantity and money pair for each material.</summary>
    <Theory>
    <InlineData("D04、混凝土及砂浆配合比计算表", "1|C20混凝土|26.5|0.3|1.5|0.5|25")>
    <InlineData("D04、混凝土及砂浆配合比计算表(按清单打印)", "500101001001|土方开挖|C20混凝土|C20|42.5|二级配|0.5|26.5|0.3|1.5|0.5|25")>
    <InlineData("5.2.1-11、混凝土配合比材料费表", "1|大坝|C20|42.5|二级配|0.5||0.3|1.5|0.5|25|26.5")>
    <InlineData("5.2.1-11、混凝土（砂浆）配合比材料费表（格式1）", "1|大坝|C20|42.5|二级配|0.5||0.3|1.5|0.5|25|26.5")>
    Public Sub MixReportsShowEachMaterial(ByVal name As String, ByVal expected As String)
        ' The H001 material pairs are 0.3 × 5 = 1.5 and 0.5 × 50 = 25, which add up to the 26.5
        ' stored as the mix price.
        Shows(name, expected)
    End Sub

    ''' <summary>Machine reports: a machine a row, its fee items in columns.</summary>
    <Theory>
    <InlineData("D03、施工机械台(组)班(时)费用计算表", "001|单斗挖掘机|台时|100|20|20|60")>
    <InlineData("D03-1、施工机械台(组)班(时)费用计算表(格式1)", "001|单斗挖掘机|100|||20||20|2|20|10|60|80")>
    <InlineData("5.2.1-14、招标人提供施工机械台时(班)费汇总表", "1|自卸汽车|5t|台时|||10||10|10")>
    <InlineData("5.2.1-15、投标人自备施工机械台时(班)费汇总表", "1|单斗挖掘机|1m3|台时||20|20|60||100")>
    <InlineData("5.2.1-15-1、投标人自备施工机械台时(班)费汇总表(格式1)", "1|单斗挖掘机|1m3|台时||20||20|20|2|60|10|80|100|100")>
    <InlineData("5.2.1-15-2、施工机械台时(班)费汇总表", "001|单斗挖掘机|100|||20||20|2|20|10|60|80")>
    <InlineData("5.2.1-15-3、施工机械台时(班)费汇总表(格式1)", "1|单斗挖掘机|1m3|台时||20||20|20|2|60|10|80|100|0")>
    Public Sub MachineReportsShowEachFee(ByVal name As String, ByVal expected As String)
        ' J001's 100 splits into 20 (fee item), 20 (labour, 2 × 10) and 60 (diesel, 10 × 6). J002,
        ' whose memo marks it as employer-supplied, appears only on 5.2.1-14, with 1 × 10 = 10 of
        ' labour.
        Shows(name, expected)
    End Sub
End Class
