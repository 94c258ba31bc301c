''' <summary>The reports of the 基础单价计算表 group (008).</summary>
Public Class BasePriceReportTests
    <Fact>
    Public Sub LabourPriceTableListsEachLabourPrice()
        Dim f As FormItem = ReportTests.Open()
        Dim cell As AxCELL50Lib.AxCell = ReportTests.Generate(f, "D01-1、人工单价表")
        Assert.Contains("1|R001|工长|工时|10", ReportTests.Text(cell))
        ItemTests.Close(f)
    End Sub
End Class
