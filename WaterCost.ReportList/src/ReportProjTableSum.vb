' Fills a cell-control worksheet with a project total price table built from the ProjTable and
' ProjTableSort tables, in three report variants that derive from ReportBase. Each WriteWorkSheet
' proceeds only when m_ItemType_ADll is 2, builds one SQL text and passes it with the cell control
' to ReportCommon.FillDataListCopy, returning that call's result. ReportProjTableSum and
' ReportProjTableSum02 read a saved ReportOption.SumList. If none is saved they first call
' SetReportFormat, which edits the options in frmSumList and stores them through SaveOption. The
' options set tree depth per sort type, whether a PriceTime-based special row is added, and
' whether each sort type gets a numbered heading row. ReportProjTableSum02 then overwrites
' placeholder cells on sheet 0 with totals derived from ProjTableSort, while ReportProjTableSum01
' lists only SortType 0 rows and takes no options.
Imports WaterCost.Module
Imports WaterCost.Report
Imports WaterCost.ReportOption
Imports WaterCost.Win
Imports WaterCost.Module.ItemProperty
''' <summary>
''' Option-driven total price table whose SQL ends with a grand-total row labelled 合计 unless
''' headings are on and the time fee is off.
''' </summary>
Public Class ReportProjTableSum
    Inherits ReportBase
    Public Sub New(ByVal item As ItemModule)
        MyBase.New(item)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            ' The report's display name; TempletFileName below names the .cll template that the
            ' sheet is based on.
            Return "5.2.1-03、工程项目总价表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "清单计价报表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "清单计价_工程项目总价表.cll"
        End Get
    End Property
    ''' <summary>
    ''' Builds one of four SQL texts from the IsTimeFee and IsAdd options. Every variant orders by
    ''' orderID, smallorder, treecode, so orderID fixes the block and smallorder -1 puts a heading
    ''' row ahead of its block's details.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        ' Any item type other than 2 returns False before any option is loaded or any query runs.
        Select Case m_ItemType_ADll
            Case 2
            Case Else
                Return False
        End Select
        ' The first run with no saved option opens the option dialog through SetReportFormat, then
        ' reloads so the cast below sees the newly saved SumList.
        Dim objOption As Object = MyBase.LoadOption
        If objOption Is Nothing Then
            SetReportFormat()
            objOption = MyBase.LoadOption
        End If
        ' Option3, Option1 and Option2 cap tree depth for SortType 0, 1 and 2, in that order. They
        ' fill placeholders {0}, {1} and {2} of every query.
        Dim option1 As ReportOption.SumList = CType(objOption, ReportOption.SumList)
        Dim labourlevel As Integer = option1.Option3
        Dim materiallevel As Integer = option1.Option1
        Dim levelQ As Integer = option1.Option2
        Dim IsTimeFee As Boolean = option1.Option4
        ' Single quotes are doubled because the label is placed inside a quoted SQL literal by
        ' String.Format.
        Dim strSpecial As String = Replace(option1.Option5, "'", "''")
        Dim IsAdd As Boolean = option1.Option6
        Dim strSql As String
        ' Default query, used when IsTimeFee is off and IsAdd is off. len(A.treecode)/4 counts
        ' 4-character tree segments: an 8-character treecode gives 2 and is kept when the level is
        ' 2 or more. Detail rows carry orderID 0 and the 合计 row carries orderID 1, so the total
        ' sorts last. UNION also drops exact duplicate rows.
        strSql = "SELECT B.smallorder as smallorder ,A.treecode as treecode ,A.Code as code ,A.Name as name,(A.FixtureTotal+A.Total+A.OtherTotal+A.DriveTotal) as total ,0 as orderID " & _
