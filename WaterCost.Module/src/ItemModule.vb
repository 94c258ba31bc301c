Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports WaterCost.UpdateVer

''' <summary>
''' Opens one SQL Server connection to a project database and serves the rest of the module with
''' queries, price lookups, fee-sort copying and cross-user edit locks built on global temporary
''' tables. Both constructors connect by the same rules, try to set the database compatibility
''' level, record version numbers and create the ItemProperty. The longer constructor also runs
''' resource-defined update statements and filters ItemFetchFeeSort by the is2014 flag. Every
''' instance method except the transaction overloads of GetSet and GetTable uses the shared
''' m_Connection, so the connection must stay open until Close or Dispose. Lock tables live only as
''' long as the server session that created them.
''' </summary>
Public Class ItemModule
    Implements IDisposable
    ''' <summary> 当前用户的权限 </summary>
    Private m_UserCanDo As Integer
    ''' <summary> 当前模块的数据库连接 </summary>
    Private m_Connection As SqlConnection
    ''' <summary> 模块初始化信息 </summary>
    Private m_IsOk As Boolean
    ''' <summary> 项目属性 </summary>
    Private m_ItemProty As ItemProperty

    ''' <summary> 当前激活的权限 </summary>
    Private m_ActiveCanDo As CanDoEnum = CanDoEnum.None

#Region "版本号 "
    ' 函数 判断是否需要修改数据库版本，返回两个版本值
    ''' <summary> 版本 </summary>
    Private m_Version As Integer
    ''' <summary>
    ''' Result of VerInfo.UpdateVerInfo, captured once in the constructor and not refreshed
    ''' afterwards.
    ''' </summary>
    Public ReadOnly Property Version() As Integer
        Get
            Return m_Version
        End Get
    End Property
    ''' <summary> 新版本 </summary>
    Private New_Version As Integer
    ''' <summary>
    ''' Fixed value set in both constructors; it does not depend on the database.
    ''' </summary>
    Public ReadOnly Property NewVersion() As Integer
        Get
            Return New_Version
        End Get
    End Property
    ''' <summary> 旧版本 </summary>
    Private Now_Version As Integer
    ''' <summary>
    ''' Copied from VerInfo.VersionoldEst when the constructor runs.
    ''' </summary>
    Public ReadOnly Property NowVersion() As Integer
        Get
            Return Now_Version
        End Get
    End Property

