' Loads, edits and saves the ration rows of one price, identified by PriceID, through stored
' procedures, and offers shared helpers that paste a ration and its detail rows inside a caller's
' transaction. ReLoad fills a DataSet for the current PriceID and user and passes its first table
' to SetTable; the overridden InsertRow, UpdateRow and DeleteRow each write one row through a
' procedure and report success as a Boolean. Every row value is read and written by ordinal
' through the Col constants, so those values must match the column order of the loaded table.
' InsertRation must run before the Insert*Detail helpers, because they send the RationID it writes
' back into the row. Match and the two query functions work on other tables directly.
Option Explicit On
Option Strict On
#Region " Imports "

Imports System.Data.SqlClient
Imports WaterCost.UpdateVer
#End Region

Public Class ProjRation
    Inherits TableBase
    Public Const TableName As String = "ProjRation"
    Public Const KeyCol As String = "RationID"

    ''' <summary>
    ''' Starts with a separator and then holds 17 captions in the same order as the Col constants 0
    ''' to 16, so the caption after the Nth separator belongs to column N-1.
    ''' </summary>
    Public Const Captions As String = "|PriceID|RationID|AllowEdit|编号|名称|Spell|单位|系数(计算式)|Amount|人工系数|材料系数|机械系数|单价|类别|备注|子单价|LinkAcount"
    ''' <summary>
    ''' Same leading separator, with nine entries taken from the caption list above.
    ''' </summary>
    Public Const SubPriceCaptions As String = "|RationID|编号|名称|Spell|单位|人工系数|材料系数|机械系数|备注"

    ''' <summary>
    ''' Ordinals into the loaded table and into rows from GetNextEmptyRow; renumbering one without
    ''' changing the table's column order makes every parameter below read the wrong field.
    ''' </summary>
    Public Const ColPriceID As Integer = 0
    Public Const ColRationID As Integer = 1
    Public Const ColAllowEdit As Integer = 2
    Public Const ColRationCode As Integer = 3
    Public Const ColName As Integer = 4
    Public Const ColSpell As Integer = 5
    Public Const ColUnit As Integer = 6
    Public Const ColChangeFormula As Integer = 7
    Public Const ColAmount As Integer = 8
    Public Const ColManualNum As Integer = 9
    Public Const ColMaterialNum As Integer = 10
    Public Const ColMachineNum As Integer = 11
    Public Const ColRationPriceSum As Integer = 12
    Public Const Colsort As Integer = 13
    Public Const ColMemo As Integer = 14
    Public Const ColSubPrice As Integer = 15
    Public Const ColLinkAmount As Integer = 16

    Private _conn As SqlConnection
    Private _set As DataSet

    Private _priceId As Object

    ''' <summary>
    ''' Setting the value does not reload; it affects the next ReLoad and the rows that
    ''' GetNextEmptyRow builds from then on.
    ''' </summary>
    Public Property PriceID() As Object
        Get
            Return Me._priceId
        End Get
        Set(ByVal Value As Object)
            Me._priceId = Value
        End Set
    End Property

    ''' <summary>
    ''' Both fields are set before ReLoad because ReLoad reads the connection and the price id.
    ''' </summary>
    Public Sub New(ByVal conn As SqlConnection, ByVal pId As Object)
        Me._conn = conn
        Me._priceId = pId
        Me.ReLoad()
    End Sub

    Public Overrides Sub ReLoad()
        ' Each call builds a new DataSet and replaces _set, so ModuleSet returns whichever set was
        ' loaded last; the user name is sent along with the price id.
        Me._set = SqlHelper.ExecuteDataset( _
                            Me._conn, _
                            CommandType.StoredProcedure, _
                            "[dbo].[PR_ProjRation_SelectAll]", _
                            New SqlParameter("@PriceID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, String.Empty, DataRowVersion.Proposed, Me._priceId), _
                            New SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, String.Empty, DataRowVersion.Proposed, FoundationConnstr.UserName))
        Me.SetTable(Me._set.Tables(0))
    End Sub

    ''' <summary>
    ''' Builds a detached row from the loaded table with defaults and does not add it to the table.
    ''' RationID stays DBNull until an insert copies in the id returned by the procedure, and the
    ''' formula "1" with every coefficient and the amount at 1 gives a neutral starting line.
    ''' </summary>
    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
        Dim row As DataRow = Me.m_dataTable.NewRow
        row(ColPriceID) = Me._priceId
        row(ColRationID) = DBNull.Value
        row(ColAllowEdit) = True
        row(ColRationCode) = ""
        row(ColName) = ""
        row(ColSpell) = ""
        row(ColUnit) = ""
        row(ColChangeFormula) = "1"
        row(ColAmount) = 1D
        row(ColManualNum) = 1D
        row(ColMaterialNum) = 1D
        row(ColMachineNum) = 1D
        row(ColMemo) = ""
        row(ColSubPrice) = False
        row(ColLinkAmount) = 0
        ' -1 is also the key that EngineeRationTypeDic maps to an empty label.
        row(Colsort) = -1
        Return row
    End Function

    Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
        Return ""
    End Function

    Public Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
        Get
            Return Me._set
        End Get
    End Property

    Public Shared Function DirectInsert(ByVal conn As SqlClient.SqlConnection, _
                                        ByVal rationSort As Integer, _
                                        ByVal rationCode As String, _
                                        ByVal treeCode As String) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Runs the procedure with no parameters and returns only the first result table.
    ''' </summary>
    Public Shared Function GetSubPriceList(ByVal conn As SqlConnection) As DataTable
        Dim set1 As DataSet = SqlHelper.ExecuteDataset(conn, CommandType.StoredProcedure, "DBO.PR_ProjRation_GetSubPrice")
        Return set1.Tables(0)
    End Function

