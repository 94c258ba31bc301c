' Produces the other-items pricing list from a WayList option that SetReportFormat collects
' through frmWayList. It queries ProjTable rows of sort type 2 down to the chosen tree depth and
' hands them to ReportCommon.FillDataListCopy. Nothing is written unless
' ItemProperty.m_ItemType_ADll is 2. When no option is saved yet, the dialog runs before the
' query.
Imports WaterCost.Module
Imports WaterCost.Report
Imports WaterCost.ReportOption
Imports System.Data.SqlClient

Public Class ReportOtherList
    Inherits ReportBase
    Sub New(ByVal item As ItemModule)
        MyBase.New(item)
    End Sub

#Region "BaseClass"
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "5.2.1-06、其他项目清单计价表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "清单计价报表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "清单计价_其他项目清单计价表.cll"
        End Get
    End Property

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim m_DetailLevel As Integer = ItemProperty.m_ItemType_ADll
        Select Case m_DetailLevel
            Case 2
            Case Else
                Return False
        End Select
        Dim OL As Object = LoadOption()
        If (OL Is Nothing) Then
            Me.SetReportFormat()
            OL = LoadOption()
        End If
        Dim rl As WayList = CType(OL, WayList)
        ' Option3 is the tree depth limit, compared with len(treecode)/4; an 8-character code
        ' counts as depth 2, so a Level of 2 keeps codes up to 8 characters.
        Dim Level As Integer = rl.Option3
        Dim sql As String = "select A.*,B.Smallorder from dbo.ProjTable A,ProjTableSort B " & _
                "where A.sortid=B.sortid" & _
        "   And B.sortID in(select sortid from ProjTableSort where sorttype={0}) " & _
        " and len(A.treecode)/4<={1} " & _
        "  order by B.Smallorder,A.treecode"
        ' The placeholders become sort type 2 and the depth, and rows come out ordered by the
        ' sort's Smallorder and then by treecode.
        sql = String.Format(sql, 2, Level)
        Return ReportCommon.FillDataListCopy(_Item, sql, cell, 0, 0)
    End Function
#End Region
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Seeds frmWayList with the saved depth, or 2 when nothing is saved, then saves a new WayList
    ''' holding the chosen level. It returns True only after saving; an equal option or any
    ''' exception returns False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim OL As Object = LoadOption()
        Try
            Dim f0 As New frmWayList
            With f0
                If OL Is Nothing Then
                    .level = 2
                Else
                    Dim rl As WayList = CType(OL, WayList)
                    .level = rl.Option3
                End If
                .ShowDialog()
            End With

            Dim rl0 As New WayList
            rl0.Option3 = f0.level
            Dim OL0 As Object = rl0
            f0.Dispose()
            f0 = Nothing
            If OL Is Nothing OrElse Not OL.Equals(OL0) Then
                SaveOption(OL0)
                Return True
            End If
        Catch ex As Exception
        End Try

    End Function
End Class
