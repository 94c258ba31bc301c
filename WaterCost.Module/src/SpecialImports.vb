Imports System.Data.SqlClient
Imports System.Text

''' <summary>
''' 导入带自增键的表: the rows read from another project are inserted into this one inside the
''' caller's transaction. Identity keys get new values and the child rows follow them.
''' </summary>
Public Class SpecialImports

    ''' <summary>
    ''' view: ItemFetchFeeSort rows, their ItemFetchFee rows through the relation "RItemFetchFee".
    ''' Returns the number of fee sorts imported.
    ''' </summary>
    Public Shared Function ImportFetchFeeRows(ByVal tr As SqlTransaction, ByVal view As DataView) As Integer
        Dim count As Integer = 0
        For Each rv As DataRowView In view
            Dim sortId As Object = InsertRow(tr, "ItemFetchFeeSort", rv.Row, "FeeSortID", Nothing)
            For Each fee As DataRow In rv.Row.GetChildRows("RItemFetchFee")
                InsertRow(tr, "ItemFetchFee", fee, "TreeID", New Object() {"FeeSortID", sortId})
            Next
            count += 1
        Next
        Return count
    End Function

    ''' <summary>
    ''' ds: ProjPrice, ProjPriceAndRation, ProjRation, ProjRationDetail; view: the ProjPrice rows.
    ''' The prices and rations get new ids and belong to the current user; a ration shared by
    ''' imported prices stays shared.
    ''' </summary>
    Public Shared Function ImportPriceRows(ByVal tr As SqlTransaction, ByVal ds As DataSet, ByVal view As DataView) As Integer
        Dim count As Integer = 0
        Dim user As Object = FoundationConnstr.UserName
        Dim newRations As New Hashtable
        For Each rv As DataRowView In view
            Dim newPrice As Object = InsertRow(tr, "ProjPrice", rv.Row, "PriceID", New Object() {"UserName", user})
            For Each link As DataRow In ds.Tables(1).Select("PriceID=" & rv("PriceID").ToString)
                Dim oldRation As String = link("RationID").ToString
                If Not newRations.ContainsKey(oldRation) Then
                    Dim rations() As DataRow = ds.Tables(2).Select("RationID=" & oldRation)
                    If rations.Length = 0 Then Continue For
                    newRations(oldRation) = InsertRow(tr, "ProjRation", rations(0), "RationID", New Object() {"UserName", user})
                    For Each detail As DataRow In ds.Tables(3).Select("RationID=" & oldRation)
                        InsertRow(tr, "ProjRationDetail", detail, "GljID", New Object() {"RationID", newRations(oldRation)})
                    Next
                End If
                InsertRow(tr, "ProjPriceAndRation", link, Nothing, New Object() {"PriceID", newPrice, "RationID", newRations(oldRation)})
            Next
            count += 1
        Next
        Return count
    End Function

    ''' <summary>
    ''' view: ProjSemiPrice rows; rations through "RProjSemiPrice", details through "RProjSemiRation".
    ''' A price code already in this project is left as it is.
    ''' </summary>
    Public Shared Function ImportSemiPriceRows(ByVal tr As SqlTransaction, ByVal view As DataView) As Integer
        Dim count As Integer = 0
        For Each rv As DataRowView In view
            If CInt(SqlHelper.ExecuteScalar(tr, CommandType.Text, "SELECT COUNT(*) FROM DBO.ProjSemiPrice WHERE PriceCode=@PriceCode", _
                New SqlParameter("@PriceCode", rv("PriceCode")))) > 0 Then Continue For
            InsertRow(tr, "ProjSemiPrice", rv.Row, Nothing, Nothing)
            For Each ration As DataRow In rv.Row.GetChildRows("RProjSemiPrice")
                Dim newRation As Object = InsertRow(tr, "ProjSemiRation", ration, "RationID", Nothing)
                For Each detail As DataRow In ration.GetChildRows("RProjSemiRation")
                    InsertRow(tr, "ProjSemiRationDetail", detail, "GljID", New Object() {"RationID", newRation})
                Next
            Next
            count += 1
        Next
        Return count
    End Function

    ''' <summary>
    ''' Inserts the row's columns except identityCol; given holds name, value pairs used
    ''' instead of the row's values. Returns the new identity (DBNull when the table has none).
    ''' </summary>
    Private Shared Function InsertRow(ByVal tr As SqlTransaction, ByVal table As String, ByVal row As DataRow, ByVal identityCol As String, ByVal given() As Object) As Object
        Dim cols As New StringBuilder, vals As New StringBuilder, ps As New ArrayList
        For Each col As DataColumn In row.Table.Columns
            If String.Compare(col.ColumnName, identityCol, True) = 0 Then Continue For
            Dim value As Object = row(col)
            If given IsNot Nothing Then
                For i As Integer = 0 To given.Length - 2 Step 2
                    If String.Compare(col.ColumnName, CStr(given(i)), True) = 0 Then value = given(i + 1)
                Next
            End If
            If ps.Count > 0 Then
                cols.Append(", ")
                vals.Append(", ")
            End If
            cols.Append("[" & col.ColumnName & "]")
            vals.Append("@P" & ps.Count)
            ps.Add(New SqlParameter("@P" & ps.Count, value))
        Next
        Dim id As New SqlParameter("@ID", SqlDbType.Int)
        id.Direction = ParameterDirection.Output
        ps.Add(id)
        SqlHelper.ExecuteNonQuery(tr, CommandType.Text, _
            String.Format("INSERT INTO DBO.{0} ({1}) VALUES ({2}) SELECT @ID = SCOPE_IDENTITY()", table, cols, vals), _
            CType(ps.ToArray(GetType(SqlParameter)), SqlParameter()))
        Return id.Value
    End Function
End Class
