' Loads, edits and saves the projtable rows of one sort group, and recomputes the amounts of
' marker rows across all groups. The constructor stores the group id and connection, then ReLoad
' fills _Set through a stored procedure. The TableBase overrides InsertRow, UpdateRow and
' DeleteRow write single rows back the same way, and InsertRow copies the new TreeID into column
' 0. Marker rows carry one of the Dic* codes in their sort column: ComputeAllPrice zeroes them,
' refills them from group totals in a fixed order with ADLL.T calls in between, and then rolls the
' totals into itemsetup. GetInterruptFee and GetInterruptFee_str apply piecewise-linear
' interpolation over fixed fee bands.
Imports System.Data.SqlClient
Imports System.Collections.Specialized
Public Class ProjTable
    Inherits TableBase


    ''' <summary>
    ''' Column indices into the table returned by PR_ProjTable_SelectAllWSortIDLogic. Row-building
    ''' code such as GetNextEmptyRow and TInsertRow addresses cells by these positions, so they must
    ''' match the procedure's column order.
    ''' </summary>
    Public Const ColTreeId As Integer = 0
    Public Const ColTreeCode As Integer = 1
    Public Const ColCode As Integer = 2
    Public Const ColItemCode As Integer = 3
    Public Const ColName As Integer = 4
    Public Const ColUnit As Integer = 5
    Public Const ColTypeName As Integer = 6
    Public Const ColAmount As Integer = 7
    Public Const ColFixturePrice As Integer = 8
    Public Const ColDrivePrice As Integer = 9
    Public Const ColOtherPrice As Integer = 10
    Public Const ColPrice As Integer = 11
    Public Const ColFixtureTotal As Integer = 12
    Public Const ColDriveTotal As Integer = 13
    Public Const ColOtherTotal As Integer = 14
    Public Const ColTotal As Integer = 15
    Public Const ColMemo As Integer = 16
    Public Const ColContract As Integer = 17
    Public Const ColPriceId As Integer = 18
    Public Const ColSort As Integer = 19
    Public Const ColPriceCode As Integer = 20
    Public Const ColIsSum As Integer = 21
    Public Const ColMainTechCode As Integer = 22
    ''' <summary>
    ''' The 23 pipe-separated headers follow the Col constants in the same order, so a header change
    ''' must keep its position.
    ''' </summary>
    Public Const Captions As String = "|SortId|TreeCode|编号|项目编号|名称|单位|规格型号|数量|设备费|运杂费|其他费|单价|设备费合计|运杂费合计|其他费合计|合价|备注|总价承包|PriceId|类别|单价编号|汇总|主要技术条款编码"
    Public Const SortList As String = "|土石方明挖(m3)|石方洞挖(m3)|土石填筑(m3)|混凝土(m3)|钢筋(t)|帷幕灌浆(t)|固结灌浆(t)"
    '此处换用宏定义
    Public Const DicForManage As String = "-999"
    Public Const DicForFoundationFee As String = "-888"
    Public Const DicForSBFee As String = "-777"
    Public Const DicForALLFee As String = "-666"
    Public Const DicForFoundationFeeSort As String = "{建安费用}"
    Public Const DicForSBFeeSort As String = "{设备费用}"
    Public Const DicForALLFeeSort As String = "{建安及设备费用}"
    Public Const DicForALLandOther As String = "-555"
    Public Const DicForALLandOtherSort As String = "{建安、设备及措施费用}"
    Public Const DicForFormula As String = "-333"
    Public Const DicForFormulaSort As String = "备注公式计算"
    '公路专有常数
    Public Const DicForRoadSpecialCheckSum As String = "-890"
    Public Const DicForRoadAllDiffSpecialCheck As String = "-880"
    Public Const DicForManulTime As String = "-870"
    Public Const DicForNotPreFee As String = "-875"
    Public Const DicForAll As String = "-860"
    '公路专有顺序文字
    Public Const DicForRoadSpecialCheckSumSort As String = "{专项暂定小计}"
    Public Const DicForRoadAllDiffSpecialCheckSort As String = "{合计减去专项暂定}"
    Public Const DicForManulTimeSort As String = "{计日工合计}"
    Public Const DicForNotPreFeeSort As String = "{不可预见费}"
    Public Const DicForAllSort As String = "{投标价}"

    Public Const DicForRoadSpecialCheck As String = "-850"
    Public Const DicForRoadSpecialCheckName As String = "{专项暂定}"
    ''' <summary>
    ''' Connection used by every instance method. The shared methods take their own connection
    ''' instead.
    ''' </summary>
    Private _Conn As SqlConnection
    Private _Set As DataSet
    ''' <summary>
    ''' Set only while InsertRow stores the new TreeID and accepts the row. While it is set,
    ''' DeleteRow returns True without touching the database.
    ''' </summary>
    Private _NowRefresh As Boolean
    Private _SortId As Object

    ''' <summary>
    ''' Column positions in the tables returned by FindPriceInList and FindGLJInList: sortid,
    ''' TreeId, Code, Name, Unit, Amount, Memo.
    ''' </summary>
    Public Const FColSortId As Integer = 0
    Public Const FColTreeId As Integer = 1
    Public Const FColCode As Integer = 2
    Public Const FColName As Integer = 3
    Public Const FColUnit As Integer = 4
    Public Const FColAmount As Integer = 5
    Public Const FColMemo As Integer = 6

    ''' <summary>
    ''' Setting this does not reload data. ReLoad must be called afterwards for _Set to reflect the
    ''' new group.
    ''' </summary>
    Public Property SortId() As Object
        Get
            Return _SortId
        End Get
        Set(ByVal value As Object)
            _SortId = value
        End Set
    End Property

    ''' <summary>
    ''' Loads the group's rows immediately, so the connection must be usable when the object is
    ''' constructed.
    ''' </summary>
    Public Sub New(ByVal sortId As Object, ByVal conn As SqlConnection)
        _SortId = sortId
        _Conn = conn
        ReLoad()
    End Sub

    ''' <summary>
    ''' Replaces _Set with a fresh result for _SortId and hands its first table to TableBase through
    ''' SetTable. Rows not yet saved are dropped.
    ''' </summary>
    Public Overrides Sub ReLoad()
        _Set = SqlHelper.ExecuteDataset(_Conn, CommandType.StoredProcedure, "[dbo].[PR_ProjTable_SelectAllWSortIDLogic]", _
                                        New SqlParameter("@SortID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Default, _SortId))
        SetTable(_Set.Tables(0))
    End Sub

    ''' <summary>
    ''' Builds a detached row with empty text, zero money fields and false flags. TreeId stays 0
    ''' until InsertRow writes the database id. PriceId -1 makes HasPrice report false for the row.
    ''' </summary>
    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
        Dim NewRow As DataRow = m_dataTable.NewRow()
        NewRow(0) = 0
        NewRow(1) = ""
        NewRow(ColName) = ""
        NewRow(ColItemCode) = ""
        NewRow(ColMainTechCode) = ""
        NewRow(ColCode) = ""
        NewRow(ColUnit) = ""
        NewRow(ColTypeName) = ""
        NewRow(ColAmount) = Decimal.Zero
        NewRow(ColPrice) = Decimal.Zero
        NewRow(ColFixturePrice) = Decimal.Zero
        NewRow(ColDrivePrice) = Decimal.Zero
        NewRow(ColOtherPrice) = Decimal.Zero
        NewRow(ColTotal) = Decimal.Zero
        NewRow(ColFixtureTotal) = Decimal.Zero
        NewRow(ColDriveTotal) = Decimal.Zero
        NewRow(ColOtherTotal) = Decimal.Zero
        NewRow(ColMemo) = ""
        NewRow(ColContract) = False
        NewRow(ColPriceId) = -1
        NewRow(ColSort) = ""
        NewRow(ColIsSum) = False
        Return NewRow
    End Function

    Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
        Return ""
    End Function

    Public Overloads Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
        Get
            Return _Set
        End Get
    End Property

    ''' <summary>
    ''' Returns 0 when the procedure yields no row or a NULL, otherwise the integer result.
    ''' </summary>
    Public Overrides Function GetMaxLevel() As Integer
        Dim value As Object
        value = SqlHelper.ExecuteScalar(_Conn, CommandType.StoredProcedure, "[dbo].[PR_ProjTable_GetMaxLevel]", _
                                            New SqlParameter("@SortId", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Default, _SortId))
        If value Is Nothing OrElse value Is System.DBNull.Value Then Return 0
        Return Convert.ToInt32(value)
    End Function

    ''' <summary>
    ''' Lets outside code push an already-filled row through the protected InsertRow, which also
    ''' writes back the new TreeID.
    ''' </summary>
    Public Sub INsertCopyRow(ByVal row As System.Data.DataRow)
        InsertRow(row)
    End Sub

    ''' <summary>
    ''' Evaluates FUN_GetIsNode for this group and the tree code passed as text, and converts the
    ''' scalar to Boolean.
    ''' </summary>
    Public Function GetIsNode(ByVal treecode) As Boolean
        Return Convert.ToBoolean(SqlHelper.ExecuteScalar(_Conn, CommandType.Text, "SELECT [DBO].[FUN_GetIsNode](@SortId, @TreeCode)", _
                                                         New SqlParameter("@SortId", _SortId), New SqlParameter("@TreeCode", Convert.ToString(treecode))))
    End Function
    Public Shared Function GetNoPriceTable(ByVal conn As SqlConnection, ByVal id As Object) As DataTable
        Return SqlHelper.ExecuteDataset(conn, CommandType.Text, "").Tables(0)
    End Function

    ''' <summary>
    ''' Returns the integer from the last ADLL.T call. When no projtable row carries any of the five
    ''' marker sort codes, it only runs ADLL.T and the itemsetup roll-up. Otherwise it zeroes the
    ''' marker rows, runs ADLL.T, writes group totals into the -888/-777/-666 rows, and evaluates
    ''' the -333 formula memos. It then fills any -555 row and runs ADLL.T again after each write
    ''' stage.
    ''' </summary>
    Public Shared Function ComputeAllPrice(ByVal conn As SqlConnection, ByVal dig As Integer) As Integer
        Dim rtnVal As Integer = 0
        Dim fotmatSql As String = "select top 1 * from dbo.projtable where sort in ('{0}','{1}','{2}','{3}','{4}')"
        ' Runs only when projtablesort has rows. It sets itemsetup.totalfee to the sum of
        ' sorttotalproce plus SortFixtureTotal and FixturetotalFee to the sum of SortFixtureTotal,
        ' over every group.
        Dim countTsql As String = "if exists (select top 1 * from dbo.projtablesort) begin" & _
        " update dbo.itemsetup set totalfee=(select sum(sorttotalproce + SortFixtureTotal) from dbo.projtablesort),FixturetotalFee=(select sum(SortFixtureTotal) from dbo.projtablesort) end"
        ' Checks for any row whose sort is -888, -777, -666, -555 or -333. With none of them
        ' present, no marker amounts need recomputing.
        If SqlHelper.ExecuteDataset(conn, CommandType.Text, String.Format(fotmatSql, DicForFoundationFee, DicForSBFee, DicForALLFee, DicForALLandOther, DicForFormula)).Tables(0).Rows.Count <= 0 Then
            rtnVal = ADLL.T(conn.Database, dig)
            SqlHelper.ExecuteNonQuery(conn, CommandType.Text, countTsql)
            Return rtnVal
        End If

        ' Clears the four fee-marker amounts before ADLL.T runs, so the following sums are not fed
        ' by stale marker values.
        Dim formatSql4 As String = "Update projtable set Amount=0  Where sort in ('{0}','{1}','{2}','{3}') "

        ' A CASE maps each marker to its total: -888 gets the building-cost sum {3}, -777 the
        ' equipment sum {4}, and -666 their combined sum {5}.
        Dim formatSql As String = "Update projtable set Amount=case sort when '{0}' then {3} " & _
        " when '{1}' then {4} " & _
        " when '{2}' then {5} end " & _
        " Where sort in ('{0}','{1}','{2}' ) "


        ' Resets formula rows in SortType>0 groups whose memo starts with '{' and ends in 建安费 or
        ' 设备费. A formula that later fails to resolve therefore keeps amount 0.
        Dim formatSql8 As String = "Update projtable set Amount=0  Where sort ='-333'  " & _
             " and SortID in (select SortID from dbo.ProjTableSort where SortType>0 ) and Memo  like '{%'  and (  Memo  like '%建安费' or  Memo  like '%设备费')"

        SqlHelper.ExecuteNonQuery(conn, CommandType.Text, String.Format(formatSql4, DicForFoundationFee, DicForSBFee, DicForALLFee, DicForALLandOther))

        SqlHelper.ExecuteNonQuery(conn, CommandType.Text, formatSql8)


        '重算各汇总的数量
        ADLL.T(conn.Database, dig)

        ' Sums only top-level rows (four-character treecode) that are not summary rows and not fee
        ' markers, in SortType=0 groups. Because the aggregate has no GROUP BY, it always returns
        ' one row, and ISNULL turns an empty set into zeros.
        Dim fotmatStr2 As String = "SELECT ISNULL(SUM(total),0) as foundationfee,ISNULL(SUM(FixtureTotal),0) as Fixturefee,ISNULL(SUM(total+FixtureTotal),0) as Allfee FROM projtable WHERE LEN(treecode)=4 AND issum<>1 AND sort not in('{0}','{1}','{2}','{3}') and SortID in (select SortID from dbo.ProjTableSort where SortType =0) "

        Dim tb2 As DataTable = SqlHelper.ExecuteDataset(conn, CommandType.Text, String.Format(fotmatStr2, DicForFoundationFee, DicForSBFee, DicForALLFee, DicForALLandOther)).Tables(0)
        ' Always true given the single aggregate row above. The block below therefore runs
        ' whenever markers exist.
        If tb2.Rows.Count > 0 Then


            SqlHelper.ExecuteNonQuery(conn, CommandType.Text, String.Format(formatSql, DicForFoundationFee, DicForSBFee, DicForALLFee, CDbl(tb2.Rows(0)(0)), CDbl(tb2.Rows(0)(1)), CDbl(tb2.Rows(0)(2))))


            ' Selects the same formula rows that formatSql8 zeroed, to evaluate each memo.
            Dim fotmatStr7 As String = "select * from projtable where sort ='-333' " & _
            " and SortID in (select SortID from dbo.ProjTableSort where SortType>0 ) and Memo  like '{%'  and (  Memo  like '%建安费' or  Memo  like '%设备费') "

            Dim tb7 As DataTable = SqlHelper.ExecuteDataset(conn, CommandType.Text, fotmatStr7).Tables(0)
            Dim k As Integer
            For k = 0 To tb7.Rows.Count - 1
                Dim Memo As String = CType(tb7.Rows(k)("Memo"), String)
                ' Splitting on '{', '}' and '+' leaves the group codes as non-empty pieces. For
                ' example, "{01}+{02}设备费" becomes "{01}+{02}", and its non-empty pieces are "01"
                ' and "02".
                Dim str As String = "{}+"
                Dim b As Char() = str.ToCharArray()
                Dim TreeId As Integer = CType(tb7.Rows(k)("Treeid"), Integer)
                If Memo.EndsWith("设备费") Or Memo.EndsWith("建安费") Then
                    Dim currentMemo As String = Memo
                    ' "建安设备费" is removed first. Removing "设备费" first would leave a stray "建安"
                    ' glued to the last code.
                    Memo = Memo.Replace("建安设备费", "").Replace("设备费", "").Replace("建安费", "")
                    Dim c As String() = Memo.Split(b)
                    Dim totalAmount As Double = 0.0
                    Dim canCalAmount As Boolean = True
                    For Me_index As Integer = 0 To c.Length - 1
                        If c(Me_index) <> "" Then
                            '增加对双位清单单价编号的支持 要加ltrim和rtrim
                            Dim sql7 As String = "select SortTotalProce,SortFixtureTotal,SortTotalProce+SortFixtureTotal as FeeALL from ProjTableSort where SortType=0 " _
                                                & " and ltrim(rtrim(SortCode)) =@SortCode"
                            Dim ddr As DataTable = SqlHelper.ExecuteDataset(conn, CommandType.Text, sql7, New SqlParameter("@SortCode", c(Me_index))).Tables(0)
                            ' One unknown code stops the whole formula. The row is then marked in
                            ' its memo instead of getting a partial sum.
                            If ddr.Rows.Count <= 0 Then
                                canCalAmount = False
                                Exit For
                            End If
                            ' The memo suffix picks the column. 建安设备费 adds FeeALL, any other 设备费
                            ' adds SortFixtureTotal, and 建安费 adds SortTotalProce. For example,
                            ' "{01}+{02}建安费" with SortTotalProce 100 and 250 gives 350.
                            If currentMemo.EndsWith("设备费") Then
                                If currentMemo.EndsWith("建安设备费") Then
                                    totalAmount += CType(ddr.Rows(0)("FeeALL"), Double)
                                Else
                                    totalAmount += CType(ddr.Rows(0)("SortFixtureTotal"), Double)
                                End If
                            ElseIf currentMemo.EndsWith("建安费") Then
                                totalAmount += CType(ddr.Rows(0)("SortTotalProce"), Double)
                            End If
                        End If
                    Next
                    If Not canCalAmount Then
                        ' Prefixes the memo with an error note. Its amount stays at the 0 set
                        ' earlier, and the memo no longer starts with '{', so later runs skip the
                        ' row.
                        SqlHelper.ExecuteNonQuery(conn, CommandType.Text, String.Format("Update projtable set Memo='公式中清单组编号不存在,请检查:'+Memo  where treeid ={0}", TreeId))
                    Else
                        SqlHelper.ExecuteNonQuery(conn, CommandType.Text, String.Format("Update projtable set Amount={1}  where treeid ={0}", TreeId, totalAmount))
                    End If
                End If
            Next
            rtnVal = ADLL.T(conn.Database, dig)
            '重算 暂定金额数量 

            If Not CBool(SqlHelper.ExecuteDataset(conn, CommandType.Text, String.Format("SELECT top 1 * from projtable where SortID in (select SortID from dbo.ProjTableSort where SortType =2) and sort='{0}' ", DicForALLandOther)).Tables(0).Rows.Count = 0) Then
                Dim formatSql6 As String = "Update projtable set Amount={0} where SortID in (select SortID from dbo.ProjTableSort where SortType =2) and sort='{1}'"
                Dim dt As DataTable = SqlHelper.ExecuteDataset(conn, CommandType.Text, String.Format("SELECT SUM(total) as foundationfee  FROM projtable WHERE LEN(treecode)=4 AND issum<>1 and SortID in (select SortID from dbo.ProjTableSort where SortType =1) ")).Tables(0)
                Dim allFee As Double = CType(tb2.Rows(0)(2), Double)
                ' When no SortType=1 rows exist, SUM returns NULL and the cast to Double throws.
                ' The exception is swallowed, so allFee keeps just the tb2 value.
                Try
                    allFee = allFee + CType(dt.Rows(0)(0), Double)
                Catch ex As Exception

                End Try
                SqlHelper.ExecuteNonQuery(conn, CommandType.Text, String.Format(formatSql6, allFee, DicForALLandOther))
                rtnVal = ADLL.T(conn.Database, dig)
            End If
            '新增脚本: 计算设备费条目

            SqlHelper.ExecuteNonQuery(conn, CommandType.Text, countTsql)
        End If

        Return rtnVal
    End Function

    ''' <summary>
    ''' Lists at most ten prices, ordered by PRICEID, whose fee sort has no ITEMFETCHFEE entry and
    ''' whose unit is not '%'. Each appears as "code name" on its own line. The result is empty when
    ''' every price is covered.
    ''' </summary>
    Public Shared Function GetNoFeeSortList(ByVal conn As SqlConnection) As String
        Dim rtnVal As String = ""
        Dim t1 As DataTable = SqlHelper.ExecuteDataset(conn, CommandType.Text, "SELECT TOP 10 PRICECODE, NAME FROM DBO.PROJPRICE WHERE FEESORTID NOT IN (SELECT FEESORTID FROM DBO.ITEMFETCHFEE) AND UNIT<>'%' ORDER BY PRICEID ").Tables(0)
        Dim i As Integer
        For i = 0 To t1.Rows.Count - 1
            rtnVal &= t1.Rows(i)(0).ToString & " " & t1.Rows(i).Item(1).ToString & System.Environment.NewLine
        Next
        Return rtnVal
    End Function

    ''' <summary>
    ''' Returns the largest four-character treecode in the group plus one, e.g. "0003" gives 4. It
    ''' returns 0 when the group has no top-level row.
    ''' </summary>
    Public Shared Function GetMaxOneLevel(ByVal conn As SqlConnection, ByVal sortId As Integer) As Integer
        Dim rtnValue As Object = SqlHelper.ExecuteScalar(conn, CommandType.Text, "SELECT MAX(TREECODE) FROM DBO.PROJTABLE WHERE LEN(TREECODE)=4 AND SORTID=" & sortId.ToString)
        If rtnValue Is Nothing OrElse rtnValue Is System.DBNull.Value Then Return 0
        Return Convert.ToInt32(rtnValue) + 1
    End Function

    ''' <summary>
    ''' True when the row's priceid is above 0. A missing row gives a Nothing scalar, which
    ''' Convert.ToInt32 turns into 0, so the result is false.
    ''' </summary>
    Public Function HasPrice(ByVal treeId As Object) As Boolean
        Return Convert.ToInt32(SqlHelper.ExecuteScalar(_Conn, CommandType.Text, "select priceid from projtable where treeid=@TreeId", New SqlParameter("@TreeId", treeId.ToString))) > 0
    End Function

    ''' <summary>
    ''' Same insert as InsertRow but inside the caller's transaction and with an explicit sortId. It
    ''' writes the output TreeID into column 0 but does not call AcceptChanges, so the row stays in
    ''' its pending state for the caller.
    ''' </summary>
    Public Shared Function TInsertRow(ByVal sortId As Object, ByVal row As System.Data.DataRow, ByVal tr As SqlTransaction) As Boolean
        Dim params() As SqlParameter = New SqlParameter(22) {}
        params(0) = New SqlParameter("@SortID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Default, sortId)
        params(1) = New SqlParameter("@TreeCode", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColTreeCode))
        params(2) = New SqlParameter("@Code", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColCode))
        params(3) = New SqlParameter("@Name", SqlDbType.VarChar, 500, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColName))
        params(4) = New SqlParameter("@Unit", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColUnit))
        params(5) = New SqlParameter("@TypeName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColTypeName))
        params(6) = New SqlParameter("@Amount", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Default, row(ColAmount))
        params(7) = New SqlParameter("@Price", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 19, 2, "", DataRowVersion.Default, row(ColPrice))
        params(8) = New SqlParameter("@FixturePrice", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 19, 2, "", DataRowVersion.Default, row(ColFixturePrice))
        params(9) = New SqlParameter("@DrivePrice", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 19, 2, "", DataRowVersion.Default, row(ColDrivePrice))
        params(10) = New SqlParameter("@OtherPrice", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 19, 2, "", DataRowVersion.Default, row(ColOtherPrice))
        params(11) = New SqlParameter("@Total", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 25, 2, "", DataRowVersion.Default, row(ColTotal))
        params(12) = New SqlParameter("@FixtureTotal", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 25, 2, "", DataRowVersion.Default, row(ColFixtureTotal))
        params(13) = New SqlParameter("@DriveTotal", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 19, 2, "", DataRowVersion.Default, row(ColDriveTotal))
        params(14) = New SqlParameter("@OtherTotal", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 19, 2, "", DataRowVersion.Default, row(ColOtherTotal))
        params(15) = New SqlParameter("@Memo", SqlDbType.VarChar, 500, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColMemo))
        params(16) = New SqlParameter("@ItemCode", SqlDbType.VarChar, 500, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColItemCode))
        params(17) = New SqlParameter("@MainTechCode", SqlDbType.VarChar, 500, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColMainTechCode))
        params(18) = New SqlParameter("@Contract", SqlDbType.Bit, 1, ParameterDirection.Input, False, 1, 0, "", DataRowVersion.Default, row(ColContract))
        params(19) = New SqlParameter("@PriceID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Default, row(ColPriceId))
        params(20) = New SqlParameter("@Sort", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColSort))
        params(21) = New SqlParameter("@IsSum", SqlDbType.Bit, 1, ParameterDirection.Input, False, 1, 0, "", DataRowVersion.Default, row(ColIsSum))
        ' The output parameter is last in the array, which is why the read-back uses params.Length
        ' - 1.
        params(22) = New SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Output, False, 10, 0, "", DataRowVersion.Default, DBNull.Value)
        Dim retVal As Boolean
        ' Success means at least one affected row as reported by the procedure. Only then is the
        ' TreeID copied into the row.
        retVal = SqlHelper.ExecuteNonQuery(tr, CommandType.StoredProcedure, "[dbo].[PR_ProjTable_Insert]", params) >= 1
        If retVal Then
            row.BeginEdit()
            row(0) = params(params.Length - 1).Value
            row.EndEdit()
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Inserts under the instance's _SortId and writes the database-assigned TreeID into column 0.
    ''' AcceptChanges then marks the row unchanged, so it is not treated as a pending insert again.
    ''' </summary>
    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        Dim params() As SqlParameter = New SqlParameter(22) {}
        Dim maxLongValue As Byte = 2
        params(0) = New SqlParameter("@SortID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Default, _SortId)
        params(1) = New SqlParameter("@TreeCode", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColTreeCode))
        params(2) = New SqlParameter("@Code", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColCode))
        params(3) = New SqlParameter("@Name", SqlDbType.VarChar, 500, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColName))
        params(4) = New SqlParameter("@Unit", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColUnit))
        params(5) = New SqlParameter("@TypeName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColTypeName))
        params(6) = New SqlParameter("@Amount", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Default, row(ColAmount))
        params(7) = New SqlParameter("@Price", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 19, maxLongValue, "", DataRowVersion.Default, row(ColPrice))
        params(8) = New SqlParameter("@FixturePrice", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 19, 2, "", DataRowVersion.Default, row(ColFixturePrice))
        params(9) = New SqlParameter("@DrivePrice", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 19, 2, "", DataRowVersion.Default, row(ColDrivePrice))
        params(10) = New SqlParameter("@OtherPrice", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 19, 2, "", DataRowVersion.Default, row(ColOtherPrice))
        params(11) = New SqlParameter("@Total", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 25, 2, "", DataRowVersion.Default, row(ColTotal))
        params(12) = New SqlParameter("@FixtureTotal", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 25, 2, "", DataRowVersion.Default, row(ColFixtureTotal))
        params(13) = New SqlParameter("@DriveTotal", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 19, 2, "", DataRowVersion.Default, row(ColDriveTotal))
        params(14) = New SqlParameter("@OtherTotal", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 19, 2, "", DataRowVersion.Default, row(ColOtherTotal))
        params(15) = New SqlParameter("@Memo", SqlDbType.VarChar, 500, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColMemo))
        params(16) = New SqlParameter("@ItemCode", SqlDbType.VarChar, 500, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColItemCode))
        params(17) = New SqlParameter("@MainTechCode", SqlDbType.VarChar, 500, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColMainTechCode))
        params(18) = New SqlParameter("@Contract", SqlDbType.Bit, 1, ParameterDirection.Input, False, 1, 0, "", DataRowVersion.Default, row(ColContract))
        params(19) = New SqlParameter("@PriceID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Default, row(ColPriceId))
        params(20) = New SqlParameter("@Sort", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColSort))
        params(21) = New SqlParameter("@IsSum", SqlDbType.Bit, 1, ParameterDirection.Input, False, 1, 0, "", DataRowVersion.Default, row(ColIsSum))
        params(22) = New SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Output, False, 10, 0, "", DataRowVersion.Default, DBNull.Value)
        Dim retVal As Boolean
        retVal = SqlHelper.ExecuteNonQuery(_Conn, CommandType.StoredProcedure, "[dbo].[PR_ProjTable_Insert]", params) >= 1
        If retVal Then
            ' Raised across BeginEdit/EndEdit/AcceptChanges so that any DeleteRow reached while
            ' the row is being accepted does no database delete.
            _NowRefresh = True
            row.BeginEdit()
            row(0) = params(params.Length - 1).Value
            row.EndEdit()
            row.AcceptChanges()
            _NowRefresh = False
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' A row in Deleted state exposes only its original values. The TreeID is therefore read with
    ''' DataRowVersion.Original.
    ''' </summary>
    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        If _NowRefresh Then Return True
        Dim params() As SqlParameter = New SqlParameter(0) {}
        params(0) = New SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Default, row(0, DataRowVersion.Original))
        Return SqlHelper.ExecuteNonQuery(_Conn, CommandType.StoredProcedure, "[dbo].[PR_ProjTable_Delete]", params) >= 1
    End Function

    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        Dim params() As SqlParameter = New SqlParameter(22) {}
        Dim maxLongValue As Byte = 2
        params(0) = New SqlParameter("@SortID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Default, _SortId)
        params(1) = New SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Default, row(0))
        params(2) = New SqlParameter("@TreeCode", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(1))
        params(3) = New SqlParameter("@Code", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(2))
        params(4) = New SqlParameter("@Name", SqlDbType.VarChar, 500, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(4))
        params(5) = New SqlParameter("@Unit", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(5))
        params(6) = New SqlParameter("@TypeName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(6))
        params(7) = New SqlParameter("@Amount", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Default, row(7))
        params(8) = New SqlParameter("@Price", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 19, maxLongValue, "", DataRowVersion.Default, row(ColPrice))
        params(9) = New SqlParameter("@FixturePrice", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 19, 2, "", DataRowVersion.Default, row(8))
        params(10) = New SqlParameter("@DrivePrice", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 19, 2, "", DataRowVersion.Default, row(9))
        params(11) = New SqlParameter("@OtherPrice", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 19, 2, "", DataRowVersion.Default, row(ColOtherPrice))
        params(12) = New SqlParameter("@Total", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 19, 2, "", DataRowVersion.Default, row(ColTotal))
        params(13) = New SqlParameter("@FixtureTotal", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 25, 2, "", DataRowVersion.Default, row(ColFixtureTotal))
        params(14) = New SqlParameter("@DriveTotal", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 19, 2, "", DataRowVersion.Default, row(ColDriveTotal))
        params(15) = New SqlParameter("@OtherTotal", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 19, 2, "", DataRowVersion.Default, row(ColOtherTotal))
        params(16) = New SqlParameter("@Memo", SqlDbType.VarChar, 500, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColMemo))
        params(17) = New SqlParameter("@ItemCode", SqlDbType.VarChar, 500, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColItemCode))
        params(18) = New SqlParameter("@MainTechCode", SqlDbType.VarChar, 500, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColMainTechCode))
        params(19) = New SqlParameter("@Contract", SqlDbType.Bit, 1, ParameterDirection.Input, False, 1, 0, "", DataRowVersion.Default, row(ColContract))
        params(20) = New SqlParameter("@PriceID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Default, row(ColPriceId))
        params(21) = New SqlParameter("@Sort", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColSort))
        params(22) = New SqlParameter("@IsSum", SqlDbType.Bit, 1, ParameterDirection.Input, False, 1, 0, "", DataRowVersion.Default, row(ColIsSum))
        Return SqlHelper.ExecuteNonQuery(_Conn, CommandType.StoredProcedure, "[dbo].[PR_ProjTable_Update]", params) >= 1
    End Function

    ''' <summary>
    ''' Returns every projtable row in any group that uses the given price, with the FCol column
    ''' layout and Chinese headers.
    ''' </summary>
    Public Shared Function FindPriceInList(ByVal conn As SqlConnection, ByVal priceId As Object) As DataTable
        Dim sql As String = String.Format("select sortid, TreeId, Code as 编号, Name as 名称, Unit as 单位, Amount as 数量, Memo as 备注 from dbo.projtable " & _
                            "where priceid=@PriceId")
        Return SqlHelper.ExecuteDataset(conn, CommandType.Text, sql, New SqlParameter("@PriceId", priceId.ToString)).Tables(0)
    End Function

    ''' <summary>
    ''' Finds projtable rows whose price links to a ration containing the given glj code. Ration
    ''' detail lines with symbol 4, or with calstate 0 and a non-blank team, do not count.
    ''' </summary>
    Public Shared Function FindGLJInList(ByVal conn As SqlConnection, ByVal code As Object) As DataTable
        Dim sql = String.Format("select sortid, TreeId, Code as 编号, Name as 名称, Unit as 单位, Amount as 数量, Memo as 备注 from dbo.projtable " & _
                                "where priceid in (select distinct(priceid) from projpriceandration " & _
                                "where rationid in (select distinct(rationid) from projrationdetail where gljcode=@Code and not (symbol=4 or (calstate=0 and Rtrim(ltrim(team)) <>'')))) ")
        Return SqlHelper.ExecuteDataset(conn, CommandType.Text, sql, New SqlParameter("@Code", code.ToString)).Tables(0)
    End Function


    ''' <summary>
    ''' ListDictionary keeps insertion order, so the list shows the "-1" entry first, then price
    ''' types by SmallOrder, then the fee markers. -555 is added only for SortType 2, -333 for any
    ''' SortType above 0, and -999 is last. A PriceType equal to a marker key makes Add throw on the
    ''' duplicate.
    ''' </summary>
    Public Function EngineePriceTypeDic(Optional ByVal isRoadSum As Boolean = False, Optional ByVal SortType As Integer = 0) As IDictionary
        Dim dic As IDictionary = New ListDictionary
        Dim rtnVal As DataSet = SqlHelper.ExecuteDataset(_Conn, CommandType.Text, "SELECT PriceType,TypeName FROM PriceType  WHERE SORT =1 ORDER BY SmallOrder  ")
        If Not rtnVal Is Nothing Then
            Dim dr As DataRow
            dic.Add("-1", "")
            For Each dr In rtnVal.Tables(0).Rows
                dic.Add(CType(dr("PriceType"), String), dr("TypeName"))
            Next
            dic.Add(DicForFoundationFee, DicForFoundationFeeSort)
            dic.Add(DicForSBFee, DicForSBFeeSort)
            dic.Add(DicForALLFee, DicForALLFeeSort)
            If SortType = 2 Then
                dic.Add(DicForALLandOther, DicForALLandOtherSort)
            End If

            If SortType > 0 Then dic.Add(DicForFormula, DicForFormulaSort)

            dic.Add(DicForManage, "...")
            Return dic
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Any exception from the resource SQL is swallowed, so a failed insert leaves no trace for the
    ''' caller.
    ''' </summary>
    Public Sub InsertRoadSumLists(ByVal Sort As Object)
        Try
            SqlHelper.ExecuteNonQuery(_Conn, CommandType.Text, String.Format(Resource.Items("INSERT_ROAD_ALLFee"), Sort, DicForRoadSpecialCheckSum, DicForRoadAllDiffSpecialCheck, DicForManulTime, DicForNotPreFee, DicForAll))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' True when at least one ProjTableSort row has the given SortType.
    ''' </summary>
    Public Function IShaveSpecialType(ByVal i As Integer) As Boolean
        Dim _columnValue As Object = SqlHelper.ExecuteScalar(_Conn, CommandType.Text, String.Format("SELECT count(*) FROM dbo.ProjTableSort WHERE SortType={0}", i))
        If CType(_columnValue, Integer) > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    '公路专有函数
    Public Sub DELETERoadSumListsNodataRow(ByVal Sort As Object)
        ' Removes the group's rows whose name is an empty string, which includes blank rows
        ' created by GetNextEmptyRow and never filled.
        SqlHelper.ExecuteNonQuery(_Conn, CommandType.Text, "   delete from dbo.ProjTable where SortID=@SortID and name='' ", New SqlParameter("@SortID", Sort))
    End Sub

    Public Sub DisMergeList(ByVal SortID As Object, ByVal SelTreeCode As Object)
        ' Runs the DISMERGE_SQL resource text with SortID as {0} and the selected tree code as
        ' {1}.
        SqlHelper.ExecuteNonQuery(_Conn, CommandType.Text, String.Format(Resource.Items("DISMERGE_SQL"), SortID, SelTreeCode))
    End Sub

    ''' <summary>
    ''' The inner join returns nothing when the row's priceid has no ProjPrice match, such as the -1
    ''' of a fresh row.
    ''' </summary>
    Public Shared Function LoadListBeforeEdit(ByVal conn As SqlConnection, ByVal treeid As Object) As System.Data.DataTable
        Dim sql As String = "SELECT A.PRICEID,B.PriceCode FROM  dbo.ProjTable A,dbo.ProjPrice B WHERE A.treeid=@TreeId AND A.priceid=B.priceid"
        Return SqlHelper.ExecuteDataset(conn, CommandType.Text, sql, New SqlParameter("@TreeId", treeid)).Tables(0)
    End Function

    ''' <summary>
    ''' Puts AllFee into placeholder {0} of the caller's SQL text and returns the first result row.
    ''' An empty result makes Rows(0) throw.
    ''' </summary>
    Public Shared Function Get_Item_CEDL(ByVal AllFee As Double, ByVal Cn As SqlConnection, ByVal str As String) As DataRow
        Dim sql As String = String.Format(str, AllFee)
        Dim dat As DataSet = SqlHelper.ExecuteDataset(Cn, CommandType.Text, sql)
        Dim drEDL As DataRow = dat.Tables(0).Rows(0)
        Return drEDL
    End Function
    '计算管理费费率
    Public Shared Function GetInterruptFee(ByVal AllFee As Double, ByVal b() As Double, ByVal maxd As Double) As Double
        Dim a(10) As Double
        Dim jv As Integer

        a(0) = 500
        a(1) = 1000
        a(2) = 3000
        a(3) = 5000
        a(4) = 8000
        a(5) = 10000
        a(6) = 20000
        a(7) = 40000
        a(8) = 60000
        a(9) = 80000
        a(10) = 100000

        Dim tmpdiv As Double = AllFee / 10000
        Dim resultTmp As Double = 0

        If tmpdiv <= a(0) Then
            Return b(0) * 10000
        ElseIf tmpdiv >= a((a.Length - 1)) Then
            Return AllFee * maxd / 100
        End If
        '分段直线法
        'resultTmp=(V-a（p-1）)*（b(p)-b(p-1)）/(a(p-9-a(p-1))+b(p-1);p为判定所处层次中 的 段 序号

        jv = 0
        ' The first band whose closed interval contains tmpdiv wins. An exact point such as 1000
        ' therefore falls in band 1 and yields b(1).
        For j2 As Integer = 0 To a.Length - 2
            If tmpdiv >= a(j2) And tmpdiv <= a(j2 + 1) Then
                jv = j2 + 1
                Exit For
            End If
        Next
        ' Worked example: AllFee 20,000,000 gives tmpdiv 2000, which lies between 1000 and 3000,
        ' so jv = 2. The result is (2000 - 1000) * (b(2) - b(1)) / 2000 + b(1), the midpoint of
        ' b(1) and b(2), and that is returned times 10000.
        resultTmp = (tmpdiv - a(jv - 1)) * (b(jv) - b(jv - 1)) / (a(jv) - a(jv - 1)) + b(jv - 1)

        Return resultTmp * 10000
    End Function


    ''' <summary>
    ''' Uses the same band choice as GetInterruptFee but returns the calculation as text. The low
    ''' end returns b(0) itself without the 10000 scaling. The high end returns the literal "AllFee
    ''' * maxd / 100" expression with values filled in.
    ''' </summary>
    Public Shared Function GetInterruptFee_str(ByVal AllFee As Double, ByVal b() As Double, ByVal maxd As Double) As String
        Dim a(10) As Double
        Dim jv As Integer

        a(0) = 500
        a(1) = 1000
        a(2) = 3000
        a(3) = 5000
        a(4) = 8000
        a(5) = 10000
        a(6) = 20000
        a(7) = 40000
        a(8) = 60000
        a(9) = 80000
        a(10) = 100000

        Dim tmpdiv As Double = AllFee / 10000
        Dim resultTmp As Double = 0

        If tmpdiv <= a(0) Then
            Return b(0)
        ElseIf tmpdiv >= a((a.Length - 1)) Then
            Return AllFee & " * " & maxd & " / 100"
        End If
        '分段直线法
        'resultTmp=(V-a（p-1）)*（b(p)-b(p-1)）/(a(p-9-a(p-1))+b(p-1);p为判定所处层次中 的 段 序号

        jv = 0
        For j2 As Integer = 0 To a.Length - 2
            If tmpdiv >= a(j2) And tmpdiv <= a(j2 + 1) Then
                jv = j2 + 1
                Exit For
            End If
        Next
        Dim resultFormate_str As String = "(V - a(p - 1)) * (b(p) - b(p - 1)) / (a(p) - a(p - 1)) + b(p - 1)"
        ' The placeholders are {0} tmpdiv, {1} a(jv-1), {2} b(jv), {3} b(jv-1) and {4} a(jv). For
        ' tmpdiv 2000 this gives "(2000 - 1000) * (b2- b1) / (3000 - 1000) +b1", with the b values
        ' filled in.
        resultFormate_str = "({0} - {1}) * ({2}- {3}) / ({4} - {1}) +{3}"

        Return String.Format(resultFormate_str, tmpdiv.ToString, _
                      a(jv - 1).ToString, b(jv).ToString, b(jv - 1).ToString, a(jv).ToString)
    End Function
End Class
