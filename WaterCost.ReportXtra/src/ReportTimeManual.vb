Imports WaterCost.Module
Imports AxCELL50Lib

''' <summary>
''' Day-work labour unit-price report, filled into the "计日工人工单价表.cll" template from PriceTime.
''' </summary>
Public Class ReportTimeManual
    Inherits Report.ReportBase

    Public Sub New(ByVal item As ItemModule)
        MyBase.New(item)

    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "D07、计日工人工单价计算表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "基础单价计算表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "计日工人工单价表.cll"
        End Get
    End Property

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim Sql As String
        ' GljSort=1 picks the labour rows; material uses 2 and machinery 4. The total is
        ' computed per row, e.g. timeprice 12.5 × amount 8 = 100. Rows follow SmallOrderID
        ' order.
        Sql = "SELECT * ,timeprice*amount as total   FROM PriceTime where GljSort=1 order by SmallOrderID"
        ReportCommon.FillData(_item, Sql, cell, 0, 0)
        Return True
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function SetReportFormat() As Boolean


    End Function

End Class