#End Region
    ''' <summary>
    ''' 所属数据库属性
    ''' </summary>
    Public ReadOnly Property TheProperty() As ItemProperty
        Get
            Return m_ItemProty
        End Get
    End Property

    ''' <summary>
    ''' Name of the database the connection actually opened. Lock table names and the compatibility
    ''' ALTER are built from it.
    ''' </summary>
    Public ReadOnly Property DBName() As String
        Get
            Return m_Connection.Database
        End Get
    End Property

    Public ReadOnly Property IsOk() As Boolean
        Get
            Return m_IsOk
        End Get
    End Property

    Public ReadOnly Property Connection() As SqlConnection
        Get
            Return m_Connection
        End Get
    End Property

    ''' <summary>
    ''' Raw permission value handed to the constructor. It is stored and never checked inside this
    ''' class.
    ''' </summary>
    Public ReadOnly Property UserCanDo() As Integer
        Get
            Return m_UserCanDo
        End Get
    End Property

    ''' <summary>
    ''' Close and Dispose do the same thing. Calling SqlConnection.Close more than once does no
    ''' harm.
    ''' </summary>
    Public Sub Close()
        m_Connection.Close()
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        m_Connection.Close()
    End Sub

    ''' <summary>
    ''' Opens the connection, prepares a project for use and leaves the connection open on success.
    ''' If any step after the compatibility ALTER fails, the connection is closed and the exception
    ''' is rethrown to the caller.
    ''' </summary>
    Sub New(ByVal dbName As String, ByVal userCando As Integer, ByVal rationID As Integer, ByVal Itemtype As Integer, ByVal is2014 As Boolean)
        Dim connectionString As String
        Dim s As String, sql2 As String, sql3 As String
        Dim strsql As String

        m_UserCanDo = userCando
        ' A missing or empty SQL user name selects Windows integrated security; otherwise a SQL
        ' login is used. Pooling is off, so Close ends the server session and frees the ## tables
        ' it created.
        If FoundationConnstr.SqlUserName Is Nothing OrElse FoundationConnstr.SqlUserName.Length = 0 Then
            connectionString = String.Format("Server={0}; Database={1}; Integrated Security=SSPI; Pooling=false", _
                FoundationConnstr.SqlServName, dbName)
        Else
            connectionString = String.Format("Server={0}; Database={1}; User Id={2}; Password={3}; Pooling=false", _
                FoundationConnstr.SqlServName, dbName, FoundationConnstr.SqlUserName, FoundationConnstr.SqlPassWord)
        End If

        m_Connection = New SqlConnection(connectionString)
        m_Connection.Open()
        ' The database name goes into the statement unquoted, so it must be a plain identifier.
        strsql = " alter database  {0}  set COMPATIBILITY_LEVEL =80"
        strsql = String.Format(strsql, m_Connection.Database)
        ' Any failure of the ALTER, for example missing permission, is swallowed, and construction
        ' continues.
        Try
            SqlHelp.ExecuteNonQuery(m_Connection, CommandType.Text, strsql)
        Catch ex As Exception

        End Try

        Try
        m_Version = VerInfo.UpdateVerInfo(m_Connection)
        New_Version = 201606
        Now_Version = VerInfo.VersionoldEst
        '在这里加一个新建工程的时候更新的材料，机械的明细数据
        SqlHelper.ExecuteNonQuery(m_Connection, CommandType.Text, String.Format(Resource.Items("UPDATE_NEWITEM_TYPE"), Itemtype))
        ' rationID is formatted into both the fee-sort and machine statements. The following three
        ' resources take no arguments.
        SqlHelper.ExecuteNonQuery(m_Connection, CommandType.Text, String.Format(Resource.Items("UPDATE_FEESORT"), rationID))
        SqlHelper.ExecuteNonQuery(m_Connection, CommandType.Text, String.Format(Resource.Items("UPDATE_MACHINE"), rationID))
        SqlHelper.ExecuteNonQuery(m_Connection, CommandType.Text, String.Format(Resource.Items("UPDATE_MATERIAL")))
        SqlHelper.ExecuteNonQuery(m_Connection, CommandType.Text, String.Format(Resource.Items("UPDATE_Material_yuan")))
        SqlHelper.ExecuteNonQuery(m_Connection, CommandType.Text, String.Format(Resource.Items("UPDATE_Machine_yuanNew")))

        s = "UPDATE ItemsetUp set is2014=1"
        sql2 = "delete from  dbo.ItemFetchFeeSort where FeeSort like '%2014-%'"
        ' sql3 removes non-2014 fee sorts only when at least one 2014 sort exists, so the table is
        ' never emptied. With rows "2014-A" and "B", is2014 keeps "2014-A" and the other branch
        ' keeps "B". LIKE matches "2014-" anywhere in the name.
        sql3 = "if exists (select * from dbo.ItemFetchFeeSort where FeeSort like '%2014-%') begin delete from  dbo.ItemFetchFeeSort where FeeSort not like '%2014-%' end"
        If is2014 Then
            SqlHelper.ExecuteNonQuery(m_Connection, CommandType.Text, s)
            SqlHelper.ExecuteNonQuery(m_Connection, CommandType.Text, sql3)
        Else
            SqlHelper.ExecuteNonQuery(m_Connection, CommandType.Text, sql2)
        End If

        ' ItemProperty is built last, so it reads the database after all the updates above.
        m_ItemProty = New ItemProperty(m_Connection)
        Catch
            ' Closing before rethrowing means a failed construction does not leave an open
            ' connection behind.
            m_Connection.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Light constructor: same connection and version setup, but no project updates and no 2014
    ''' filtering.
    ''' </summary>
    Sub New(ByVal dbName As String, ByVal userCando As Integer)
        Dim connectionString As String

        Dim strsql As String
        m_UserCanDo = userCando
        If FoundationConnstr.SqlUserName Is Nothing OrElse FoundationConnstr.SqlUserName.Length = 0 Then
            connectionString = String.Format("Server={0}; Database={1}; Integrated Security=SSPI; Pooling=false", _
                FoundationConnstr.SqlServName, dbName)
        Else
            connectionString = String.Format("Server={0}; Database={1}; User Id={2}; Password={3}; Pooling=false", _
                FoundationConnstr.SqlServName, dbName, FoundationConnstr.SqlUserName, FoundationConnstr.SqlPassWord)
        End If

        m_Connection = New SqlConnection(connectionString)
        m_Connection.Open()
        strsql = " alter database  {0}  set COMPATIBILITY_LEVEL =80"
        strsql = String.Format(strsql, m_Connection.Database)
        Try
            SqlHelp.ExecuteNonQuery(m_Connection, CommandType.Text, strsql)
        Catch ex As Exception

        End Try

        Try
        m_Version = VerInfo.UpdateVerInfo(m_Connection)
        New_Version = 201606
        Now_Version = VerInfo.VersionoldEst

        m_ItemProty = New ItemProperty(m_Connection)
        Catch
            m_Connection.Close()
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Returns True only when the SELECT INTO succeeds. If the table name already exists or the
    ''' statement fails for any other reason, the swallowed exception leaves the default False.
    ''' </summary>
    Public Shared Function UserLoginIn(ByVal username As String) As Boolean
        Try
            ' The minus sign is stripped so the hash forms a valid table name. A hash of -12345
            ' gives ##USER_12345, the same name a hash of 12345 gives.
            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, _
                "SELECT 1 AS CANDO INTO ##USER_" + username.GetHashCode().ToString().Replace("-", ""))
            UserLoginIn = True
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Drops the table named by the same hash rule as UserLoginIn. All errors, including a missing
    ''' table, are ignored.
    ''' </summary>
    Public Shared Sub UserLoginOut(ByVal username As String)
        Try
            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, _
                "DROP TABLE ##USER_" + username.GetHashCode().ToString().Replace("-", ""))
        Catch ex As Exception
        End Try
    End Sub


