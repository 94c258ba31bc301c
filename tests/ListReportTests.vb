''' <summary>The bill-pricing reports of the 清单计价报表 group (015) on ReportTests' project, as a list-pricing project.</summary>
Public Class ListReportTests
    ''' <summary>
    ''' ReportTests' project with a 措施项目 group (SortType 1), an 其他项目 group (SortType 2) and a daywork labour
    ''' (工长 5 工时 at 10); the bill rows have TypeName '' as the bill page writes them. With fixture the bill group holds
    ''' devices and its row a device price 20 (130 a unit, 80 + 440 = 520 in all).
    ''' </summary>
    Private Shared Function Open(Optional ByVal fixture As Boolean = False) As FormItem
        Dim f As FormItem = ReportTests.Open()
        ItemProperty.m_ItemType_ADll = 2
        SqlHelper.ExecuteNonQuery(f.TheItem.Connection, CommandType.Text,
            "UPDATE dbo.ProjTable SET TypeName = '' " &
            "INSERT dbo.ProjTableSort (SortCode, SortName, SmallOrder, SortType) VALUES ('2', '措施项目', 2, 1) " &
            "INSERT dbo.ProjTableSort (SortCode, SortName, SmallOrder, SortType) VALUES ('3', '其他项目', 3, 2) " &
            "INSERT dbo.ProjTable (SortID, TreeCode, Code, Name, TypeName, Total) SELECT SortID, '0001', '1', '环境保护措施', '', 1000 FROM dbo.ProjTableSort WHERE SortType = 1 " &
            "INSERT dbo.ProjTable (SortID, TreeCode, Code, Name, TypeName, Total) SELECT SortID, '0001', '1', '预留金', '', 5000 FROM dbo.ProjTableSort WHERE SortType = 2 " &
            "INSERT dbo.PriceTime (SmallOrderID, Name, Unit, Price, TimePrice, Amount, GljSort) VALUES (1, '工长', '工时', 10, 10, 5, 1)")
        If fixture Then SqlHelper.ExecuteNonQuery(f.TheItem.Connection, CommandType.Text,
            "UPDATE dbo.ProjTableSort SET IsFixture = 1 WHERE SortType = 0 UPDATE dbo.ProjTable SET FixturePrice = 20, FixtureTotal = 80 WHERE PriceID IS NOT NULL")
        Return f
    End Function

    ''' <summary>Makes the report, closes the window; the sheet holds the expected text and no placeholder is left.</summary>
    Private Shared Sub Check(ByVal f As FormItem, ByVal name As String, ByVal expected As String, Optional ByVal fill As Action(Of Form) = Nothing)
        Dim text As String = ReportTests.Text(ReportTests.Generate(f, name, fill))
        ItemTests.Close(f)
        Assert.Contains(expected, text)
        Assert.DoesNotContain("{", text)
        Assert.DoesNotContain("&", text)
    End Sub

    ''' <summary>The 分类分项 lists through frmClassList: a plain list, or (分组打印) a page per group.</summary>
    <Theory>
    <InlineData("5.2.1-04、分类分项工程量清单计价表", False, False, "1|500101001001|土方开挖|m3|4.00|110.00|440.00")>
    <InlineData("5.2.1-04-1、分类分项工程量清单计价表(含设备价)", True, True, "|500101001001|土方开挖|m3|4.00|110.00|20.00|130.00|440.00|80.00|520.00")>
    Public Sub ClassListShowsTheBillRow(ByVal name As String, ByVal fixture As Boolean, ByVal grouped As Boolean, ByVal expected As String)
        Check(Open(fixture), name, expected, Sub(d)
                                                 CType(d.Controls.Find("ckbDiffPrint", True)(0), CheckBox).Checked = grouped
                                                 ReportTests.Accept(d)
                                             End Sub)
    End Sub

    ''' <summary>The 格式1 lists: the bill group picked in frmSelSort (the first), with its price code (and fee category).</summary>
    <Theory>
    <InlineData("5.2.1-04、分类分项工程量清单计价表(格式1)", False, "1|500101001001|土方开挖|m3|4.00|110.00|440.00|1-1|建筑工程")>
    <InlineData("5.2.1-04-1、分类分项工程量清单计价表(含设备价)格式1", True, "1|500101001001|土方开挖|m3|4.00|110.00|20.00|130.00|440.00|80.00|520.00|1-1")>
    Public Sub SelectedGroupListShowsTheBillRow(ByVal name As String, ByVal fixture As Boolean, ByVal expected As String)
        Check(Open(fixture), name, expected)
    End Sub

    ''' <summary>The 措施项目 and 其他项目 lists (frmWayList's level 2): the rows of the groups of their SortType.</summary>
    <Theory>
    <InlineData("5.2.1-05、措施项目清单计价表", "1|环境保护措施|1000.00")>
    <InlineData("5.2.1-06、其他项目清单计价表", "1|预留金|5000.00")>
    Public Sub WayListShowsItsGroupRows(ByVal name As String, ByVal expected As String)
        Check(Open(), name, expected)
    End Sub

    ''' <summary>零星工作 in detail (Yes to 是否列出明细): the labour head, then the daywork 工长 5 工时 × 10 = 50.</summary>
    <Fact>
    Public Sub LittleListShowsTheDaywork()
        Check(Open(), "5.2.1-07、零星工作项目计价表", "1|人工" & Environment.NewLine & "|工长||工时|10.00|5.00|50.00")
    End Sub
End Class
