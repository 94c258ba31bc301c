' Table classes for two tables edited through the TableBase flow: GljSemi, limited to one ration
' sort value, and GljMaterialSort, the whole material sort tree. Each loads its rows with a stored
' procedure into m_set and builds defaulted new rows in GetNextEmptyRow. Each saves rows one
' procedure call at a time from InsertRow, UpdateRow and DeleteRow. GljSemi also refreshes a
' shared unit list on every reload and keys its rows by code. GljMaterialSort seeds and hands out
' numeric tree ids from a next-id procedure.
Imports System.Collections.Specialized
Imports System.Data.SqlClient

Public Class GljSemi
    Inherits TableBase

    Private m_ration As Object
    Sub New(ByVal ration As Object)
        m_ration = ration
        ReLoad()
    End Sub


    Public Overrides Sub ReLoad()
        m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljSemi_SelectAllWRationSortLogic]", _
            New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, m_ration))
        SetTable(m_set.Tables(0))

        ' The unit list is Shared: each ReLoad of any instance replaces it for all instances, and
        ' Units stays Nothing until an instance has loaded.
        m_Units = New StringCollection
        Dim reader As SqlClient.SqlDataReader = Nothing
        Try
            ' Each row's first column must be a non-null string, because GetString does not accept
            ' DBNull. The Finally block closes the reader even when reading fails partway through.
            reader = SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljSemi_GetUnit]")
            While reader.Read
                m_Units.Add(reader.GetString(0))
            End While
        Finally
            If reader IsNot Nothing Then reader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' No id is generated here. All four columns start as empty strings, and the code in column 0,
    ''' which the saves use as the key, is left for the caller to fill.
    ''' </summary>
    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
        Dim row As DataRow = m_dataTable.NewRow()

        row.Item(0) = ""
        row.Item(1) = ""
        row.Item(2) = ""
        row.Item(3) = ""

        Return row
    End Function

    Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
        ' Labels the row with a fixed prefix and its code in double quotes; code A01 gives the
        ' prefix followed by "A01".
        Return "代号" & """" & row(0).ToString & """"
    End Function

    Public Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
        Get
            Return m_set
        End Get
    End Property

    Private Shared m_Units As StringCollection
    ''' <summary>
    ''' Shared read access to the unit names gathered by the latest ReLoad; the list object is the
    ''' same one later reloads replace, not a copy.
    ''' </summary>
    Shared ReadOnly Property Units() As StringCollection
        Get
            Return m_Units
        End Get
    End Property


    ''---------------------添加数据库操作------------------

    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        ' Column 2 is not sent; only code, name and unit are written, together with the sort from
        ' m_ration.
        Dim parameters() As System.Data.SqlClient.SqlParameter = _
            {New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, m_ration), _
             New SqlParameter("@GljCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Current, row(ColGljCode)), _
             New SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Current, row(ColName)), _
             New SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Current, row(ColUnit))}

        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljSemi_Insert]", parameters) >= 1
    End Function

    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        ' The code itself can be edited, so the Original code goes as @GljCodeOld to find the
        ' stored row while @GljCode carries the new value. For example, changing A01 to A02 sends
        ' A02 as the code and A01 as the old code. An unchanged code sends the same value twice.
        Dim parameters() As System.Data.SqlClient.SqlParameter = _
        {New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, m_ration), _
         New SqlParameter("@GljCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Current, row(ColGljCode)), _
         New SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Current, row(ColName)), _
         New SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Current, row(ColUnit)), _
         New SqlParameter("@GljCodeOld", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Current, row(ColGljCode, DataRowVersion.Original))}

        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljSemi_Update]", parameters) >= 1
    End Function

    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        ' A deleted row's Current values can't be read, so the code comes from its Original
        ' version, together with the ration sort.
        Dim parameters() As System.Data.SqlClient.SqlParameter = _
        {New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, m_ration), _
         New SqlParameter("@GljCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Current, row(ColGljCode, DataRowVersion.Original))}

        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljSemi_Delete]", parameters) >= 1
    End Function

    Private m_set As DataSet
    Public Const ColGljCode As Integer = 0
    Public Const ColName As Integer = 1
    ''' <summary>
    ''' Column 2 is kept in the loaded table, but none of the save procedures here receives it.
    ''' </summary>
    Public Const ColSpell As Integer = 2
    Public Const ColUnit As Integer = 3
End Class


Public Class GljMaterialSort
    Inherits TableBase
    ''' <summary>
    ''' Performs the same load and seeding steps as ReLoad, written out again, so the two must be
    ''' kept in step.
    ''' </summary>
    Sub New()
        m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMaterialSort_SelectAll]")
        SetTable(m_set.Tables(0))
        m_nextId = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMaterialSort_NextId]")
        If m_nextId Is Nothing Or m_nextId Is DBNull.Value Then
            m_nextId = 1
        End If
    End Sub

    Public Overrides Sub ReLoad()
        m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMaterialSort_SelectAll]")
        SetTable(m_set.Tables(0))
        m_nextId = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMaterialSort_NextId]")
        ' If the next-id procedure yields nothing or NULL, the seed becomes 1.
        If m_nextId Is Nothing Or m_nextId Is DBNull.Value Then
            m_nextId = 1
        End If
    End Sub

    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
        Dim row As DataRow = m_dataTable.NewRow()
        ' With AutoSave each new row takes the id the procedure returns at that moment. Otherwise
        ' the local counter is raised first, so a seed of 10 gives 11 and then 12.
        If AutoSave Then
            m_nextId = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMaterialSort_NextId]")
            If m_nextId Is Nothing Or m_nextId Is DBNull.Value Then
                m_nextId = 1
            End If
            row.Item(0) = m_nextId
        Else
            Dim id As Integer = m_nextId
            row.Item(0) = id + 1
            m_nextId = id + 1
        End If
        row.Item(1) = ""
        row.Item(2) = ""
        Return row
    End Function

    Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
        ' Every row gets an empty key text, so this table supplies no identifying label.
        Return ""
    End Function

    Public Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
        Get
            Return m_set
        End Get
    End Property

    ''' <summary>
    ''' Takes its value from the same next-id procedure used for new ids, and returns 0 rather than
    ''' the seeding default of 1 when it yields nothing or NULL. For example, a result of 15 returns
    ''' 15. A result that can't convert to Integer makes CType throw.
    ''' </summary>
    Public Overrides Function GetMaxLevel() As Integer
        Dim obj As Object
        obj = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMaterialSort_NextId]")
        If obj Is Nothing OrElse obj Is DBNull.Value Then
            Return 0
        Else
            Return CType(obj, Integer)
        End If
    End Function


    ''' <summary>
    ''' Returns an open reader over the whole sort table. The caller owns it and has to close it, as
    ''' GljSemi.ReLoad does with its own reader.
    ''' </summary>
    Shared Function GetReader() As SqlClient.SqlDataReader
        Return SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMaterialSort_SelectAll]")
    End Function

    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        ' The tree id is the one GetNextEmptyRow placed in column 0; TreeCode and Name are each
        ' sent as varchar(100).
        Dim parameters() As System.Data.SqlClient.SqlParameter = _
            {New SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, row(ColTreeId)), _
             New SqlParameter("@TreeCode", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Current, row(ColTreeCode)), _
             New SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Current, row(ColName))}

        ' Counts as saved when at least one row was affected.
        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMaterialSort_Insert]", parameters) >= 1
    End Function

    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        Dim parameters() As System.Data.SqlClient.SqlParameter = _
        {New SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, row(ColTreeId)), _
         New SqlParameter("@TreeCode", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Current, row(ColTreeCode)), _
         New SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Current, row(ColName))}

        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMaterialSort_Update]", parameters) >= 1
    End Function

    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        ' Deleted rows only expose Original values, so the tree id is read from that version.
        Dim parameters() As System.Data.SqlClient.SqlParameter = _
        {New SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, row(ColTreeId, DataRowVersion.Original))}

        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMaterialSort_Delete]", parameters) >= 1
    End Function

    Private m_set As DataSet
    Private m_nextId As Object
    ''' <summary>
    ''' Column positions: tree id, tree code and name, matching the defaults set in GetNextEmptyRow.
    ''' </summary>
    Public Const ColTreeId As Integer = 0
    Public Const ColTreeCode As Integer = 1
    Public Const ColName As Integer = 2
End Class
