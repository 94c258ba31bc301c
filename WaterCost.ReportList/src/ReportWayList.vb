' Fills the measures-item sheet for SORT_KIND_QD items by copying query results through
' ReportCommon.FillDataListCopy. The query takes ProjTable rows whose category has sorttype
' SORT_KIND_SBF and keeps them down to a tree depth stored in a WayList option. If no option is
' saved yet, WriteWorkSheet first runs SetReportFormat, which edits that depth in frmWayList
' (defaulting to 2) and saves it only when it changed.
Option Strict Off
Option Explicit On 

Imports WaterCost.Module
Imports System.Data.SqlClient

Public Class ReportWayList
    Inherits Report.ReportBase

    Public Sub New(ByVal item As ItemModule)
        MyBase.New(item)

    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "5.2.1-05、措施项目清单计价表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "清单计价报表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "清单计价_措施项目清单计价表.cll"
        End Get
    End Property

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean


        If ItemProperty.m_ItemType_ADll = SortKind.SORT_KIND_QD Then
        Else
            Return False
        End If


        Dim option1 As Object = LoadOption()
        ' On first use the format dialog runs so that a depth is stored before the query is built.
        If option1 Is Nothing Then
            SetReportFormat()
            option1 = LoadOption()
        End If

        Dim op As ReportOption.WayList = option1

        Dim intlevel As Integer = op.Option3


        Dim strSQL As String = "select A.*,B.Smallorder" + _
       " from dbo.ProjTable A,ProjTableSort B" + _
       " where A.sortid=B.sortid  " + _
       " And B.sortID in(select sortid from ProjTableSort where sorttype={0})" + _
       "  and len(A.treecode)/4<={1}   " + _
       " order by B.Smallorder,A.treecode"


        strSQL = String.Format(strSQL, SortKind.SORT_KIND_SBF, intlevel)

        Dim bret As Boolean = ReportCommon.FillDataListCopy(_item, strSQL, cell, 0, 0)


        Return bret

    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function SetReportFormat() As Boolean

        Try


            Dim option1 As Object = LoadOption()


            Dim frm As New frmWayList

            If option1 Is Nothing Then
                frm.level = 2
            Else
                Dim op As ReportOption.WayList = option1
                frm.level = op.Option3
            End If

            ' The dialog result is not checked, so the level is read back however the form was
            ' closed.
            frm.ShowDialog()


            Dim op1 As New ReportOption.WayList()
            op1.Option3 = frm.level
            frm.Dispose()

            Dim obj1 As Object = op1

            ' A new option is saved and True returned only when none existed or it differs; an
            ' exception is swallowed and yields False.
            If option1 Is Nothing OrElse option1.Equals(obj1) = False Then
                SaveOption(obj1)
                Return True

            End If
        Catch ex As Exception

        End Try
        Return False


    End Function
End Class
