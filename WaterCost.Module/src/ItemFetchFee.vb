' Keeps the fee rows of one fee sort in a TableBase table, loading them through a stored procedure
' and writing inserts, updates and deletes back one row at a time. InsertRow reads the new TreeID
' from an output parameter and, while writing it into the row, sets _refresh so that UpdateRow
' returns success without a database call. CopyDetail and PasteDetail duplicate whole fee sorts:
' CopyDetail loads the fee rows of several sorts into a caller's DataSet under relation R, and
' PasteDetail inserts a new sort for each parent row and re-inserts its children under the new id.
' Shared and matching helpers run further queries on the connection without touching the loaded
' table.
Imports System.Data.SqlClient
Imports System.Text
Public Class ItemFetchFee
    Inherits TableBase

    ''' <summary>
    ''' Name given to the fee table that CopyDetail loads into a caller's DataSet.
    ''' </summary>
    Public Const TableName As String = "ItemFetchFee"
    Public Const Captions As String = "|TreeID|TreeCode|编号|名称|单位|计算基础|费率(%)|是否打印"
    ''' <summary>
    ''' These ordinals index the loaded DataTable, so they rely on the select procedure returning
    ''' its columns in this order.
    ''' </summary>
    Public Const ColTreeID As Integer = 0
    Public Const ColTreeCode As Integer = 1
    Public Const ColUserCode As Integer = 2
    Public Const ColName As Integer = 3
    Public Const ColUnit As Integer = 4
    Public Const ColCalBase As Integer = 5
    Public Const ColFee As Integer = 6
    Public Const ColIsShow As Integer = 7

    Dim _conn As SqlConnection
    Dim _set As DataSet
    ''' <summary>
    ''' Filters ReLoad and GetMaxLevel, and is the FeeSortID that InsertRow writes for every new row
    ''' whatever the row holds.
    ''' </summary>
    Dim _feeSortId As Object
    ''' <summary>
    ''' True only while InsertRow writes the generated TreeID into a row; UpdateRow returns True at
    ''' once while it is set.
    ''' </summary>
    Dim _refresh As Boolean

    ''' <summary>
    ''' Changing the id does not reload; ReLoad must follow, and later inserts go to the new sort.
    ''' </summary>
    Public Property FeeSortId() As Object
        Get
            Return _feeSortId
        End Get
        Set(ByVal Value As Object)
            _feeSortId = Value
        End Set
    End Property

    ''' <summary>
    ''' Queries at once, so the connection must be usable when the object is built.
    ''' </summary>
    Public Sub New(ByVal conn As SqlConnection, ByVal feeSortId As Object)

        _conn = conn
        _feeSortId = feeSortId

        ReLoad()

    End Sub

    ''' <summary>
    ''' Replaces _set on every call, so ModuleSet returns the latest load.
    ''' </summary>
    Public Overrides Sub ReLoad()
        '取值
        _set = SqlHelper.ExecuteDataset(_conn, CommandType.StoredProcedure, "[PR_ItemFetchFee_SelectAllWFeeSortIDLogic]", _
                New SqlParameter("@FeeSortID", SqlDbType.Int, 4, ParameterDirection.Input, False, CByte(10), CByte(0), "", DataRowVersion.Proposed, _feeSortId))
        '初始化
        SetTable(_set.Tables(0))

    End Sub

    ''' <summary>
    ''' Returns an unattached row; Fee defaults to 100 and IsShow to True, while TreeID is left for
    ''' InsertRow to fill from the database.
    ''' </summary>
    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow

        Dim row As DataRow = m_dataTable.NewRow
        row(ColTreeCode) = ""
        row(ColName) = ""
        row(ColUnit) = ""
        row(ColUserCode) = ""
        row(ColCalBase) = ""
        row(ColFee) = 100
        row(ColIsShow) = True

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

    ''' <summary>
    ''' Returns the scalar from PR_ItemFetchFee_GetMaxLevel for the current fee sort as an integer.
    ''' </summary>
    Public Overrides Function GetMaxLevel() As Integer

        Dim obj As Object =
                SqlHelper.ExecuteScalar(_conn, CommandType.StoredProcedure, "[dbo].[PR_ItemFetchFee_GetMaxLevel]", _
                New SqlParameter("@FeeSortID", SqlDbType.Int, 4, ParameterDirection.Input, False, CByte(10), CByte(0), "", DataRowVersion.Proposed, _feeSortId))

        ' No result or a NULL value both give 0.
        If obj Is Nothing OrElse obj Is DBNull.Value Then

            Return 0

        Else

            Return Convert.ToInt32(obj)

        End If

    End Function
    Public Sub CopyDetail(ByVal dSet As DataSet)

        Dim str As New StringBuilder
        Dim ps As SqlParameter() = New SqlParameter(dSet.Tables(0).Rows.Count - 1) {}
        str.Append("@ID0")
        ps(0) = New SqlParameter("@ID0", dSet.Tables(0).Rows(0)(0))

        For index As Integer = 1 To dSet.Tables(0).Rows.Count - 1
            str.Append(", @ID" + index.ToString)
            ps(index) = New SqlParameter("@ID" + index.ToString, dSet.Tables(0).Rows(index)(0))
        Next
        ' The fee rows become a table named ItemFetchFee, which the relation below reads as the
        ' second table of dSet.
        SqlHelper.FillDataset(_conn, CommandType.Text, String.Format("SELECT * FROM DBO.ITEMFETCHFEE WHERE FEESORTID IN ({0})", str), dSet, New String() {TableName}, ps)
        ' Links parent and child by FeeSortID, so the parent table must have that column; R is the
        ' name PasteDetail looks up, and adding it twice to one DataSet fails.
        dSet.Relations.Add(New DataRelation("R", dSet.Tables(0).Columns("FeeSortID"), dSet.Tables(1).Columns("FeeSortID")))
    End Sub
    ''' <summary>
    ''' Expects a DataSet such as one filled by CopyDetail, with FeeSort in column 1 and CalFormula
    ''' in column 2 of each parent row and relation R in place.
    ''' </summary>
    Public Sub PasteDetail(ByVal dSet As DataSet)
        ' One output parameter object is reused for every parent; after each insert its Value
        ' holds the new sort id.
        Dim pk As New SqlParameter("@SortId", SqlDbType.Int, 4, ParameterDirection.Output, False, CByte(10), CByte(0), "", DataRowVersion.Proposed, DBNull.Value)
        pk.Direction = ParameterDirection.Output

        For index As Integer = 0 To dSet.Tables(0).Rows.Count - 1

            ' The insert and the identity read run in one batch, so SCOPE_IDENTITY returns the id
            ' made by this very insert.
            SqlHelper.ExecuteNonQuery(_conn, CommandType.Text, "INSERT DBO.ITEMFETCHFEESORT (FEESORT, CALFORMULA) VALUES (@FeeSort, @CalFormula) SELECT @SORTID = SCOPE_IDENTITY()", _
                    pk, _
                    New SqlParameter("@FeeSort", dSet.Tables(0).Rows(index)(1)), _
                    New SqlParameter("@CalFormula", dSet.Tables(0).Rows(index)(2)))

            Dim cRows As DataRow() = dSet.Tables(0).Rows(index).GetChildRows("R")

            If cRows IsNot Nothing Then

                ' Eight values match the eight insert columns; the array is reused and every slot
                ' is overwritten for each child.
                Dim objs(7) As Object
                For index2 As Integer = 0 To cRows.Length - 1

                    ' Children are tied to the newly created sort, not to the one they were copied
                    ' from.
                    objs(0) = pk.Value
                    ' Slot i takes child column i + 1, so child columns 2 to 8 must hold TreeCode,
                    ' UserCode, Name, Unit, CalBase, Fee and IsShow in that order, and columns 0
                    ' and 1 are skipped; for example slot 7, IsShow, reads column 8.
                    For i As Integer = 1 To objs.Length - 1
                        objs(i) = cRows(index2)(i + 1)
                    Next
                    Dim cps(7) As SqlParameter
                    For i As Integer = 0 To objs.Length - 1
                        cps(i) = New SqlParameter("@P" + i.ToString, objs(i))
                    Next
                    ' Each child is written by its own statement, one round trip per row.
                    SqlHelper.ExecuteNonQuery(_conn, CommandType.Text, "INSERT DBO.ITEMFETCHFEE (FEESORTID, TREECODE, USERCODE, NAME, UNIT, CALBASE, FEE, ISSHOW) VALUES (@P0, @P1, @P2, @P3, @P4, @P5, @P6, @P7)", cps)

                Next

            End If

        Next

    End Sub
    ''' <summary>
    ''' Runs the same select as ReLoad without an instance; the caller must close the returned
    ''' reader.
    ''' </summary>
    Shared Function GetReader(ByVal _conn As SqlClient.SqlConnection, ByVal feeSortId As Object) As SqlClient.SqlDataReader

        Return SqlHelper.ExecuteReader(_conn, CommandType.StoredProcedure, "[dbo].[PR_ItemFetchFee_SelectAllWFeeSortIDLogic]",
                New SqlParameter("@FeeSortID", SqlDbType.Int, 4, ParameterDirection.Input, False, CByte(10), CByte(0), "", DataRowVersion.Proposed, feeSortId))

    End Function
    ''' <summary>
    ''' True only when the sort has at least one hidden row and no shown rows. For example 2 hidden
    ''' and 0 shown gives True, 2 hidden and 1 shown gives False, and 0 hidden returns False without
    ''' running the second count, since OrElse stops early.
    ''' </summary>
    Shared Function NotShowAll(ByVal conn As SqlConnection, ByVal feeSortId As Object) As Boolean
        If Convert.ToInt32(SqlHelper.ExecuteScalar(conn, CommandType.Text, "SELECT COUNT(*) FROM DBO.ItemFetchFee WHERE ISSHOW=0 AND FEESORTID = @FeeSortID", New SqlParameter("@FeeSortID", feeSortId))) <= 0 _
                OrElse Convert.ToInt32(SqlHelper.ExecuteScalar(conn, CommandType.Text, "SELECT COUNT(*) FROM DBO.ItemFetchFee WHERE ISSHOW=1 AND FEESORTID = @FeeSortID", New SqlParameter("@FeeSortID", feeSortId))) > 0 Then

            Return False

        End If
        Return True
    End Function

    ''' <summary>
    ''' Passes its own arguments to MATCH_ITEMFETCHFEE rather than the instance's fee sort; the
    ''' loaded table is not refreshed.
    ''' </summary>
    Overloads Sub Match_Fee(ByVal FeeSortID As Object, ByVal FeeSortType As Object)
        SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, _
                   "MATCH_ITEMFETCHFEE", _
                    New SqlParameter("@SelectFeeSortID ", SqlDbType.Int, 4, ParameterDirection.Input, False, CByte(10), CByte(0), "", DataRowVersion.Proposed, FeeSortID), _
                     New SqlParameter("@FeeSortType", SqlDbType.Int, 4, ParameterDirection.Input, False, CByte(10), CByte(0), "", DataRowVersion.Proposed, FeeSortType))
    End Sub
    ''' <summary>
    ''' The two arguments are formatted as text into placeholders {0} and {1} of the resource SQL,
    ''' so their ToString forms must read as valid SQL there.
    ''' </summary>
    Overloads Sub Match_Fee_total(ByVal FeeSortID As Object, ByVal FeeSortType As Object)
        SqlHelper.ExecuteNonQuery(_conn, CommandType.Text, String.Format(Resource.Items("Match_FetchFeeTotal"), FeeSortID, FeeSortType))
    End Sub
    ''' <summary>
    ''' Returns only the first table of the procedure's result.
    ''' </summary>
    Function Get_Match_FeeTable() As DataTable

        Return SqlHelper.ExecuteDataset(_conn, CommandType.StoredProcedure, "PR_FetchFee_Match_SHOW").Tables(0)
    End Function
    ''' <summary>
    ''' Builds nine parameters, the last an output that brings back the new TreeID.
    ''' </summary>
    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean

        Dim ps As SqlParameter() = New SqlParameter(8) {}
        ' FeeSortID comes from the instance, not from the row.
        ps(0) = New SqlParameter("@FeeSortID", SqlDbType.Int, 4, ParameterDirection.Input, False, CByte(10), CByte(0), "", DataRowVersion.Proposed, _feeSortId)
        ps(1) = New SqlParameter("@TreeCode", SqlDbType.VarChar, 100, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, row(ColTreeCode))
        ps(2) = New SqlParameter("@UserCode", SqlDbType.VarChar, 50, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, row(ColUserCode))
        ps(3) = New SqlParameter("@Name", SqlDbType.VarChar, 50, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, row(ColName))
        ps(4) = New SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, row(ColUnit))
        ps(5) = New SqlParameter("@CalBase", SqlDbType.VarChar, 200, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, row(ColCalBase))
        ps(6) = New SqlParameter("@Fee", SqlDbType.Decimal, 9, ParameterDirection.Input, False, CByte(18), CByte(4), "", DataRowVersion.Proposed, row(ColFee))
        ps(7) = New SqlParameter("@IsShow", SqlDbType.Bit, 1, ParameterDirection.Input, False, CByte(3), CByte(0), "", DataRowVersion.Proposed, row(ColIsShow))
        ps(8) = New SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Output, False, CByte(10), CByte(0), "", DataRowVersion.Proposed, DBNull.Value)
        Dim result As Boolean
        result = SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, _
                                  "[dbo].[PR_ItemFetchFee_Insert]", _
                                  ps) >= 1

        ' With _refresh set, any UpdateRow call during this write-back returns True without
        ' touching the database; AcceptChanges then marks the row Unchanged so it no longer counts
        ' as Added.
        If result Then
            '加入树形标识
            _refresh = True
            row.BeginEdit()
            row(ColTreeID) = ps(ps.Length - 1).Value
            row.EndEdit()
            row.AcceptChanges()
            _refresh = False
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns success at once while InsertRow is writing back a TreeID.
    ''' </summary>
    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        If _refresh Then
            Return True
        End If
        ' Sends every editable column keyed by TreeID; the row's fee sort is not changed by this
        ' call.
        Dim ps As SqlParameter() = New SqlParameter(7) {}
        ps(0) = New SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, False, CByte(10), CByte(0), "", DataRowVersion.Proposed, row(ColTreeID))
        ps(1) = New SqlParameter("@TreeCode", SqlDbType.VarChar, 100, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, row(ColTreeCode))
        ps(2) = New SqlParameter("@UserCode", SqlDbType.VarChar, 50, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, row(ColUserCode))
        ps(3) = New SqlParameter("@Name", SqlDbType.VarChar, 50, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, row(ColName))
        ps(4) = New SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, row(ColUnit))
        ps(5) = New SqlParameter("@CalBase", SqlDbType.VarChar, 200, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, row(ColCalBase))
        ps(6) = New SqlParameter("@Fee", SqlDbType.Decimal, 9, ParameterDirection.Input, False, CByte(18), CByte(4), "", DataRowVersion.Proposed, row(ColFee))
        ps(7) = New SqlParameter("@IsShow", SqlDbType.Bit, 1, ParameterDirection.Input, False, CByte(3), CByte(0), "", DataRowVersion.Proposed, row(ColIsShow))
        Return SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, _
                                  "[dbo].[PR_ItemFetchFee_Update]", _
                                  ps) >= 1
    End Function

    ''' <summary>
    ''' A deleted row's current values cannot be read, so TreeID comes from its Original version.
    ''' </summary>
    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean

        Dim ps As SqlParameter() = New SqlParameter(0) {}
        ps(0) = New SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, False, CByte(10), CByte(0), "", DataRowVersion.Proposed, row(ColTreeID, DataRowVersion.Original))

        Return SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, _
                                  "[dbo].[PR_ItemFetchFee_Delete]", _
                                  ps) >= 1

    End Function
End Class