"FROM ProjTable A,ProjTableSort B where A.sortID=B.sortID and len(A.treecode)/4<={0} AND B.SortType=0 " & _
" UNION " & _
"SELECT B.smallorder as smallorder ,A.treecode as treecode ,A.Code as code ,A.Name as name,(A.FixtureTotal+A.Total+A.OtherTotal+A.DriveTotal) as total ,0 as orderID " & _
"FROM ProjTable A,ProjTableSort B where A.sortID=B.sortID and len(A.treecode)/4<={1} AND B.SortType=1 " & _
" UNION " & _
"SELECT B.smallorder as smallorder ,A.treecode as treecode ,A.Code as code ,A.Name as name,(A.FixtureTotal+A.Total+A.OtherTotal+A.DriveTotal) as total ,0 as orderID " & _
"FROM ProjTable A,ProjTableSort B where A.sortID=B.sortID and len(A.treecode)/4<={2} AND B.SortType=2 " & _
" union " & _
"select 0 as smallorder, '' as treecode,'' as code,'合计：' as name, sum(SorttotalProce+SortFixtureTotal +SortOtherTotal+SortDriveTotal) as total ,1 as orderID " & _
" FROM ProjTableSort order by orderID,smallorder,treecode "
        strSql = String.Format(strSql, labourlevel, materiallevel, levelQ)
        ' The per-type totals and names stay 0 and empty unless IsAdd is on. They feed only the
        ' heading rows.
        Dim TotalSORTTYPE0, TotalSORTTYPE1, TotalSORTTYPE2 As Double
        TotalSORTTYPE0 = 0
        TotalSORTTYPE1 = 0
        TotalSORTTYPE2 = 0
        Dim strSORTTYPE0, strSORTTYPE1, strSORTTYPE2 As String
        strSORTTYPE0 = ""
        strSORTTYPE1 = ""
        strSORTTYPE2 = ""
        If IsAdd Then
            ' isnull turns the NULL that sum gives over no matching rows into 0, so a sort type
            ' with no rows gets a heading total of 0.
            TotalSORTTYPE0 = SqlHelper.ExecuteScalar(_item.Connection, CommandType.Text, "select  isnull (sum(SortTotalProce+SortDriveTotal+SortOtherTotal+SortFixtureTotal),0) from dbo.ProjTableSort where SortType=0")
            TotalSORTTYPE1 = SqlHelper.ExecuteScalar(_item.Connection, CommandType.Text, "select  isnull (sum(SortTotalProce+SortDriveTotal+SortOtherTotal+SortFixtureTotal),0) from dbo.ProjTableSort where SortType=1")
            TotalSORTTYPE2 = SqlHelper.ExecuteScalar(_item.Connection, CommandType.Text, "select  isnull (sum(SortTotalProce+SortDriveTotal+SortOtherTotal+SortFixtureTotal),0) from dbo.ProjTableSort where SortType=2")
            ' The heading name is the sortname of whichever SortType row top 1 returns, with
            ' quotes doubled for the SQL literal.
            strSORTTYPE0 = Replace(SqlHelper.ExecuteScalar(_item.Connection, CommandType.Text, "select top 1  isnull(  sortname,'') from dbo.ProjTableSort where SortType=0"), "'", "''")
            strSORTTYPE1 = Replace(SqlHelper.ExecuteScalar(_item.Connection, CommandType.Text, "select  top 1  isnull(  sortname,'') from dbo.ProjTableSort where SortType=1"), "'", "''")
            strSORTTYPE2 = Replace(SqlHelper.ExecuteScalar(_item.Connection, CommandType.Text, "select top 1  isnull(  sortname,'') from dbo.ProjTableSort where SortType=2"), "'", "''")
        End If

        ' Stays 0 when IsTimeFee is off. When on, it is inserted as a numeric literal into both
        ' the special row and the 合计 row.
        Dim intTimeFee As Decimal = 0
        If IsTimeFee Then
            intTimeFee = SqlHelper.ExecuteScalar(_item.Connection, CommandType.Text, "select  isnull (sum(TimePrice *Amount ),0) from dbo.PriceTime")
            If IsAdd Then
                ' Time fee with headings. Rows with orderID 0 to 2 each hold a heading row
                ' (smallorder -1, code 一/二/三, that type's total) followed by its details. orderID
                ' 3 is the special row carrying the PriceTime sum, and orderID 4 is 合计, equal to
                ' the ProjTableSort sum plus that fee. For example, a ProjTableSort sum of 5000
                ' with a fee of 300 shows 300 and then 5300.
                strSql = "SELECT -1 as smallorder,'' as treecode,'一' as code,'{5}' as name,  {6} as total ,0 as orderID    " & _
