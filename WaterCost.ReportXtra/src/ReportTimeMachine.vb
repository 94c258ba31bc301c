Imports WaterCost.Module
Imports AxCELL50Lib

''' <summary>
''' Day-work machinery unit-price report, filled into the "计日工机械单价表.cll" template from
''' PriceTime.
''' </summary>
Public Class ReportTimeMachine
    Inherits Report.ReportBase

    Public Sub New(ByVal item As ItemModule)
        MyBase.New(item)

    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "D09、计日工机械单价计算表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "基础单价计算表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "计日工机械单价表.cll"
        End Get
    End Property

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim Sql As String
        ' GljSort=4 picks the machinery rows; labour uses 1 and material 2. The total is
        ' computed per row, e.g. timeprice 85 × amount 2 = 170. Rows follow SmallOrderID
        ' order.
        Sql = "SELECT * ,timeprice*amount as total  FROM PriceTime where GljSort=4 order by SmallOrderID"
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
