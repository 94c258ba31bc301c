' Keeps an editable table of items with an id, a name and a unit, loaded and saved through stored
' procedures on the transaction given at construction. ReLoad fills the DataSet and hands its
' first table to SetTable. The row-level overrides write single rows back and find the stored row
' by its name rather than its id. GetList is a separate static path that only reads names and
' units into two string collections.
Imports System.Data.SqlClient
Public Class PriceMaterialCalFormula
    Inherits TableBase
    Dim _conn As SqlTransaction
    Dim m_set As DataSet
    Sub New(ByVal conn As SqlTransaction)
        _conn = conn
        ReLoad()
    End Sub
    Public Overrides Sub ReLoad()
        ' The constructor calls this, so the table is filled once construction ends; each later
        ' call replaces m_set with a fresh result.
        m_set = SqlHelper.ExecuteDataset(_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceMaterialCalFormula_SelectAll]")
        SetTable(m_set.Tables(0))
    End Sub
    Public Overrides Function GetNextEmptyRow() As DataRow
        ' The new row is built from the table's schema and is not added to it here. It gets id 0
        ' and empty name and unit.
        Dim row As DataRow = m_dataTable.NewRow
        row(0) = 0  '  id
        row(1) = ""
        row(2) = ""
        Return row
    End Function
    Public Overrides Function GetPrimaryKey(ByVal row As DataRow) As String
        ' The key is the label 名称 followed by the name in double quotes, so the name Steel gives
        ' 名称"Steel"; the id plays no part in it.
        Return "名称""" & row(1).ToString & """"
    End Function
    Public Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
        Get
            Return m_set
        End Get
    End Property
    Public Shared Sub GetList(ByVal conn As SqlConnection, ByVal nameList As Collections.Specialized.StringCollection, ByVal unitList As Collections.Specialized.StringCollection)
        ' Both lists get one entry per row in reader order, so index i of nameList pairs with
        ' index i of unitList. GetString throws if either column holds a NULL value.
        Dim reader As SqlDataReader = SqlHelper.ExecuteReader(conn, CommandType.Text, "[dbo].[PR_PriceMaterialCalFormula_SelectAll]")
        Try
            While reader.Read
                nameList.Add(reader.GetString(1))
                unitList.Add(reader.GetString(2))
            End While
        Finally
            ' Runs even when Add or GetString throws, so the reader is always closed.
            reader.Close()
        End Try

    End Sub

    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        ' Columns 0, 1 and 2 map to id, name and unit; success means at least one row was
        ' affected.
        Dim para() As SqlParameter = New SqlParameter(2) {New SqlParameter("@ItemID", SqlDbType.Int, 4, ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), String.Empty, DataRowVersion.Proposed, row(0)), New SqlParameter("@ItemName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Proposed, row(1)), New SqlParameter("@Unit", SqlDbType.VarChar, 50, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Proposed, row(2))}
        Return SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceMaterialCalFormula_Insert]", para) >= 1
    End Function

    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        ' @ItemNameOld takes the name as it was when loaded, so the procedure can find the stored
        ' row even after the user renamed it.
        Dim para() As SqlParameter = New SqlParameter(3) {New SqlParameter("@ItemID", SqlDbType.Int, 4, ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), String.Empty, DataRowVersion.Proposed, row(0)), New SqlParameter("@ItemName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Proposed, row(1)), New SqlParameter("@Unit", SqlDbType.VarChar, 50, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Proposed, row(2)), New SqlParameter("@ItemNameOld", SqlDbType.VarChar, 50, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Proposed, row(1, DataRowVersion.Original))}
        Return SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceMaterialCalFormula_Update]", para) >= 1
    End Function

    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        ' Deletes by the original name only, because the item is stored under the name it had when
        ' it was loaded.
        Dim para() As SqlParameter = New SqlParameter(0) {New SqlParameter("@ItemName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Proposed, row(1, DataRowVersion.Original))}
        Return SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceMaterialCalFormula_Delete]", para) >= 1
    End Function


    ''' <summary>
    ''' Column ordinals of the loaded table, matching the indexes used above.
    ''' </summary>
    Public Const ColItemId As Integer = 0
    Public Const ColItemName As Integer = 1
    Public Const ColUnit As Integer = 2

End Class
