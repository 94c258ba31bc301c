Imports WaterCost.DbUtility
Imports System.Data.SqlClient
Imports WaterCost.ConfigInfo
Imports WaterCost.BusinessLogic

''' <summary>
''' Edits the user table. It loads all users, writes each row through stored procedures keyed by
''' user name, and changes the password of the user held in FoundationConnstr.UserName.
''' </summary>
Public Class SystemUser
    Inherits TableBase

    ''' <summary>
    ''' Column positions of the loaded table. The user name is the key for update and delete, so
    ''' there is no id counter as in the ration tables.
    ''' </summary>
    Public Const ColUserName As Integer = 0
    Public Const ColPassW As Integer = 1
    Public Const ColAbility As Integer = 2
    Public Const ColMemo As Integer = 3

    Private _set As DataSet

    Public Sub New()
        ' The base constructor runs first, and then the table is loaded so the object is usable at
        ' once.
        MyBase.new()
        Me.ReLoad()
    End Sub
    Public Overrides Sub ReLoad()
        ' Each reload replaces the DataSet and hands its first table to the base.
        _set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_SoftUser_SelectAll]")
        SetTable(_set.Tables(0))
    End Sub
    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
        Dim row As DataRow

        ' A new user starts with an empty name, password and memo, and ability 0. An empty name is
        ' what gets inserted if it is not filled in.
        row = m_dataTable.NewRow()
        row(ColUserName) = ""
        row(ColAbility) = 0
        row(ColPassW) = ""
        row(ColMemo) = ""

        Return row
    End Function
    Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
        ' Builds a readable key from the user name. For example, a user named admin gives
        ' 用户名:"admin", with the name in double quotes.
        Return "用户名:" + """" + row(ColUserName).ToString + """"
    End Function
    Public Overloads Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
        Get
            Return _set
        End Get
    End Property
    ''' <summary>
    ''' Changes the password for the name held in FoundationConnstr.UserName, not for a row of this
    ''' table, so the loaded table is not refreshed. Returns False when no row was affected, for
    ''' example when that name is absent.
    ''' </summary>
    Public Shared Function UpdatePassWord(ByVal passWord As String) As Boolean

        Dim parans As SqlParameter() = New SqlParameter(1) {}
        parans(0) = New SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, FoundationConnstr.UserName)
        parans(1) = New SqlParameter("@NewPass", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, passWord)

        If (SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_SoftUser_UpdatePassWord]", parans)) < 1 Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Insert is the only row operation that sends the password column. It returns False when the
    ''' procedure reports fewer than one affected row.
    ''' </summary>
    Protected Overrides Function InsertRow(ByVal row As DataRow) As Boolean
        Dim arParms As SqlParameter()
        ReDim arParms(3)
        arParms(0) = New SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColUserName))
        arParms(1) = New SqlParameter("@PassW", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColPassW))
        arParms(2) = New SqlParameter("@Ability", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(ColAbility))
        arParms(3) = New SqlParameter("@Memo", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColMemo))
        If (SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_SoftUser_Insert]", arParms)) < 1 Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' The password is not sent here, so editing ColPassW in a loaded row does not change the
    ''' stored password; UpdatePassWord is the path for that. The row is matched by its current user
    ''' name.
    ''' </summary>
    Protected Overrides Function UpdateRow(ByVal row As DataRow) As Boolean
        Dim arparms As SqlParameter()
        ReDim arparms(2)
        arparms(0) = New SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColUserName))
        arparms(1) = New SqlParameter("@Ability", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(ColAbility))
        arparms(2) = New SqlParameter("@Memo", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColMemo))

        If (SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_SoftUser_Update]", arparms)) < 1 Then
            Return False
        End If
        Return True
    End Function
    Protected Overrides Function DeleteRow(ByVal row As DataRow) As Boolean
        Dim arparms As SqlParameter()
        ReDim arparms(0)
        ' The original name is used, so a user renamed before deletion is still deleted under the
        ' name that was stored.
        arparms(0) = New SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row.Item(ColUserName, DataRowVersion.Original))
        If (SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_SoftUser_Delete]", arparms)) < 1 Then
            Return False
        End If
        Return True
    End Function
End Class