" UNION " & _
"SELECT B.smallorder as smallorder ,A.treecode as treecode ,A.Code as code ,A.Name as name,(A.FixtureTotal+A.Total+A.OtherTotal+A.DriveTotal) as total ,0 as orderID " & _
"FROM ProjTable A,ProjTableSort B where A.sortID=B.sortID and len(A.treecode)/4<={0} AND B.SortType=0 " & _
" UNION " & _
"SELECT -1 as smallorder,'' as treecode,'二' as code,'{7}' as name,  {8} as total ,1 as orderID    " & _
" UNION " & _
"SELECT B.smallorder as smallorder ,A.treecode as treecode ,A.Code as code ,A.Name as name,(A.FixtureTotal+A.Total+A.OtherTotal+A.DriveTotal) as total ,1 as orderID " & _
"FROM ProjTable A,ProjTableSort B where A.sortID=B.sortID and len(A.treecode)/4<={1} AND B.SortType=1 " & _
" UNION " & _
"SELECT -1 as smallorder,'' as treecode,'三' as code,'{9}' as name,  {10} as total ,2 as orderID    " & _
" UNION " & _
"SELECT B.smallorder as smallorder ,A.treecode as treecode ,A.Code as code ,A.Name as name,(A.FixtureTotal+A.Total+A.OtherTotal+A.DriveTotal) as total ,2 as orderID " & _
"FROM ProjTable A,ProjTableSort B where A.sortID=B.sortID and len(A.treecode)/4<={2} AND B.SortType=2 " & _
" union " & _
"select 0 as smallorder, '' as treecode,'' as code,'{3}' as name,  {4} as total ,3 as orderID    " & _
" union " & _
"select 0 as smallorder, '' as treecode,'' as code,'合计：' as name, sum(SorttotalProce+SortFixtureTotal +SortOtherTotal+SortDriveTotal) +{4} as total ,4 as orderID " & _
" FROM ProjTableSort order by orderID,smallorder,treecode "
                ' Argument order must match the indices: {3} special label, {4} fee, and {5}-{10}
                ' alternate heading name and heading total for types 0, 1 and 2.
                strSql = String.Format(strSql, labourlevel, materiallevel, levelQ, strSpecial, intTimeFee, strSORTTYPE0, TotalSORTTYPE0, strSORTTYPE1, TotalSORTTYPE1, strSORTTYPE2, TotalSORTTYPE2)
            Else
                ' Time fee without headings: all details share orderID 0, the special row uses 1
                ' and 合计 uses 2, so both trail the details.
                strSql = "SELECT B.smallorder as smallorder ,A.treecode as treecode ,A.Code as code ,A.Name as name,(A.FixtureTotal+A.Total+A.OtherTotal+A.DriveTotal) as total ,0 as orderID " & _
"FROM ProjTable A,ProjTableSort B where A.sortID=B.sortID and len(A.treecode)/4<={0} AND B.SortType=0 " & _
" UNION " & _
"SELECT B.smallorder as smallorder ,A.treecode as treecode ,A.Code as code ,A.Name as name,(A.FixtureTotal+A.Total+A.OtherTotal+A.DriveTotal) as total ,0 as orderID " & _
"FROM ProjTable A,ProjTableSort B where A.sortID=B.sortID and len(A.treecode)/4<={1} AND B.SortType=1 " & _
    " UNION " & _
    "SELECT B.smallorder as smallorder ,A.treecode as treecode ,A.Code as code ,A.Name as name,(A.FixtureTotal+A.Total+A.OtherTotal+A.DriveTotal) as total ,0 as orderID " & _
    "FROM ProjTable A,ProjTableSort B where A.sortID=B.sortID and len(A.treecode)/4<={2} AND B.SortType=2 " & _
    " union " & _
    "select 0 as smallorder, '' as treecode,'' as code,'{3}' as name,  {4} as total ,1 as orderID    " & _
" union " & _
"select 0 as smallorder, '' as treecode,'' as code,'合计：' as name, sum(SorttotalProce+SortFixtureTotal +SortOtherTotal+SortDriveTotal) +{4} as total ,2 as orderID " & _
" FROM ProjTableSort order by orderID,smallorder,treecode "
                strSql = String.Format(strSql, labourlevel, materiallevel, levelQ, strSpecial, intTimeFee)
            End If
        Else
            ' With IsTimeFee off and IsAdd off, no branch runs and the default query from above is
            ' kept.
            If IsAdd Then
                ' Headings without time fee: the same block layout as the time-fee query, but it
                ' ends after the SortType 2 details, so this variant has neither a special row nor
                ' a 合计 row.
                strSql = "SELECT -1 as smallorder,'' as treecode,'一' as code,'{3}' as name,  {4} as total ,0 as orderID    " & _
