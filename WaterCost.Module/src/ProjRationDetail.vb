' Loads, edits and writes back the detail rows of one ration, identified by RationId, through
' stored procedures and a few inline SQL statements on one shared SqlConnection. ReLoad fills the
' table that TableBase manages, and the overridden InsertRow, UpdateRow and DeleteRow map a
' DataRow's columns, by the Col constants, onto procedure parameters. Separate members read edit,
' replace and delete logs for the same ration and write logged values back. Team, BCP and HNT
' lookups return standalone tables whose column positions are given by the TeamCol, BCPCol and
' HNTCol constants.
Option Explicit On 
Option Strict On

Imports System.Data.SqlClient

Public Class ProjRationDetail
    Inherits TableBase

#Region " Consts "

    ''' <summary>
    ''' Split on '|', the first entry is empty, so column n takes caption n+1: ColGljCode (2) gets
    ''' 代号 and ColTeam (14) gets Team.
    ''' </summary>
    Public Const Captions As String _
       = "|SmallOrder|GljID|代号|名称|单位|预算单价|LimitPrice|定额数量|调整公式|计算数量|费率|" _
       & "CalState|备注|类型|Team"
    Public Const ColSmallOrder As Integer = 0
    Public Const ColGljID As Integer = 1
    Public Const ColGljCode As Integer = 2
    Public Const ColName As Integer = 3
    Public Const ColUnit As Integer = 4
    Public Const ColPrice As Integer = 5
    Public Const ColLimitPrice As Integer = 6
    Public Const ColOldAmount As Integer = 7
    Public Const ColChangeFormula As Integer = 8
    Public Const ColNewAmount As Integer = 9
    Public Const ColFeeRate As Integer = 10
    Public Const ColCalState As Integer = 11
    Public Const ColMemo As Integer = 12
    Public Const ColGljSort As Integer = 13
    Public Const ColTeam As Integer = 14

    Public Const TableName As String = "ProjRationDetail"
    Public Const KeyCol As String = "RationID"

    ''' <summary>
    ''' Positions in the table returned by GetTeamTable. SeleteTeamRow reads index 5 (TeamColGljId)
    ''' from such a row.
    ''' </summary>
    Public Const TeamColGljCode As Integer = 0
    Public Const TeamColName As Integer = 1
    Public Const TeamColUnit As Integer = 2
    Public Const TeamColPrice As Integer = 3
    Public Const TeamColNewAmount As Integer = 4
    Public Const TeamColGljId As Integer = 5

    ''' <summary>
    ''' Position of the 代号 alias in the first column of GetBCPTable and GetHNTTable.
    ''' </summary>
    Public Const BCPColGljCode As Integer = 0

    Public Const HNTColGljCode As Integer = 0

    ''' <summary>
    ''' Positions in the GetEditLog table, where each *Log column sits beside its live counterpart.
    ''' ELogUpdateRow reads the Log columns 4, 6 and 8.
    ''' </summary>
    Public Const ELogColGljId As Integer = 0
    Public Const ELogColGljCode As Integer = 1
    Public Const ELogColName As Integer = 2
    Public Const ELogColUnit As Integer = 3
    Public Const ELogColUnitLog As Integer = 4
    Public Const ELogColChangeFormula As Integer = 5
    Public Const ELogColChangeFormulaLog As Integer = 6
    Public Const ELogColNewAmount As Integer = 7
    Public Const ELogColNewAmountLog As Integer = 8
    ''' <summary>
    ''' The two caption strings form a two-line header. Entries line up by position, with a blank
    ''' first entry, as in Captions.
    ''' </summary>
    Public Const ELogCaptions1 As String = " |GljId|代号|名称|单位|单位|公式|公式|数量|数量"
    Public Const ELogCaptions2 As String = " |GljId|代号|名称|修改后|修改前|修改后|修改前|修改后|修改前"

    ''' <summary>
    ''' Positions in the GetReplaceLog table: live code, name and unit in columns 1 to 3, logged
    ''' ones in columns 4 to 6.
    ''' </summary>
    Public Const RLogColGljId As Integer = 0
    Public Const RLogColGljCode As Integer = 1
    Public Const RLogColName As Integer = 2
    Public Const RLogColUnit As Integer = 3
    Public Const RLogColGljCodeLog As Integer = 4
    Public Const RLogColNameLog As Integer = 5
    Public Const RLogColUnitLog As Integer = 6
    Public Const RLogCaptions1 As String = " |GljId|替换后|替换后|替换后|替换前|替换前|替换前"
    Public Const RLogCaptions2 As String = " |GljId|代号|名称|单位|代号|名称|单位"

    ''' <summary>
    ''' Positions in the GetDeleteLog table. Its caption string has no blank leading entry, unlike
    ''' the edit and replace ones.
    ''' </summary>
    Public Const DLogColGljId As Integer = 0
    Public Const DLogColGljCode As Integer = 1
    Public Const DLogColName As Integer = 2
    Public Const DLogColUnit As Integer = 3
    Public Const DLogColChangeFormula As Integer = 4
    Public Const DLogColNewAmount As Integer = 5
    Public Const DLogCaptions As String = "|GljId|代号|名称|单位|公式|数量"
#End Region

#Region " 变量 "
    ''' <summary>
    ''' Every database call made by an instance uses this one connection.
    ''' </summary>
    Private _conn As SqlClient.SqlConnection
    Private _rationId As Object
    ''' <summary>
    ''' Set only for the short span in InsertRow when the new GljID is written into the row. While
    ''' it is set, UpdateRow skips the database.
    ''' </summary>
    Private _nowRefresh As Boolean
    ''' <summary>
    ''' The last DataSet fetched by ReLoad. Its first table becomes the managed table.
    ''' </summary>
    Private _set As DataSet
#End Region

#Region " 属性 "

    Public Property NowRefresh() As Boolean
        Get
            Return _nowRefresh
        End Get
        Set(ByVal Value As Boolean)
            _nowRefresh = Value
        End Set
    End Property

    ''' <summary>
    ''' Changing this does not re-query. Call ReLoad afterwards to see the new ration's rows.
    ''' </summary>
    Public Property RationId() As Object
        Get
            Return _rationId
        End Get
        Set(ByVal Value As Object)
            _rationId = Value
        End Set
    End Property

