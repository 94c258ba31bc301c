Imports System.Data.SqlClient

''' <summary>
''' 工料机机械台班
''' </summary>
''' <remarks></remarks>
Public Class FSDDetail
    Inherits TableBase
    ''' <summary>
    ''' Column positions in the loaded table; GetNextEmptyRow and the row(n) reads in InsertRow,
    ''' UpdateRow and DeleteRow use these same indexes.
    ''' </summary>
    Public Const ColMachineCode As Integer = 0

    Public Const ColName As Integer = 1

    Public Const ColUnit As Integer = 2

    Public Const ColCapablity As Integer = 3

    Public Const ColLimitPrice As Integer = 4

    Public Const ColAmount As Integer = 5

    Public Const ColAllPrice As Integer = 6

    ''' <summary>
    ''' Pipe-separated headers in the same order as the Col constants, with a separator before the
    ''' first header.
    ''' </summary>
    Public Const Captions As String = "|机械代号|机械名称|单位|额定容量|单价|数量|合价"

    ''' <summary>
    ''' Every query and write goes through this connection.
    ''' </summary>
    Private _conn As SqlConnection

    ''' <summary>
    ''' Holds the last ReLoad result; ModuleSet returns it, and its first table becomes the working
    ''' table.
    ''' </summary>
    Private _set As DataSet

    ''' <summary>
    ''' This key and _SmallType filter ReLoad and are sent with each insert, so all rows here belong
    ''' to one pair of keys.
    ''' </summary>
    Private _FSDType As String

    Private _SmallType As String

    ''' <summary>
    ''' The connection and keys must be stored before ReLoad, because ReLoad reads them to build its
    ''' parameters.
    ''' </summary>
    Public Sub New(ByVal conn As SqlConnection, ByVal FSDType As String, ByVal SmallType As String)
        _conn = conn
        _FSDType = FSDType
        _SmallType = SmallType
        ReLoad()
    End Sub
    ''' <summary>
    ''' Queries again with the two stored keys and replaces _set entirely, so any rows not yet saved
    ''' are dropped.
    ''' </summary>
    Public Overrides Sub ReLoad()
        _set = SqlHelper.ExecuteDataset(_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceMaterialFSDDEtail_Select]", _
             New SqlParameter("@FSDType", SqlDbType.VarChar, 2, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, _FSDType), _
             New SqlParameter("@SmallType", SqlDbType.VarChar, 10, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, _SmallType))
        Me.SetTable(_set.Tables(0))  'must invoke, because value is null
    End Sub

    ''' <summary>
    ''' Gives a row with no DBNull values: text columns start as empty strings and capacity, price,
    ''' amount and total start at zero. The row is not added to the table here.
    ''' </summary>
    Public Overrides Function GetNextEmptyRow() As DataRow
        Dim row As DataRow = m_dataTable.NewRow
        row(0) = ""
        row(1) = ""
        row(2) = ""
        row(3) = Decimal.Zero
        row(4) = Decimal.Zero
        row(5) = Decimal.Zero
        row(6) = Decimal.Zero
        Return row
    End Function
    Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
        ' Builds a label from the machine code, for example code M01 gives 代号"M01".
        Return "代号""" & row(0).ToString & """"
    End Function
    Public Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
        Get
            Return _set
        End Get
    End Property
    ''' <summary>
    ''' Sends only code, unit, amount and capacity from the row, plus both stored keys. Name, price
    ''' and total are not sent. Decimals go as precision 18, scale 3. Returns True when at least one
    ''' row is affected.
    ''' </summary>
    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        Return SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceMaterialFSDDEtail_Insert]", _
             New SqlParameter("@MachineCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, row(0)), _
             New SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, row(2)), _
             New SqlParameter("@Amount", SqlDbType.Decimal, 9, ParameterDirection.Input, False, CByte(18), CByte(3), "", DataRowVersion.Proposed, row(5)), _
             New SqlParameter("@Capablity", SqlDbType.Decimal, 9, ParameterDirection.Input, False, CByte(18), CByte(3), "", DataRowVersion.Proposed, row(3)), _
             New SqlParameter("@FSDType", SqlDbType.VarChar, 2, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, _FSDType), _
             New SqlParameter("@SmallType", SqlDbType.VarChar, 10, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, _SmallType)) >= 1
    End Function

    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        Return SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceMaterialFSDDEtail_Update]", _
             New SqlParameter("@MachineCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, row(0)), _
             New SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, row(2)), _
             New SqlParameter("@Amount", SqlDbType.Decimal, 9, ParameterDirection.Input, False, CByte(18), CByte(3), "", DataRowVersion.Proposed, row(5)), _
             New SqlParameter("@Capablity", SqlDbType.Decimal, 9, ParameterDirection.Input, False, CByte(18), CByte(3), "", DataRowVersion.Proposed, row(3)), _
             New SqlParameter("@FSDType", SqlDbType.VarChar, 2, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, _FSDType)) >= 1

    End Function

    ''' <summary>
    ''' Reads the Original version of the code, so a row whose code was edited before it was deleted
    ''' is still matched by its stored value.
    ''' </summary>
    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        Return SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceMaterialFSDDEtail_Delete]", _
           New SqlParameter("@MachineCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, row.Item(0, DataRowVersion.Original)), _
           New SqlParameter("@FSDType", SqlDbType.VarChar, 2, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, _FSDType)) >= 1
    End Function

End Class
