' Fills a list table from the query stored under the Report_ContractList resource. Writing the
' rows is delegated to ReportCommon.FillDataListCopy with the same 0, 0 arguments the other list
' report passes. Only item type 2 produces it, and no user option is needed, so SetReportFormat
' simply returns True.
Imports WaterCost.Report

Public Class ReportProjTableContract01
    Inherits ReportBase

    Public Sub New(ByVal item As WaterCost.Module.ItemModule)
        MyBase.New(item)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "5.2.1-19、措施项目清单表(总价承包)"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "清单计价报表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "清单计价_措施项目清单表(总价承包).cll"
        End Get
    End Property

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        ' Other item types return False without running the query.
        Select Case (WaterCost.Module.ItemProperty.m_ItemType_ADll)
            Case 2
            Case Else
                Return False
        End Select

        Dim strSQL As String
        strSQL = Resource.Items("Report_ContractList")
        Dim bRet As Boolean
        ' The helper's Boolean becomes the report result.
        bRet = ReportCommon.FillDataListCopy(_item, strSQL, cell, 0, 0)
        Return bRet

    End Function 'WriteWorkSheet

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function SetReportFormat() As Boolean
        Return True

    End Function


End Class
