Imports System.Data.SqlClient

Public Class ControlTrigger
    ''' <summary>
    ''' Runs one ALTER TABLE statement per name, in array order, on the caller's transaction; an
    ''' empty array runs nothing.
    ''' </summary>
    Public Shared Sub DisableTrigger(ByVal TableNames() As String, ByVal tr As SqlTransaction)
        For i As Integer = 0 To TableNames.Length - 1
            SqlHelper.ExecuteNonQuery(tr, CommandType.Text, String.Format("ALTER TABLE {0} DISABLE TRIGGER ALL", TableNames(i)))
        Next
    End Sub
    ''' <summary>
    ''' Same loop as DisableTrigger but with ENABLE, so the re-enable commits or rolls back together
    ''' with the rest of that transaction.
    ''' </summary>
    Public Shared Sub EnableTrigger(ByVal TableNames() As String, ByVal tr As SqlTransaction)
        For i As Integer = 0 To TableNames.Length - 1
            SqlHelper.ExecuteNonQuery(tr, CommandType.Text, String.Format("ALTER TABLE {0} ENABLE TRIGGER ALL", TableNames(i)))
        Next
    End Sub
End Class
