Imports System.Data.SqlClient
''' <summary>
''' 费用定额
''' </summary>
''' <remarks></remarks>
Public Class FSDPara
    ''' <summary>
    ''' Writes one value under its key through the update procedure with precision 18, scale 4. The
    ''' affected-row count is discarded.
    ''' </summary>
    Public Shared Sub SaveToDB(ByVal conn As SqlConnection, ByVal key As String, ByVal value As Decimal)


        SqlHelper.ExecuteNonQuery(conn, CommandType.StoredProcedure, "[dbo].[PR_PriceMaterialFSD_Update]", _
            New SqlParameter("@Key_D", SqlDbType.VarChar, 15, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, key), _
            New SqlParameter("@Numb", SqlDbType.Decimal, 10, ParameterDirection.Input, False, CByte(18), CByte(4), "", DataRowVersion.Proposed, value))

    End Sub
    ''' <summary>
    ''' Returns every PRICEMATERIALFSD row whose KEY_D starts with the given two characters. A
    ''' Nothing prefix is sent as an empty string, not as DBNull.
    ''' </summary>
    Public Shared Function GetKeyList(ByVal conn As SqlConnection, ByVal PreKey As String) As DataTable
        Return SqlHelper.ExecuteDataset(conn, CommandType.Text, "SELECT * FROM DBO.PRICEMATERIALFSD WHERE LEFT(KEY_D, 2)=@PreKey", New SqlParameter("@PreKey", If(PreKey, ""))).Tables(0)
    End Function

End Class
