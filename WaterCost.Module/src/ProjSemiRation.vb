''' <summary>
''' Loads the ration rows of one price code and saves edits to them through stored procedures. The
''' constructor stores the connection and price code and calls ReLoad, which fills the DataSet and
''' passes its first table to SetTable. RationID comes from the database: InsertRow and the shared
''' InsertRation both read it from the output parameter of PR_ProjSemiRation_Insert and write it
''' into column 0. The shared Insert methods run on a caller's SqlTransaction instead of _conn. The
''' two detail procedures that take a row read that ration's RationID, so InsertRation has to run
''' first for that row. _nowRefresh links InsertRow and UpdateRow while a new ID is written back.
''' </summary>
Public Class ProjSemiRation
    Inherits TableBase
    ''' <summary>
    ''' Ordinals into the result of PR_ProjSemiRation_SelectAllWPriceCodeLogic; UpdateRow and
    ''' DeleteRow use the literal positions 0 and 2 through 10, which must stay equal to these
    ''' constants.
    ''' </summary>
    Public Const ColRationID = 0
    Public Const ColPriceCode = 1
    Public Const ColRationCode = 2
    Public Const ColName = 3
    Public Const ColUnit = 4
    Public Const ColChangeFormula = 5
    Public Const ColAmount = 6
    Public Const ColManualNum As Integer = 7
    Public Const ColMaterialNum = 8
    Public Const ColMachineNum = 9
    Public Const ColMemo = 10

    ''' <summary>
    ''' Pipe-separated captions in ordinal order, with an empty first entry before the caption for
    ''' column 0.
    ''' </summary>
    Public Const Captions = "|RationID|PriceCode|编号|名称|单位|系数(计算式)|Amount|人工系数|材料系数|机械系数|备注"
    Public Const TableName = "ProjSemiRation"
    Public Const KeyName = "RationID"

    Private _conn As SqlClient.SqlConnection
    Private _set As DataSet
    ''' <summary>
    ''' True only inside InsertRow while the generated RationID is copied into the row; during that
    ''' window UpdateRow returns True without touching the database.
    ''' </summary>
    Private _nowRefresh As Boolean
    ''' <summary>
    ''' pCode is stored before ReLoad runs, so the very first load is already filtered by it.
    ''' </summary>
    Public Sub New(ByVal conn As SqlClient.SqlConnection, ByVal pCode As Object)
        _conn = conn
        _PriceCode = pCode
        ReLoad()
    End Sub

    ''' <summary>
    ''' Setting it changes only the filter and the default for new rows; rows already loaded stay as
    ''' they are until ReLoad is called.
    ''' </summary>
    Public Property PriceCode() As Object
        Set(ByVal Value As Object)
            _PriceCode = Value
        End Set
        Get
            Return _PriceCode
        End Get
    End Property

    ''' <summary>
    ''' Sends _PriceCode as NVarChar(20) and replaces _set with the result, so a reference taken
    ''' from ModuleSet earlier keeps the previous rows.
    ''' </summary>
    Public Overrides Sub ReLoad()
        Dim parms() As SqlClient.SqlParameter = {New SqlClient.SqlParameter("@PriceCode", SqlDbType.NVarChar, 20, _
            ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, _PriceCode)}
        _set = SqlHelper.ExecuteDataset(_conn, System.Data.CommandType.StoredProcedure, _
            "[dbo].[PR_ProjSemiRation_SelectAllWPriceCodeLogic]", parms)
        SetTable(_set.Tables(0))
    End Sub
    Private _PriceCode As Object
    ''' <summary>
    ''' Detached row with RationID 0 as a placeholder until an insert returns the real ID, the
    ''' current price code, a formula of "1", and amount and coefficients of 1.
    ''' </summary>
    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
        Dim row As DataRow = m_dataTable.NewRow()
        row(ColRationID) = 0
        row(ColPriceCode) = _PriceCode
        row(ColRationCode) = ""
        row(ColName) = ""
        row(ColUnit) = ""
        row(ColChangeFormula) = "1"
        row(ColAmount) = 1D
        row(ColManualNum) = 1D
        row(ColMaterialNum) = 1D
        row(ColMachineNum) = 1D
        row(ColMemo) = ""
        Return row
    End Function

    ''' <summary>
    ''' Every row yields an empty key text.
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
    ''' Runs on the caller's transaction, so commit or rollback belongs to the caller. The generated
    ''' RationID is written into column 0, but AcceptChanges is not called, so the row keeps its
    ''' Added state.
    ''' </summary>
    Public Shared Sub InsertRation(ByVal tr As SqlClient.SqlTransaction, ByVal row As DataRow)

        Dim parms() As SqlClient.SqlParameter = { _
           New SqlClient.SqlParameter("@PriceCode", SqlDbType.NVarChar, 20, _
               ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColPriceCode)), _
           New SqlClient.SqlParameter("@RationCode", SqlDbType.NVarChar, 50, _
               ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColRationCode)), _
           New SqlClient.SqlParameter("@Name", SqlDbType.NVarChar, 200, _
               ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColName)), _
           New SqlClient.SqlParameter("@Unit", SqlDbType.NVarChar, 50, _
               ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColUnit)), _
           New SqlClient.SqlParameter("@ChangeFormula", SqlDbType.NVarChar, 100, _
               ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColChangeFormula)), _
           New SqlClient.SqlParameter("@Amount", SqlDbType.Decimal, 4, _
               ParameterDirection.Input, False, ColMemo, 0, "", DataRowVersion.Proposed, row(ColAmount)), _
           New SqlClient.SqlParameter("@ManualNum", SqlDbType.Decimal, 9, _
               ParameterDirection.Input, False, 18, 2, "", DataRowVersion.Proposed, row(ColManualNum)), _
           New SqlClient.SqlParameter("@MaterialNum", SqlDbType.Decimal, 9, _
               ParameterDirection.Input, False, 18, 2, "", DataRowVersion.Proposed, row(ColMaterialNum)), _
           New SqlClient.SqlParameter("@MachineNum", SqlDbType.Decimal, 9, _
               ParameterDirection.Input, False, 18, 2, "", DataRowVersion.Proposed, row(ColMachineNum)), _
           New SqlClient.SqlParameter("@Memo", SqlDbType.NVarChar, 100, _
               ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColMemo)), _
           New SqlClient.SqlParameter("@RationID", SqlDbType.Int, 4, _
               ParameterDirection.Output, False, ColMemo, 0, "", DataRowVersion.Proposed, DBNull.Value)}
        SqlHelper.ExecuteNonQuery(tr, System.Data.CommandType.StoredProcedure, _
                "[dbo].[PR_ProjSemiRation_Insert]", parms)
        ' The output parameter is read by position, so it must stay last in the array; if the
        ' procedure leaves it unset, column 0 receives DBNull.
        row(ColRationID) = parms(parms.Length - 1).Value
    End Sub
    ''' <summary>
    ''' Reads rationRow(0), the RationID, so it must follow InsertRation for the same row on the
    ''' same transaction; rationSort is passed through unchanged as an Int.
    ''' </summary>
    Public Shared Sub InsertBaseDetail(ByVal tr As SqlClient.SqlTransaction, ByVal rationRow As DataRow, _
        ByVal rationSort As Object)
        Dim parms() As SqlClient.SqlParameter = { _
            New SqlClient.SqlParameter("@RationId", SqlDbType.Int, 4, _
                ParameterDirection.Input, False, ColMemo, 0, "", DataRowVersion.Proposed, rationRow(0)), _
            New SqlClient.SqlParameter("@RationSort", SqlDbType.Int, 4, _
                ParameterDirection.Input, False, ColMemo, 0, "", DataRowVersion.Proposed, rationSort), _
            New SqlClient.SqlParameter("@RationCode", SqlDbType.NVarChar, 20, _
                ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, rationRow(ColRationCode))}
        SqlHelper.ExecuteNonQuery(tr, CommandType.StoredProcedure, _
            "dbo.PR_SemiInsertRationDetail_Base", parms)
    End Sub
    ''' <summary>
    ''' Like InsertBaseDetail, this needs rationRow(0) already filled by InsertRation on the same
    ''' transaction.
    ''' </summary>
    Public Shared Sub InsertAppendDetail(ByVal tr As SqlClient.SqlTransaction, ByVal rationRow As DataRow)
        Dim parms() As SqlClient.SqlParameter = { _
            New SqlClient.SqlParameter("@RationId", SqlDbType.Int, 4, _
                ParameterDirection.Input, False, ColMemo, 0, "", DataRowVersion.Proposed, rationRow(0)), _
            New SqlClient.SqlParameter("@RationCode", SqlDbType.NVarChar, 20, _
                ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, rationRow(ColRationCode))}
        SqlHelper.ExecuteNonQuery(tr, CommandType.StoredProcedure, _
            "dbo.PR_SemiInsertRationDetail_Append", parms)
    End Sub
    ''' <summary>
    ''' Takes no parameters, so the procedure gets nothing from this class beyond the transaction it
    ''' runs on.
    ''' </summary>
    Public Shared Sub InsertReplacedDetail(ByVal tr As SqlClient.SqlTransaction)
        SqlHelper.ExecuteNonQuery(tr, CommandType.StoredProcedure, _
            "dbo.PR_SemiInsertRationDetail_Replaced")
    End Sub
    ''' <summary>
    ''' Runs on _conn without a transaction; the RationID output is copied into the row only when at
    ''' least one row was affected.
    ''' </summary>
    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        Dim parms() As SqlClient.SqlParameter = { _
          New SqlClient.SqlParameter("@PriceCode", SqlDbType.NVarChar, 20, _
              ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColPriceCode)), _
          New SqlClient.SqlParameter("@RationCode", SqlDbType.NVarChar, 50, _
              ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColRationCode)), _
          New SqlClient.SqlParameter("@Name", SqlDbType.NVarChar, 200, _
              ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColName)), _
          New SqlClient.SqlParameter("@Unit", SqlDbType.NVarChar, 50, _
              ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColUnit)), _
          New SqlClient.SqlParameter("@ChangeFormula", SqlDbType.NVarChar, 50, _
              ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColChangeFormula)), _
          New SqlClient.SqlParameter("@Amount", SqlDbType.Decimal, 9, _
              ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row(ColAmount)), _
          New SqlClient.SqlParameter("@ManualNum", SqlDbType.Decimal, 9, _
              ParameterDirection.Input, False, 18, 2, "", DataRowVersion.Proposed, row(ColManualNum)), _
          New SqlClient.SqlParameter("@MaterialNum", SqlDbType.Decimal, 9, _
              ParameterDirection.Input, False, 18, 2, "", DataRowVersion.Proposed, row(ColMaterialNum)), _
          New SqlClient.SqlParameter("@MachineNum", SqlDbType.Decimal, 9, _
              ParameterDirection.Input, False, 18, 2, "", DataRowVersion.Proposed, row(ColMachineNum)), _
          New SqlClient.SqlParameter("@Memo", SqlDbType.NVarChar, 100, _
              ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColMemo)), _
          New SqlClient.SqlParameter("@RationID", SqlDbType.Int, 4, _
              ParameterDirection.Output, False, ColMemo, 0, "", DataRowVersion.Proposed, DBNull.Value)}
        Dim ret As Boolean = SqlHelper.ExecuteNonQuery(_conn, System.Data.CommandType.StoredProcedure, _
             "[dbo].[PR_ProjSemiRation_Insert]", parms) >= 1
        If ret Then
            ' BeginEdit and EndEdit put the ID into the row, and AcceptChanges makes it the
            ' Original value, so DeleteRow later sends the database ID instead of the placeholder
            ' 0. If this edit reaches UpdateRow, the flag makes it return True without a second
            ' call.
            _nowRefresh = True
            row.BeginEdit()
            row(0) = parms(parms.Length - 1).Value
            row.EndEdit()
            row.AcceptChanges()
            _nowRefresh = False
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Sends RationID and columns 2 to 10. ColPriceCode is not passed, so a changed price code in
    ''' the row does not reach the database through this call.
    ''' </summary>
    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        ' The row was just inserted with these values, so reporting success skips a redundant
        ' update.
        If _nowRefresh Then
            Return True
        End If
        Dim parms() As SqlClient.SqlParameter = {New SqlClient.SqlParameter("@RationID", SqlDbType.Int, 4, _
                    ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(0)), _
                        New SqlClient.SqlParameter("@RationCode", SqlDbType.NVarChar, 50, _
                            ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, _
                            row( _
                                2)), _
                        New SqlClient.SqlParameter("@Name", SqlDbType.NVarChar, 200, _
                            ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, _
                            row( _
                                3)), _
                        New SqlClient.SqlParameter("@Unit", SqlDbType.NVarChar, 50, _
                            ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, _
                            row( _
                                4)), _
                        New SqlClient.SqlParameter("@ChangeFormula", SqlDbType.NVarChar, 50, _
                            ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, _
                            row( _
                                5)), _
                        New SqlClient.SqlParameter("@Amount", SqlDbType.Decimal, 9, _
                            ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, _
                            row( _
                                6)), _
                        New SqlClient.SqlParameter("@ManualNum", SqlDbType.Decimal, 9, _
                            ParameterDirection.Input, False, 18, 2, "", DataRowVersion.Proposed, _
                            row( _
                                7)), _
                        New SqlClient.SqlParameter("@MaterialNum", SqlDbType.Decimal, 9, _
                            ParameterDirection.Input, False, 18, 2, "", DataRowVersion.Proposed, _
                            row( _
                                8)), _
                        New SqlClient.SqlParameter("@MachineNum", SqlDbType.Decimal, 9, _
                            ParameterDirection.Input, False, 18, 2, "", DataRowVersion.Proposed, _
                            row( _
                                9)), _
                        New SqlClient.SqlParameter("@Memo", SqlDbType.NVarChar, 100, _
                            ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, _
                            row( _
                                10))}
        Return SqlHelper.ExecuteNonQuery(_conn, System.Data.CommandType.StoredProcedure, _
            "[dbo].[PR_ProjSemiRation_Update]", _
            parms) >= 1
    End Function

    ''' <summary>
    ''' Uses the Original version because a deleted row's current values cannot be read; for a row
    ''' inserted through InsertRow that value is the database ID set before AcceptChanges.
    ''' </summary>
    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        Dim parms() As SqlClient.SqlParameter = New SqlClient.SqlParameter() _
                        {New SqlClient.SqlParameter("@RationID", SqlDbType.Int, 4, _
                            ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, _
                            row(0, DataRowVersion.Original))}
        ' Returns False when no row was affected, for example when that RationID no longer exists.
        Return SqlHelper.ExecuteNonQuery(_conn, System.Data.CommandType.StoredProcedure, _
            "[dbo].[PR_ProjSemiRation_Delete]", parms) >= 1

    End Function
End Class