#Region "CANDO"
    ''' <summary>
    ''' 获取正在操作的用户
    ''' </summary>
    ''' <param name="cando">权限类型</param>
    ''' <param name="oneUser">是否只允许当前用户操作，默认只允许一个用户修改</param>
    Public Function GetCanDoUser(ByVal cando As CanDoEnum, Optional ByVal oneUser As Boolean = False) As String
        ' In one-user mode no table is read; the current user name is returned directly.
        If oneUser Then
            Return FoundationConnstr.UserName
        Else
            ' Reads the shared lock table for this database and permission, whose name has no
            ' user-hash suffix. A missing value or NULL returns "".
            Dim res As Object
            res = SqlHelper.ExecuteScalar(m_Connection, CommandType.Text, _
                "SELECT CANDO FROM ##" + m_Connection.Database + cando.ToString())
            If res Is Nothing OrElse res Is DBNull.Value Then
                Return ""
            End If
            Return res.ToString()
        End If
    End Function

    ''' <summary>
    ''' 启用权限
    ''' </summary>
    ''' <param name="cando">权限类型</param>
    ''' <param name="oneUser">是否只允许当前用户操作，默认只允许一个用户修改</param>
    Public Function EnableCanDo(ByVal cando As CanDoEnum, Optional ByVal oneUser As Boolean = False) As Boolean
        ' Succeeds only if SELECT INTO creates the global temp table. If another session already
        ' holds that table, the statement fails and the method returns False, which is how the
        ' lock excludes a second user.
        EnableCanDo = True
        Try
            ' One-user mode appends the user-name hash, so each user gets a separate table and
            ' GetCanDoUser's shared name is not touched.
            If oneUser Then
                SqlHelper.ExecuteNonQuery(m_Connection, CommandType.Text, _
                    "SELECT @UserName AS CANDO INTO ##" + m_Connection.Database + cando.ToString() _
                    + FoundationConnstr.UserName.GetHashCode().ToString().Replace("-", ""), _
                        New SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, _
                            False, 0, 0, "", DataRowVersion.Proposed, FoundationConnstr.UserName))
            Else
                SqlHelper.ExecuteNonQuery(m_Connection, CommandType.Text, _
                "SELECT @UserName AS CANDO INTO ##" + m_Connection.Database + cando.ToString(), _
                    New SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, _
                        False, 0, 0, "", DataRowVersion.Proposed, FoundationConnstr.UserName))
            End If
            ' Bits are recorded only after the table exists, so DisableCanDo drops only tables
            ' this instance created.
            m_ActiveCanDo = (m_ActiveCanDo Or cando)
        Catch ex As Exception
            EnableCanDo = False
        End Try
    End Function

    ''' <summary>
    ''' Must use the same oneUser value as the matching EnableCanDo, because the table name differs
    ''' between the two modes.
    ''' </summary>
    Public Sub DisableCanDo(ByVal cando As CanDoEnum, Optional ByVal oneUser As Boolean = False)
        ' Skips when none of cando's bits were enabled here. This stops one instance from dropping
        ' another session's lock.
        If (m_ActiveCanDo And cando) = 0 Then
            Exit Sub
        End If
        Try
            If oneUser Then
                SqlHelper.ExecuteNonQuery(m_Connection, CommandType.Text, _
                    "DROP TABLE ##" + m_Connection.Database + cando.ToString() _
                    + FoundationConnstr.UserName.GetHashCode().ToString().Replace("-", ""))
            Else
                SqlHelper.ExecuteNonQuery(m_Connection, CommandType.Text, _
                "DROP TABLE ##" + m_Connection.Database + cando.ToString())
            End If
            ' Clears only cando's bits. With A and B active, disabling B leaves A. After a failed
            ' DROP the bits stay set.
            m_ActiveCanDo = (m_ActiveCanDo And Not cando)
        Catch ex As Exception
        End Try
    End Sub