" UNION " & _
"SELECT B.smallorder as smallorder ,A.treecode as treecode ,A.Code as code ,A.Name as name,(A.FixtureTotal+A.Total+A.OtherTotal+A.DriveTotal) as total ,0 as orderID " & _
"FROM ProjTable A,ProjTableSort B where A.sortID=B.sortID and len(A.treecode)/4<={0} AND B.SortType=0 " & _
" UNION " & _
"SELECT -1 as smallorder,'' as treecode,'二' as code,'{5}' as name,  {6} as total ,1 as orderID    " & _
" UNION " & _
"SELECT B.smallorder as smallorder ,A.treecode as treecode ,A.Code as code ,A.Name as name,(A.FixtureTotal+A.Total+A.OtherTotal+A.DriveTotal) as total ,1 as orderID " & _
"FROM ProjTable A,ProjTableSort B where A.sortID=B.sortID and len(A.treecode)/4<={1} AND B.SortType=1 " & _
" UNION " & _
"SELECT -1 as smallorder,'' as treecode,'三' as code,'{7}' as name,  {8} as total ,2 as orderID    " & _
" UNION " & _
"SELECT B.smallorder as smallorder ,A.treecode as treecode ,A.Code as code ,A.Name as name,(A.FixtureTotal+A.Total+A.OtherTotal+A.DriveTotal) as total ,2 as orderID " & _
"FROM ProjTable A,ProjTableSort B where A.sortID=B.sortID and len(A.treecode)/4<={2} AND B.SortType=2 order by orderID,smallorder,treecode "
                ' Here {3}-{8} are heading name and heading total for types 0, 1 and 2. strSpecial
                ' and intTimeFee are not passed because this text has no {9} or {10}.
                strSql = String.Format(strSql, labourlevel, materiallevel, levelQ, strSORTTYPE0, TotalSORTTYPE0, strSORTTYPE1, TotalSORTTYPE1, strSORTTYPE2, TotalSORTTYPE2)
            End If
        End If
        ' The query and the cell control are handed to the shared fill routine, and its Boolean
        ' becomes this method's result.
        Return ReportCommon.FillDataListCopy(_item, strSql, cell, 0, 0)
    End Function
    ''' <summary>
    ''' True marks this report as having editable format options, which SetReportFormat supplies.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Seeds frmSumList from the saved SumList, or from defaults when none exists: depth 2 for
    ''' every type, both switches off, and the special label 零星工作项目. It then copies the form's
    ''' values back into a new SumList. Returns True only when that option is saved.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Try
            Dim objOption As Object = MyBase.LoadOption
            Dim frmOption As New frmSumList
            With frmOption
                ' form field level maps to Option3, levelC to Option1 and levelQ to Option2, the
                ' same mapping WriteWorkSheet uses for types 0, 1 and 2.
                If objOption Is Nothing Then
                    .level = 2
                    .levelC = 2
                    .levelQ = 2
                    .IsTimeFee = False
                    .IsAdd = False
                    .Str = "零星工作项目"
                Else
                    Dim listInfo As ReportOption.SumList = CType(objOption, ReportOption.SumList)
                    .level = listInfo.Option3
                    .levelC = listInfo.Option1
                    .levelQ = listInfo.Option2
                    .IsTimeFee = listInfo.Option4
                    .IsAdd = listInfo.Option6
                    .Str = listInfo.Option5
                End If
                ' The dialog result is not examined; whatever values the form holds after closing
                ' are read back.
                frmOption.ShowDialog()
                Dim listCodeInfo As New ReportOption.SumList
                listCodeInfo.Option3 = .level
                listCodeInfo.Option1 = .levelC
                listCodeInfo.Option2 = .levelQ
                listCodeInfo.Option4 = .IsTimeFee
                listCodeInfo.Option5 = .Str
                listCodeInfo.Option6 = .IsAdd
                Dim objNewOption As Object = listCodeInfo
                ' Saves when nothing was stored before or when SumList's Equals reports a
                ' difference. An unchanged option falls through to the default False, and an
                ' exception caught below also yields False.
                If objOption Is Nothing OrElse Not objOption.Equals(objNewOption) Then
                    MyBase.SaveOption(objNewOption)
                    Return True
                End If
            End With
        Catch ex As Exception
        End Try
    End Function
