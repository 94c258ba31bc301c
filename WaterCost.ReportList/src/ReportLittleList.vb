' Builds a pricing table from PriceTime rows grouped as gljsort 1, 2 and 4, each with a heading of
' code 1, 2 or 3. A saved Boolean option chooses between listing every item under its group
' heading and printing one summed line per group. SetReportFormat asks the user and stores the
' answer, and WriteWorkSheet calls it first when no answer is stored yet. Writing the rows into
' the Cell control is left to ReportCommon.FillDataListCopy.
Imports WaterCost.Report

Public Class ReportLittleList
    Inherits ReportBase


    Public Sub New(ByVal item As WaterCost.Module.ItemModule)
        MyBase.New(item)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "5.2.1-07、零星工作项目计价表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "清单计价报表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "清单计价_零星工作项目计价表.cll"
        End Get
    End Property

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        ' Only item type 2 builds the table; other types return False.
        Select Case (WaterCost.Module.ItemProperty.m_ItemType_ADll)
            Case 2
            Case Else
                Return False
        End Select
        ' A Nothing option means it was never saved, so the prompt runs once and the stored answer
        ' is reloaded.
        Dim recalSmall As Object = LoadOption()
        Dim recSmall As Boolean
        If recalSmall Is Nothing Then
            SetReportFormat()
            recalSmall = LoadOption()
        End If
        recSmall = recalSmall

        Dim strSQL As String = ""

        If recSmall Then
            ' The detailed form gives each group a heading row with zero amounts, followed by its
            ' items with total = TimePrice * Amount. Heading rows carry their group's gljsort and
            ' a negative smallorderID, so the final order by puts them ahead of that group's items
            ' with higher ids. UNION rather than UNION ALL also merges item rows that are
            ' identical in every column.
            strSQL = "select -100 as smallorderID , '1' as Code,'人工'  as Name,'人工' as GGName,'' as GGNumeric,'' as unit,0 as TimePrice,0 as Amount,0 as total ,1 as gljsort ,'' as memo " _
                               & " union select smallorderID,''as Code,Name,GGName,GGNumeric,unit,TimePrice,Amount,TimePrice*Amount as total ,gljsort ,memo  from dbo.PriceTime where gljsort=1 " _
                               & " union   select -100 as smallorderID , '2' as Code,'材料'  as Name,'材料' as GGName,'' as GGNumeric,'' as unit,0 as TimePrice,0 as Amount,0 as total ,2 as gljsort ,'' as memo " _
                               & " union select smallorderID,'' as Code,Name,GGName,GGNumeric,unit,TimePrice,Amount,TimePrice*Amount as total ,gljsort ,memo  from dbo.PriceTime where gljsort=2 " _
                               & " union   select -300 as smallorderID , '3' as Code,'机械'  as Name,'机械' as GGName,'' as GGNumeric,'' as unit,0 as TimePrice,0 as Amount,0 as total ,4 as gljsort ,'' as memo " _
                               & " union select smallorderID,''as Code,Name,GGName,GGNumeric,unit,TimePrice,Amount,TimePrice*Amount as total ,gljsort ,memo  from dbo.PriceTime where gljsort=4 " _
                               & " order by gljsort ,smallorderID"
        Else
            ' In the summary form, each select aggregates without GROUP BY, so it yields exactly
            ' one row even when its group is empty, and isnull makes that total 0. For example,
            ' material rows of 10 x 3 and 5 x 2 give a material total of 40.
            strSQL = "select -100 as smallorderID , '1' as Code,'人工'  as Name,'人工' as GGName,'' as GGNumeric,'' as unit,0 as TimePrice,0 as Amount,isnull(sum(TimePrice*Amount),0)  as total ,1 as gljsort ,'' as memo  from dbo.PriceTime where gljsort=1 " _
                             & " union    select -100 as smallorderID , '2' as Code,'材料'  as Name,'材料' as GGName,'' as GGNumeric,'' as unit,0 as TimePrice,0 as Amount,isnull(sum(TimePrice*Amount),0)  as total ,2 as gljsort ,'' as memo from dbo.PriceTime where gljsort=2" _
                             & " union    select -300 as smallorderID , '3' as Code,'机械'  as Name,'机械' as GGName,'' as GGNumeric,'' as unit,0 as TimePrice,0 as Amount,isnull(sum(TimePrice*Amount),0) as total ,4 as gljsort ,'' as memo from dbo.PriceTime where gljsort=4 order by gljsort ,smallorderID "

        End If
        Dim bRet As Boolean
        ' The helper's Boolean is returned unchanged as the report result.
        bRet = ReportCommon.FillDataListCopy(_item, strSQL, cell, 0, 0)

        Return bRet

    End Function 'WriteWorkSheet

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function SetReportFormat() As Boolean
        Dim optionValues As Object
        optionValues = LoadOption()
        Dim recalSmall As Boolean
        ' Returns True only when the answer is saved, because nothing was stored or it differs. A
        ' matching stored answer ends the function without a Return, giving False.
        If MessageBox.Show("是否列出明细？", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
            recalSmall = True
        Else : recalSmall = False
        End If

        If optionValues Is Nothing OrElse Not optionValues.Equals(recalSmall) Then
            SaveOption(recalSmall)
            Return True
        End If
    End Function

End Class
