' Keeps a thirteen-column price list in a DataTable and writes its rows back to the database
' through stored procedures on one SqlConnection. Each ReLoad first runs three scripts kept in
' resource.items, then runs the select, binds the result and sorts the default view. InsertRow
' fills in the generated id and accepts the row, so later deletes see the database id as the
' original value. UpdateRow derives one name column from the others before saving. The shared
' helpers work on the connection the caller passes in.
Imports System.Data.SqlClient

Public Class PriceTime
    Inherits TableBase
    Dim _conn As SqlConnection

    Dim _set As DataSet
    Sub New(ByVal conn As SqlConnection)
        _conn = conn
        ReLoad()
    End Sub
    ''' <summary>
    ''' The select runs after the insert and update scripts, so rows they add or change show up
    ''' in this ReLoad.
    ''' </summary>
    Public Overrides Sub ReLoad()
        ' The three scripts are read from resource.items by key and run before every load,
        ' including the first one from the constructor.
        SqlHelper.ExecuteNonQuery(_conn, CommandType.Text, resource.items("PriceTime_AddCol"))
        SqlHelper.ExecuteNonQuery(_conn, CommandType.Text, resource.items("PriceTime_insert"))

        SqlHelper.ExecuteNonQuery(_conn, CommandType.Text, resource.items("PriceTime_update"))
        _set = SqlHelper.ExecuteDataset(_conn, CommandType.Text, resource.items("PriceTime_selectAll"))

        SetTable(_set.Tables(0))
        ' Only the default view is sorted; the rows in the table keep the order the select
        ' returned.
        m_dataTable.DefaultView.Sort = "SmallOrderId ASC"

    End Sub
    Public Overrides Function GetNextEmptyRow() As DataRow
        Dim row As DataRow = m_dataTable.NewRow
        ' Text columns start empty and the four decimal columns start at zero. Column 11 (GljSort)
        ' starts at 1 and the memo starts empty.
        row(0) = 0  '  id
        row(1) = 0   ' SmallOrderID
        row(2) = ""
        row(3) = ""
        row(4) = ""
        row(5) = ""
        row(6) = ""
        row(7) = Decimal.Zero
        row(8) = Decimal.Zero
        row(9) = Decimal.Zero
        row(10) = Decimal.Zero
        row(11) = Decimal.One
        row(12) = ""
        Return row
    End Function
    Public Overrides Function GetPrimaryKey(ByVal row As DataRow) As String
        ' Every row gets the same empty text, so this key cannot tell one row from another.
        Return ""
    End Function

    Public Shared Function GetGljList(ByVal conn As SqlConnection, ByVal onlyUsed As Boolean) As DataTable
        If onlyUsed Then
            ' onlyUsed picks which procedure runs; in both cases only the first result table is
            ' returned.
            Return SqlHelper.ExecuteDataset(conn, CommandType.StoredProcedure, "[dbo].[PR_PriceTime_SelectUsedGlj]").Tables(0)
        Else
            Return SqlHelper.ExecuteDataset(conn, CommandType.StoredProcedure, "[dbo].[PR_PriceTime_SelectGlj]").Tables(0)
        End If
    End Function
    ''' <summary>
    ''' Any exception from the script is passed on to the caller, so a failed recompute is not
    ''' taken for a successful one.
    ''' </summary>
    Public Shared Sub ComputeAllPrice(ByVal conn As SqlConnection)
        Try
            ' Uses the connection passed in, not one held by an instance.
            SqlHelper.ExecuteNonQuery(conn, CommandType.Text, resource.items("update_All"))
        Catch ex As Exception
            Throw
        End Try

    End Sub


    Dim _NowRefresh As Boolean
    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        ' The thirteenth parameter, @GljID, is an output that receives the generated id.
        ' @AdjustNum keeps four decimal places and the other decimals keep two. @Price, @AdjustNum
        ' and @TimePrice read columns 7, 8 and 9.
        Dim para() As SqlParameter = New SqlParameter(12) {New SqlParameter("@GljSort", SqlDbType.Int, 4, ParameterDirection.Input, False, CType((10), Byte), CType((0), Byte), String.Empty, DataRowVersion.Proposed, row(ColGljSort)), New SqlParameter("@SmallOrderID", SqlDbType.Int, 4, ParameterDirection.Input, False, CType((10), Byte), CType((0), Byte), String.Empty, DataRowVersion.Proposed, row(1)), New SqlParameter("@Code", SqlDbType.VarChar, 50, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Proposed, row(2)), New SqlParameter("@Name", SqlDbType.VarChar, 50, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Proposed, row(3)), New SqlParameter("@GGName", SqlDbType.VarChar, 200, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Proposed, row(4)), New SqlParameter("@GGNumeric", SqlDbType.VarChar, 200, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Proposed, row(5)), New SqlParameter("@Memo", SqlDbType.VarChar, 200, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Proposed, row.Item(ColGljMemo)), New SqlParameter("@Unit", SqlDbType.VarChar, 50, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Proposed, row(6)), New SqlParameter("@Price", SqlDbType.Decimal, 9, ParameterDirection.Input, False, CType(18, Byte), CType(2, Byte), String.Empty, DataRowVersion.Proposed, row.Item(7)), New SqlParameter("@TimePrice", SqlDbType.Decimal, 9, ParameterDirection.Input, False, CType(18, Byte), CType(2, Byte), String.Empty, DataRowVersion.Proposed, row.Item(9)), New SqlParameter("@Amount", SqlDbType.Decimal, 9, ParameterDirection.Input, False, CType(18, Byte), CType(2, Byte), String.Empty, DataRowVersion.Proposed, row.Item(ColAmount)), New SqlParameter("@AdjustNum", SqlDbType.Decimal, 9, ParameterDirection.Input, False, CType(18, Byte), CType(4, Byte), String.Empty, DataRowVersion.Proposed, row.Item(8)), New SqlParameter("@GljID", SqlDbType.Int, 4, ParameterDirection.Output, False, CType(10, Byte), CType(0, Byte), String.Empty, DataRowVersion.Proposed, row.Item(0))}
        _NowRefresh = SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceTime_Insert]", para) >= 1
        If _NowRefresh Then

            row(0) = para(para.Length - 1).Value  '更新自增ｉｄ
            ' AcceptChanges makes the new id the row's original value. DeleteRow reads the
            ' original id, so without this step a later delete of the row would not pass the
            ' database id.
            row.EndEdit()
            row.AcceptChanges()
            _NowRefresh = False
            ' The row is reopened for editing and SmallOrderID is set equal to the new id; for
            ' example, an id of 57 gives a SmallOrderID of 57. This change is not sent by the
            ' insert that just ran.
            row.BeginEdit()
            row(1) = row(0)
            Return True
        End If
        Return False
    End Function
    Private _NowRefrehsUpdate As Boolean = True
    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        If _NowRefresh Then

            Return True
        End If
        If _NowRefrehsUpdate Then
            _NowRefrehsUpdate = False
            Select Case ItemProperty.m_ItemType_ADll
                Case 2
                    ' In case 2 the name becomes GGName, a space, then GGNumeric, so Pipe and
                    ' DN100 give "Pipe DN100". CStr throws if either value is NULL.
                    row(ColName) = CStr(row(ColGGName)) & " " & CStr(row(ColGGNumeric))
                Case Else

                    ' In any other case GGName is simply a copy of Name.
                    row(ColGGName) = row(ColName)

            End Select
            ' EndEdit commits the derived name before the parameters below read the row.
            row.EndEdit()
        End If
        _NowRefrehsUpdate = True
        ' The current GljId identifies the stored row. The other twelve parameters carry the row's
        ' current values with the same types as in InsertRow.
        Dim para() As SqlParameter = New SqlParameter(12) {New SqlParameter("@GljID", SqlDbType.Int, 4, ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), String.Empty, DataRowVersion.Proposed, row.Item(0)), New SqlParameter("@GljSort", SqlDbType.Int, 4, ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), String.Empty, DataRowVersion.Proposed, row(ColGljSort)), New SqlParameter("@SmallOrderID", SqlDbType.Int, 4, ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), String.Empty, DataRowVersion.Proposed, row(1)), New SqlParameter("@Code", SqlDbType.VarChar, 50, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Proposed, row(2)), New SqlParameter("@Memo", SqlDbType.VarChar, 200, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Proposed, row.Item(ColGljMemo)), New SqlParameter("@GGName", SqlDbType.VarChar, 200, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Proposed, row(4)), New SqlParameter("@GGNumeric", SqlDbType.VarChar, 200, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Proposed, row(5)), New SqlParameter("@Name", SqlDbType.VarChar, 50, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Proposed, row(3)), New SqlParameter("@Unit", SqlDbType.VarChar, 50, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Proposed, row(6)), New SqlParameter("@Price", SqlDbType.Decimal, 9, ParameterDirection.Input, False, CType(18, Byte), CType(2, Byte), String.Empty, DataRowVersion.Proposed, row.Item(7)), New SqlParameter("@TimePrice", SqlDbType.Decimal, 9, ParameterDirection.Input, False, CType(18, Byte), CType(2, Byte), String.Empty, DataRowVersion.Proposed, row.Item(9)), New SqlParameter("@AdjustNum", SqlDbType.Decimal, 9, ParameterDirection.Input, False, CType(18, Byte), CType(4, Byte), String.Empty, DataRowVersion.Proposed, row.Item(8)), New SqlParameter("@Amount", SqlDbType.Decimal, 9, ParameterDirection.Input, False, CType(18, Byte), CType(2, Byte), String.Empty, DataRowVersion.Proposed, row.Item(ColAmount))}
        Return SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceTime_Update]", para) >= 1
    End Function

    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        ' Deletes by the id the row held when it was last accepted.
        Dim para() As SqlParameter = New SqlParameter(0) {New SqlParameter("@GljID", SqlDbType.Int, 4, ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), String.Empty, DataRowVersion.Proposed, row.Item(0, DataRowVersion.Original))}
        Return SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceTime_Delete]", para) >= 1
    End Function

    Public Const ColGljId As Integer = 0
    Public Const ColSmallOrderId As Integer = 1
    Public Const ColCode As Integer = 2
    Public Const ColName As Integer = 3
    Public Const ColGGName As Integer = 4
    Public Const ColGGNumeric As Integer = 5
    Public Const ColUnit As Integer = 6
    Public Const ColPrice As Integer = 7
    Public Const ColAdjustNum As Integer = 8
    Public Const ColTimePrice As Integer = 9
    Public Const ColAmount As Integer = 10
    Public Const ColGljSort As Integer = 11
    Public Const ColGljMemo As Integer = 12
    ''' <summary>
    ''' An empty entry comes first, then one header for each column in column order. Name and GGName
    ''' share the header 名称.
    ''' </summary>
    Public Const Captions As String = "|GljId|SmallOrder|代号|名称|名称|规格型号|单位|预算单价|系数|计日工单价|数量|类型|备注"
    Public Overrides ReadOnly Property ModuleSet() As DataSet
        Get
            Return _set
        End Get
    End Property

End Class