End Class
''' <summary>
''' Fixed-layout variant: lists SortType 0 summary rows only and has no format options.
''' </summary>
Public Class ReportProjTableSum01
    Inherits ReportBase
    Public Sub New(ByVal item As ItemModule)
        MyBase.New(item)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "5.2.1-03-1、工程项目总价表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "清单计价报表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "清单计价_工程项目总价表(格式1).cll"
        End Get
    End Property
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Select Case m_ItemType_ADll
            Case 2
            Case Else
                Return False
        End Select
        Dim strSql As String
        ' Each ProjTableSort row of SortType 0, ordered by smallorder, plus a computed Total of
        ' its four sort amounts and an empty Memo column.
        strSql = " select *,SortTotalProce +SortDriveTotal+SortOtherTotal+SortFixtureTotal as Total ,''as Memo from ProjTableSort where sorttype=0 order by smallorder"
        Return ReportCommon.FillDataListCopy(_item, strSql, cell, 0, 0)
    End Function
    ''' <summary>
    ''' False tells callers this report has no options to edit.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' The Try block holds no statements, so this returns the Boolean default False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Try
        Catch ex As Exception
        End Try
    End Function
End Class
''' <summary>
''' Variant that fills the same option-driven rows as the first class, with no 合计 row, and then
''' writes grand totals into placeholder cells.
''' </summary>
Public Class ReportProjTableSum02
    Inherits ReportBase
    Public Sub New(ByVal item As ItemModule)
        MyBase.New(item)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "5.2.1-03、工程项目总价表(格式2)"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "清单计价报表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "清单计价_工程项目总价表(格式2).cll"
        End Get
    End Property
    ''' <summary>
    ''' The SQL texts match the first class without the 合计 row. After filling, it runs strtotal2 and
    ''' overwrites the placeholder cells with its three values.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Select Case m_ItemType_ADll
            Case 2
            Case Else
                Return False
        End Select
        ' As in the first class, a missing option opens the dialog first and then reloads the
        ' saved SumList.
        Dim objOption As Object = MyBase.LoadOption
        If objOption Is Nothing Then
            SetReportFormat()
            objOption = MyBase.LoadOption
        End If
        Dim option1 As ReportOption.SumList = CType(objOption, ReportOption.SumList)
        Dim labourlevel As Integer = option1.Option3
        Dim materiallevel As Integer = option1.Option1
        Dim levelQ As Integer = option1.Option2
        Dim IsTimeFee As Boolean = option1.Option4
        Dim strSpecial As String = Replace(option1.Option5, "'", "''")
        Dim IsAdd As Boolean = option1.Option6
        Dim strtotal2 As String
        Dim strSql As String
        ' One row of three columns read by index: the ProjTableSort grand total plus {0}, that
        ' figure times 0.05, and times 0.02, both cast to decimal(18,2). The first two columns
        ' share the alias total, which index access ignores. A grand total of 1000 with fee 0
        ' gives 1000, 50.00 and 20.00.
        strtotal2 = "select sum(SorttotalProce+SortFixtureTotal +SortOtherTotal+SortDriveTotal )+{0} as total ,cast((sum(SorttotalProce+SortFixtureTotal +SortOtherTotal+SortDriveTotal)+{0})*0.05 as  decimal(18,2)) as total ,cast((sum(SorttotalProce+SortFixtureTotal +SortOtherTotal+SortDriveTotal)+{0})* 0.02 as decimal(18,2)) as total2 " & _
