' Keeps the detail rows of one AppendRationCode in a TableBase table and writes edits back through
' stored procedures. ReLoad fetches the rows for the current code and passes the first result
' table to SetTable. InsertRow, UpdateRow and DeleteRow each send one row to their own procedure
' and report success when at least one database row is affected. CopyDetail and PasteDetail serve
' copying: CopyDetail loads the detail rows of several codes into a caller's DataSet and relates
' them, and PasteDetail adds such rows to the current table under another code. ReplaceGlj changes
' the database directly and leaves the loaded table as it is.
Imports System.Data.SqlClient
Imports System.Text

Public Class AppendRationDetail
    Inherits TableBase
    Public Const TableName As String = "AppendRationDetail"
    ''' <summary>
    ''' Column name shared by the code table and the detail table when CopyDetail builds its
    ''' relation.
    ''' </summary>
    Public Const KeyCol As String = "AppendRationCode"
    Public Const Captions As String = "|GljId|AppendRationCode|代号|名称|单位|数量|人材机类型"
    ''' <summary>
    ''' These ordinals index the loaded DataTable, so they rely on the select procedure returning
    ''' its columns in the order of these constants.
    ''' </summary>
    Public Const ColGljId As Integer = 0
    Public Const ColAppendRationCode As Integer = 1
    Public Const ColDetailCode As Integer = 2
    Public Const ColName As Integer = 3
    Public Const ColUnit As Integer = 4
    Public Const ColAmount As Integer = 5
    Public Const ColGljType As Integer = 6

    Dim _conn As SqlConnection
    Dim _set As DataSet
    ''' <summary>
    ''' Filters ReLoad and is stamped onto every row made by GetNextEmptyRow.
    ''' </summary>
    Dim _AppendRationCode As Object
    Dim _nowReferesh As Boolean
    ''' <summary>
    ''' Setting the code does not refetch anything; call ReLoad afterwards to load the rows of the
    ''' new code.
    ''' </summary>
    Public Property AppendRationCode() As Object
        Get
            Return _AppendRationCode
        End Get
        Set(ByVal Value As Object)
            _AppendRationCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Loads at once, so the connection must be usable when the object is built.
    ''' </summary>
    Public Sub New(ByVal conn As SqlConnection, ByVal appendRationCode As Object)

        _conn = conn
        _AppendRationCode = appendRationCode

        ReLoad()

    End Sub

    ''' <summary>
    ''' Each call replaces _set with a new DataSet, so ModuleSet returns the set from the latest
    ''' load.
    ''' </summary>
    Public Overrides Sub ReLoad()
        '取值
        _set = SqlHelper.ExecuteDataset(_conn, CommandType.StoredProcedure, "[dbo].[PR_AppendRationDetail_SelectAllWAppendRationCodeLogic]", 
                New SqlParameter("@AppendRationCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, _AppendRationCode))
        '初始化
        SetTable(_set.Tables(0))

    End Sub

    ''' <summary>
    ''' Builds a row with defaults but does not add it to the table; GljId stays unset because
    ''' InsertRow fills it from the database, while Amount defaults to 0 and GljType to -1.
    ''' </summary>
    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow

        Dim row As DataRow = m_dataTable.NewRow
        row(ColAppendRationCode) = _AppendRationCode
        row(ColDetailCode) = ""
        row(ColName) = ""
        row(ColUnit) = ""
        row(ColAmount) = 0
        row(ColGljType) = -1

        Return row

    End Function

    ''' <summary>
    ''' Returns an empty string for every row.
    ''' </summary>
    Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String

        Return ""

    End Function

    Public Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
        Get
            Return _set
        End Get
    End Property

    Public Sub CopyDetail(ByVal dSet As DataSet)
        Dim str As New StringBuilder()
        Dim ps As SqlParameter() = New SqlParameter(dSet.Tables(0).Rows.Count - 1) {}
        str.Append("@Code0")
        ps(0) = New SqlParameter("@Code0", dSet.Tables(0).Rows(0)(0).ToString())
        For index As Integer = 1 To dSet.Tables(0).Rows.Count - 1
            str.Append(", @Code" + index.ToString())
            ps(index) = New SqlParameter("@Code" + index.ToString(), dSet.Tables(0).Rows(index)(0).ToString())
        Next
        ' The detail rows land in a table named AppendRationDetail, which the relation below reads
        ' as the second table, so dSet should hold only the code table beforehand.
        SqlHelper.FillDataset(_conn, CommandType.Text, String.Format("SELECT * FROM DBO.AppendRationDetail WHERE AppendRationCode IN ({0})", str), dSet, New String() {TableName}, ps)
        ' The relation named R links rows by AppendRationCode; adding it a second time to the same
        ' DataSet fails on the duplicate name, so call this once per DataSet.
        dSet.Relations.Add(New DataRelation("R", dSet.Tables(0).Columns(KeyCol), dSet.Tables(1).Columns(KeyCol)))
    End Sub
    ''' <summary>
    ''' Copies DetailCode, Unit, Amount and GljType by column name from rows of another table and
    ''' files them under key; Name is left empty and GljId is left for InsertRow. A Nothing array
    ''' does nothing.
    ''' </summary>
    Public Sub PasteDetail(ByVal key As Object, ByVal rows() As DataRow)
        If rows Is Nothing Then
            Exit Sub
        End If
        For index As Integer = 0 To rows.Length - 1
            Dim newrow As DataRow
            newrow = m_dataTable.NewRow
            newrow(ColAppendRationCode) = key
            newrow(ColDetailCode) = rows(index).Item("DetailCode")
            newrow(ColName) = ""
            newrow(ColUnit) = rows(index).Item("Unit")
            newrow(ColAmount) = rows(index).Item("Amount")
            newrow(ColGljType) = rows(index).Item("GljType")
            m_dataTable.Rows.Add(newrow)
            ' RejectChanges on a row that was just added removes it from the table again, so a row
            ' with errors is dropped rather than kept.
            If newrow.HasErrors Then
                newrow.RejectChanges()
            End If
        Next
    End Sub
    ''' <summary>
    ''' Works on the database only, keyed by GljId, with GljSort sent as the GljType; the loaded
    ''' table does not see the change until ReLoad.
    ''' </summary>
    Public Sub ReplaceGlj(ByVal gljId As Object, ByVal newcode As Object, ByVal unit As Object, ByVal GljSort As Object)
        SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_AppendRationDetail_Replace]" _
                                  , New SqlParameter("@GljId", SqlDbType.Int, 4, ParameterDirection.Input, False, CByte(10), CByte(0), "", DataRowVersion.Proposed, gljId) _
                                  , New SqlParameter("@DetailCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, newcode) _
                                  , New SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, unit) _
                                  , New SqlParameter("@GljType", SqlDbType.Int, 4, ParameterDirection.Input, False, CByte(10), CByte(0), "", DataRowVersion.Proposed, GljSort))
    End Sub
    ''' <summary>
    ''' The last parameter is an output that brings back the new GljId; the row value given to it is
    ''' not sent to the procedure.
    ''' </summary>
    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean

        Dim ps As SqlParameter() = New SqlParameter(5) {}
        ps(0) = New SqlParameter("@AppendRationCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, row(ColAppendRationCode))
        ps(1) = New SqlParameter("@DetailCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, row(ColDetailCode))
        ps(2) = New SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, row(ColUnit))
        ps(3) = New SqlParameter("@Amount", SqlDbType.Decimal, 9, ParameterDirection.Input, False, CByte(18), CByte(4), "", DataRowVersion.Proposed, row(ColAmount))
        ps(4) = New SqlParameter("@GljType", SqlDbType.Int, 4, ParameterDirection.Input, False, CByte(10), CByte(0), "", DataRowVersion.Proposed, row(ColGljType))
        ps(5) = New SqlParameter("@GljID", SqlDbType.Int, 4, ParameterDirection.Output, False, CByte(10), CByte(0), "", DataRowVersion.Proposed, row(ColGljId))

        Dim result As Boolean = SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, _
                                  "[dbo].[PR_AppendRationDetail_Insert]", _
                                  ps) >= 1

        If result Then
            ' Writing the generated id and accepting changes marks the row Unchanged, so it no
            ' longer counts as Added.
            row(ColGljId) = ps(ps.Length - 1).Value
            row.EndEdit()
            row.AcceptChanges()
        End If

        Return result

    End Function

    ''' <summary>
    ''' Only Unit, Amount and GljType are sent, keyed by GljId; edits to DetailCode or Name in the
    ''' table are not written by this call.
    ''' </summary>
    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean

        Dim ps As SqlParameter() = New SqlParameter(3) {}
        ps(0) = New SqlParameter("@GljID", SqlDbType.Int, 4, ParameterDirection.Input, False, CByte(10), CByte(0), "", DataRowVersion.Proposed, row(ColGljId))
        ps(1) = New SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, row(ColUnit))
        ps(2) = New SqlParameter("@Amount", SqlDbType.Decimal, 9, ParameterDirection.Input, False, CByte(18), CByte(4), "", DataRowVersion.Proposed, row(ColAmount))
        ps(3) = New SqlParameter("@GljType", SqlDbType.Int, 4, ParameterDirection.Input, False, CByte(10), CByte(0), "", DataRowVersion.Proposed, row(ColGljType))
        Return SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, _
                                  "[dbo].[PR_AppendRationDetail_Update]", _
                                  ps) >= 1

    End Function

    ''' <summary>
    ''' A deleted row's current values cannot be read, so the id comes from its Original version.
    ''' </summary>
    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean

        Dim ps As SqlParameter() = New SqlParameter(0) {}
        ps(0) = New SqlParameter("@GljID", SqlDbType.Int, 4, ParameterDirection.Input, False, CByte(10), CByte(0), "", DataRowVersion.Proposed, row(ColGljId, DataRowVersion.Original))

        Return SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, _
                                  "[dbo].[PR_AppendRationDetail_Delete]", _
                                  ps) >= 1

    End Function

End Class
