' Loads, edits and saves the detail rows of one ration from the ProjSemiRationDetail table through
' stored procedures on a shared SqlConnection, and exposes them to TableBase as a sorted
' DataTable. ReLoad fills the table for the current RationId. TableBase's save path then calls
' InsertRow, UpdateRow or DeleteRow for each row. InsertRow writes the server-assigned GljId back
' into the row and sets a short-lived flag that makes UpdateRow a no-op. A second group of column
' indexes describes the rows returned by GetTeamTable, and SeleteTeamRow expects a row from that
' table.
Imports System.Data.SqlClient


Public Class ProjSemiRationDetail
    Inherits TableBase

    ''' <summary>
    ''' Column ordinals of the table returned by the select procedure; every row access below uses
    ''' these indexes, so they must match the procedure's column order.
    ''' </summary>
    Public Const ColSmallOrder As Integer = 0
    Public Const ColGljId As Integer = 1
    Public Const ColGljCode As Integer = 2
    Public Const ColName As Integer = 3
    Public Const ColUnit As Integer = 4
    Public Const ColPrice As Integer = 5
    Public Const ColLimitPrice As Integer = 6
    Public Const ColOldAmount As Integer = 7
    Public Const ColChangeFormula As Integer = 8
    Public Const ColNewAmount As Integer = 9
    Public Const ColCalState As Integer = 10
    Public Const ColMemo As Integer = 11
    Public Const ColGljSort As Integer = 12
    Public Const ColTeam As Integer = 13

    ''' <summary>
    ''' Pipe-separated captions with a leading empty entry, so splitting on the pipe gives 15
    ''' entries and entry i+1 labels column i.
    ''' </summary>
    Public Const Captions As String = _
        "|SmallOrder|GljId|代号|名称|单位|预算单价|LimitPrice|定额数量|调整公式|计算数量|CalSate|备注|人材机类型|Team"


    Public Const TableName As String = "ProjSemiRationDetail"
    Public Const KeyName As String = "RationID"

    Private _conn As SqlConnection
    Private _set As DataSet

    ''' <summary>
    ''' Kept as Object and passed straight into the Int parameters of every ration-scoped call.
    ''' </summary>
    Private _rationId As Object

    ''' <summary>
    ''' True only between a successful insert and its reset inside InsertRow.
    ''' </summary>
    Private _nowRefresh As Boolean

    ''' <summary>
    ''' Setting this does not reload; call ReLoad afterwards to fetch the rows of the new ration.
    ''' </summary>
    Public Property RationId() As Object
        Get
            Return _rationId
        End Get
        Set(ByVal Value As Object)
            _rationId = Value
        End Set
    End Property

    ''' <summary>
    ''' Queries the database at once, so the connection must be usable when the object is built.
    ''' </summary>
    Public Sub New(ByVal conn As SqlConnection, ByVal rationId As Object)
        _conn = conn
        _rationId = rationId
        Me.ReLoad()
    End Sub

    ''' <summary>
    ''' Replaces the DataSet and rebinds the first result table. The default view is then sorted by
    ''' SmallOrder, so a new row with SmallOrder 0 sorts ahead of any row with a positive order.
    ''' </summary>
    Public Overrides Sub ReLoad()
        _set = SqlHelper.ExecuteDataset(_conn, CommandType.StoredProcedure, _
                    "[dbo].[PR_ProjSemiRationDetail_SelectAllWRationIDLogic]", _
                    New SqlParameter("@RationID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, _rationId))
        SetTable(_set.Tables(0))
        m_dataTable.DefaultView.Sort = "SmallOrder ASC"
    End Sub

    ''' <summary>
    ''' Detached row with neutral defaults, so every column that InsertRow reads already holds a
    ''' value. GljId stays 0 until the insert returns the real one.
    ''' </summary>
    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
        Dim row As DataRow = m_dataTable.NewRow()
        row(ColSmallOrder) = 0
        row(ColGljId) = 0
        row(ColGljCode) = ""
        row(ColName) = ""
        row(ColUnit) = ""
        row(ColPrice) = 0D
        row(ColLimitPrice) = 0D
        row(ColOldAmount) = 0D
        row(ColChangeFormula) = "*1"
        row(ColNewAmount) = 0D
        row(ColCalState) = 1
        row(ColMemo) = ""
        row(ColGljSort) = 0
        row(ColTeam) = ""
        Return row
    End Function

    ''' <summary>
    ''' Returns an empty key for every row; rows are identified by GljId in the save procedures.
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
    ''' Returns the first result of the team query for this ration and the Team value of r. Its
    ''' columns are read through the TeamCol constants.
    ''' </summary>
    Public Function GetTeamTable(ByVal r As DataRow) As DataTable
        Return SqlHelper.ExecuteDataset(_conn, CommandType.StoredProcedure, _
         "dbo.PR_ProjSemiRationDetail_SelectTeam", _
         New SqlParameter("@RationID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, _rationId), _
         New SqlParameter("@Team", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, r.Item(ColTeam))).Tables(0)
    End Function
    ''' <summary>
    ''' r must be a row from GetTeamTable's result, because its GljId is read at TeamColGljId (index
    ''' 5), not at ColGljId.
    ''' </summary>
    Public Sub SeleteTeamRow(ByVal r As DataRow)
        SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, _
    "dbo.PR_ProjSemiRationDetail_UpdateTeam", _
    New SqlParameter("@RationID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, _rationId), _
    New SqlParameter("@GljID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, r.Item(TeamColGljId)))
    End Sub

    ''' <summary>
    ''' Passes no parameters, so nothing in this call limits it to the current RationId.
    ''' </summary>
    Public Sub UpdateOrder()
        SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, _
            "dbo.PR_ProjSemiRationDetail_UpdateOrder")
    End Sub

    ''' <summary>
    ''' Also takes no parameters.
    ''' </summary>
    Public Sub UpdateAllPrice()
        SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_ProjSemiPrice_ComputeAllPrice]")
    End Sub

    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        Dim cmdParms() As SqlParameter = _
            {New SqlParameter("@RationID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, _rationId), _
            New SqlParameter("@SmallOrder", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(ColSmallOrder)), _
            New SqlParameter("@GljCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColGljCode)), _
            New SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColUnit)), _
            New SqlParameter("@Price", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row(ColPrice)), _
            New SqlParameter("@LimitPrice", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row(ColLimitPrice)), _
            New SqlParameter("@OldAmount", SqlDbType.Decimal, ColTeam, ParameterDirection.Input, False, 24, 4, "", DataRowVersion.Proposed, row(ColOldAmount)), _
            New SqlParameter("@ChangeFormula", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColChangeFormula)), _
            New SqlParameter("@NewAmount", SqlDbType.Decimal, ColTeam, ParameterDirection.Input, False, 24, 4, "", DataRowVersion.Proposed, row(ColNewAmount)), _
            New SqlParameter("@Team", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColTeam)), _
            New SqlParameter("@CalState", SqlDbType.Bit, 1, ParameterDirection.Input, False, 1, 0, "", DataRowVersion.Proposed, row(ColCalState)), _
            New SqlParameter("@Memo", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColMemo)), _
            New SqlParameter("@GljSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(ColGljSort)), _
            New SqlParameter("@GljId", SqlDbType.Int, 4, ParameterDirection.Output, False, 10, 0, "", DataRowVersion.Proposed, DBNull.Value)}


        ' Success means at least one affected row; a zero count leaves the flag False and the
        ' method returns False.
        _nowRefresh = SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, _
             "[dbo].[PR_ProjSemiRationDetail_Insert]", cmdParms) >= 1

        If _nowRefresh Then
            ' For example, an insert that returns GljId 57 sets GljId to 57, commits the row, and
            ' then sets SmallOrder to 57. The later SmallOrder edit is made after AcceptChanges,
            ' so it leaves the row in the Modified state.
            row(ColGljId) = cmdParms(cmdParms.Length - 1).Value
            row.EndEdit()
            row.AcceptChanges()
            ' Reset before the SmallOrder edit, so any UpdateRow call from here on runs normally.
            ' An UpdateRow call made while the flag is True returns True without touching the
            ' database.
            _nowRefresh = False
            row.BeginEdit()
            row(ColSmallOrder) = row(ColGljId)
            row.EndEdit()
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Sends every editable column plus the row's GljId; the row must already hold the id set by
    ''' InsertRow or by ReLoad.
    ''' </summary>
    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        If _nowRefresh Then Return True
        Dim cmdParms() As SqlParameter = _
                                    {New SqlParameter("@RationID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, _rationId), _
                                    New SqlParameter("@SmallOrder", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(ColSmallOrder)), _
        New SqlParameter("@GljID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(ColGljId)), _
        New SqlParameter("@GljCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColGljCode)), _
        New SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColUnit)), _
        New SqlParameter("@Price", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row(ColPrice)), _
        New SqlParameter("@LimitPrice", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row(ColLimitPrice)), _
        New SqlParameter("@OldAmount", SqlDbType.Decimal, ColTeam, ParameterDirection.Input, False, 24, 4, "", DataRowVersion.Proposed, row(ColOldAmount)), _
        New SqlParameter("@ChangeFormula", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColChangeFormula)), _
    New SqlParameter("@NewAmount", SqlDbType.Decimal, ColTeam, ParameterDirection.Input, False, 24, 4, "", DataRowVersion.Proposed, row(ColNewAmount)), _
    New SqlParameter("@Team", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColTeam)), _
    New SqlParameter("@CalState", SqlDbType.Bit, 1, ParameterDirection.Input, False, 1, 0, "", DataRowVersion.Proposed, row(ColCalState)), _
    New SqlParameter("@Memo", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColMemo)), _
 New SqlParameter("@GljSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(ColGljSort))}

        Return (SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, _
                "[dbo].[PR_ProjSemiRationDetail_Update]", cmdParms) >= 1)
    End Function

    ''' <summary>
    ''' Reads the Original version because a deleted DataRow throws when its current values are
    ''' read.
    ''' </summary>
    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        Dim cmdParms() As SqlParameter = _
        {New SqlParameter("@GljID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(ColGljId, DataRowVersion.Original))}

        Return (SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, _
                "[dbo].[PR_ProjSemiRationDetail_Delete]", cmdParms) >= 1)
    End Function
    ''' <summary>
    ''' Rewrites the item fields of every detail row of the given ration whose GljCode equals
    ''' OldGljcode. A Nothing code or unit becomes an empty string. Price, limitPrice, gljSort and
    ''' RationID go in untyped, so SqlParameter infers their types from the values.
    ''' </summary>
    Public Sub Replace(ByVal OldGljcode, ByVal NewGljcode, ByVal unit, ByVal price, ByVal limitPrice, _
    ByVal RationID, ByVal gljSort)
        Dim strSql As String = "UPDATE dbo.ProjSemiRationDetail " & _
    "SET GljCode=@NewGljCode,Unit =@Unit,Price=@Price,LimitPrice=@LimitPrice,GljSort=@GljSort " & _
    "WHERE GLJCODE=@OldGljCode AND RationID =@RationID "
        SqlHelper.ExecuteNonQuery(_conn, CommandType.Text, strSql, _
            New SqlParameter With {.ParameterName = "@NewGljCode", .Value = If(NewGljcode, "")}, _
            New SqlParameter With {.ParameterName = "@Unit", .Value = If(unit, "")}, _
            New SqlParameter With {.ParameterName = "@Price", .Value = price}, _
            New SqlParameter With {.ParameterName = "@LimitPrice", .Value = limitPrice}, _
            New SqlParameter With {.ParameterName = "@GljSort", .Value = gljSort}, _
            New SqlParameter With {.ParameterName = "@OldGljCode", .Value = If(OldGljcode, "")}, _
            New SqlParameter With {.ParameterName = "@RationID", .Value = RationID})
    End Sub
    ''' <summary>
    ''' Same update as Replace but with no ration filter, so it changes every row in the table whose
    ''' GljCode equals OldGljcode. The RationID argument is not sent.
    ''' </summary>
    Public Sub ReplaceItemAll(ByVal OldGljcode, ByVal NewGljcode, ByVal unit, ByVal price, ByVal limitPrice, _
        ByVal RationID, ByVal gljSort)
        Dim strSql As String = "UPDATE dbo.ProjSemiRationDetail " & _
    "SET GljCode=@NewGljCode,Unit =@Unit,Price=@Price,LimitPrice=@LimitPrice,GljSort=@GljSort " & _
    "WHERE GLJCODE=@OldGljCode   "
        SqlHelper.ExecuteNonQuery(_conn, CommandType.Text, strSql, _
            New SqlParameter With {.ParameterName = "@NewGljCode", .Value = If(NewGljcode, "")}, _
            New SqlParameter With {.ParameterName = "@Unit", .Value = If(unit, "")}, _
            New SqlParameter With {.ParameterName = "@Price", .Value = price}, _
            New SqlParameter With {.ParameterName = "@LimitPrice", .Value = limitPrice}, _
            New SqlParameter With {.ParameterName = "@GljSort", .Value = gljSort}, _
            New SqlParameter With {.ParameterName = "@OldGljCode", .Value = If(OldGljcode, "")})
    End Sub
    ''' <summary>
    ''' Column ordinals of the table returned by GetTeamTable, used by SeleteTeamRow.
    ''' </summary>
    Public Const TeamColGljCode As Integer = 0
    Public Const TeamColName As Integer = 1
    Public Const TeamColUnit As Integer = 2
    Public Const TeamColPrice As Integer = 3
    Public Const TeamColNewAmount As Integer = 4
    Public Const TeamColGljId As Integer = 5
End Class
