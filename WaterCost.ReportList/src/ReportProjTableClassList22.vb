' Builds the priced bill-of-quantities report (with equipment price) for one user-chosen sort into
' a Cell workbook. WriteWorkSheet reads the stored options, showing the settings dialog first if
' none exist. It then asks for a sort ID, formats that ID and the depth level into SQL, and hands
' the item query text to ReportCommon.FillData2, which writes from sheet 0, row 0. SetReportFormat
' edits and saves the three options that WriteWorkSheet reads. FillCellData and getDeCodeNum are
' shared helpers: they write a row's fields into cells from a bracketed field template, joining a
' price item's ration codes where the template asks for them.
Imports WaterCost.[Module]
Imports System.Data.SqlClient
Imports WaterCost.Report
Imports WaterCost.ReportOption
Imports AxCELL50Lib

Public Class ReportProjTableClassList22
    Inherits ReportBase
    Public Sub New(ByVal item As ItemModule)
        MyBase.New(item)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "5.2.1-04-1、分类分项工程量清单计价表(含设备价)格式1"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "清单计价报表"
        End Get
    End Property

    ''' <summary>
    ''' The template file named here supplies the sheet layout that FillData2 writes into.
    ''' </summary>
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "清单计价_分类分项工程量清单计价表(含设备价)格式1.cll"
        End Get
    End Property

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        ' Only item type 2 produces this report; any other type returns False before any dialog or
        ' query runs.
        Select Case WaterCost.[Module].ItemProperty.m_ItemType_ADll
            Case 2
            Case Else
                Return False
        End Select

        Dim option3 As Integer
        Dim dtData As DataTable  '导出的数据
        Dim lastSQL As String
        Dim DtSort As DataTable  '导出的数据
        Dim sqlsort As String
        Dim frmSelect As frmSelSort
        Dim ReportOption As ClassList
        Dim frmpb As frmReportPB
        Dim selUnit As Integer
        Dim insertUnit As Integer
        Dim sumRows As Integer   '每页行数
        Dim rid As Object   '备选报表参数
        Dim formatDt As ArrayList  '格式数组（6）
        Dim userDefine As Boolean '用户自定义文件
        Dim programFileName As String
        Dim TemplateFileName As String
        Dim sortID As Integer
        Dim SimpleReport As Boolean
        Dim IsPrintSum As Boolean
        Dim LogRows As Integer
        Dim dtprojRev As DataTable
        Dim countline As Integer


        '预处理要装入的数据
        rid = LoadOption()
        ' With no saved option, the settings dialog runs and saves one, so the second LoadOption
        ' normally finds it; the cast below assumes a ClassList.
        If rid Is Nothing Then
            Me.SetReportFormat()
            rid = LoadOption()
        End If
        ReportOption = CType(rid, ClassList)
        ' Option3 limits tree depth in lastSQL: each level is four characters of treecode, so
        ' level 2 keeps codes of up to 11 characters (11/4 = 2 in integer division) and drops
        ' 12-character ones.
        option3 = ReportOption.Option3    '层次
        SimpleReport = ReportOption.Option1
        IsPrintSum = ReportOption.Option4


        sortID = 0
        frmSelect = New frmSelSort
        With frmSelect
            .SQLCON = _item.Connection
            .isFix = 1
            .ShowDialog()
            ' The chosen ID is formatted into both queries, as {0} of sqlsort and {2} of lastSQL;
            ' it stays 0 if the dialog leaves iD at 0.
            sortID = .iD
        End With
        frmSelect.Close()


        frmpb = New frmReportPB

        formatDt = New ArrayList

        ' Returns the chosen sort's totals, but only if that sort has items with IsFixture=1. The
        ' cast to numeric(20,0) rounds the price totals to whole units, and total adds the fixture
        ' total to the price total.
        sqlsort = "  SELECT sortID, sortcode,sortname ,   cast( sortTotalProce as numeric(20,0)) as sortTotalProce ," & _
            " cast(sortTotalProce as  numeric(20,0)  ) sortTotal, " & _
            " sortfixturetotal,sortfixturetotal+sortTotalProce total,  " & _
            " sortdrivetotal, sortothertotal  " & _
            " FROM ProjTableSort where sortID in(select distinct sortID from projtable where IsFixture=1)  " & _
            " and sortID={0}  " & _
            " order by SmallOrder "

        'Add pricecode 在dtset中第22个字段
        sqlsort = String.Format(sqlsort, sortID)

        ' X takes items of IsFixture sorts with sorttype {0} and the chosen sort, drops rows whose
        ' TypeName contains the no-print marker, applies the depth limit, and adds Pricetotal and
        ' totalAll. The left join keeps items without a price match and shows FeeSort and
        ' pricecode as blank.
        lastSQL = "select X.*,isnull(Y.FeeSort,'')  as FeeSort  ,isnull(Y.pricecode,'')  as pricecode " & _
                    "from ( select A.*,B.Smallorder ,A.price+A.FixturePrice as Pricetotal, " & _
                     " A.fixturetotal+A.total as totalAll " & _
                     " from dbo.ProjTable A,ProjTableSort B where B.IsFixture=1 AND  A.sortid=B.sortid   " & _
                     "And B.sortID in(select sortid from ProjTableSort where sorttype={0}) and " & _
                     " B.sortID={2} and A.TypeName not like '%XXXXXXXXXXXX%' " & _
                     " and len(A.treecode)/4<={1} " & _
                     ") X " & _
                     "left join " & _
                     "(select H.FeeSortID,H.priceid,H.pricecode,B.FeeSort from dbo.ProjPrice H,dbo.ItemFetchFeeSort B Where H.FeeSortID=B.FeeSortID) Y " & _
                     " on Y.priceid=X.PriceID order by X.Smallorder,X.treecode "

        ' {0} is sort type 0, {1} the depth level and {2} the chosen sort ID.
        lastSQL = String.Format(lastSQL, 0, option3, sortID)
        ' The marker is put in after String.Format, so braces in the localized text are inserted
        ' literally instead of being parsed as format placeholders.
        lastSQL = lastSQL.Replace("XXXXXXXXXXXX", WaterCost.[Module].ColLanguage.GetColLanguage("{不打印}"))
        dtData = WaterCost.[Module].SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, lastSQL).Tables(0)
        DtSort = WaterCost.[Module].SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlsort).Tables(0)
        '写工程信息
        ReportCommon.FillData2(Me._item, lastSQL, cell, 0, 0)

        Return True
    End Function

    ''' <summary>
    ''' strFiled and intNumDigital are indexed from 1 to ColCount, matching the cell column numbers.
    ''' Each entry is either a decode token or a field name in one pair of brackets, such as
    ''' "[total]"; entries of two characters or fewer are skipped. Errors are swallowed per column,
    ''' so one bad field leaves only its own cell empty.
    ''' </summary>
    Public Shared Function FillCellData(ByVal item As WaterCost.[Module].ItemModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer)
        Try
            Dim tmp As String
            Dim strData As String
            Dim douData As Decimal
            Dim num As String
            With cell
                Dim i As Integer
                For i = 1 To ColCount
                    Try
                        If strFiled(i).Length > 2 Then
                            If strFiled(i) = "[DECODEANDNUM]" Or strFiled(i) = "[DECODE]" Then
                                tmp = getDeCodeNum(item, DtRow, strFiled(i))
                                .SetCellString(i, curRow, curSheet, tmp)
                            Else
                                ' The first and last characters are stripped, so "[total]" reads
                                ' column total.
                                strData = strFiled(i).Substring(1, strFiled(i).Length - 2)
                                If Not DtRow(strData) Is DBNull.Value Then
                                    ' A negative digit count makes a numeric field be written as
                                    ' text, unrounded.
                                    If IsNumeric(DtRow(strData)) And intNumDigital(i) >= 0 Then
                                        ' Zero values are skipped, leaving the cell blank.
                                        If DtRow(strData) <> 0 Then '2004.3增0值不加入
                                            douData = CDec(DtRow(strData))
                                            num = StrDup(intNumDigital(i), "0")
                                            ' With 2 digits the format is "#.00", so 3.14159
                                            ' becomes 3.14; with 0 digits "#." rounds to a whole
                                            ' number.
                                            douData = CDec(Format(douData, "#." & num))
                                            .SetCellDouble(i, curRow, curSheet, douData)
                                        End If
                                    Else
                                        tmp = DtRow(strData)
                                        .SetCellString(i, curRow, curSheet, tmp)
                                    End If
                                End If
                            End If
                        End If

                    Catch ex As Exception

                    End Try
                Next
            End With

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Lists the ration codes linked to the row's priceId, separated by commas. [DECODEANDNUM] also
    ''' appends each amount after an asterisk, for example "1234*2.5,5678*1". The key is compared in
    ''' upper case, and any other key returns Nothing. If the query finds no rows, the Length check
    ''' on the still-Nothing result throws, and the catch returns "".
    ''' </summary>
    Public Shared Function getDeCodeNum(ByVal item As WaterCost.[Module].ItemModule, ByVal dtRow As DataRow, ByVal strKey As String) As String
        Dim sql, num As String
        Dim dtTmp As DataTable
        Dim dr As DataRow
        Try
            If strKey.ToUpper = "[DECODE]" Then
                '只有电定额号
                sql = "select A.rationcode , B.amount " & _
                            " from ProjRation A, ProjPriceAndRation B " & _
                            " where   a.rationid=B.rationid and  B.priceid=@priceId"

                dtTmp = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sql, New SqlParameter("@priceId", dtRow("priceId"))).Tables(0)
                For Each dr In dtTmp.Rows
                    num = Trim(dr(0))

                    ' For codes longer than two characters, at most two leading non-digit
                    ' characters are removed: "AB1234" becomes "1234" and "A12" becomes "12",
                    ' while "AB" stays as it is.
                    If num.Length > 2 Then
                        If Left(num, 1) <> "0" And Left(num, 1) <> "1" And Left(num, 1) <> "2" And Left(num, 1) <> "3" And Left(num, 1) <> "4" And Left(num, 1) <> "5" And Left(num, 1) <> "6" And Left(num, 1) <> "7" And Left(num, 1) <> "8" And Left(num, 1) <> "9" Then
                            num = Right(num, num.Length - 1)
                            If Left(num, 1) <> "0" And Left(num, 1) <> "1" And Left(num, 1) <> "2" And Left(num, 1) <> "3" And Left(num, 1) <> "4" And Left(num, 1) <> "5" And Left(num, 1) <> "6" And Left(num, 1) <> "7" And Left(num, 1) <> "8" And Left(num, 1) <> "9" Then
                                num = Right(num, num.Length - 1)
                            End If
                        End If
                    End If
                    ' Each code is prefixed with a comma, and the leading comma is cut off after
                    ' the loop.
                    getDeCodeNum = getDeCodeNum & "," & num
                Next
                If getDeCodeNum.Length > 0 Then
                    getDeCodeNum = Right(getDeCodeNum, getDeCodeNum.Length - 1)
                End If
            ElseIf strKey.ToUpper = "[DECODEANDNUM]" Then
                '电定额号和数量
                sql = "select A.rationcode , B.amount " & _
                            " from ProjRation A, ProjPriceAndRation B " & _
                            " where   a.rationid=B.rationid and  B.priceid=@priceId"

                dtTmp = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sql, New SqlParameter("@priceId", dtRow("priceId"))).Tables(0)
                For Each dr In dtTmp.Rows
                    num = Trim(dr(0))

                    If num.Length > 2 Then
                        If Left(num, 1) <> "0" And Left(num, 1) <> "1" And Left(num, 1) <> "2" And Left(num, 1) <> "3" And Left(num, 1) <> "4" And Left(num, 1) <> "5" And Left(num, 1) <> "6" And Left(num, 1) <> "7" And Left(num, 1) <> "8" And Left(num, 1) <> "9" Then
                            num = Right(num, num.Length - 1)
                            If Left(num, 1) <> "0" And Left(num, 1) <> "1" And Left(num, 1) <> "2" And Left(num, 1) <> "3" And Left(num, 1) <> "4" And Left(num, 1) <> "5" And Left(num, 1) <> "6" And Left(num, 1) <> "7" And Left(num, 1) <> "8" And Left(num, 1) <> "9" Then
                                num = Right(num, num.Length - 1)
                            End If
                        End If
                    End If
                    ' Val turns a null or non-numeric amount into 0, so the entry becomes
                    ' "code*0".
                    getDeCodeNum = getDeCodeNum & "," & num & "*" & Val(Trim(dr(1) & ""))
                Next
                If getDeCodeNum.Length > 0 Then
                    getDeCodeNum = Right(getDeCodeNum, getDeCodeNum.Length - 1)
                End If
            End If
        Catch ex As Exception
            getDeCodeNum = ""
        End Try
    End Function

    ''' <summary>
    ''' Returning False means the framework is not asked to run the format dialog; WriteWorkSheet
    ''' calls it itself only when no option is stored.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function SetReportFormat() As Boolean
        Try
            Dim rid As Object
            Dim newID As Object
            Dim frmset As frmClassList
            rid = Me.LoadOption()
            frmset = New frmClassList
            With frmset
                If rid Is Nothing Then
                    ' With no saved options, the dialog opens at level 10 with both flags off.
                    .level = 10
                    .b = False
                    .b1 = False
                Else
                    Dim c As ClassList = CType(rid, ClassList)
                    .level = c.Option3
                    .b = c.Option1
                    .b1 = c.Option4
                End If

                .ShowDialog()
                ' Level maps to Option3, b to Option1 and b1 to Option4, the same fields
                ' WriteWorkSheet reads.
                Dim cl As New ClassList
                cl.Option3 = .level
                cl.Option1 = .b
                cl.Option4 = .b1
                newID = cl
            End With
            frmset.Dispose()
            ' The options are saved, and True returned, only when none existed or Equals finds the
            ' new ones differ. Otherwise, or after an exception, the function returns False.
            If rid Is Nothing OrElse Not rid.Equals(newID) Then
                Me.SaveOption(newID)
                Return True
            End If
        Catch ex As Exception
        End Try

    End Function
End Class
