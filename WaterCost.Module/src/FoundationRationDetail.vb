Imports System.Collections.Specialized
Imports System.Data.SqlClient

''' <summary>
''' Resource lines (定额组成) of one ration within one ration library, keyed by a database id. The view
''' is filtered to the ration code.
''' </summary>
Public Class FoundationRationDetail
    Inherits DetailTableBase

    ''' <summary>
    ''' These are the column positions in the table PR_FoundationRationDetail_SelectAll returns.
    ''' </summary>
    Public Const ColRationCode As Integer = 0
    Public Const ColID As Integer = 1
    Public Const ColDetailCode As Integer = 2
    Public Const ColName As Integer = 3
    Public Const ColUnit As Integer = 4
    Public Const ColAmount As Integer = 5
    Public Const ColTeam As Integer = 6
    Public Const ColGljType As Integer = 7

    Dim m_set As DataSet
    Dim m_ration As Object
    Dim m_RationCode As Object

    ''' <summary>
    ''' Shared by all instances, and read from the database only on first use.
    ''' </summary>
    Private Shared m_Teams As StringCollection
    ''' <summary>
    ''' The team names in use, read once; the page adds new ones to it.
    ''' </summary>
    Public Shared ReadOnly Property Teams() As StringCollection
        Get
            ' Once filled, the list isn't reloaded, so names added to the database elsewhere
            ' appear only in a new process. The reader is closed in Finally even if a read fails.
            If m_Teams Is Nothing Then
                m_Teams = New StringCollection
                Dim reader As SqlDataReader = SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FoundationRationDetail_GetTeams]")
                Try
                    While reader.Read
                        m_Teams.Add(reader.GetString(0))
                    End While
                Finally
                    reader.Close()
                End Try
            End If
            Return m_Teams
        End Get
    End Property

    ''' <summary>
    ''' The owning ration's code.
    ''' </summary>
    Public Overrides ReadOnly Property GljCode() As Object
        Get
            Return m_RationCode
        End Get
    End Property

    Sub New(ByVal ration As Object, ByVal gljCode As Object)
        ' Tells the base class which columns hold a line's code and its owning ration's code.
        ' These are set before ReLoad runs.
        m_ColDetailCode = ColDetailCode
        m_ColGljCode = ColRationCode
        m_ration = ration
        m_RationCode = gljCode
        ReLoad()
    End Sub

    Public Overrides Sub ReLoad()
        ' Loads the lines for this library and this ration code.
        m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FoundationRationDetail_SelectAll]", _
            New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_ration), _
            New SqlParameter("@RationCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, m_RationCode))
        ' After SetTable the view filter is set, with quotes in the code doubled, so a code A'1
        ' gives RationCode='A''1'.
        SetTable(m_set.Tables(0))
        ' Lines moved to another ration leave the view.
        m_dataTable.DefaultView.RowFilter = "RationCode='" & m_RationCode.ToString.Replace("'", "''") & "'"
    End Sub

    ''' <summary>
    ''' The id stays empty until InsertRow reads it back from the database.
    ''' </summary>
    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
        ' A new line is tied to the ration this instance shows, so it passes the view filter.
        ' DetailCode stays empty until it is entered.
        Dim row As DataRow = m_dataTable.NewRow
        row(ColRationCode) = m_RationCode
        row(ColName) = ""
        row(ColUnit) = ""
        row(ColAmount) = 0D
        row(ColTeam) = ""
        row(ColGljType) = 0
        Return row
    End Function

    Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
        ' Builds a label for messages, so code 0101 gives 代号"0101".
        Return "代号""" & row(ColDetailCode).ToString & """"
    End Function

    Public Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
        Get
            Return m_set
        End Get
    End Property

    Private Function RowParams(ByVal row As DataRow, ByVal idDirection As ParameterDirection) As SqlParameter()
        ' @ID is Output on insert and Input on update. The library id comes from the field, but
        ' the ration code comes from the row, so a line whose code is edited is saved under that
        ' ration and leaves the filtered view.
        Return New SqlParameter() {New SqlParameter("@ID", SqlDbType.Int, 4, idDirection, False, 10, 0, "", DataRowVersion.Proposed, row(ColID)), _
            New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_ration), _
            New SqlParameter("@RationCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColRationCode)), _
            New SqlParameter("@DetailCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColDetailCode)), _
            New SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColUnit)), _
            New SqlParameter("@Amount", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row(ColAmount)), _
            New SqlParameter("@Team", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColTeam)), _
            New SqlParameter("@GljType", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(ColGljType))}
    End Function

    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        Dim ps As SqlParameter() = RowParams(row, ParameterDirection.Output)
        ' A zero row count returns False and leaves ID empty.
        If SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FoundationRationDetail_Insert]", ps) < 1 Then Return False
        ' Stores the new id, so later updates and deletes can find the row.
        row(ColID) = ps(0).Value
        Return True
    End Function

    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FoundationRationDetail_Update]", _
            RowParams(row, ParameterDirection.Input)) >= 1
    End Function

    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        ' Uses the Original ID, so a row already marked deleted can still be read.
        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FoundationRationDetail_Delete]", _
            New SqlParameter("@ID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(ColID, DataRowVersion.Original))) >= 1
    End Function
End Class
