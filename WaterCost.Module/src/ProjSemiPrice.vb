''' <summary>
''' Keeps the ProjSemiPrice table in memory and writes edits back through stored procedures on one
''' SqlConnection. The constructor stores the connection and immediately calls ReLoad, which fills a
''' DataSet from PR_ProjSemiPrice_SelectAll and hands its first table to SetTable; ModuleSet exposes
''' that same DataSet. GetNextEmptyRow builds a detached row with defaults for the caller to fill.
''' InsertRow, UpdateRow and DeleteRow each send one row to their procedure and report success only
''' when at least one row is affected. GetMaxCode bypasses the loaded table and reads the highest
''' existing code straight from the database.
''' </summary>
Public Class ProjSemiPrice
    Inherits TableBase
    ''' <summary>
    ''' Replaced with a new DataSet on every ReLoad, so a reference taken from ModuleSet before a
    ''' reload still holds the old rows.
    ''' </summary>
    Private _set As DataSet
    ''' <summary>
    ''' Passed in by the caller rather than opened here; loading, saving, GetMaxCode and the ProjFee
    ''' lookup in GetNextEmptyRow all run on it.
    ''' </summary>
    Private _conn As SqlClient.SqlConnection
    Private _nowRefresh As Boolean

    ''' <summary>
    ''' Column ordinals of the result of PR_ProjSemiPrice_SelectAll; InsertRow, UpdateRow and
    ''' DeleteRow read fields by these positions, so they must follow that procedure's column order.
    ''' </summary>
    Public Const ColPriceCode As Integer = 0
    Public Const ColName As Integer = 1
    Public Const ColSpell As Integer = 2
    Public Const ColUnit As Integer = 3
    Public Const ColPrice As Integer = 4
    Public Const ColLimitPrice As Integer = 5
    Public Const ColFeeSortID As Integer = 6
    Public Const ColConstructPlan As Integer = 7
    Public Const ColManualNum As Integer = 8
    Public Const ColMaterialNum As Integer = 9
    Public Const ColMachineNum As Integer = 10
    Public Const ColMemo As Integer = 11
    Public Const ColAmount As Integer = 12
    Public Const KeyName As String = "PriceCode"
    Public Const TableName As String = "ProjSemiPrice"
    ''' <summary>
    ''' Pipe-separated captions in ordinal order, with an empty first entry before the caption for
    ''' column 0.
    ''' </summary>
    Public Const Captions As String = "|代号|名称|Spell|单位|预算单价|限价|取费类别|ConstructPlan|ColManulaNum|ColMaterialNum|ColMachineNum|备注|使用量"
    Public Sub New(ByVal conn As SqlClient.SqlConnection)
        _conn = conn
        ReLoad()
    End Sub

    Public Overrides Sub ReLoad()
        _set = SqlHelper.ExecuteDataset(_conn, System.Data.CommandType.StoredProcedure, _
            "[dbo].[PR_ProjSemiPrice_SelectAll]")
        SetTable(_set.Tables(0))
    End Sub

    ''' <summary>
    ''' Returns a row created from the loaded table but not added to it, so the caller must add it.
    ''' Text starts empty, both prices start at zero and the three coefficients start at 1.
    ''' ColAmount is not set and keeps the column default.
    ''' </summary>
    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
        Dim row As DataRow = m_dataTable.NewRow()
        row(0) = ""
        row(1) = ""
        row(2) = ""
        row(3) = ""
        row(4) = 0D
        row(5) = 0D
        ' Looked up through the database on every call, so each blank row costs a round trip on
        ' _conn.
        row(6) = ProjFee.GetNotFeeId(_conn)
        row(7) = ""
        row(8) = 1D
        row(9) = 1D
        row(10) = 1D
        row(11) = ""
        Return row
    End Function

    ''' <summary>
    ''' Builds display text from the code caption followed by the code in double quotes; for code
    ''' A01 the text ends with "A01".
    ''' </summary>
    Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
        Return "代号""" & (row(0).ToString()) & """"
    End Function

    Public Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
        Get
            Return _set
        End Get
    End Property

    ''' <summary>
    ''' Text Max compares character by character, so 9 would beat 10. The query first keeps only
    ''' codes of the greatest length and then takes their Max. For codes 9, 10 and 11, the
    ''' candidates are 10 and 11, and the result is 11.
    ''' </summary>
    Public Function GetMaxCode() As String
        Dim code As Object = SqlHelper.ExecuteScalar(_conn, System.Data.CommandType.Text, _
            "Select Max(PriceCode) From dbo.ProjSemiPrice AS M Where not exists(" _
                & "Select * from dbo.ProjSemiPrice AS S Where Len(S.PriceCode)>Len(M.PriceCode))")
        ' On an empty table Max yields NULL, which arrives as DBNull.Value, so callers get an
        ' empty string instead of an exception.
        If code Is Nothing OrElse code Is DBNull.Value Then
            Return ""
        Else
            Return code.ToString()
        End If
    End Function

    ''' <summary>
    ''' Sends every column except Spell and Amount. Each parameter is given its value directly, so
    ''' the DataRowVersion argument and the empty source column have no effect on what is sent.
    ''' </summary>
    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        Dim parms() As SqlClient.SqlParameter = { _
            New SqlClient.SqlParameter("@PriceCode", SqlDbType.NVarChar, 20, _
                ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColPriceCode)), _
            New SqlClient.SqlParameter("@Name", SqlDbType.NVarChar, 200, _
                ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColName)), _
            New SqlClient.SqlParameter("@Unit", SqlDbType.NVarChar, 50, _
                ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColUnit)), _
            New SqlClient.SqlParameter("@Price", SqlDbType.Decimal, 9, _
                ParameterDirection.Input, False, 19, 4, "", DataRowVersion.Proposed, row(ColPrice)), _
            New SqlClient.SqlParameter("@LimitPrice", SqlDbType.Decimal, 9, _
                ParameterDirection.Input, False, 18, 2, "", DataRowVersion.Proposed, row(ColLimitPrice)), _
            New SqlClient.SqlParameter("@FeeSortID", SqlDbType.Int, 4, _
                ParameterDirection.Input, False, ColMachineNum, 0, "", DataRowVersion.Proposed, row(ColFeeSortID)), _
            New SqlClient.SqlParameter("@ConstructPlan", SqlDbType.NVarChar, 500, _
                ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColConstructPlan)), _
            New SqlClient.SqlParameter("@ManualNum", SqlDbType.Decimal, 9, _
                ParameterDirection.Input, False, 18, 2, "", DataRowVersion.Proposed, row(ColManualNum)), _
            New SqlClient.SqlParameter("@MaterialNum", SqlDbType.Decimal, 9, _
                ParameterDirection.Input, False, 18, 2, "", DataRowVersion.Proposed, row(ColMaterialNum)), _
            New SqlClient.SqlParameter("@MachineNum", SqlDbType.Decimal, 9, _
                ParameterDirection.Input, False, 18, 2, "", DataRowVersion.Proposed, row(ColMachineNum)), _
            New SqlClient.SqlParameter("@Memo", SqlDbType.NVarChar, 100, _
                ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColMemo))}
        ' A count of zero, or -1 when the server reports no row counts, makes this return False.
        Return SqlHelper.ExecuteNonQuery(_conn, System.Data.CommandType.StoredProcedure, _
                    "[dbo].[PR_ProjSemiPrice_Insert]", parms) >= 1

    End Function

    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        ' Reading the Original version needs the row to have one; a row still in the Added state
        ' throws VersionNotFoundException while this array is built.
        Dim parms() As SqlClient.SqlParameter = { _
                New SqlClient.SqlParameter("@PriceCode", SqlDbType.NVarChar, 20, _
                    ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColPriceCode)), _
                New SqlClient.SqlParameter("@Name", SqlDbType.NVarChar, 200, _
                    ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColName)), _
                New SqlClient.SqlParameter("@Unit", SqlDbType.NVarChar, 50, _
                    ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColUnit)), _
                New SqlClient.SqlParameter("@Price", SqlDbType.Decimal, 9, _
                    ParameterDirection.Input, False, 19, 4, "", DataRowVersion.Proposed, row(ColPrice)), _
                New SqlClient.SqlParameter("@LimitPrice", SqlDbType.Decimal, 9, _
                    ParameterDirection.Input, False, 18, 2, "", DataRowVersion.Proposed, row(ColLimitPrice)), _
                New SqlClient.SqlParameter("@FeeSortID", SqlDbType.Int, 4, _
                    ParameterDirection.Input, False, ColMachineNum, 0, "", DataRowVersion.Proposed, row(ColFeeSortID)), _
                New SqlClient.SqlParameter("@ConstructPlan", SqlDbType.NVarChar, 500, _
                    ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColConstructPlan)), _
                New SqlClient.SqlParameter("@ManualNum", SqlDbType.Decimal, 9, _
                    ParameterDirection.Input, False, 18, 2, "", DataRowVersion.Proposed, row(ColManualNum)), _
                New SqlClient.SqlParameter("@MaterialNum", SqlDbType.Decimal, 9, _
                    ParameterDirection.Input, False, 18, 2, "", DataRowVersion.Proposed, row(ColMaterialNum)), _
                New SqlClient.SqlParameter("@MachineNum", SqlDbType.Decimal, 9, _
                    ParameterDirection.Input, False, 18, 2, "", DataRowVersion.Proposed, row(ColMachineNum)), _
                New SqlClient.SqlParameter("@Memo", SqlDbType.NVarChar, 100, _
                    ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColMemo)), _
                New SqlClient.SqlParameter("@PriceCodeOld", SqlDbType.NVarChar, 20, _
                    ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColPriceCode, DataRowVersion.Original))}
        Return SqlHelper.ExecuteNonQuery(_conn, System.Data.CommandType.StoredProcedure, _
                    "[dbo].[PR_ProjSemiPrice_Update]", parms) >= 1
    End Function

    ''' <summary>
    ''' A deleted row's current values cannot be read, so the code comes from the Original version;
    ''' a code edited and then deleted is sent under its loaded value.
    ''' </summary>
    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        Dim parms() As SqlClient.SqlParameter = { _
            New SqlClient.SqlParameter("@PriceCode", SqlDbType.NVarChar, 20, _
                ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColPriceCode, DataRowVersion.Original))}
        Return SqlHelper.ExecuteNonQuery(_conn, System.Data.CommandType.StoredProcedure, _
                        "[dbo].[PR_ProjSemiPrice_Delete]", parms) >= 1
    End Function

End Class