" FROM ProjTableSort "
        ' Kept as the final query only when IsTimeFee and IsAdd are both off. All rows carry
        ' orderID 0.
        strSql = "SELECT B.smallorder as smallorder ,A.treecode as treecode ,A.Code as code ,A.Name as name,(A.FixtureTotal+A.Total+A.OtherTotal+A.DriveTotal) as total ,0 as orderID " & _
    "FROM ProjTable A,ProjTableSort B where A.sortID=B.sortID and len(A.treecode)/4<={0} AND B.SortType=0 " & _
    " UNION " & _
    "SELECT B.smallorder as smallorder ,A.treecode as treecode ,A.Code as code ,A.Name as name,(A.FixtureTotal+A.Total+A.OtherTotal+A.DriveTotal) as total ,0 as orderID " & _
    "FROM ProjTable A,ProjTableSort B where A.sortID=B.sortID and len(A.treecode)/4<={1} AND B.SortType=1 " & _
    " UNION " & _
    "SELECT B.smallorder as smallorder ,A.treecode as treecode ,A.Code as code ,A.Name as name,(A.FixtureTotal+A.Total+A.OtherTotal+A.DriveTotal) as total ,0 as orderID " & _
    "FROM ProjTable A,ProjTableSort B where A.sortID=B.sortID and len(A.treecode)/4<={2} AND B.SortType=2 order by orderID,smallorder,treecode "
        strSql = String.Format(strSql, labourlevel, materiallevel, levelQ)
        Dim TotalSORTTYPE0, TotalSORTTYPE1, TotalSORTTYPE2 As Double
        TotalSORTTYPE0 = 0
        TotalSORTTYPE1 = 0
        TotalSORTTYPE2 = 0
        Dim strSORTTYPE0, strSORTTYPE1, strSORTTYPE2 As String
        strSORTTYPE0 = ""
        strSORTTYPE1 = ""
        strSORTTYPE2 = ""
        If IsAdd Then
            TotalSORTTYPE0 = SqlHelper.ExecuteScalar(_item.Connection, CommandType.Text, "select  isnull (sum(SortTotalProce+SortDriveTotal+SortOtherTotal+SortFixtureTotal),0) from dbo.ProjTableSort where SortType=0")
            TotalSORTTYPE1 = SqlHelper.ExecuteScalar(_item.Connection, CommandType.Text, "select  isnull (sum(SortTotalProce+SortDriveTotal+SortOtherTotal+SortFixtureTotal),0) from dbo.ProjTableSort where SortType=1")
            TotalSORTTYPE2 = SqlHelper.ExecuteScalar(_item.Connection, CommandType.Text, "select  isnull (sum(SortTotalProce+SortDriveTotal+SortOtherTotal+SortFixtureTotal),0) from dbo.ProjTableSort where SortType=2")
            strSORTTYPE0 = Replace(SqlHelper.ExecuteScalar(_item.Connection, CommandType.Text, "select top 1  isnull(  sortname,'') from dbo.ProjTableSort where SortType=0"), "'", "''")
            strSORTTYPE1 = Replace(SqlHelper.ExecuteScalar(_item.Connection, CommandType.Text, "select  top 1  isnull(  sortname,'') from dbo.ProjTableSort where SortType=1"), "'", "''")
            strSORTTYPE2 = Replace(SqlHelper.ExecuteScalar(_item.Connection, CommandType.Text, "select top 1  isnull(  sortname,'') from dbo.ProjTableSort where SortType=2"), "'", "''")
        End If

        ' strtotal2 is formatted in every branch: with the fee when IsTimeFee is on, otherwise
        ' with 0, so its {0} is always filled before the query runs.
        Dim intTimeFee As Decimal = 0
        If IsTimeFee Then
            intTimeFee = SqlHelper.ExecuteScalar(_item.Connection, CommandType.Text, "select  isnull (sum(TimePrice *Amount ),0) from dbo.PriceTime")
            If IsAdd Then
                ' Same heading layout as the first class, ending with the special row at orderID 3
                ' and no 合计 row.
                strSql = "SELECT -1 as smallorder,'' as treecode,'一' as code,'{5}' as name,  {6} as total ,0 as orderID    " & _
