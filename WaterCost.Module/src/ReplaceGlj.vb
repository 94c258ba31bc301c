Imports System.Data.SqlClient

''' <summary>
''' Rations inserted from another ration library (RationDlg): their lines are copied from the
''' foundation with each resource code replaced by one of this project's resources. The queued
''' rations and the chosen replacements go to #ReplaceRation and #ReplaceGlj on the transaction's
''' connection, which PR_(Semi)InsertRationDetail_Replaced read; Close drops them. Replacements can
''' be kept in WaterCostFoundation..GljTranslation and are then proposed the next time.
''' </summary>
Public Class ReplaceGlj
    Private _Tran As SqlTransaction
    Private _RationSort As Object
    Private _Count As Integer
    Private _Table As DataTable

    ''' <summary>
    ''' rationSort is the project's ration library, the one replacements are taken for.
    ''' </summary>
    Public Sub New(ByVal tran As SqlTransaction, ByVal rationSort As Object)
        _Tran = tran
        _RationSort = rationSort
        ' Sent without parameters, so it runs as a batch and the tables outlive the call.
        SqlHelper.ExecuteNonQuery(tran, CommandType.Text, _
            "CREATE TABLE #ReplaceRation (RationID int NOT NULL, RationSort int NOT NULL, RationCode varchar(20) NOT NULL) " & _
            "CREATE TABLE #ReplaceGlj (RationSort int NOT NULL, OldCode varchar(20) NOT NULL, NewCode varchar(20) NOT NULL, " & _
            "Rate decimal(18,4) NULL, GljType int NULL)")
    End Sub

    Public ReadOnly Property Transaction() As SqlTransaction
        Get
            Return _Tran
        End Get
    End Property

    ''' <summary>
    ''' True once a ration has been queued.
    ''' </summary>
    Public ReadOnly Property HaveDetail() As Boolean
        Get
            Return _Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Queues a ration already inserted (rationId) whose lines are those of rationCode in library
    ''' rationSort.
    ''' </summary>
    Public Sub InserNeedReplace(ByVal rationId As Object, ByVal rationSort As Object, ByVal rationCode As Object)
        SqlHelper.ExecuteNonQuery(_Tran, CommandType.Text, _
            "INSERT #ReplaceRation (RationID, RationSort, RationCode) VALUES (@RationID, @RationSort, @RationCode)", _
            New SqlParameter("@RationID", rationId), New SqlParameter("@RationSort", rationSort), _
            New SqlParameter("@RationCode", rationCode))
        _Count += 1
    End Sub

    ''' <summary>
    ''' One row per resource code of the queued rations: RationSort, OldCode, OldName, OldUnit,
    ''' NewCode, NewName, NewUnit, Rate, GljTypeNew; the New columns and Rate hold the saved
    ''' replacement, if any. SaveDetail uses the rows left in this table.
    ''' </summary>
    Public Function GetReplaceTable() As DataTable
        _Table = SqlHelper.ExecuteDataset(_Tran, CommandType.StoredProcedure, "dbo.PR_ReplaceGlj_Select", _
            New SqlParameter("@RationSort", _RationSort)).Tables(0)
        Return _Table
    End Function

    ''' <summary>
    ''' The lines with this code are not copied.
    ''' </summary>
    Public Sub DeleteDetail(ByVal row As DataRow)
        _Table.Rows.Remove(row)
    End Sub

    ''' <summary>
    ''' Forgets the saved replacement of the row's code; the row keeps its current pick.
    ''' </summary>
    Public Sub DeleteDetailFoundation(ByVal row As DataRow)
        SqlHelper.ExecuteNonQuery(_Tran, CommandType.Text, _
            "DELETE WATERCOSTFOUNDATION.dbo.GljTranslation WHERE RationSortFrom = @RationSortFrom AND GljCodeFrom = @GljCodeFrom AND RationSortTo = @RationSortTo", _
            New SqlParameter("@RationSortFrom", row(0)), New SqlParameter("@GljCodeFrom", row(1)), _
            New SqlParameter("@RationSortTo", _RationSort))
    End Sub

    ''' <summary>
    ''' Writes the lines of the queued rations with the replacements of the table, into
    ''' ProjSemiRationDetail when isSemi, else ProjRationDetail; saveMap keeps the replacements.
    ''' </summary>
    Public Sub SaveDetail(ByVal isSemi As Boolean, ByVal saveMap As Boolean)
        For Each row As DataRow In _Table.Rows
            SqlHelper.ExecuteNonQuery(_Tran, CommandType.Text, _
                "INSERT #ReplaceGlj (RationSort, OldCode, NewCode, Rate, GljType) VALUES (@RationSort, @OldCode, @NewCode, @Rate, @GljType)", _
                New SqlParameter("@RationSort", row(0)), New SqlParameter("@OldCode", row(1)), New SqlParameter("@NewCode", row(4)), _
                New SqlParameter("@Rate", row(7)), New SqlParameter("@GljType", row(8)))
        Next
        If isSemi Then
            ProjSemiRation.InsertReplacedDetail(_Tran)
        Else
            ProjRation.InsertReplacedDetail(_Tran)
        End If
        If saveMap Then
            SqlHelper.ExecuteNonQuery(_Tran, CommandType.StoredProcedure, "dbo.PR_ReplaceGlj_SaveMap", _
                New SqlParameter("@RationSort", _RationSort))
        End If
    End Sub

    ''' <summary>
    ''' Drops the staging tables; call it before the transaction ends.
    ''' </summary>
    Public Sub Close()
        SqlHelper.ExecuteNonQuery(_Tran, CommandType.Text, "DROP TABLE #ReplaceRation DROP TABLE #ReplaceGlj")
    End Sub
End Class
