' Maintains the chapter tree of one ration sort. It loads chapter rows through a stored procedure
' into m_set, passes the first table to SetTable, and writes inserts, updates and deletes back one
' row at a time. GetNextEmptyRow assigns each new row's TreeID: with AutoSave on it asks the
' database for the next id, otherwise it counts up from the id fetched at construction.
' GetMaxLevel and GetChapterName query the same chapter data for tree depth and a leveled listing.
Imports CommonCSharp
Imports System.Data.SqlClient
Public Class FoundationRationChapter
    Inherits SortTableBase

    ''' <summary>
    ''' Column positions; the write methods read row(0) to row(4) in this order.
    ''' </summary>
    Public Const ColTreeId As Integer = 0
    Public Const ColTreeCode As Integer = 1
    Public Const ColName As Integer = 2
    Public Const ColRange As Integer = 3
    Public Const ColContent As Integer = 4

    Private m_ration As Object
    Private m_set As DataSet
    ''' <summary>
    ''' Next tree id to hand out. It starts from the database value, or 1 when none comes back, and
    ''' without AutoSave it is advanced locally for each new row.
    ''' </summary>
    Private m_nextId As Object

    Public Sub New(ByVal ration As Object)
        ' Maps the inherited tree code, tree id and user code indexes; the name column serves as
        ' the user code.
        m_ColTreeCode = ColTreeCode
        m_ColTreeId = ColTreeId
        m_ColUserCode = ColName

        m_ration = ration

        ' Same load as ReLoad, written inline. The id fetch that follows is not repeated in
        ' ReLoad, so reloading keeps the local counter.
        Me.m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FoundationRationChapter_SelectAllWRationSortLogic]", _
            New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", DataRowVersion.Proposed, m_ration))

        SetTable(Me.m_set.Tables(0))
        ' 取得下一个ID
        Me.m_nextId = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FoundationRationChapter_NextId]")
        ' Falls back to 1 when the procedure returns no value or NULL.
        If Me.m_nextId Is Nothing OrElse Me.m_nextId Is DBNull.Value Then
            Me.m_nextId = 1
        End If
    End Sub

    Public Overrides Sub ReLoad()
        Me.m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FoundationRationChapter_SelectAllWRationSortLogic]", _
           New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", DataRowVersion.Proposed, m_ration))

        SetTable(Me.m_set.Tables(0))
    End Sub

    ''' <summary>
    ''' Returns the depth the procedure reports for this sort, or 0 when it returns nothing or NULL.
    ''' </summary>
    Public Overrides Function GetMaxLevel() As Integer
        Dim obj As Object = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FoundationRationChapter_MaxLevel]", _
            New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", DataRowVersion.Proposed, m_ration))
        If obj Is Nothing OrElse obj Is DBNull.Value Then
            Return 0
        End If
        Return CType(obj, Integer)
    End Function

    Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
        ' Every row gets the same empty key text.
        Return ""
    End Function

    Public Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
        Get
            Return Me.m_set
        End Get
    End Property

    ''' <summary>
    ''' Exposes the sort this instance was built for.
    ''' </summary>
    Public Overrides ReadOnly Property RationSort() As Object
        Get
            Return Me.m_ration
        End Get
    End Property

    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        Dim prams() As SqlParameter = { _
            New SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(0)) _
            , New SqlParameter("@TreeCode", SqlDbType.VarChar, 100, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(1)) _
            , New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", DataRowVersion.Proposed, m_ration) _
            , New SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(2)) _
            , New SqlParameter("@Range", SqlDbType.VarChar, 500, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(3)) _
            , New SqlParameter("@Content", SqlDbType.VarChar, 500, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(4)) _
            }

        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FoundationRationChapter_Insert]", prams) >= 1
    End Function

    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        Dim prams() As SqlParameter = { _
            New SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(0)) _
            , New SqlParameter("@TreeCode", SqlDbType.VarChar, 100, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(1)) _
            , New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", DataRowVersion.Proposed, m_ration) _
            , New SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(2)) _
            , New SqlParameter("@Range", SqlDbType.VarChar, 500, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(3)) _
            , New SqlParameter("@Content", SqlDbType.VarChar, 500, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(4)) _
            }

        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FoundationRationChapter_Update]", prams) >= 1
    End Function

    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        ' Only TreeID, read from the Original version, identifies the chapter to delete. Returns
        ' True when at least one row is affected.
        Dim prams() As SqlParameter = { _
            New SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(0, Data.DataRowVersion.Original)) _
            }

        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FoundationRationChapter_Delete]", prams) >= 1
    End Function

    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
        ' NewRow leaves the row detached from m_dataTable. With AutoSave each new row is saved
        ' straight away, so the id is read again from the database each time instead of being
        ' counted locally.
        Dim row As DataRow = m_dataTable.NewRow

        'ID
        If Me.AutoSave Then
            '自动保存新生成新的ID
            Me.m_nextId = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FoundationRationChapter_NextId]")
            If Me.m_nextId Is Nothing OrElse Me.m_nextId Is DBNull.Value Then
                Me.m_nextId = 1
            End If

            row(0) = Me.m_nextId
        Else
            ' Without AutoSave the id is counted locally: if m_nextId is 7, this row gets 7 and
            ' the next call gets 8.
            Dim i As Int32 = CType(Me.m_nextId, Int32)

            row(0) = i
            Me.m_nextId = i + 1
        End If


        ' Code, name, range and content start as empty strings.
        row(1) = ""
        row(2) = ""
        row(3) = ""
        row(4) = ""

        Return row
    End Function

    ''' <summary>
    ''' Returns an open reader that the caller must close. TREELEVEL uses integer division,
    ''' LEN(TREECODE)/4-1, so a 4-character code is level 0 and a 12-character code is level 2.
    ''' Sorting by tree code puts each code ahead of longer codes that start with it.
    ''' </summary>
    Public Shared Function GetChapterName(ByVal rationId As Integer) As SqlDataReader
        Return SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, CommandType.Text, _
            String.Format("SELECT TREEID, Name, LEN(TREECODE)/4-1 AS TREELEVEL,Range,Content FROM DBO.FOUNDATIONRATIONCHAPTER WHERE RATIONSORT = {0} ORDER BY TREECODE ASC", rationId))
    End Function

End Class
