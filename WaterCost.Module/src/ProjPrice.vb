''' <summary>
''' 工料机数据供选择
''' </summary>
Public Class ProjPrice
    Inherits TableBase

    ''' <summary>
    ''' 允许修改列索引
    ''' </summary>
    Public Const ColAllowEdit As Integer = 0
    ''' <summary>
    ''' 编号列索引
    ''' </summary>
    Public Const ColPriceID As Integer = 1
    ''' <summary>
    ''' Column indexes 2 through 7 follow on from the two documented above, so each constant must
    ''' keep matching its position in the table that ReLoad loads.
    ''' </summary>
    Public Const ColPriceCode As Integer = 2
    Public Const ColName As Integer = 3
    Public Const ColUnit As Integer = 4
    Public Const ColPrice As Integer = 5
    Public Const ColFeeSortID As Integer = 6
    Public Const ColConstructPlan As Integer = 7
    ''' <summary>
    ''' The text starts with a separator, so splitting on "|" gives an empty first entry, and column
    ''' index i then lines up with entry i+1.
    ''' </summary>
    Public Const Captions As String = "|修改|PriceID|编号|名称|单位|预算单价|取费类别|ConstructPlan"
    Public Const KeyName As String = "PriceID"
    Public Const TableName As String = "ProjPrice"
    Public Const TableNameOther As String = "ProjPriceAndRation"

    ''' <summary>
    ''' Set by the constructor or the property, and read only when ReLoad runs, so a change takes
    ''' effect at the next reload.
    ''' </summary>
    Private _Smallorder As Boolean
    Public Property Smallorder() As Boolean
        Get
            Return _Smallorder
        End Get
        Set(ByVal Value As Boolean)
            _Smallorder = Value
        End Set
    End Property

    ''' <summary>
    ''' Set to True only while InsertRow writes the new database ID back into a row; UpdateRow
    ''' checks it to skip the database call for that edit.
    ''' </summary>
    Private _nowRefresh As Boolean
    Public Property NowRefresh() As Boolean
        Get
            Return _nowRefresh
        End Get
        Set(ByVal Value As Boolean)
            _nowRefresh = Value
        End Set
    End Property


    ''' <summary>
    ''' The same connection is passed to every SqlHelper call in the instance methods; the shared
    ''' methods take their own connection instead.
    ''' </summary>
    Private _conn As SqlClient.SqlConnection
    Public ReadOnly Property Conn() As SqlClient.SqlConnection
        Get
            Return _conn
        End Get
    End Property

    ''' <summary>
    ''' Holds the result of the last ReLoad; ModuleSet returns it and its first table is handed to
    ''' the base class.
    ''' </summary>
    Private _set As DataSet

    Public Sub New(ByVal conn As SqlClient.SqlConnection, ByVal Smallorder As Boolean)
        _conn = conn
        _Smallorder = Smallorder
        ' Loading in the constructor means the table is filled as soon as the object exists.
        Call ReLoad()
    End Sub

    Public Overloads Overrides Sub ReLoad()
        ' With the flag set, the SQL text comes from a resource entry, and the user name is
        ' inlined with each single quote doubled so it stays inside its string literal; otherwise
        ' a stored procedure receives the name as a parameter.
        If _Smallorder Then
            _set = SqlHelper.ExecuteDataset(_conn, CommandType.Text, String.Format(Resource.Items("PRICESELECTALL_SMALLORDER"), FoundationConnstr.UserName.Replace("'", "''")))
        Else
            _set = SqlHelper.ExecuteDataset(_conn, CommandType.StoredProcedure, "[dbo].[PR_ProjPrice_SelectAll]", New SqlClient.SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, FoundationConnstr.UserName))
        End If
        ' Only the first table of the result is bound, whichever branch ran.
        MyBase.SetTable(_set.Tables(0))
    End Sub

    Public Overloads Overrides Function GetNextEmptyRow() As DataRow
        Dim row As DataRow = m_dataTable.NewRow
        row(ColAllowEdit) = True
        ' ID 1 is only an initial value; InsertRow replaces it with the ID the insert procedure
        ' returns.
        row(ColPriceID) = 1
        row(ColPriceCode) = ""
        row(ColName) = ""
        row(ColUnit) = ""
        row(ColPrice) = 0D
        ' FeeSortID starts at -1 and Price at 0, so a new row has a value in every column before
        ' it is saved.
        row(ColFeeSortID) = -1D
        row(ColConstructPlan) = ""
        Return row
    End Function

    Public Overloads Overrides Function GetPrimaryKey(ByVal row As DataRow) As String
        ' Returns an empty string for every row, whatever its contents.
        Return ""
    End Function

    Public Overloads Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
        Get
            Return _set
        End Get

    End Property

    Public Function ChangeAllowedit(ByVal priceId As Object, ByVal allowEdit As Boolean) As Boolean
        Dim paras() As SqlClient.SqlParameter = New SqlClient.SqlParameter() _
        {New SqlClient.SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, FoundationConnstr.UserName), _
        New SqlClient.SqlParameter("@PriceID", SqlDbType.Int, 4, ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", DataRowVersion.Proposed, priceId), _
        New SqlClient.SqlParameter("@AllowEdit", SqlDbType.Bit, 1, ParameterDirection.Input, False, CType(3, Byte), CType(0, Byte), "", DataRowVersion.Proposed, allowEdit), _
        New SqlClient.SqlParameter("@Ok", SqlDbType.Bit, 1, ParameterDirection.Output, False, CType(3, Byte), CType(0, Byte), "", DataRowVersion.Proposed, DBNull.Value)}
        SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_ProjPrice_ChangeAllowEdit]", paras)
        Return CType(paras(3).Value, Boolean)
    End Function

    Public Sub UpdateAllowEdit()
        SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_ProjPrice_UpdateAllowEdit]", New SqlClient.SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, FoundationConnstr.UserName))
    End Sub

    ''' <summary>
    ''' Looks up the owner by the row's current PriceID and returns Nothing when there is no
    ''' matching row or the column is NULL.
    ''' </summary>
    Public Function GetUserName(ByVal row As DataRow) As String
        Dim obj As Object = SqlHelper.ExecuteScalar(_conn, CommandType.Text, "SELECT USERNAME FROM DBO.PROJPRICE WHERE PRICEID = @PriceID", New SqlClient.SqlParameter("@PriceID", row(ColPriceID)))
        If obj Is Nothing OrElse obj Is DBNull.Value Then Return Nothing
        Return obj.ToString
    End Function

    Public Shared Function Get0Material(ByVal conn As SqlClient.SqlConnection, ByVal priceId As Integer) As DataTable

        ' The SQL text is built from the resource entry with priceId, and only the first result
        ' table is returned.
        Return SqlHelper.ExecuteDataset(conn, CommandType.Text, Resource.Items("PR_SELECT_0MATERIAL", priceId)).Tables(0)

    End Function

    Public Function IsPercent(ByVal priceId As Object) As Boolean

        ' The ID is sent as text; no result or a NULL result counts as False, and any other value
        ' goes through Convert.ToBoolean.
        Dim obj As Object = SqlHelper.ExecuteScalar(_conn, CommandType.Text, "SELECT [DBO].[FUN_PriceIsPercent](@PriceID)", New SqlClient.SqlParameter("@PriceID", priceId.ToString))
        If obj Is Nothing OrElse obj Is DBNull.Value Then
            Return False
        Else
            Return Convert.ToBoolean(obj)
        End If

    End Function

    ''' <summary>
    ''' Lists the IDs of prices that no ProjTable row refers to.
    ''' </summary>
    Public Function GetNotUsed() As String

        Dim dt As DataTable = SqlHelper.ExecuteDataset(_conn, CommandType.Text, "select priceId from dbo.projprice where priceid not in (select distinct(priceid) from dbo.projtable)").Tables(0)
        Dim result As String = ""
        Dim row As DataRow
        For Each row In dt.Rows
            result += row(0).ToString + ", "
        Next
        ' A closing -1 keeps the list from being empty: IDs 5 and 8 give "5, 8, -1", and no rows
        ' give just "-1".
        result += "-1"
        Return result

    End Function

    ''' <summary>
    ''' Lists the price IDs whose owner is blank or is the current user, in the same "id, id, -1"
    ''' format as GetNotUsed.
    ''' </summary>
    Public Function GetIDNotlocked() As String

        '锁定的 username为SA  等于用户名的也可以  不等于用户名和""的是锁定的  不能删除
        '只能删除''或者SA用户的工料机
        Dim dt As DataTable = SqlHelper.ExecuteDataset(_conn, CommandType.Text, "SELECT PRICEID FROM DBO.PROJPRICE WHERE USERNAME ='' OR USERNAME= @UserName", New SqlClient.SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, FoundationConnstr.UserName)).Tables(0)
        Dim result As String = ""
        Dim row As DataRow
        For Each row In dt.Rows
            result += row(0).ToString + ", "
        Next
        result += "-1"

        Return result

    End Function

    Public Shared Function FindMaterInPrice(ByVal conn As SqlClient.SqlConnection, ByVal code As Object) As DataTable

        '排除类别为“附件、增值费项目”的子项目
        Dim sql As String = "select PriceId, SmallOrder, PriceCode as 编号, Name as 名称, Unit as 单位 from dbo.projprice where priceid in (select distinct(priceid) from projpriceandration where rationid in (select distinct(rationid) from projrationdetail where gljcode=@Code and not (symbol=4 or (calstate=0 and Rtrim(ltrim(team)) <>''))))"
        ' The code is sent as text, and the result columns are renamed to the Chinese captions,
        ' with PriceId and SmallOrder left unrenamed.
        Return SqlHelper.ExecuteDataset(conn, CommandType.Text, sql, New SqlClient.SqlParameter("@Code", code.ToString)).Tables(0)

    End Function


    Protected Overloads Overrides Function InsertRow(ByVal row As DataRow) As Boolean
        Dim para() As SqlClient.SqlParameter = New SqlClient.SqlParameter() _
        {New SqlClient.SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, FoundationConnstr.UserName), _
        New SqlClient.SqlParameter("@PriceCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(ColPriceCode)), _
        New SqlClient.SqlParameter("@Name", SqlDbType.VarChar, 200, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(ColName)), _
        New SqlClient.SqlParameter("@Unit", SqlDbType.VarChar, 50, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(ColUnit)), _
        New SqlClient.SqlParameter("@Price", SqlDbType.Decimal, 9, ParameterDirection.Input, False, CType(19, Byte), CType(4, Byte), "", DataRowVersion.Proposed, row(ColPrice)), _
        New SqlClient.SqlParameter("@FeeSortID", SqlDbType.Int, 4, ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(ColFeeSortID)), _
        New SqlClient.SqlParameter("@ConstructPlan", SqlDbType.VarChar, 500, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(ColConstructPlan)), _
        New SqlClient.SqlParameter("@PriceID", SqlDbType.Int, 4, ParameterDirection.Output, True, CType(10, Byte), CType(0, Byte), "", DataRowVersion.Proposed, DBNull.Value)}

        Dim ret As Boolean = SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_ProjPrice_Insert]", para) >= 1
        'Refresh
        If ret Then
            ' While the flag is set, UpdateRow returns True at once, so writing the ID back is not
            ' sent to the database as an edit.
            _nowRefresh = True
            row.BeginEdit()
            ' Reads the output parameter by its position, so @PriceID must stay last in the array.
            row(ColPriceID) = para(para.Length - 1).Value
            row.EndEdit()
            ' Marks the row unchanged, so the written-back ID no longer shows as a pending change.
            row.AcceptChanges()
            _nowRefresh = False
        End If
        Return ret
    End Function

    Protected Overloads Overrides Function UpdateRow(ByVal row As DataRow) As Boolean
        ' Reached with the flag set only during InsertRow's write-back; it reports success without
        ' calling the database.
        If _nowRefresh Then Return True
        Dim para() As SqlClient.SqlParameter = New SqlClient.SqlParameter() _
        {New SqlClient.SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, FoundationConnstr.UserName), _
        New SqlClient.SqlParameter("@PriceID", SqlDbType.Int, 4, ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(ColPriceID)), _
        New SqlClient.SqlParameter("@PriceCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(ColPriceCode)), _
        New SqlClient.SqlParameter("@Name", SqlDbType.VarChar, 200, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(ColName)), _
        New SqlClient.SqlParameter("@Unit", SqlDbType.VarChar, 50, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(ColUnit)), _
        New SqlClient.SqlParameter("@Price", SqlDbType.Decimal, 9, ParameterDirection.Input, False, CType(19, Byte), CType(4, Byte), "", DataRowVersion.Proposed, row(ColPrice)), _
        New SqlClient.SqlParameter("@FeeSortID", SqlDbType.Int, 4, ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(ColFeeSortID)), _
        New SqlClient.SqlParameter("@ConstructPlan", SqlDbType.VarChar, 500, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(ColConstructPlan))}

        Dim ret As Boolean = SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_ProjPrice_Update]", para) >= 1
        Return ret
    End Function

    Protected Overloads Overrides Function DeleteRow(ByVal row As DataRow) As Boolean
        ' A deleted DataRow cannot be read through its current version, so the ID is taken from
        ' the Original version.
        Dim para() As SqlClient.SqlParameter = New SqlClient.SqlParameter() _
        {New SqlClient.SqlParameter("@PriceID", SqlDbType.Int, 4, ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(ColPriceID, DataRowVersion.Original)), _
        New SqlClient.SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, FoundationConnstr.UserName)}

        Dim ret As Boolean = SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_ProjPrice_Delete]", para) >= 1
        ' The cleanup procedure runs with no parameters and only after a successful delete; its
        ' own result is not used.
        If ret Then SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_ProjPrice_ClearRation]")
        Return ret
    End Function

    ''' <summary>
    ''' Converts the first argument to text and stores it as the unit of the price with the given
    ''' ID.
    ''' </summary>
    Public Sub UpdateRoadPriceUnitFromList(ByVal Amount, ByVal PriceId)
        Dim str As String
        str = "UPDATE dbo.ProjPrice SET unit=@Unit where priceid=@PriceID"
        SqlHelper.ExecuteNonQuery(_conn, CommandType.Text, str, New SqlClient.SqlParameter("@Unit", Convert.ToString(Amount)), New SqlClient.SqlParameter("@PriceID", PriceId))
    End Sub

    Public Function ISMatchFeeSomeWhere(ByVal TreeID, ByVal PriceId) As Boolean
        Dim str As String
        ' Counts ProjTable rows that use this price under any tree other than the given one.
        str = "SELECT COUNT(*) FROM dbo.ProjTable WHERE treeid <>@TreeID AND  priceid=@PriceID"
        Dim obj As Object = SqlHelper.ExecuteScalar(_conn, CommandType.Text, str, New SqlClient.SqlParameter("@TreeID", TreeID), New SqlClient.SqlParameter("@PriceID", PriceId))
        ' One or more such rows gives True: a count of 3 returns True and a count of 0 returns
        ' False.
        If CType(obj, Integer) >= 1 Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
