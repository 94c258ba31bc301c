' Defines two material price summary reports that query dbo.PriceMaterial and pass the SQL to
' ReportCommon.FillDataListCopy, which fills the cell control from sheet 0. Both write nothing and
' return False unless ItemProperty.m_ItemType_ADll is 2. The first lists materials flagged
' MasterGive=1 and has no options. The second lists MasterGive=0 materials and reads an AssortList
' option. When no option is stored yet, it gets one through SetReportFormat, so WriteWorkSheet may
' open a dialog before it queries.
Imports WaterCost.Module
Imports WaterCost.Report
Imports WaterCost.ReportOption

Public Class ReportMasterGiveMaterialList
    Inherits ReportBase
    Sub New(ByVal item As ItemModule)
        MyBase.New(item)
    End Sub


#Region "BaseClass"
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "5.2.1-12、招标人供应材料价格汇总表"
        End Get
    End Property


    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "清单计价报表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "清单计价_招标人供应材料价格汇总表.cll"
        End Get
    End Property

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim m_DetailLevel As Integer = ItemProperty.m_ItemType_ADll
        ' Any item type other than 2 returns False at once, so no query runs and the sheet is left
        ' untouched.
        Select Case m_DetailLevel
            Case 2
            Case Else
                Return False
        End Select
        ' Rows need a positive price or limit price, and the units 元 and % are excluded, so money
        ' and percentage entries never appear in the list.
        Dim sql As String = "select NameNew,Namesort,unit,limitprice,price,memo from dbo.PriceMaterial where MasterGive=1  AND ( price >0 OR limitprice>0) AND unit not in('元','%')"
        Return ReportCommon.FillDataListCopy(_Item, sql, cell, 0, 0)
    End Function

#End Region

    ''' <summary>
    ''' No option dialog is offered for this report, so SetReportFormat just reports success.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function SetReportFormat() As Boolean
        Return True
    End Function
End Class
Public Class ReportNotMasterGiveMaterialList
    Inherits ReportBase
    Sub New(ByVal item As ItemModule)
        MyBase.New(item)
    End Sub

#Region "BaseClass"
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "5.2.1-13、投标人自行采购主要材料预算价格汇总表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "清单计价报表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "清单计价_投标人自行采购主要材料预算价格汇总表.cll"
        End Get
    End Property

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim m_DetailLevel As Integer = ItemProperty.m_ItemType_ADll
        Select Case m_DetailLevel
            Case 2
            Case Else
                Return False
        End Select
        ' When no option has been saved, the dialog runs first and the option is loaded again, so
        ' the first run of this report prompts the user.
        Dim OL As Object = LoadOption()
        If (OL Is Nothing) Then
            Me.SetReportFormat()
            OL = LoadOption()
        End If

        Dim rl As AssortList = CType(OL, AssortList)

        ' Option1 decides the row set: False keeps only IsMainMaterial=1 rows, and True drops that
        ' filter and lists every MasterGive=0 material.
        Dim bShowAll As Boolean = rl.Option1
        Dim sql As String = "select NameNew,Namesort,unit,limitprice,price,memo from dbo.PriceMaterial where MasterGive=0 AND IsMainMaterial=1 AND ( price >0 OR limitprice>0) AND unit not in('元','%')"

        If bShowAll Then
            sql = "select NameNew,Namesort,unit,limitprice,price,memo from dbo.PriceMaterial where MasterGive=0 AND ( price >0 OR limitprice>0) AND unit not in('元','%')"
        End If
        Return ReportCommon.FillDataListCopy(_Item, sql, cell, 0, 0)
    End Function
#End Region


    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Shows frmMaterialList seeded from the stored Option1, or False when nothing is stored, then
    ''' builds a new AssortList from the form's NotShow value. It returns True only when that option
    ''' was saved; an equal option or any exception returns False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim OL As Object = LoadOption()
        Try
            Dim f0 As New frmMaterialList
            With f0
                If OL Is Nothing Then
                    .NotShow = False
                Else
                    Dim rl As AssortList = CType(OL, AssortList)
                    .NotShow = rl.Option1
                End If
                .ShowDialog()
            End With

            Dim rl0 As New AssortList
            rl0.Option1 = f0.NotShow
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