" UNION " & _
"SELECT B.smallorder as smallorder ,A.treecode as treecode ,A.Code as code ,A.Name as name,(A.FixtureTotal+A.Total+A.OtherTotal+A.DriveTotal) as total ,0 as orderID " & _
"FROM ProjTable A,ProjTableSort B where A.sortID=B.sortID and len(A.treecode)/4<={0} AND B.SortType=0 " & _
" UNION " & _
"SELECT -1 as smallorder,'' as treecode,'二' as code,'{7}' as name,  {8} as total ,1 as orderID    " & _
" UNION " & _
"SELECT B.smallorder as smallorder ,A.treecode as treecode ,A.Code as code ,A.Name as name,(A.FixtureTotal+A.Total+A.OtherTotal+A.DriveTotal) as total ,1 as orderID " & _
"FROM ProjTable A,ProjTableSort B where A.sortID=B.sortID and len(A.treecode)/4<={1} AND B.SortType=1 " & _
" UNION " & _
"SELECT -1 as smallorder,'' as treecode,'三' as code,'{9}' as name,  {10} as total ,2 as orderID    " & _
" UNION " & _
"SELECT B.smallorder as smallorder ,A.treecode as treecode ,A.Code as code ,A.Name as name,(A.FixtureTotal+A.Total+A.OtherTotal+A.DriveTotal) as total ,2 as orderID " & _
"FROM ProjTable A,ProjTableSort B where A.sortID=B.sortID and len(A.treecode)/4<={2} AND B.SortType=2 " & _
" union " & _
"select 0 as smallorder, '' as treecode,'' as code,'{3}' as name,  {4} as total ,3 as orderID   " & _
                " order by orderID,smallorder,treecode "
                ' Indices match the first class: {3} label, {4} fee, and {5}-{10} heading names
                ' and totals.
                strSql = String.Format(strSql, labourlevel, materiallevel, levelQ, strSpecial, intTimeFee, strSORTTYPE0, TotalSORTTYPE0, strSORTTYPE1, TotalSORTTYPE1, strSORTTYPE2, TotalSORTTYPE2)
                strtotal2 = String.Format(strtotal2, intTimeFee)
            Else
                ' Time fee without headings: details at orderID 0 and the special row at orderID
                ' 1, last.
                strSql = "SELECT B.smallorder as smallorder ,A.treecode as treecode ,A.Code as code ,A.Name as name,(A.FixtureTotal+A.Total+A.OtherTotal+A.DriveTotal) as total ,0 as orderID " & _
    "FROM ProjTable A,ProjTableSort B where A.sortID=B.sortID and len(A.treecode)/4<={0} AND B.SortType=0 " & _
    " UNION " & _
    "SELECT B.smallorder as smallorder ,A.treecode as treecode ,A.Code as code ,A.Name as name,(A.FixtureTotal+A.Total+A.OtherTotal+A.DriveTotal) as total ,0 as orderID " & _
    "FROM ProjTable A,ProjTableSort B where A.sortID=B.sortID and len(A.treecode)/4<={1} AND B.SortType=1 " & _
    " UNION " & _
    "SELECT B.smallorder as smallorder ,A.treecode as treecode ,A.Code as code ,A.Name as name,(A.FixtureTotal+A.Total+A.OtherTotal+A.DriveTotal) as total ,0 as orderID " & _
    "FROM ProjTable A,ProjTableSort B where A.sortID=B.sortID and len(A.treecode)/4<={2} AND B.SortType=2 " & _
    " union " & _
    "select 0 as smallorder, '' as treecode,'' as code,'{3}' as name,  {4} as total ,1 as orderID   " & _
    " order by orderID,smallorder,treecode "
                strtotal2 = String.Format(strtotal2, intTimeFee)
                strSql = String.Format(strSql, labourlevel, materiallevel, levelQ, strSpecial, intTimeFee)
            End If
        Else
            If IsAdd Then
                ' Headings without the time fee, with neither a special row nor a total row.
                strSql = "SELECT -1 as smallorder,'' as treecode,'一' as code,'{3}' as name,  {4} as total ,0 as orderID    " & _
