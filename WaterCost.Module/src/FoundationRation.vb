' Loads and edits the ration rows of one ration sort through stored procedures, and exposes them
' as a DataTable. The constructor stores the sort and tree id, then calls ReLoad. ReLoad fills
' m_set, passes its first table to SetTable and rebuilds the shared NumberSorts list.
' GetNextEmptyRow builds new rows. InsertRow, UpdateRow and DeleteRow each write one row back and
' return True when at least one database row is affected. Shared helpers query codes, units and
' lists without needing an instance.
Imports CommonCSharp
Imports System.Data.SqlClient
Public Class FoundationRation
    Inherits ItemTableBase

    Private m_ration As Object
    ''' <summary>
    ''' Tree id copied into each new row by GetNextEmptyRow; the TreeId property lets callers change
    ''' it without reloading.
    ''' </summary>
    Private m_treeId As Object
    Private m_set As DataSet

    ''' <summary>
    ''' Column positions in the loaded table. GetNextEmptyRow fills columns by these indexes, and
    ''' the write methods read the same positions as row(0) to row(5), so the procedure's column
    ''' order must match them.
    ''' </summary>
    Public Const ColTreeId As Integer = 0
    Public Const ColRationCode As Integer = 1
    Public Const ColName As Integer = 2
    Public Const ColUnit As Integer = 3
    Public Const ColNumberSort As Integer = 4
    Public Const ColNumber As Integer = 5
    Public Const Colspell As Integer = 6
    ''' <summary>
    ''' Shared by every instance. Each ReLoad replaces it, and it stays Nothing until the first
    ''' instance has loaded.
    ''' </summary>
    Private Shared m_NumberSorts As Collections.Specialized.StringCollection

    Public Overrides Property TreeId() As Object
        Get
            Return Me.m_treeId
        End Get
        Set(ByVal Value As Object)
            Me.m_treeId = Value
        End Set
    End Property

    Public Sub New(ByVal ration As Object, ByVal treeId As Object)
        ' Points the m_ColGljCode, m_ColName and m_ColTreeId fields at this table's layout before
        ' ReLoad passes the table on.
        m_ColGljCode = ColRationCode
        m_ColName = ColName
        m_ColTreeId = ColTreeId

        m_ration = ration
        m_treeId = treeId

        ' Loading happens during construction, so creating an instance queries the database at
        ' once and throws if that query fails.
        ReLoad()
    End Sub

    Public Overrides Sub ReLoad()
        ' Only @RationSort filters this load; m_treeId is not sent, so the table can hold rows
        ' from every tree in the sort.
        Me.m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FoundationRation_SelectAll]", _
           New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", DataRowVersion.Proposed, m_ration))

        SetTable(Me.m_set.Tables(0))
        ' A fresh collection is built before reading, so rows are never appended to the previous
        ' list.
        m_NumberSorts = New Collections.Specialized.StringCollection
        Dim sdr As SqlDataReader

        Try
            sdr = SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FoundationRation_GetNumberSort]")
            While sdr.Read
                m_NumberSorts.Add(sdr.GetString(0))
            End While
        Finally
            ' sdr is still Nothing if ExecuteReader threw, and this check keeps Finally from
            ' raising a second error that would hide the first one.
            If Not sdr Is Nothing Then sdr.Close()
        End Try
    End Sub

    Public Shared Function GetRationList(ByVal rationSort As Object, ByVal treeId As Object) As DataTable
        Dim tb As DataTable

        Try
            tb = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMaterialCalTemplet_SelectAllWCalSortIDLogic]", _
                New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", DataRowVersion.Proposed, rationSort), _
                New SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", DataRowVersion.Proposed, treeId)).Tables(0)
        Catch ex As Exception
        End Try


        Return tb
    End Function

    ''' <summary>
    ''' Returns the lowest ration code of the tree in string order. When the tree has no rows,
    ''' ExecuteScalar gives Nothing or DBNull, and the method returns an empty string.
    ''' </summary>
    Public Shared Function GetFirstCode(ByVal treeid As Object) As String
        Dim obj As Object = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, _
        CommandType.Text, "SELECT top 1 rationcode from foundationration where treeid = @TreeID order by rationcode", _
        New SqlParameter("@TreeID", treeid))
        If obj Is Nothing OrElse obj Is DBNull.Value Then
            Return ""
        End If
        Return obj.ToString
    End Function

    Public Shared Function GetUnitsList() As Collections.Specialized.StringCollection
        Dim sdr As SqlDataReader
        Dim lst As New Collections.Specialized.StringCollection

        Try

            ' DISTINCT returns each unit once; GetString(0) throws if a unit is NULL.
            sdr = SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, CommandType.Text, _
                "SELECT DISTINCT(UNIT) FROM WATERCOSTFOUNDATION..FOUNDATIONRATION")
            While sdr.Read
                lst.Add(sdr.GetString(0))
            End While

        Finally
            If Not sdr Is Nothing Then sdr.Close()
        End Try
        Return lst
    End Function

    ''' <summary>
    ''' Runs the given command text against the foundation connection; exceptions reach the caller.
    ''' </summary>
    Public Shared Sub UPDATEbtn(ByVal SQL As String)
        Try
            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, _
             SQL)
        Finally

        End Try
    End Sub


    ''' <summary>
    ''' NewRow creates a detached row with the table's schema, and it is not added to m_dataTable
    ''' here. Defaults are the current tree id, empty strings, and 0 for the number.
    ''' </summary>
    Public Overrides Function GetNextEmptyRow() As DataRow
        Dim r As DataRow = m_dataTable.NewRow
        r(ColTreeId) = m_treeId
        r(ColRationCode) = ""
        r(ColName) = ""
        r(ColUnit) = ""
        r(ColNumberSort) = ""
        r(ColNumber) = 0
        r(Colspell) = ""

        Return r
    End Function

    Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
        ' Key text is a fixed label followed by the ration code in double quotes, for example code
        ' A-01 gives the label then "A-01".
        Return "定额编号""" & row(1).ToString & """"
    End Function

    Public Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
        Get
            Return Me.m_set
        End Get
    End Property

    ''' <summary>
    ''' Uses the Original version of the ration code, so the delete finds the stored row even if the
    ''' code was edited before deletion.
    ''' </summary>
    Protected Overrides Function DeleteRow(ByVal row As DataRow) As Boolean
        Dim prams() As SqlParameter = { _
            New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", DataRowVersion.Proposed, m_ration) _
            , New SqlParameter("@RationCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(1, Data.DataRowVersion.Original)) _
            }
        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FoundationRation_Delete]", prams) >= 1

    End Function

    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        ' SqlClient truncates strings longer than the declared VarChar sizes (20, 200, 40, 50).
        ' @Number is sent as Decimal with precision 18 and scale 3. Column 6 is not sent to the
        ' insert.
        Dim prams() As SqlParameter = { _
            New SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(0)) _
            , New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", DataRowVersion.Proposed, m_ration) _
            , New SqlParameter("@RationCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(1)) _
            , New SqlParameter("@Name", SqlDbType.VarChar, 200, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(2)) _
            , New SqlParameter("@Unit", SqlDbType.VarChar, 40, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(3)) _
            , New SqlParameter("@NumberSort", SqlDbType.VarChar, 50, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(4)) _
            , New SqlParameter("@Number", SqlDbType.Decimal, 9, ParameterDirection.Input, False, CType(18, Byte), CType(3, Byte), "", DataRowVersion.Proposed, row(5)) _
            }

        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FoundationRation_Insert]", prams) >= 1
    End Function

    ''' <summary>
    ''' update row
    ''' </summary>
    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        ' @RationCode carries the current code and @RationCodeOld the Original one, so the
        ' procedure can find the row even after its code has changed.
        Dim prams() As SqlParameter = { _
            New SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(0)) _
            , New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", DataRowVersion.Proposed, m_ration) _
            , New SqlParameter("@RationCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(1)) _
            , New SqlParameter("@Name", SqlDbType.VarChar, 200, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(2)) _
            , New SqlParameter("@Unit", SqlDbType.VarChar, 40, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(3)) _
            , New SqlParameter("@NumberSort", SqlDbType.VarChar, 50, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(4)) _
            , New SqlParameter("@Number", SqlDbType.Decimal, 9, ParameterDirection.Input, False, CType(18, Byte), CType(3, Byte), "", DataRowVersion.Proposed, row(5)) _
            , New SqlParameter("@RationCodeOld", SqlDbType.VarChar, 20, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(1, DataRowVersion.Original)) _
            }

        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FoundationRation_Update]", prams) >= 1
    End Function

    ''' <summary>
    ''' Filled by ReLoad; returns Nothing if read before any instance has loaded.
    ''' </summary>
    Public Shared ReadOnly Property NumberSorts() As Collections.Specialized.StringCollection
        Get
            Return m_NumberSorts
        End Get
    End Property

End Class