#End Region

#Region " 构造函数 "

    ''' <summary>
    ''' The constructor queries at once, so the connection must be usable before an instance is
    ''' created.
    ''' </summary>
    Public Sub New(ByVal conn As SqlClient.SqlConnection, ByVal rationId As Object)
        _conn = conn
        _rationId = rationId
        ReLoad()
    End Sub

#End Region

    ''' <summary>
    ''' Replaces the managed table with a fresh fetch for the current _rationId. Its default view is
    ''' ordered by SmallOrder, so new rows appear in that order.
    ''' </summary>
    Public Overrides Sub ReLoad()
        _set = SqlHelper.ExecuteDataset(_conn, _
            CommandType.StoredProcedure, "[dbo].[PR_ProjRationDetail_SelectAllWRationIDLogic]", _
            New SqlParameter("@RationID", SqlDbType.Int, 4, ParameterDirection.Input, _
            False, 10, 0, "", DataRowVersion.Proposed, _rationId))
        SetTable(_set.Tables(0))
        m_dataTable.DefaultView.Sort = "SmallOrder ASC"
    End Sub

    ''' <summary>
    ''' Builds a detached row of defaults, in column order 0 to 14. Numbers are 0, text is empty,
    ''' the change formula is "*1", and both FeeRate and CalState are 1.
    ''' </summary>
    Public Overrides Function GetNextEmptyRow() As DataRow
        Dim r As DataRow = m_dataTable.NewRow
        r(0) = 0
        r(1) = 0
        r(2) = ""
        r(3) = ""
        r(4) = ""
        r(5) = 0D
        r(6) = 0D
        r(7) = 0D
        r(8) = "*1"
        r(9) = 0D
        r(ColFeeRate) = 1
        r(ColCalState) = 1
        r(ColMemo) = ""
        r(ColGljSort) = 0
        r(ColTeam) = ""
        GetNextEmptyRow = r
    End Function

    ''' <summary>
    ''' Every row yields an empty key, whatever its values.
    ''' </summary>
    Public Overrides Function GetPrimaryKey(ByVal row As DataRow) As String
        Return ""
    End Function

    Public Overrides ReadOnly Property ModuleSet() As DataSet
        Get
            Return _set
        End Get
    End Property

    ''' <summary>
    ''' Runs the order procedure without parameters, so nothing passed here limits it to this
    ''' ration.
    ''' </summary>
    Public Sub UpdateOrder()
        SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "dbo.PR_ProjRationDetail_UpdateOrder")
    End Sub

    ''' <summary>
    ''' Any exception is passed on to the caller; no value is returned on success, so callers get 0.
    ''' </summary>
    Public Shared Function UpdateDetailPrice(ByVal conn As SqlClient.SqlConnection) As Integer
        Try
            SqlHelper.ExecuteNonQuery(conn, CommandType.StoredProcedure, "dbo.PR_ProjRationDetail_UpdatePrice")
        Catch ex As Exception
            Throw

        End Try
    End Function

    ''' <summary>
    ''' r is a detail row here: its Team value (column 14) and the current ration select the team
    ''' members.
    ''' </summary>
    Public Function GetTeamTable(ByVal r As DataRow) As DataTable
        Return SqlHelper.ExecuteDataset(_conn, CommandType.StoredProcedure, _
            "dbo.PR_ProjRationDetail_SelectTeam", _
            New SqlClient.SqlParameter("@RationID", SqlDbType.Int, 4, ParameterDirection.Input, _
            False, 10, 0, "", DataRowVersion.Proposed, _rationId), _
            New SqlClient.SqlParameter("@Team", SqlDbType.VarChar, 20, ParameterDirection.Input, _
            False, 0, 0, "", DataRowVersion.Proposed, r(ColTeam))).Tables(0)
    End Function

    Public Sub SeleteTeamRow(ByVal r As DataRow)
        SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, _
            "dbo.PR_ProjRationDetail_UpdateTeam", _
            New SqlClient.SqlParameter("@RationID", SqlDbType.Int, 4, ParameterDirection.Input, _
            False, 10, 0, "", DataRowVersion.Proposed, _rationId), _
            New SqlClient.SqlParameter("@GljID", SqlDbType.Int, 4, ParameterDirection.Input, _
            False, 10, 0, "", DataRowVersion.Proposed, r(5)))
    End Sub

    ''' <summary>
    ''' Lookup of the ProjSemiPrice list ordered by code. The aliases put the code at BCPColGljCode
    ''' (0).
    ''' </summary>
    Public Function GetBCPTable() As DataTable
        Return SqlHelper.ExecuteDataset(_conn, CommandType.Text, _
            "SELECT PriceCode AS 代号, Name AS 名称, Unit AS 单位, Price AS 预算单价 " _
            & "FROM dbo.ProjSemiPrice ORDER BY PriceCode").Tables(0)
    End Function

    ''' <summary>
    ''' Same shape as GetBCPTable, read from PriceAssort and ordered by AssortCode.
    ''' </summary>
    Public Function GetHNTTable() As DataTable
        Return SqlHelper.ExecuteDataset(_conn, CommandType.Text, _
            "SELECT AssortCode AS 代号, Name AS 名称, Unit AS 单位, Price AS 预算单价 " _
            & "FROM dbo.PriceAssort ORDER BY AssortCode").Tables(0)
    End Function

    Public Function GetEditLog() As DataTable
        Return SqlHelper.ExecuteDataset(_conn, CommandType.StoredProcedure, _
        "[dbo].[PR_ProjRationDetail_SelectLogEdit]", _
        New SqlClient.SqlParameter("@RationID", SqlDbType.Int, 4, ParameterDirection.Input, _
            False, 10, 0, "", DataRowVersion.Proposed, _rationId)).Tables(0)
    End Function

    ''' <summary>
    ''' Writes the logged unit, formula and amount (columns 4, 6 and 8) back into the live columns.
    ''' The match is on GljID alone, without the ration ID.
    ''' </summary>
    Public Sub ELogUpdateRow(ByVal r As DataRow)
        Dim sql As String
        sql = "UPDATE [dbo].[ProjRationDetail] " _
            & "SET [Unit]=@Unit, [ChangeFormula]=@ChangeFormula, [NewAmount]=@NewAmount " _
            & "WHERE [GljID]=@GljID"
        ' The unit and formula are converted to strings, so a DBNull there arrives as an empty
        ' string. The amount and ID go through as they are.
        SqlHelper.ExecuteNonQuery(_conn, CommandType.Text, sql, _
            New SqlParameter("@Unit", Convert.ToString(r(ELogColUnitLog))), _
            New SqlParameter("@ChangeFormula", Convert.ToString(r(ELogColChangeFormulaLog))), _
            New SqlParameter("@NewAmount", r(ELogColNewAmountLog)), _
            New SqlParameter("@GljID", r(ELogColGljId)))
    End Sub

    Public Function GetReplaceLog() As DataTable
        Return SqlHelper.ExecuteDataset(_conn, CommandType.StoredProcedure, _
        "[dbo].[PR_ProjRationDetail_SelectLogReplace]", _
        New SqlClient.SqlParameter("@RationID", SqlDbType.Int, 4, ParameterDirection.Input, _
            False, 10, 0, "", DataRowVersion.Proposed, _rationId)).Tables(0)
    End Function

    ''' <summary>
    ''' Done entirely in SQL: each live column takes the value of its Log column in the same
    ''' database row. The new values are not read from the client.
    ''' </summary>
    Public Sub RLogRestroe(ByVal gljId As Object)
        Dim sql As String
        sql = "UPDATE [dbo].[ProjRationDetail] " _
            & "SET [GljCode]=[GljCodeLog], [Unit]=[UnitLog], [ChangeFormula]=[ChangeFormulaLog], " _
            & "[NewAmount]=[NewAmountLog], [GljSort]=[GljSortLog] WHERE [GljID]=@GljID"
        SqlHelper.ExecuteNonQuery(_conn, CommandType.Text, sql, _
            New SqlParameter("@GljID", gljId))
    End Sub

    Public Function GetDeleteLog() As DataTable
        Return SqlHelper.ExecuteDataset(_conn, CommandType.StoredProcedure, _
            "[dbo].[PR_ProjRationDetail_SelectLogDelete]", _
            New SqlClient.SqlParameter("@RationID", SqlDbType.Int, 4, ParameterDirection.Input, _
            False, 10, 0, "", DataRowVersion.Proposed, _rationId)).Tables(0)
    End Function

    Public Sub DLogDelete(ByVal gljId As Object)
        Dim ps(1) As SqlParameter

        ps(0) = New SqlClient.SqlParameter("@GljID", SqlDbType.Int, 4, ParameterDirection.Input, _
            False, 10, 0, "", DataRowVersion.Proposed, gljId)
        ps(1) = New SqlClient.SqlParameter("@Remove", SqlDbType.Bit, 1, ParameterDirection.Input, _
        False, 1, 0, "", DataRowVersion.Proposed, True)
        SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, _
            "[dbo].[PR_ProjRationDetail_Delete]", ps)
    End Sub

    Public Sub DLogRestroe(ByVal gljId As Object)
        SqlHelper.ExecuteNonQuery(_conn, CommandType.Text, _
            "dbo.PR_ProjRationDetail_Restore @GljID", _
            New SqlParameter("@GljID", gljId))
    End Sub

    Protected Overrides Function InsertRow(ByVal row As DataRow) As Boolean
        Dim ps(14) As SqlClient.SqlParameter
        ps(0) = New SqlClient.SqlParameter("@RationID", SqlDbType.Int, 4, ParameterDirection.Input, _
            False, 10, 0, "", DataRowVersion.Proposed, _rationId)
        ps(1) = New SqlClient.SqlParameter("@SmallOrder", SqlDbType.Int, 4, ParameterDirection.Input, _
            False, 10, 0, "", DataRowVersion.Proposed, row(ColSmallOrder))
        ps(2) = New SqlClient.SqlParameter("@GljCode", SqlDbType.VarChar, 20, ParameterDirection.Input, _
            False, 0, 0, "", DataRowVersion.Proposed, row(ColGljCode))
        ps(3) = New SqlClient.SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, _
            False, 0, 0, "", DataRowVersion.Proposed, row(ColUnit))
        ps(4) = New SqlClient.SqlParameter("@Price", SqlDbType.Decimal, 9, ParameterDirection.Input, _
            False, 18, 4, "", DataRowVersion.Proposed, row(ColPrice))
        ps(5) = New SqlClient.SqlParameter("@LimitPrice", SqlDbType.Decimal, 9, ParameterDirection.Input, _
            False, 18, 4, "", DataRowVersion.Proposed, row(ColLimitPrice))
        ps(6) = New SqlClient.SqlParameter("@OldAmount", SqlDbType.Decimal, ColGljSort, ParameterDirection.Input, _
            False, 24, 4, "", DataRowVersion.Proposed, row(ColOldAmount))
        ps(7) = New SqlClient.SqlParameter("@ChangeFormula", SqlDbType.VarChar, 100, ParameterDirection.Input, _
            False, 0, 0, "", DataRowVersion.Proposed, row(ColChangeFormula))
        ps(8) = New SqlClient.SqlParameter("@NewAmount", SqlDbType.Decimal, ColGljSort, ParameterDirection.Input, _
            False, 24, 4, "", DataRowVersion.Proposed, row(ColNewAmount))
        ps(9) = New SqlClient.SqlParameter("@FeeRate", SqlDbType.Decimal, 9, ParameterDirection.Input, _
            False, 18, 4, "", DataRowVersion.Proposed, row(ColFeeRate))
        ps(ColFeeRate) = New SqlClient.SqlParameter("@Team", SqlDbType.VarChar, 20, ParameterDirection.Input, _
            False, 0, 0, "", DataRowVersion.Proposed, row(ColTeam))
        ps(ColCalState) = New SqlClient.SqlParameter("@CalState", SqlDbType.Bit, 1, ParameterDirection.Input, _
            False, 1, 0, "", DataRowVersion.Proposed, row(ColCalState))
        ps(ColMemo) = New SqlClient.SqlParameter("@Memo", SqlDbType.VarChar, 100, ParameterDirection.Input, _
            False, 0, 0, "", DataRowVersion.Proposed, row(ColMemo))
        ps(ColGljSort) = New SqlClient.SqlParameter("@GljSort", SqlDbType.Int, 4, ParameterDirection.Input, _
            False, 10, 0, "", DataRowVersion.Proposed, row(ColGljSort))

        ps(ColTeam) = New SqlClient.SqlParameter("@GljID", SqlDbType.Int, 4, ParameterDirection.Output, _
            False, 10, 0, "", DataRowVersion.Proposed, row(ColGljID))

        ' Success means the reported affected-row count is at least 1.
        Dim ok As Boolean = _
            SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, _
            "[dbo].[PR_ProjRationDetail_Insert]", ps) >= 1

        ' The row receives the generated GljID from ps(14) and is then accepted, so it no longer
        ' reads as added. If UpdateRow is reached during this edit, _nowRefresh makes it return
        ' True without a database call.
        If ok Then
            _nowRefresh = True
            row.BeginEdit()
            row(ColGljID) = ps(ps.Length - 1).Value
            row.EndEdit()
            row.AcceptChanges()
            _nowRefresh = False

            ' This runs after AcceptChanges and after the flag is cleared, so SmallOrder takes the
            ' new ID (for example 57 becomes 57) and the row is left as modified.
            row(ColSmallOrder) = row(ColGljID)
        End If

        InsertRow = ok
    End Function

    ''' <summary>
    ''' Returns True at once while InsertRow is writing back a generated ID.
    ''' </summary>
    Protected Overrides Function UpdateRow(ByVal row As DataRow) As Boolean
        If _nowRefresh Then Return True

        ' Twelve parameters, indexes 0 to 11. @Team and @CalState are not among them. Indexes 10
        ' and 11 (ColFeeRate, ColCalState) hold @Memo and @GljSort.
        Dim ps(ColMemo - 1) As SqlClient.SqlParameter
        ps(0) = New SqlClient.SqlParameter("@SmallOrder", SqlDbType.Int, 4, ParameterDirection.Input, _
            False, 10, 0, "", DataRowVersion.Proposed, row(ColSmallOrder))
        ps(1) = New SqlClient.SqlParameter("@GljID", SqlDbType.Int, 4, ParameterDirection.Input, _
            False, 10, 0, "", DataRowVersion.Proposed, row(ColGljID))

        ps(2) = New SqlClient.SqlParameter("@GljCode", SqlDbType.VarChar, 20, ParameterDirection.Input, _
            False, 0, 0, "", DataRowVersion.Proposed, row(ColGljCode))
        ps(3) = New SqlClient.SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, _
            False, 0, 0, "", DataRowVersion.Proposed, row(ColUnit))
        ps(4) = New SqlClient.SqlParameter("@Price", SqlDbType.Decimal, 9, ParameterDirection.Input, _
            False, 18, 4, "", DataRowVersion.Proposed, row(ColPrice))
        ps(5) = New SqlClient.SqlParameter("@LimitPrice", SqlDbType.Decimal, 9, ParameterDirection.Input, _
            False, 18, 4, "", DataRowVersion.Proposed, row(ColLimitPrice))
        ps(6) = New SqlClient.SqlParameter("@OldAmount", SqlDbType.Decimal, ColGljSort, ParameterDirection.Input, _
            False, 24, 4, "", DataRowVersion.Proposed, row(ColOldAmount))

        ps(7) = New SqlClient.SqlParameter("@ChangeFormula", SqlDbType.VarChar, 100, ParameterDirection.Input, _
            False, 0, 0, "", DataRowVersion.Proposed, row(ColChangeFormula))
        ps(8) = New SqlClient.SqlParameter("@NewAmount", SqlDbType.Decimal, ColGljSort, ParameterDirection.Input, _
            False, 24, 4, "", DataRowVersion.Proposed, row(ColNewAmount))
        ps(9) = New SqlClient.SqlParameter("@FeeRate", SqlDbType.Decimal, 9, ParameterDirection.Input, _
            False, 18, 4, "", DataRowVersion.Proposed, row(ColFeeRate))

        ps(ColFeeRate) = New SqlClient.SqlParameter("@Memo", SqlDbType.VarChar, 100, ParameterDirection.Input, _
            False, 0, 0, "", DataRowVersion.Proposed, row(ColMemo))
        ps(ColCalState) = New SqlClient.SqlParameter("@GljSort", SqlDbType.Int, 4, ParameterDirection.Input, _
            False, 10, 0, "", DataRowVersion.Proposed, row(ColGljSort))

        UpdateRow = SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, _
            "[dbo].[PR_ProjRationDetail_Update]", ps) >= 1
    End Function

    ''' <summary>
    ''' A deleted row exposes only its Original version, so GljID (column 1) is read from that
    ''' version.
    ''' </summary>
    Protected Overrides Function DeleteRow(ByVal row As DataRow) As Boolean
        Dim ps(1) As SqlClient.SqlParameter
        ps(0) = New SqlClient.SqlParameter("@GljID", SqlDbType.Int, 4, ParameterDirection.Input, _
            False, 10, 0, "", DataRowVersion.Proposed, row(1, DataRowVersion.Original))
        ' @Remove False here, while DLogDelete passes True to the same procedure.
        ps(1) = New SqlClient.SqlParameter("@Remove", SqlDbType.Bit, 1, ParameterDirection.Input, _
            False, 1, 0, "", DataRowVersion.Proposed, False)

        DeleteRow = SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, _
            "[dbo].[PR_ProjRationDetail_Delete]", ps) >= 1
    End Function

    ''' <summary>
    ''' Swaps one code for another across every ration linked to PriceID through ProjPriceAndRation,
    ''' not just this instance's ration. It also sets unit, prices and GljSort on those rows.
    ''' </summary>
    Public Sub Replace(ByVal OldGljcode As Object, ByVal NewGljcode As Object, ByVal unit As Object, ByVal price As Object, ByVal limitPrice As Object, ByVal PriceID As Object, ByVal gljSort As Object)

        Dim sql As String = "UPDATE dbo.ProjRationDetail SET GljCode=@NewGljCode,Unit =@Unit,Price=@Price,LimitPrice=@LimitPrice,GljSort=@GljSort WHERE GLJCODE=@OldGljCode AND RationID IN(SELECT  RationID FROM dbo.ProjPriceAndRation WHERE PriceID=@PriceID) "
        SqlHelper.ExecuteNonQuery(_conn, CommandType.Text, sql, _
            New SqlParameter("@NewGljCode", Convert.ToString(NewGljcode)), _
            New SqlParameter("@Unit", Convert.ToString(unit)), _
            New SqlParameter("@Price", price), _
            New SqlParameter("@LimitPrice", limitPrice), _
            New SqlParameter("@GljSort", gljSort), _
            New SqlParameter("@OldGljCode", Convert.ToString(OldGljcode)), _
            New SqlParameter("@PriceID", PriceID))

    End Sub

    ''' <summary>
    ''' The same update as Replace without the PriceID filter, so every ProjRationDetail row
    ''' carrying OldGljcode is changed.
    ''' </summary>
    Public Sub ReplaceItemALl(ByVal OldGljcode As Object, ByVal NewGljcode As Object, ByVal unit As Object, ByVal price As Object, ByVal limitPrice As Object, ByVal PriceID As Object, ByVal gljSort As Object)

        Dim sql As String = "UPDATE dbo.ProjRationDetail SET GljCode=@NewGljCode,Unit =@Unit,Price=@Price,LimitPrice=@LimitPrice,GljSort=@GljSort WHERE GLJCODE=@OldGljCode "
        SqlHelper.ExecuteNonQuery(_conn, CommandType.Text, sql, _
            New SqlParameter("@NewGljCode", Convert.ToString(NewGljcode)), _
            New SqlParameter("@Unit", Convert.ToString(unit)), _
            New SqlParameter("@Price", price), _
            New SqlParameter("@LimitPrice", limitPrice), _
            New SqlParameter("@GljSort", gljSort), _
            New SqlParameter("@OldGljCode", Convert.ToString(OldGljcode)))

    End Sub


End Class