#End Region

#Region "Helpers"
    ''' <summary>
    ''' Runs inside the caller's transaction, so its connection is used instead of m_Connection.
    ''' </summary>
    Public Function GetSet(ByVal tr As SqlTransaction, ByVal cmdStr As String) As DataSet
        Dim [set] As DataSet
        [set] = SqlHelper.ExecuteDataset(tr, CommandType.Text, cmdStr)
        Return [set]
    End Function

    ''' <summary>
    ''' Only the first result set is returned; any further tables are discarded.
    ''' </summary>
    Public Function GetTable(ByVal tr As SqlTransaction, ByVal cmdStr As String) As DataTable
        Return SqlHelper.ExecuteDataset(tr, CommandType.Text, cmdStr).Tables(0)
    End Function

    Public Function GetSet(ByVal cmdStr As String) As DataSet
        Dim [set] As DataSet
        [set] = SqlHelper.ExecuteDataset(m_Connection, CommandType.Text, cmdStr)
        Return [set]
    End Function

    Public Function GetTable(ByVal cmdStr As String) As DataTable
        Return SqlHelper.ExecuteDataset(m_Connection, CommandType.Text, cmdStr).Tables(0)
    End Function
#End Region

    ''' <summary>
    ''' Identical to GetTable(cmdStr). Whether the table is empty depends entirely on the query
    ''' passed in.
    ''' </summary>
    Public Function GetEmptyTable(ByVal cmdStr As String) As DataTable
        Return SqlHelper.ExecuteDataset(m_Connection, CommandType.Text, cmdStr).Tables(0)
    End Function

    ''' 获取市场价格
    Public Function GetPrice(ByVal code, ByVal unit)
        Dim param() As SqlParameter

        param = New SqlParameter() {New SqlParameter("@CODE", SqlDbType.VarChar, 20, ParameterDirection.Input, _
                                                     False, 0, 0, "", _
                                                     DataRowVersion.Proposed, code), _
                                    New SqlParameter("@UNIT", SqlDbType.VarChar, 20, ParameterDirection.Input, _
                                                     False, 0, 0, "", _
                                                     DataRowVersion.Proposed, unit)}
        ' The untyped return passes through whatever PR_GetPrice yields. Code and unit are sent as
        ' VarChar(20) parameters, not joined into SQL text.
        Return SqlHelper.ExecuteScalar(m_Connection, CommandType.StoredProcedure, _
            "[dbo].[PR_GetPrice]", param)
    End Function
    ''获取机械单价
    Public Sub GetMachinePrice(ByVal code As Object, ByRef OnePrice As Decimal, ByRef TwoPrice As Decimal, ByRef ThreePrice As Decimal)
        Dim Dr As SqlDataReader
        Dim SQL As String

        ' Single quotes are doubled so the code stays inside the SQL literal; O'1 becomes O''1.
        SQL = String.Format("SELECT OneTotol, TwoTotol, ThreeTotol FROM DBO.PRICEMACHINE WHERE MACHINECODE='{0}' ", _
            Convert.ToString(code).Replace("'", "''"))
        ' The reader is opened before Try, so a failed ExecuteReader leaves nothing to close.
        Dr = SqlHelper.ExecuteReader(m_Connection, CommandType.Text, SQL)
        Try
        ' Only the first matching row is used. GetDecimal throws if any of the three columns is
        ' NULL.
        If Dr.Read Then
            OnePrice = Dr.GetDecimal(0)
            TwoPrice = Dr.GetDecimal(1)
            ThreePrice = Dr.GetDecimal(2)
        Else
            ' An unknown machine code yields three zeros rather than an error.
            OnePrice = 0
            TwoPrice = 0
            ThreePrice = 0
        End If
        Finally
        Dr.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Same lookup as GetMachinePrice, but reads the limit columns of PRICEMACHINE.
    ''' </summary>
    Public Sub GetMachineLimitPrice(ByVal code As Object, ByRef OnePrice As Decimal, ByRef TwoPrice As Decimal, ByRef ThreePrice As Decimal)
        Dim Dr As SqlDataReader
        Dim SQL As String

        SQL = String.Format("SELECT OneTotolLimit, TwoTotolLimit, ThreeTotolLimit FROM DBO.PRICEMACHINE WHERE MACHINECODE='{0}' ", _
            Convert.ToString(code).Replace("'", "''"))
        Dr = SqlHelper.ExecuteReader(m_Connection, CommandType.Text, SQL)
        Try
        If Dr.Read Then
            OnePrice = Dr.GetDecimal(0)
            TwoPrice = Dr.GetDecimal(1)
            ThreePrice = Dr.GetDecimal(2)
        Else
            OnePrice = 0
            TwoPrice = 0
            ThreePrice = 0
        End If
        Finally
        Dr.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of GetPrice that calls PR_GetLimitPrice.
    ''' </summary>
    Public Function GetLimitPrice(ByVal code, ByVal unit)
        Dim param() As SqlParameter

        param = New SqlParameter() {New SqlParameter("@CODE", SqlDbType.VarChar, 20, ParameterDirection.Input, _
                                                     False, 0, 0, "", _
                                                     DataRowVersion.Proposed, code), _
                                    New SqlParameter("@UNIT", SqlDbType.VarChar, 20, ParameterDirection.Input, _
                                                     False, 0, 0, "", _
                                                     DataRowVersion.Proposed, unit)}
        Return SqlHelper.ExecuteScalar(m_Connection, CommandType.StoredProcedure, _
            "[dbo].[PR_GetLimitPrice]", param)
    End Function


    ''' <summary> 从基础库复制取费类别及取费明细 </summary>
    ''' <param name="tr">数据库连接事物</param>
    Private Sub LoadFetchFee(ByVal tr As SqlTransaction, ByVal RationId As Integer)
        Dim [set] As DataSet
        Dim paramSortID As SqlParameter, row As DataRow, rowsFetch() As DataRow
        Dim values() As Object, i As Integer, j As Integer
        ' Sorts for this ration come from the WATERCOSTFOUNDATION database into Tables(0).
        ' RationId is an Integer, so concatenating it cannot break the query.
        [set] = SqlHelper.ExecuteDataset(tr, CommandType.Text, "SELECT FEESORTID, FEESORT, CALFORMULA FROM WATERCOSTFOUNDATION..FETCHFEESORT WHERE RATIONSORT = " + RationId.ToString())
        ' Details load into a second table named FetchFee, ordered by TREECODE so the children of
        ' each sort are inserted in tree order.
        SqlHelper.FillDataset(tr, CommandType.Text, "SELECT FEESORTID, TREECODE, USERCODE, NAME, UNIT, CALBASE, FEE, ISSHOW FROM WATERCOSTFOUNDATION..FETCHFEE WHERE FEESORTID IN (SELECT FEESORTID FROM WATERCOSTFOUNDATION..FETCHFEESORT WHERE RATIONSORT = " + RationId.ToString() + ") ORDER BY TREECODE ASC", [set], New String() {"FetchFee"})

        ' Links each source sort to its details by the old FEESORTID, so GetChildRows can find
        ' them after new IDs are assigned.
        [set].Relations.Add(New DataRelation("R", [set].Tables(0).Columns("FEESORTID"), [set].Tables(1).Columns("FEESORTID")))
        ' One output parameter is reused for every sort. Each INSERT overwrites it with that
        ' sort's SCOPE_IDENTITY.
        paramSortID = New SqlParameter("@SortId", SqlDbType.Int, 4, ParameterDirection.Output, _
            False, 8, 0, "", DataRowVersion.Proposed, DBNull.Value)
        paramSortID.Direction = ParameterDirection.Output

        ' Each source sort gets a new ITEMFETCHFEESORT row first; its details are then inserted
        ' under the new ID.
        For Each row In [set].Tables(0).Rows
            SqlHelper.ExecuteNonQuery(tr, CommandType.Text, _
                String.Format("INSERT DBO.ITEMFETCHFEESORT (FEESORT, CALFORMULA) VALUES ('{0}', '{1}') SELECT @SORTID = SCOPE_IDENTITY()", _
                    Convert.ToString(row.Item(1)).Replace("'", "''"), Convert.ToString(row.Item(2)).Replace("'", "''")), paramSortID)
            rowsFetch = row.GetChildRows("R")
            If Not rowsFetch Is Nothing Then
                ' Eight slots, indexes 0 to 7, matching the eight columns of the INSERT.
                ReDim values(7)
                For i = 0 To rowsFetch.Length() - 1
                    ' Slot 0 takes the new sort ID in place of the source FEESORTID; slots 1 to 7
                    ' copy the child row's columns in SELECT order.
                    values(0) = paramSortID.Value
                    For j = 1 To values.Length() - 1
                        values(j) = rowsFetch(i).Item(j)
                        ' Only String values have quotes doubled; numbers and booleans are
                        ' formatted unchanged.
                        If TypeOf values(j) Is String Then values(j) = CStr(values(j)).Replace("'", "''")
                    Next
                    SqlHelper.ExecuteNonQuery(tr, CommandType.Text, _
                        String.Format(New FormatBool, "INSERT DBO.ITEMFETCHFEE (FEESORTID, TREECODE, USERCODE, NAME, UNIT, CALBASE, FEE, ISSHOW) VALUES ({0}, '{1}', '{2}', '{3}', '{4}', '{5}', {6}, '{7:I}')", _
                            values))
                Next
            End If
        Next
    End Sub

    Public Function HaveFSD() As Boolean
        Dim ret As Object
        ' object_id returns NULL when no PriceMaterialFSD object exists, so the method returns
        ' False.
        ret = SqlHelper.ExecuteScalar(m_Connection, CommandType.Text, "select object_id('PriceMaterialFSD')")
        If ret Is Nothing OrElse ret Is DBNull.Value Then
            Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' Returns the first table produced by Proj_ProjPrice_computeFault.
    ''' </summary>
    Public Function GetPriceIDWrong() As DataTable
        Dim [Set] As DataSet
        [Set] = SqlHelper.ExecuteDataset(m_Connection, CommandType.StoredProcedure, "Proj_ProjPrice_computeFault")

        Return [Set].Tables(0)
    End Function
    ''' <summary>
    ''' Returns the first table produced by Proj_ProjSemiPrice_computeFault.
    ''' </summary>
    Public Function GetsemiPriceCodeWrong() As DataTable
        Dim [Set] As DataSet
        [Set] = SqlHelper.ExecuteDataset(m_Connection, CommandType.StoredProcedure, "Proj_ProjSemiPrice_computeFault")
        Return [Set].Tables(0)
    End Function

    '【2018-2-9】
    Public Function GetFetchFeesemiPriceShowWrong() As DataTable
        ' Returns the first table produced by Proj_Get_GsFeeWrong_Fetchfee.
        Dim [Set] As DataSet
        [Set] = SqlHelper.ExecuteDataset(m_Connection, CommandType.StoredProcedure, "Proj_Get_GsFeeWrong_Fetchfee")

        Return [Set].Tables(0)
    End Function

    ''' <summary>
    ''' False means no problem or the price has no detail rows with gljsort 16. True means the fee
    ''' sort either has no fee whose calbase is exactly {中间单价}, or no other fee's calbase mentions
    ''' that fee's name.
    ''' </summary>
    Public Function CheckPriceWrongFetchfeeOne(PriceID As Integer, FeeSortID As Integer) As Boolean
        Dim FetchfeeCode As Object
        Dim sql1, sql2 As String
        'Gl价差选人工 中间单价选项时，
        sql1 = "select count(*) from dbo.ProjPriceDetail where priceid={0} and gljsort=16"
        ' Without any gljsort 16 detail rows the check does not apply, so the method returns False
        ' before reading fee data.
        If CInt(SqlHelper.ExecuteScalar(m_Connection, CommandType.Text, String.Format(sql1, PriceID))) <= 0 Then Return False

        ' Finds the name of a fee whose calbase is exactly {中间单价}. That name is what other
        ' formulas would reference.
        sql1 = "select top 1  name from ItemFetchFee where feesortid=" & FeeSortID.ToString & " and calbase = '{中间单价}' "
        FetchfeeCode = SqlHelper.ExecuteScalar(m_Connection, CommandType.Text, sql1)
        ' No such fee returns True.
        If FetchfeeCode Is Nothing Then Return True '没有定义中间单价
        ' Counts other fees whose calbase contains the name. If fee F1 has calbase {中间单价} and
        ' another fee has calbase F1*0.1, the count is 1.
        sql2 = "select count(*) from ItemFetchFee where feesortid=" & FeeSortID.ToString & " and calbase  like '%" & FetchfeeCode.ToString.Replace("'", "''") & "%' and calbase<>'{中间单价}' "

        ' A count of zero means nothing uses the fee, so the method returns True; any reference
        ' returns False.
        If CInt(SqlHelper.ExecuteScalar(m_Connection, CommandType.Text, sql2)) <= 0 Then Return True Else Return False
    End Function


