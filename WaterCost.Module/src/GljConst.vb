' Loads a fixed lookup list of codes, names and units for one sort value through a single
' stored-procedure call in the constructor. The list is only read: every write override reports
' failure, and ReLoad does nothing.
Imports System.Data.SqlClient

Public Class GljConst
    Inherits TableBase

    '0   Sort  
    '1	GljCode
    '2	Name 
    '3	Unit 
    Public Const ColSort As Integer = 0
    Public Const ColGljCode As Integer = 1
    Public Const ColName As Integer = 2
    Public Const ColUnit As Integer = 3

    Dim m_set As DataSet

    Sub New(ByVal sort As ConstEnum)
        ' The enum is converted to its integer value so it can fill the Int @Sort parameter.
        Dim iSort As Integer = sort
        m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljConst_SelectAll]", New SqlParameter("@Sort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, iSort))
        SetTable(m_set.Tables(0))
    End Sub

    ''' <summary>
    ''' Left empty, so the rows stay as loaded at construction. A new instance is needed to read
    ''' fresh data.
    ''' </summary>
    Public Overrides Sub ReLoad()

    End Sub

    ''' <summary>
    ''' This override and the insert, update, blank-row and key overrides below return False,
    ''' Nothing or an empty string, so the table offers no way to persist edits.
    ''' </summary>
    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        Return False
    End Function

    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
        Return Nothing
    End Function

    Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
        Return ""
    End Function

    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        Return False
    End Function

    Public Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
        Get
            Return m_set
        End Get
    End Property

    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        Return False
    End Function
End Class