#Region "==粘贴定额=="
    ''' <summary>
    ''' Same parameters as InsertRow, but runs on the caller's transaction, does not check the
    ''' affected row count, and writes the new id into the row without AcceptChanges, so the row
    ''' keeps its current row state.
    ''' </summary>
    Public Shared Sub InsertRation(ByVal tr As SqlTransaction, _
                                   ByVal row As DataRow)
        Dim as1 As SqlParameter() = { _
                    New SqlParameter("@PriceID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, String.Empty, DataRowVersion.Proposed, row(ColPriceID)), _
                    New SqlParameter("@ChangeFormula", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, String.Empty, DataRowVersion.Proposed, row(ColChangeFormula)), _
                    New SqlParameter("@Amount", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, String.Empty, DataRowVersion.Proposed, row(ColAmount)), _
                    New SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, String.Empty, DataRowVersion.Proposed, FoundationConnstr.UserName), _
                    New SqlParameter("@RationCode", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, String.Empty, DataRowVersion.Proposed, row(ColRationCode)), _
                    New SqlParameter("@Name", SqlDbType.VarChar, 200, ParameterDirection.Input, False, 0, 0, String.Empty, DataRowVersion.Proposed, row(ColName)), _
                    New SqlParameter("@Unit", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, String.Empty, DataRowVersion.Proposed, row(ColUnit)), _
                    New SqlParameter("@ManualNum", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 2, String.Empty, DataRowVersion.Proposed, row(ColManualNum)), _
                    New SqlParameter("@MaterialNum", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 2, String.Empty, DataRowVersion.Proposed, row(ColMaterialNum)), _
                    New SqlParameter("@MachineNum", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 2, String.Empty, DataRowVersion.Proposed, row(ColMachineNum)), _
                    New SqlParameter("@sort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, String.Empty, DataRowVersion.Proposed, row(Colsort)), _
                    New SqlParameter("@Memo", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, String.Empty, DataRowVersion.Proposed, row(ColMemo)), _
                    New SqlParameter("@SubPrice", SqlDbType.Bit, 1, ParameterDirection.Input, False, 0, 0, String.Empty, DataRowVersion.Proposed, row(ColSubPrice)), _
                    New SqlParameter("@RationID", SqlDbType.Int, 4, ParameterDirection.InputOutput, True, 10, 0, String.Empty, DataRowVersion.Proposed, row(ColRationID))}
        SqlHelper.ExecuteNonQuery(tr, CommandType.StoredProcedure, "[dbo].[PR_ProjRation_Insert]", as1)
        ' @RationID is the last array element and the only InputOutput parameter; reading index
        ' Length - 1 relies on that position, so new parameters must go before it.
        row(ColRationID) = as1(as1.Length - 1).Value
    End Sub

    ''' <summary>
    ''' Needs the RationID that InsertRation has just written into rationRow; rationSort is passed
    ''' separately rather than taken from the row's sort column.
    ''' </summary>
    Public Shared Sub InsertBaseDetail(ByVal tr As SqlTransaction, _
                                   ByVal rationRow As DataRow, _
                                   ByVal rationSort As Object)
        SqlHelper.ExecuteNonQuery(tr, CommandType.StoredProcedure, "dbo.PR_InsertRationDetail_Base", _
                                New SqlParameter("@RationId", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, String.Empty, DataRowVersion.Proposed, rationRow(ColRationID)), _
                                New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, String.Empty, DataRowVersion.Proposed, rationSort), _
                                New SqlParameter("@RationCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, String.Empty, DataRowVersion.Proposed, rationRow(ColRationCode)))
    End Sub 'InsertBaseDetail

    ''' <summary>
    ''' Sends the row's RationID and code on the same transaction, so it must also follow
    ''' InsertRation.
    ''' </summary>
    Public Shared Sub InsertAppendDetail(ByVal tr As SqlTransaction, _
                                         ByVal rationRow As DataRow)
        SqlHelper.ExecuteNonQuery(tr, CommandType.StoredProcedure, "dbo.PR_InsertRationDetail_Append", _
                                New SqlParameter("@RationId", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, String.Empty, DataRowVersion.Proposed, rationRow(ColRationID)), _
                                New SqlParameter("@RationCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, String.Empty, DataRowVersion.Proposed, rationRow(ColRationCode)))
    End Sub 'InsertAppendDetail

    ''' <summary>
    ''' Links the new ration id from rationRow with the id of the ration being copied, passed as
    ''' fromRationId.
    ''' </summary>
    Public Shared Sub InsertSubPriceDetail(ByVal tr As SqlTransaction, _
                                   ByVal rationRow As DataRow, _
                                   ByVal fromRationId As Object)
        SqlHelper.ExecuteNonQuery(tr, CommandType.StoredProcedure, "dbo.PR_InsertRationDetail_SubPrice", _
                                New SqlParameter("@NewRationId", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, String.Empty, DataRowVersion.Proposed, rationRow(ColRationID)), _
                                New SqlParameter("@FromRationId", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, String.Empty, DataRowVersion.Proposed, fromRationId))
    End Sub 'InsertSubPriceDetail

    ''' <summary>
    ''' Sends no parameters; it only shares the caller's transaction with the inserts before it.
    ''' </summary>
    Public Shared Sub InsertReplacedDetail(ByVal tr As SqlTransaction)
        SqlHelper.ExecuteNonQuery(tr, CommandType.StoredProcedure, "dbo.PR_InsertRationDetail_Replaced")
    End Sub

    ''' <summary>
    ''' Sends the row's current values, treats more than zero affected rows as success, and on
    ''' success stores the procedure's output RationID in the row.
    ''' </summary>
    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        Dim as1 As SqlParameter() = { _
            New SqlParameter("@PriceID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, String.Empty, DataRowVersion.Proposed, row(ColPriceID)), _
            New SqlParameter("@ChangeFormula", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, String.Empty, DataRowVersion.Proposed, row(ColChangeFormula)), _
            New SqlParameter("@Amount", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, String.Empty, DataRowVersion.Proposed, row(ColAmount)), _
            New SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, String.Empty, DataRowVersion.Proposed, FoundationConnstr.UserName), _
            New SqlParameter("@RationCode", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, String.Empty, DataRowVersion.Proposed, row(ColRationCode)), _
            New SqlParameter("@Name", SqlDbType.VarChar, 200, ParameterDirection.Input, False, 0, 0, String.Empty, DataRowVersion.Proposed, row(ColName)), _
            New SqlParameter("@Unit", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, String.Empty, DataRowVersion.Proposed, row(ColUnit)), _
            New SqlParameter("@ManualNum", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 2, String.Empty, DataRowVersion.Proposed, row(ColManualNum)), _
            New SqlParameter("@MaterialNum", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 2, String.Empty, DataRowVersion.Proposed, row(ColMaterialNum)), _
            New SqlParameter("@MachineNum", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 2, String.Empty, DataRowVersion.Proposed, row(ColMachineNum)), _
            New SqlParameter("@sort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, String.Empty, DataRowVersion.Proposed, row(Colsort)), _
            New SqlParameter("@Memo", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, String.Empty, DataRowVersion.Proposed, row(ColMemo)), _
            New SqlParameter("@SubPrice", SqlDbType.Bit, 1, ParameterDirection.Input, False, 0, 0, String.Empty, DataRowVersion.Proposed, row(ColSubPrice)), _
            New SqlParameter("@RationID", SqlDbType.Int, 4, ParameterDirection.InputOutput, True, 10, 0, String.Empty, DataRowVersion.Proposed, row(ColRationID))}
        Dim f As Boolean = SqlHelper.ExecuteNonQuery(Me._conn, CommandType.StoredProcedure, "[dbo].[PR_ProjRation_Insert]", as1) > 0
        If f Then
            ' While this flag is set, UpdateRow returns True without touching the database. It is
            ' Shared, so during this window it applies to every ProjRation instance in the
            ' process.
            Me._nowRefresh = True
            row.BeginEdit()
            row(ColRationID) = as1(as1.Length - 1).Value
            row.EndEdit()
            ' AcceptChanges marks the row as unchanged, so the id written back here is not later
            ' seen as a pending edit.
            row.AcceptChanges()
            Me._nowRefresh = False
        End If
        Return f
    End Function

    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        ' Skips the update while InsertRow is writing the new key back into a row.
        If Me._nowRefresh Then
            Return True
        End If
        ' Unlike the insert, @RationID here is a plain input that names the row to change, and the
        ' parameter order does not matter to this method.
        Dim as1 As SqlParameter() = { _
            New SqlParameter("@PriceID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, String.Empty, DataRowVersion.Proposed, row(ColPriceID)), _
            New SqlParameter("@RationID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, String.Empty, DataRowVersion.Proposed, row(ColRationID)), _
            New SqlParameter("@ChangeFormula", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, String.Empty, DataRowVersion.Proposed, row(ColChangeFormula)), _
            New SqlParameter("@Amount", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, String.Empty, DataRowVersion.Proposed, row(ColAmount)), _
            New SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, String.Empty, DataRowVersion.Proposed, FoundationConnstr.UserName), _
            New SqlParameter("@RationCode", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, String.Empty, DataRowVersion.Proposed, row(ColRationCode)), _
            New SqlParameter("@Name", SqlDbType.VarChar, 200, ParameterDirection.Input, False, 0, 0, String.Empty, DataRowVersion.Proposed, row(ColName)), _
            New SqlParameter("@Unit", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, String.Empty, DataRowVersion.Proposed, row(ColUnit)), _
            New SqlParameter("@ManualNum", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 2, String.Empty, DataRowVersion.Proposed, row(ColManualNum)), _
            New SqlParameter("@MaterialNum", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 2, String.Empty, DataRowVersion.Proposed, row(ColMaterialNum)), _
            New SqlParameter("@MachineNum", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 2, String.Empty, DataRowVersion.Proposed, row(ColMachineNum)), _
            New SqlParameter("@sort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, String.Empty, DataRowVersion.Proposed, row(Colsort)), _
            New SqlParameter("@Memo", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, String.Empty, DataRowVersion.Proposed, row(ColMemo)), _
            New SqlParameter("@SubPrice", SqlDbType.Bit, 1, ParameterDirection.Input, False, 0, 0, String.Empty, DataRowVersion.Proposed, row(ColSubPrice))}
        ' Success means at least one affected row.
        Return SqlHelper.ExecuteNonQuery(Me._conn, CommandType.StoredProcedure, "[dbo].[PR_ProjRation_Update]", as1) >= 1
    End Function

    ''' <summary>
    ''' Reads the Original version because a row marked deleted no longer exposes current values in
    ''' ADO.NET; PriceID and RationID together identify the row to delete.
    ''' </summary>
    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        Dim as1 As SqlParameter() = { _
            New SqlParameter("@PriceID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, String.Empty, DataRowVersion.Proposed, row(ColPriceID, DataRowVersion.Original)), _
            New SqlParameter("@RationID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, String.Empty, DataRowVersion.Proposed, row(ColRationID, DataRowVersion.Original))}
        Return SqlHelper.ExecuteNonQuery(Me._conn, CommandType.StoredProcedure, "[dbo].[PR_ProjRation_Delete]", as1) >= 1
    End Function

#Region "工程定额"

    ''' <summary>
    ''' Builds an ordered list of type options: -1 with an empty label, -2 with "{补}", then each
    ''' PriceType with SORT = 2 in SmallOrder order, and finally DicForManage with "...".
    ''' ListDictionary keeps this insertion order, and its Add throws on a key that is already
    ''' present, so a PriceType of -1, -2 or -999 would fail the call.
    ''' </summary>
    Public Function EngineeRationTypeDic() As IDictionary
        Dim dic As IDictionary = New Specialized.ListDictionary
        Dim sql As String = "SELECT PriceType,TypeName FROM PriceType WHERE SORT =2 ORDER BY SmallOrder"
        Dim ds As DataSet = SqlHelper.ExecuteDataset(Me._conn, CommandType.Text, sql)
        Dim row As DataRow
        If Not ds Is Nothing Then
            dic.Add(-1, "")
            dic.Add(-2, "{补}")
            ' PriceType values are added as returned by the query, without conversion to Integer.
            For Each row In ds.Tables(0).Rows
                dic.Add(row("PriceType"), row("TypeName"))
            Next
            dic.Add(DicForManage, "...")
            Return dic
        End If
        ' Returned only when ExecuteDataset gives no DataSet; callers then get no options at all,
        ' not even the fixed entries.
        Return Nothing
    End Function

    ''' <summary>
    ''' True when the ration's SORT value appears as a FEESORTID in ITEMFETCHFEE; an unknown
    ''' RationID gives False. The parameter's SQL type is inferred from the value passed.
    ''' </summary>
    Public Function GetISFeeSortRation(ByVal RATIONID As Object) As Boolean
        Dim dt As DataTable
        Dim sql As String = "SELECT * FROM DBO.PROJRATION WHERE SORT IN (SELECT FEESORTID FROM DBO.ITEMFETCHFEE) AND RATIONID=@RationID "

        dt = SqlHelper.ExecuteDataset(Me._conn, CommandType.Text, sql, New SqlParameter("@RationID", RATIONID)).Tables(0)
        Return dt.Rows.Count > 0
    End Function

    ''' <summary>
    ''' Key of the last dictionary entry, kept apart from real PriceType values and from -1 and -2.
    ''' </summary>
    Public Const DicForManage As Integer = -999
    ''' <summary>
    ''' Shared by all instances; see InsertRow and UpdateRow.
    ''' </summary>
    Private Shared _nowRefresh As Boolean
#End Region

    ''' <summary>
    ''' Copies into PRICEMATERIAL each foundation material whose code is not there yet and is used
    ''' by at least one of the price, assort, semi-ration, append, ration or project price detail
    ''' tables, checking both GLjcode and GLjcodelog in ProjRationDetail. New rows get AllowDelete
    ''' 0, and an empty NameNew is replaced by Name. Running it again adds only codes that are still
    ''' missing.
    ''' </summary>
    Public Shared Sub Match(ByVal _conn As SqlClient.SqlConnection)
        Try
            ' Under SQL NOT IN rules, one NULL MaterialCode in PRICEMATERIAL makes the
            ' condition match nothing, and no row is inserted. Any exception is passed on
            ' to the caller.
            SqlHelper.ExecuteNonQuery(_conn, CommandType.Text, _
                               "INSERT INTO DBO.PRICEMATERIAL (AllowDelete, TreeId, MaterialCode, Name, Spell, Unit,NameNew,NameSort)" & _
                               " SELECT 0, TreeId, GljCode, Name, Spell, Unit,case NameNew when '' then Name else NameNew end as NameNew ,NameSort" & _
                               " FROM WATERCOSTFOUNDATION..GLJMATERIAL " & _
                               " WHERE  GljCode NOT IN (SELECT MaterialCode FROM dbo.pricematerial) " & _
                               " AND " & _
                               " GljCode in (  select distinct  DetailCode  from PriceMachinedetail union select distinct	 DetailCode from PriceAssortDetail  union select distinct	GLjcode from ProjSemiRationdetail   union select distinct DetailCode from  AppendRationDetail   union select distinct	GLjcode from ProjRationDetail   union select distinct GLjcodelog  from ProjRationDetail   union select distinct GLjcode from ProjPriceDetail  )  ")
        Catch ex As Exception
            Throw

        End Try
    End Sub
#End Region

End Class