" UNION " & _
"SELECT B.smallorder as smallorder ,A.treecode as treecode ,A.Code as code ,A.Name as name,(A.FixtureTotal+A.Total+A.OtherTotal+A.DriveTotal) as total ,0 as orderID " & _
"FROM ProjTable A,ProjTableSort B where A.sortID=B.sortID and len(A.treecode)/4<={0} AND B.SortType=0 " & _
" UNION " & _
"SELECT -1 as smallorder,'' as treecode,'二' as code,'{5}' as name,  {6} as total ,1 as orderID    " & _
" UNION " & _
"SELECT B.smallorder as smallorder ,A.treecode as treecode ,A.Code as code ,A.Name as name,(A.FixtureTotal+A.Total+A.OtherTotal+A.DriveTotal) as total ,1 as orderID " & _
"FROM ProjTable A,ProjTableSort B where A.sortID=B.sortID and len(A.treecode)/4<={1} AND B.SortType=1 " & _
" UNION " & _
"SELECT -1 as smallorder,'' as treecode,'三' as code,'{7}' as name,  {8} as total ,2 as orderID    " & _
" UNION " & _
"SELECT B.smallorder as smallorder ,A.treecode as treecode ,A.Code as code ,A.Name as name,(A.FixtureTotal+A.Total+A.OtherTotal+A.DriveTotal) as total ,2 as orderID " & _
"FROM ProjTable A,ProjTableSort B where A.sortID=B.sortID and len(A.treecode)/4<={2} AND B.SortType=2 order by orderID,smallorder,treecode "
                strSql = String.Format(strSql, labourlevel, materiallevel, levelQ, strSORTTYPE0, TotalSORTTYPE0, strSORTTYPE1, TotalSORTTYPE1, strSORTTYPE2, TotalSORTTYPE2)
                ' With no time fee the placeholder sums cover ProjTableSort alone.
                strtotal2 = String.Format(strtotal2, 0)
            Else
                strtotal2 = String.Format(strtotal2, 0)
            End If
        End If
        ' The fill runs before the placeholder scan, so the scan reads sheet 0 as the fill left
        ' it.
        Dim ok As Boolean = ReportCommon.FillDataListCopy(_item, strSql, cell, 0, 0)
        ' Only row 0 of strtotal2's result is read.
        Dim table As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strtotal2).Tables(0)
        With cell
            ' Both loops include their upper bound, so the scan covers indices 0 through the
            ' values GetRows(0) and GetCols(0) return.
            For row As Integer = 0 To .GetRows(0)
                For col As Integer = 0 To .GetCols(0)
                    Dim strResult As String = ""
                    ' Appending "" turns a Nothing cell string into an empty string before the
                    ' comparisons.
                    Dim strFieldInfo As String = .GetCellString(col, row, 0) & ""
                    ' Each placeholder text is replaced only when it makes up the whole cell:
                    ' column 0, 1 or 2 of the total row.
                    If strFieldInfo = "&SpecialTotal&" Then
                        strResult = CStr(table.Rows(0)(0))
                        .SetCellString(col, row, 0, strResult)
                    ElseIf strFieldInfo = "&SpecialZLJ&" Then
                        strResult = CStr(table.Rows(0)(1))
                        .SetCellString(col, row, 0, strResult)
                    ElseIf strFieldInfo = "&SpecialSafe&" Then
                        strResult = CStr(table.Rows(0)(2))
                        .SetCellString(col, row, 0, strResult)
                    ElseIf strFieldInfo = "&SpecialAllFee&" Then
                        ' Adds the three figures, divides by 100, rounds with RoundEx to 0 places
                        ' and multiplies back by 100. For 1000, 50 and 20 the division gives 10.7.
                        Dim aa As Decimal = CType((table.Rows(0)(0) + table.Rows(0)(1) + table.Rows(0)(2)) / 100, Decimal)
                        aa = WinUtility.RoundEx(aa, 0)
                        aa = aa * 100
                        .SetCellString(col, row, 0, CStr(aa))
                    End If
                Next
            Next
        End With
        ' Only the fill's result is returned; the placeholder pass does not affect it.
        Return ok

    End Function
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Same dialog flow and defaults as the first class's SetReportFormat: it returns True only
    ''' after saving a new or changed SumList, and False on no change or on an exception.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Try
            Dim objOption As Object = MyBase.LoadOption
            Dim frmOption As New frmSumList
            With frmOption
                If objOption Is Nothing Then
                    .level = 2
                    .levelC = 2
                    .levelQ = 2
                    .IsTimeFee = False
                    .IsAdd = False
                    .Str = "零星工作项目"
                Else
                    Dim listInfo As ReportOption.SumList = CType(objOption, ReportOption.SumList)
                    .level = listInfo.Option3
                    .levelC = listInfo.Option1
                    .levelQ = listInfo.Option2
                    .IsTimeFee = listInfo.Option4
                    .IsAdd = listInfo.Option6
                    .Str = listInfo.Option5
                End If
                frmOption.ShowDialog()
                Dim listCodeInfo As New ReportOption.SumList
                listCodeInfo.Option3 = .level
                listCodeInfo.Option1 = .levelC
                listCodeInfo.Option2 = .levelQ
                listCodeInfo.Option4 = .IsTimeFee
                listCodeInfo.Option5 = .Str
                listCodeInfo.Option6 = .IsAdd
                Dim objNewOption As Object = listCodeInfo
                If objOption Is Nothing OrElse Not objOption.Equals(objNewOption) Then
                    MyBase.SaveOption(objNewOption)
                    Return True
                End If
            End With
        Catch ex As Exception
        End Try
    End Function

End Class