End Class

''' <summary>
''' Wraps the project's ItemFetchFeeSort table for TableBase. Reads, inserts, updates and deletes
''' all go through PR_ItemFetchFeeSort stored procedures on the given connection.
''' </summary>
Public Class ItemFetchFeeSort
    Inherits TableBase

    ''' <summary>
    ''' The Col constants below are column positions in the first table returned by
    ''' PR_ItemFetchFeeSort_SelectAll.
    ''' </summary>
    Public Const KeyColName As String = "FeeSortID"
    Public Const TableName As String = "ItemFetchFeeSort"
    Public Const Captions As String = "|FeeSortId|取费类别名称|CalFormula|人工系数|材料系数|机械系数|类别"
    Public Const ColFeeSortID As Integer = 0
    Public Const ColFeeSort As Integer = 1
    Public Const ColCalFormula As Integer = 2
    Public Const ColManualNum As Integer = 3
    Public Const ColMaterialNum As Integer = 4
    Public Const ColMachineNum As Integer = 5
    Public Const ColFeeSortType As Integer = 6
    Private _conn As SqlConnection
    Private _set As DataSet
    Private _refresh As Boolean

    ''' <summary>
    ''' Loads data at once, so the table is filled as soon as the constructor returns.
    ''' </summary>
    Public Sub New(ByVal conn As SqlConnection)
        _conn = conn
        ReLoad()
    End Sub

    ''' <summary>
    ''' Replaces _set completely, so rows fetched earlier belong to the old DataSet.
    ''' </summary>
    Public Overrides Sub ReLoad()
        _set = SqlHelper.ExecuteDataset(_conn, CommandType.StoredProcedure, "[dbo].[PR_ItemFetchFeeSort_SelectAll]")
        SetTable(_set.Tables(0))
    End Sub

    ''' <summary>
    ''' Creates a row with defaults (empty name, all three multipliers 1, type 0). The row is not
    ''' added to m_dataTable.
    ''' </summary>
    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
        Dim row As DataRow
        row = m_dataTable.NewRow
        row.Item(ColFeeSort) = ""
        row.Item(ColManualNum) = 1D
        row.Item(ColMaterialNum) = 1D
        row.Item(ColMachineNum) = 1D
        row.Item(ColFeeSortType) = 0
        Return row
    End Function

    ''' <summary>
    ''' Returns "" for every row.
    ''' </summary>
    Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
        Return ""
    End Function

    Public Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
        Get
            Return _set
        End Get
    End Property

    ''' <summary>
    ''' The caller owns the returned reader and must close it.
    ''' </summary>
    Public Shared Function GetReader(ByVal conn As SqlConnection) As SqlDataReader
        Return SqlHelper.ExecuteReader(conn, CommandType.StoredProcedure, "[dbo].[PR_ItemFetchFeeSort_SelectAll]")
    End Function

    ''' <summary>
    ''' Maps column 0 to column 1 of each sort, then adds -1 mapped to "". ListDictionary.Add throws
    ''' on a duplicate key, so a sort with key -1 would make this fail.
    ''' </summary>
    Public Shared Function GetSortMap(ByVal conn As SqlConnection) As Collections.Specialized.ListDictionary
        Dim map As New Collections.Specialized.ListDictionary, reader As SqlDataReader
        reader = GetReader(conn)
        Try
            While reader.Read()
                map.Add(reader.GetValue(0), reader.GetValue(1))
            End While
        Finally
            ' The reader is closed even if Read or Add throws.
            If Not reader Is Nothing Then
                reader.Close()
            End If
        End Try
        map.Add(-1, "")
        Return map
    End Function

    ''' <summary>
    ''' Returns the procedure's scalar as text. A Nothing result would make ToString throw.
    ''' </summary>
    Public Shared Function GetFormula(ByVal conn As SqlConnection, ByVal feeSortId As Object) As String
        Return SqlHelper.ExecuteScalar(conn, CommandType.StoredProcedure, _
            "[dbo].[PR_ItemFetchFeeSort_GetFormula]", _
            New SqlParameter("@FeeSortID", SqlDbType.Int, 4, _
            ParameterDirection.Input, False, 10, 0, _
            "", DataRowVersion.Proposed, feeSortId)).ToString()
    End Function

    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        Dim params() As SqlParameter, ret As Boolean
        params = New SqlParameter() {New SqlParameter("@FeeSortID", SqlDbType.Int, 4, ParameterDirection.Output, False, 10, 0, "", DataRowVersion.Proposed, row.Item(ColFeeSortID)), _
                New SqlParameter("@FeeSort", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row.Item(ColFeeSort)), _
                New SqlParameter("@CalFormula", SqlDbType.VarChar, 200, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row.Item(ColCalFormula)), _
                New SqlParameter("@ManualNum", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row.Item(ColManualNum)), _
                New SqlParameter("@MaterialNum", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row.Item(ColMaterialNum)), _
                New SqlParameter("@MachineNum", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row.Item(ColMachineNum)), _
                New SqlParameter("@FetchFeeSortType", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row.Item(ColFeeSortType))}
        ret = SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_ItemFetchFeeSort_Insert]", params) >= 1
        If ret Then
            ' While _refresh is True, UpdateRow returns True without touching the database. The ID
            ' write-back and AcceptChanges below are therefore never sent as an update.
            _refresh = True
            ' Copies the server-generated ID into the local row, then commits it so the row no
            ' longer counts as added.
            row.Item(ColFeeSortID) = params(0).Value
            row.EndEdit()
            row.AcceptChanges()
            _refresh = False
        End If
        Return ret
    End Function

    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        ' Short-circuit used only during InsertRow's write-back.
        If _refresh Then
            Return True
        End If
        Dim params() As SqlParameter
        params = New SqlParameter() {New SqlParameter("@FeeSortID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row.Item(ColFeeSortID)), _
                New SqlParameter("@FeeSort", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row.Item(ColFeeSort)), _
                New SqlParameter("@CalFormula", SqlDbType.VarChar, 200, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row.Item(ColCalFormula)), _
                New SqlParameter("@ManualNum", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row.Item(ColManualNum)), _
                New SqlParameter("@MaterialNum", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row.Item(ColMaterialNum)), _
                New SqlParameter("@MachineNum", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row.Item(ColMachineNum)), _
                New SqlParameter("@FetchFeeSortType", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row.Item(ColFeeSortType))}
        Return SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_ItemFetchFeeSort_Update]", params) >= 1
    End Function

    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        ' Uses the Original key, because reading Current values of a deleted DataRow throws.
        Return SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, _
            "[dbo].[PR_ItemFetchFeeSort_Delete]", New SqlParameter("@FeeSortID", _
                SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", _
                DataRowVersion.Proposed, row.Item(ColFeeSortID, DataRowVersion.Original))) >= 1
    End Function
End Class
