' Backs two editable machine tables with SQL Server stored procedures: GljMachine holds machine
' records for one ration sort, and GljMachineDetail holds the component rows of one machine within
' that sort. Each class runs its select procedure in the constructor and again in ReLoad, then
' passes the first result table to SetTable in its base class. The protected InsertRow, UpdateRow
' and DeleteRow overrides each turn one changed DataRow into typed parameters for a procedure, and
' report success when at least one database row is affected. Rows are read and written by column
' position, so the index constants must match the column order of the select results.
Imports System.Data.SqlClient

''' <summary>
''' Component rows of a single machine. The ration sort and the machine code are fixed at
''' construction and used both to query and to scope edits.
''' </summary>
Public Class GljMachineDetail
    Inherits DetailTableBase

    ''' <summary>
    ''' Positions in the result set of PR_GljMachineDetail_SelectAllWLogic. GetNextEmptyRow also
    ''' writes columns 0 and 3 by literal index, which are ColMachineCode and ColUnit.
    ''' </summary>
    Public Const ColMachineCode As Integer = 0
    Public Const ColDetailCode As Integer = 1
    Public Const ColName As Integer = 2
    Public Const ColUnit As Integer = 3
    Public Const ColAmount As Integer = 4
    Public Const ColType As Integer = 5

    Dim m_set As DataSet

    Dim m_ration As Object
    ReadOnly Property RationSort() As Object
        Get
            Return m_ration
        End Get
    End Property
    Dim m_MachineCode As Object
    ReadOnly Property MachineCode() As Object
        Get
            Return m_MachineCode
        End Get
    End Property

    ''' <summary>
    ''' Reports the owning machine code as the GljCode that the base class exposes.
    ''' </summary>
    Public Overrides ReadOnly Property GljCode() As Object
        Get
            Return m_MachineCode
        End Get
    End Property

    ''' <summary>
    ''' Both arguments are required in practice: machineCode is converted with ToString for the row
    ''' filter, so a Nothing value would throw there.
    ''' </summary>
    Sub New(ByVal ration As Object, ByVal machineCode As Object)
        MyBase.New()
        ' Gives the base class's fields the column indexes of the detail code and the owning
        ' machine code, before any data is loaded.
        m_ColDetailCode = GljMachineDetail.ColDetailCode
        m_ColGljCode = GljMachineDetail.ColMachineCode
        m_ration = ration
        m_MachineCode = machineCode
        m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMachineDetail_SelectAllWLogic]", _
                                         New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_ration), _
                                         New SqlParameter("@MachineCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, m_MachineCode))
        SetTable(m_set.Tables(0))
        ' Limits the default view to rows of this machine. Single quotes are doubled so the code
        ' stays one string literal; for example, the code A'1 gives the filter MachineCode='A''1'.
        Me.m_dataTable.DefaultView.RowFilter = "MachineCode='" & m_MachineCode.ToString.Replace("'", "''") & "'"
    End Sub

    ''' <summary>
    ''' Repeats the constructor's query and filter, replacing the dataset and table with fresh
    ''' results. The filter has to be set again because SetTable receives a new table whose view
    ''' carries no filter.
    ''' </summary>
    Public Overrides Sub ReLoad()
        m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMachineDetail_SelectAllWLogic]", _
                                         New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_ration), _
                                         New SqlParameter("@MachineCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, m_MachineCode))
        SetTable(m_set.Tables(0))
        Me.m_dataTable.DefaultView.RowFilter = "MachineCode='" & m_MachineCode.ToString.Replace("'", "''") & "'"
    End Sub

    ''' <summary>
    ''' Creates a detached row already tied to this machine. It defaults Amount to 0, Type to 2, and
    ''' Name and Unit to empty strings, and leaves the detail code for the caller to fill.
    ''' </summary>
    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
        Dim row As DataRow = m_dataTable.NewRow
        row.Item(0) = m_MachineCode
        row.Item(ColAmount) = 0
        row.Item(ColType) = 2
        row.Item(ColName) = ""
        row.Item(3) = ""
        Return row
    End Function

    ''' <summary>
    ''' Builds a readable label for messages from a fixed prefix followed by the detail code in
    ''' double quotes. The detail code J01 gives 代号"J01".
    ''' </summary>
    Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
        Return "代号""" & row.Item(ColDetailCode).ToString & """"
    End Function
    Public Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
        Get
            Return m_set
        End Get
    End Property

    ''' <summary>
    ''' Sends the row's current values. The machine code comes from the row rather than from
    ''' m_MachineCode, and Amount goes as a decimal with precision 24 and scale 4.
    ''' </summary>
    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        Dim params As SqlParameter() = New SqlParameter() {New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_ration), _
                                                            New SqlParameter("@MachineCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row.Item(ColMachineCode)), _
                                                            New SqlParameter("@DetailCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row.Item(ColDetailCode)), _
                                                            New SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row.Item(ColUnit)), _
                                                            New SqlParameter("@Type", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row.Item(ColType)), _
                                                            New SqlParameter("@Amount", SqlDbType.Decimal, 13, ParameterDirection.Input, False, 24, 4, "", DataRowVersion.Proposed, row.Item(ColAmount))}
        ' ExecuteNonQuery returns the affected-row count, so 0 means nothing was inserted and the
        ' method returns False.
        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMachineDetail_Insert]", params) >= 1
    End Function

    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        Dim params As SqlParameter() = New SqlParameter() {New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_ration), _
                                                            New SqlParameter("@MachineCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row.Item(ColMachineCode)), _
                                                            New SqlParameter("@DetailCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row.Item(ColDetailCode)), _
                                                            New SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row.Item(ColUnit)), _
                                                            New SqlParameter("@Type", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row.Item(ColType)), _
                                                            New SqlParameter("@Amount", SqlDbType.Decimal, 13, ParameterDirection.Input, False, 24, 4, "", DataRowVersion.Proposed, row.Item(ColAmount)), _
                                                            New SqlParameter("@MachineCodeOld", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row.Item(ColMachineCode, DataRowVersion.Original))}
        ' Returns True only if the procedure reports at least one affected row.
        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMachineDetail_Update]", params) >= 1
    End Function

    ''' <summary>
    ''' Reads the key values from the Original version, because a row marked Deleted has no Current
    ''' version and reading it would throw.
    ''' </summary>
    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        Dim params As SqlParameter() = New SqlParameter() {New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_ration), _
                                                            New SqlParameter("@MachineCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row.Item(ColMachineCode, DataRowVersion.Original)), _
                                                            New SqlParameter("@DetailCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row.Item(ColDetailCode, DataRowVersion.Original))}
        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMachineDetail_Delete]", params) >= 1
    End Function
End Class

''' <summary>
''' Machine master records for one ration sort. TreeId is the tree node that new rows are assigned
''' to.
''' </summary>
Public Class GljMachine
    Inherits ItemTableBase

    ''' <summary>
    ''' Positions in the result set of PR_GljMachine_SelectAllWRationSortLogic. The same indexes
    ''' drive the defaults in GetNextEmptyRow and the parameters in InsertRow and UpdateRow.
    ''' </summary>
    Public Const ColGljCode As Integer = 0
    Public Const ColTreeId As Integer = 1
    Public Const ColName As Integer = 2
    Public Const ColNumberSort As Integer = 3
    Public Const ColNumberSortGG As Integer = 4
    Public Const Colnumber As Integer = 5
    Public Const ColSpell As Integer = 6
    Public Const ColUnit As Integer = 7
    Public Const ColType As Integer = 8
    Public Const Colyear As Integer = 9
    Public Const ColFactory As Integer = 10
    Public Const ColV As Integer = 11
    Public Const ColW As Integer = 12
    Public Const ColPrice As Integer = 13
    Public Const ColIsChange As Integer = 14
    Public Const ColMemo As Integer = 15

    Dim m_set As DataSet
    Dim m_ration As Object
    Dim m_treeId As Object
    ''' <summary>
    ''' Settable after construction. Only GetNextEmptyRow reads it, so changing it affects rows
    ''' created later and leaves loaded rows unchanged.
    ''' </summary>
    Overrides Property TreeId() As Object
        Get
            Return Me.m_treeId
        End Get
        Set(ByVal value As Object)
            Me.m_treeId = value
        End Set
    End Property

    ReadOnly Property RationSort() As Object
        Get
            Return m_ration
        End Get
    End Property

    ''' <summary>
    ''' Assigns the base class's code, tree and name column indexes, then loads every machine of the
    ''' ration sort. The tree id does not filter the query.
    ''' </summary>
    Sub New(ByVal ration As Object, ByVal treeId As Object)
        m_ColGljCode = GljMachine.ColGljCode
        m_ColTreeId = GljMachine.ColTreeId
        m_ColName = ColName
        m_ration = ration
        m_treeId = treeId
        m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMachine_SelectAllWRationSortLogic]", New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, ColFactory, 0, "", DataRowVersion.Proposed, m_ration))
        SetTable(m_set.Tables(0))
    End Sub

    ''' <summary>
    ''' Runs the same select again and swaps in the new table. TreeId and the ration sort keep their
    ''' values.
    ''' </summary>
    Public Overrides Sub ReLoad()
        m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMachine_SelectAllWRationSortLogic]", New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, ColFactory, 0, "", DataRowVersion.Proposed, m_ration))
        SetTable(m_set.Tables(0))
    End Sub

    ''' <summary>
    ''' Creates a detached row placed under the current TreeId, with empty strings for the text
    ''' columns, 0 for year and the numeric columns, and False for IsChange. The machine code is
    ''' left unset for the caller.
    ''' </summary>
    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
        Dim row As DataRow = m_dataTable.NewRow
        row.Item(ColTreeId) = m_treeId
        row.Item(ColNumberSort) = ""
        row.Item(Colnumber) = 0D
        row.Item(ColName) = ""
        row.Item(ColNumberSortGG) = ""
        row.Item(ColUnit) = ""
        row.Item(ColMemo) = ""
        row.Item(Colyear) = 0
        row.Item(ColType) = ""
        row.Item(ColFactory) = ""
        row.Item(ColV) = 0D
        row.Item(ColW) = 0D
        row.Item(ColPrice) = 0D
        row.Item(ColIsChange) = False
        Return row
    End Function

    ''' <summary>
    ''' Builds a readable label from a fixed prefix followed by the machine code in double quotes.
    ''' The code M100 gives 机械代号"M100".
    ''' </summary>
    Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
        Return "机械代号""" & row(ColGljCode).ToString & """"
    End Function

    Public Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
        Get
            Return m_set
        End Get
    End Property

    ''' <summary>
    ''' Maps each column to its procedure parameter by name. Number, price, volume and weight go as
    ''' decimals with precision 18 and scale 4, and IsChange goes as a bit.
    ''' </summary>
    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        Dim params As SqlParameter() = New SqlParameter() {New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, ColFactory, 0, "", DataRowVersion.Proposed, m_ration), _
                                                            New SqlParameter("@GljCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColGljCode)), _
                                                            New SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, False, ColFactory, 0, "", DataRowVersion.Proposed, row(ColTreeId)), _
                                                            New SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColName)), _
                                                            New SqlParameter("@numbersort", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColNumberSort)), _
                                                            New SqlParameter("@numbersortGG", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColNumberSortGG)), _
                                                            New SqlParameter("@number", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row(Colnumber)), _
                                                            New SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColUnit)), _
                                                            New SqlParameter("@IsChange", SqlDbType.Bit, 1, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColIsChange)), _
                                                            New SqlParameter("@MachineType", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColType)), _
                                                            New SqlParameter("@MachineYear", SqlDbType.Int, 4, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(Colyear)), _
                                                            New SqlParameter("@Price", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row(ColPrice)), _
                                                            New SqlParameter("@MachineVolum", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row(ColV)), _
                                                            New SqlParameter("@MachineWeight", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row(ColW)), _
                                                            New SqlParameter("@MachineFactory", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColFactory)), _
                                                            New SqlParameter("@Memo", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColMemo))}
        ' Succeeds only when the insert procedure reports at least one affected row.
        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMachine_Insert]", params) >= 1
    End Function

    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        Dim params As SqlParameter() = New SqlParameter() {New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, ColFactory, 0, "", DataRowVersion.Proposed, m_ration), _
                                                            New SqlParameter("@GljCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColGljCode)), _
                                                            New SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, False, ColFactory, 0, "", DataRowVersion.Proposed, row(ColTreeId)), _
                                                            New SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColName)), _
                                                            New SqlParameter("@numbersort", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColNumberSort)), _
                                                            New SqlParameter("@numbersortGG", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColNumberSortGG)), _
                                                            New SqlParameter("@number", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row(Colnumber)), _
                                                            New SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColUnit)), _
                                                            New SqlParameter("@IsChange", SqlDbType.Bit, 1, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColIsChange)), _
                                                            New SqlParameter("@Memo", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColMemo)), _
                                                            New SqlParameter("@MachineType", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColType)), _
                                                            New SqlParameter("@MachineYear", SqlDbType.Int, 4, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(Colyear)), _
                                                            New SqlParameter("@Price", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row(ColPrice)), _
                                                            New SqlParameter("@MachineVolum", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row(ColV)), _
                                                            New SqlParameter("@MachineWeight", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row(ColW)), _
                                                            New SqlParameter("@MachineFactory", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColFactory)), _
                                                            New SqlParameter("@GljCodeOld", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColGljCode, DataRowVersion.Original))}
        ' Returns False when no row matched, for example when the original code no longer exists
        ' in this ration sort.
        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMachine_Update]", params) >= 1
    End Function

    ''' <summary>
    ''' Uses the Original version of the machine code, since a Deleted row cannot be read through
    ''' its Current version.
    ''' </summary>
    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        Dim params As SqlParameter() = New SqlParameter() {New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, ColFactory, 0, "", DataRowVersion.Proposed, m_ration), _
                                                            New SqlParameter("@GljCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColGljCode, DataRowVersion.Original))}
        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMachine_Delete]", params) >= 1
    End Function


End Class
