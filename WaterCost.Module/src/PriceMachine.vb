Imports System.Data.SqlClient

''' <summary>
''' 项目机械台时费: the machines of the project; their components are in PriceMachineDetail.
''' </summary>
Public Class PriceMachine
    Inherits TableBase

    ''' <summary>
    ''' Positions index the table PR_PriceMachine_SelectAll returns. Indices 11 to 16 have no
    ''' constant here, but GetNextEmptyRow's loop still gives them defaults by type.
    ''' </summary>
    Public Const ColAllowDelete As Integer = 0
    Public Const ColTreeId As Integer = 1
    Public Const ColMachineCode As Integer = 2
    Public Const ColName As Integer = 3
    Public Const ColGGName As Integer = 4
    Public Const ColGGNumberName As Integer = 5
    Public Const ColSpell As Integer = 6
    Public Const ColIsMainMaterial As Integer = 7
    Public Const ColUnit As Integer = 8
    Public Const ColPrice As Integer = 9
    Public Const ColLimitPrice As Integer = 10
    Public Const ColPthirdFee As Integer = 17
    Public Const ColMachineType As Integer = 18
    Public Const ColMachineYear As Integer = 19
    Public Const ColAmount As Integer = 20
    Public Const ColMemo As Integer = 21

    Private _conn As SqlConnection
    ''' <summary>
    ''' _set is the whole DataSet of the last ReLoad, exposed by ModuleSet.
    ''' </summary>
    Private _set As DataSet

    Public Sub New(ByVal conn As SqlConnection)
        _conn = conn
        ReLoad()
    End Sub

    ''' <summary>
    ''' There is no filter: every machine of the project is loaded, and _set is replaced on each
    ''' call.
    ''' </summary>
    Public Overrides Sub ReLoad()
        _set = SqlHelper.ExecuteDataset(_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceMachine_SelectAll]")
        SetTable(_set.Tables(0))
    End Sub

    Public Overrides ReadOnly Property ModuleSet() As DataSet
        Get
            Return _set
        End Get
    End Property

    ''' <summary>
    ''' Text columns empty and amounts 0; the sort (TreeId) and year stay unset.
    ''' </summary>
    Public Overrides Function GetNextEmptyRow() As DataRow
        Dim row As DataRow = m_dataTable.NewRow
        ' Defaults are chosen by column type for indices 0 to 21. String columns get "" and
        ' Decimal columns 0. Columns of any other type, such as integer or Boolean, stay DBNull
        ' unless they are set below.
        For i As Integer = ColAllowDelete To ColMemo
            If m_dataTable.Columns(i).DataType Is GetType(String) Then
                row(i) = ""
            ElseIf m_dataTable.Columns(i).DataType Is GetType(Decimal) Then
                row(i) = 0D
            End If
        Next
        ' Both columns are skipped by the loop, so they are set here: AllowDelete starts True and
        ' IsMainMaterial False.
        row(ColAllowDelete) = True
        row(ColIsMainMaterial) = False
        Return row
    End Function

    Public Overrides Function GetPrimaryKey(ByVal row As DataRow) As String
        ' For example, MachineCode J01 gives 代号"J01".
        Return "代号""" & row(ColMachineCode).ToString & """"
    End Function

    ''' <summary>
    ''' True when a machine of this name and unit is already in the project.
    ''' </summary>
    Public Function FindReco(ByVal name As String, ByVal unit As String) As Boolean
        ' A Nothing name or unit is sent as "", so the parameters never carry null. The match
        ' needs both columns equal.
        Return CInt(SqlHelper.ExecuteScalar(_conn, CommandType.Text, "SELECT COUNT(*) FROM dbo.PriceMachine WHERE Name=@Name AND Unit=@Unit", _
            New SqlParameter("@Name", If(name, "")), New SqlParameter("@Unit", If(unit, "")))) > 0
    End Function

    ''' <summary>
    ''' The greatest code among the longest codes, so "J100" comes after "J99"; "" when there is none.
    ''' </summary>
    Public Function GetMaxCode() As String
        ' The subquery keeps only codes of the greatest length, and MAX then picks among them.
        ' Codes J9, J99 and J100 leave only J100, whereas a plain MAX compares text and would
        ' return J99.
        Dim rtn As Object = SqlHelper.ExecuteScalar(_conn, CommandType.Text, "SELECT MAX(MachineCode) FROM dbo.PriceMachine AS M " & _
            "WHERE NOT EXISTS (SELECT * FROM dbo.PriceMachine AS S WHERE LEN(S.MachineCode) > LEN(M.MachineCode))")
        ' MAX over an empty table yields DBNull, which becomes "".
        If rtn Is Nothing OrElse rtn Is DBNull.Value Then Return ""
        Return rtn.ToString
    End Function

    ''' <summary>
    ''' Prices every machine that has components from their amounts and current prices, in the
    ''' database only; loaded rows keep their prices until ReLoad.
    ''' </summary>
    Public Shared Sub ComputeAllPrice(ByVal conn As SqlConnection)
        ' It is Shared and takes its own connection, so it can run without a loaded instance.
        SqlHelper.ExecuteNonQuery(conn, CommandType.StoredProcedure, "[dbo].[PR_PriceMachine_ComputeAllPrice]")
    End Sub

    Private Function RowParams(ByVal row As DataRow) As ArrayList
        Dim ps As New ArrayList
        ps.Add(New SqlParameter("@TreeId", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, row(ColTreeId)))
        ps.Add(New SqlParameter("@MachineCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColMachineCode)))
        ps.Add(New SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColName)))
        ps.Add(New SqlParameter("@GGName", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColGGName)))
        ps.Add(New SqlParameter("@GGNumberName", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColGGNumberName)))
        ps.Add(New SqlParameter("@IsMainMaterial", SqlDbType.Bit, 1, ParameterDirection.Input, False, 1, 0, "", DataRowVersion.Proposed, row(ColIsMainMaterial)))
        ps.Add(New SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColUnit)))
        ps.Add(New SqlParameter("@Price", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row(ColPrice)))
        ps.Add(New SqlParameter("@LimitPrice", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row(ColLimitPrice)))
        ps.Add(New SqlParameter("@PthirdFee", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row(ColPthirdFee)))
        ps.Add(New SqlParameter("@MachineType", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColMachineType)))
        ps.Add(New SqlParameter("@MachineYear", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, row(ColMachineYear)))
        ps.Add(New SqlParameter("@Memo", SqlDbType.VarChar, 200, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColMemo)))
        Return ps
    End Function

#Region " 增删改 "
    Protected Overrides Function InsertRow(ByVal row As DataRow) As Boolean
        Return SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceMachine_Insert]", _
            CType(RowParams(row).ToArray(GetType(SqlParameter)), SqlParameter())) >= 1
    End Function

    Protected Overrides Function UpdateRow(ByVal row As DataRow) As Boolean
        Dim ps As ArrayList = RowParams(row)
        ' The code as loaded is sent as @MachineCodeOld, so a machine whose code was edited is
        ' still found.
        ps.Add(New SqlParameter("@MachineCodeOld", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColMachineCode, DataRowVersion.Original)))
        Return SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceMachine_Update]", _
            CType(ps.ToArray(GetType(SqlParameter)), SqlParameter())) >= 1
    End Function

    Protected Overrides Function DeleteRow(ByVal row As DataRow) As Boolean
        ' The original code is read because a deleted row's current values cannot be read.
        Return SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceMachine_Delete]", _
            New SqlParameter("@MachineCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColMachineCode, DataRowVersion.Original))) >= 1
    End Function
#End Region
End Class
