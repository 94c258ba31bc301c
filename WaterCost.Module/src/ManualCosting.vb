' Wraps four manually edited pricing tables as TableBase subclasses, plus a small name/ID pair for
' list controls. Each table class loads its rows from a select stored procedure when it is
' constructed and whenever ReLoad is called. It writes edited rows back through a matching update
' stored procedure. Insert and delete succeed without touching the database, so only changes to
' existing rows are saved. The column constants are positions in the first result table, and
' UpdateRow reads row values by those positions.
Imports System.Data.SqlClient
Imports WaterCost.SystemAdmin

''' <summary>
''' Pairs display text with an integer ID, so a combo box can show the name while code reads the ID
''' back from the selected item.
''' </summary>
Public Class CCombox
    Private _Name As String
    Private _Id As Integer

    Public Sub New(ByVal name As String, ByVal id As Integer)
        _Name = name
        _Id = id
    End Sub

    ''' <summary>
    ''' VB names are case-insensitive, so this overrides Object.ToString, and list controls display
    ''' _Name.
    ''' </summary>
    Public Overrides Function toString() As String
        Return _Name
    End Function

    Public ReadOnly Property ID() As Integer
        Get
            Return _Id
        End Get
    End Property

End Class

Public Class ManualComputeOther
    Inherits TableBase

    ''' <summary>
    ''' These are positions in the first table returned by Gs_Manual_Other_Select. UpdateRow reads
    ''' values by index, so changing the procedure's column order would send the wrong values to the
    ''' wrong parameters.
    ''' </summary>
    Public Const ColID As Integer = 0
    Public Const ColName As Integer = 1
    Public Const ColValue As Integer = 2

    ''' <summary>
    ''' The string starts with a pipe, so splitting it on "|" gives an empty first entry before
    ''' "ID".
    ''' </summary>
    Public Const Captions As String = "|ID|名称|数值"

    Private _conn As SqlConnection
    Private _set As DataSet

    ''' <summary>
    ''' The constructor calls ReLoad at once, so the connection must be usable when the object is
    ''' built, and a failing procedure throws from New.
    ''' </summary>
    Public Sub New(ByVal conn As SqlConnection)
        _conn = conn
        ReLoad()
    End Sub

    ''' <summary>
    ''' Each call replaces _set with a new DataSet, so edits not yet saved in the old one are
    ''' dropped, and ModuleSet returns the new set.
    ''' </summary>
    Public Overrides Sub ReLoad()
        _set = SqlHelper.ExecuteDataset(_conn, CommandType.StoredProcedure, "[dbo].[Gs_Manual_Other_Select]")
        SetTable(_set.Tables(0))
    End Sub

    ''' <summary>
    ''' No blank row is ever supplied, and every row reports an empty primary key.
    ''' </summary>
    Public Overrides Function GetNextEmptyRow() As DataRow
        Return Nothing
    End Function

    Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
        Return ""
    End Function

    Public Overrides ReadOnly Property ModuleSet() As DataSet
        Get
            Return _set
        End Get
    End Property

    ''' <summary>
    ''' Reports success without any database call, so added rows are never sent to the server by
    ''' this class.
    ''' </summary>
    Protected Overrides Function InsertRow(ByVal row As DataRow) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Each parameter gets the row's current value directly, with DataRowVersion.Proposed as its
    ''' source version. The method returns True only if the procedure reports at least one affected
    ''' row. If the procedure sets NOCOUNT on, ExecuteNonQuery returns -1, and this method then
    ''' returns False.
    ''' </summary>
    Protected Overrides Function UpdateRow(ByVal row As DataRow) As Boolean
        Dim pa As SqlParameter() = { _
        New SqlParameter("@id", SqlDbType.Int, 4, ParameterDirection.Input, True, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(ColID)), _
        New SqlParameter("@name", SqlDbType.VarChar, 20, ParameterDirection.Input, True, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(ColName)), _
        New SqlParameter("@value", SqlDbType.Float, 20, ParameterDirection.Input, True, CType(6, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(ColValue))}

        Return 1 <= SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[Gs_Manual_Other_Update]", pa)
    End Function

    ''' <summary>
    ''' Like InsertRow, this succeeds without deleting anything on the server.
    ''' </summary>
    Protected Overrides Function DeleteRow(ByVal row As DataRow) As Boolean
        Return True
    End Function


End Class

Public Class ManualComputeBase
    Inherits TableBase

    Public Const ColID As Integer = 0
    Public Const ColGljCode As Integer = 1
    Public Const ColName As Integer = 2
    Public Const ColUnit As Integer = 3
    Public Const ColHinge As Integer = 4
    Public Const ColWaterAndRiver As Integer = 5

     ''' <summary>
     ''' Unlike the constant in ManualComputeOther, this is a writable field, because ReLoad
     ''' replaces it when Raionsort is 2008260.
     ''' </summary>
     Public Captions As String = "|ID|GljCode|名称|Unit|枢纽工程|引水及河道工程"
    Private _conn As SqlConnection
    Private _set As DataSet
    ''' <summary>
    ''' Set from the constructor's optional RationID, which defaults to 0. Only the value 2008260
    ''' changes how ReLoad behaves.
    ''' </summary>
    Private Raionsort As Integer = 0


    Public Sub New(ByVal conn As SqlConnection, Optional ByVal RationID As Integer = 0)
        Raionsort = RationID
        _conn = conn
        ReLoad()

    End Sub

    Public Overrides Sub ReLoad()
        ' With 2008260, the captions are relabelled, and rows whose WaterAndRiver is not 1 are
        ' deleted from PriceManualBase before the select runs. This happens on every reload,
        ' including the one in the constructor. Under SQL comparison rules, rows whose
        ' WaterAndRiver is NULL are not matched by <> and are kept.
        If Raionsort = 2008260 Then
            Captions = "|ID|GljCode|名称|Unit|基本工资标准|Base"
            SqlHelper.ExecuteNonQuery(_conn, CommandType.Text, "delete from PriceManualBase where WaterAndRiver<>1")
        End If
        _set = SqlHelper.ExecuteDataset(_conn, CommandType.StoredProcedure, "[dbo].[Gs_Manual_Base_select]")
        SetTable(_set.Tables(0))
    End Sub

    Public Overrides Function GetNextEmptyRow() As DataRow
        Return Nothing
    End Function

    Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
        Return ""
    End Function

    Public Overrides ReadOnly Property ModuleSet() As DataSet
        Get
            Return _set
        End Get
    End Property

    Protected Overrides Function InsertRow(ByVal row As DataRow) As Boolean
        Return True
    End Function

    Protected Overrides Function UpdateRow(ByVal row As DataRow) As Boolean
        Dim pa As SqlParameter() = { _
        New SqlParameter("@id", SqlDbType.Int, 4, ParameterDirection.Input, True, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(ColID)), _
        New SqlParameter("@GljCode", SqlDbType.VarChar, 20, ParameterDirection.Input, True, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(ColGljCode)), _
        New SqlParameter("@name", SqlDbType.VarChar, 20, ParameterDirection.Input, True, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(ColName)), _
        New SqlParameter("@unit", SqlDbType.VarChar, 20, ParameterDirection.Input, True, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(ColUnit)), _
        New SqlParameter("@hinge", SqlDbType.Float, 20, ParameterDirection.Input, True, CType(6, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(ColHinge)), _
        New SqlParameter("@WaterAndRiver", SqlDbType.Float, 20, ParameterDirection.Input, True, CType(6, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(ColWaterAndRiver))}
        Return 1 <= SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[Gs_Manual_Base_Update]", pa)
    End Function

    Protected Overrides Function DeleteRow(ByVal row As DataRow) As Boolean
        Return True
    End Function

End Class

''' <summary>
''' Same load and save pattern as ManualComputeBase, with four columns and
''' GS_Manual_Auxiliary_Select and Gs_Manual_Auxiliary_Update as its procedures.
''' </summary>
Public Class ManualComputeAuxi
    Inherits TableBase

    Public Const ColID As Integer = 0
    Public Const ColItem As Integer = 1
    Public Const ColHinge As Integer = 2
    Public Const ColWaterAndRiver As Integer = 3

     Public Captions As String = "|ID|项目名称|枢纽工程|引水工程及河道工程"
    Private Raionsort As Integer = 0
    Private _conn As SqlConnection
    Private _set As DataSet

    Public Sub New(ByVal conn As SqlConnection, Optional ByVal RationID As Integer = 0)
        Raionsort = RationID
        _conn = conn
        ReLoad()
    End Sub

    Public Overrides Sub ReLoad()
        ' Only the captions change in this mode. Unlike ManualComputeBase, no rows are deleted
        ' before loading.
        If Raionsort = 2008260 Then
            Captions = "|ID|项目名称|辅助工资标准|auxi"
        End If
        _set = SqlHelper.ExecuteDataset(_conn, CommandType.StoredProcedure, "[dbo].[GS_Manual_Auxiliary_Select]")
        SetTable(_set.Tables(0))
    End Sub

    Public Overrides Function GetNextEmptyRow() As DataRow
        Return Nothing
    End Function

    Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
        Return ""
    End Function

    Public Overrides ReadOnly Property ModuleSet() As DataSet
        Get
            Return _set
        End Get
    End Property

    Protected Overrides Function InsertRow(ByVal row As DataRow) As Boolean
        Return True
    End Function

    Protected Overrides Function UpdateRow(ByVal row As DataRow) As Boolean
        Dim pa As SqlParameter() = { _
        New SqlParameter("@id", SqlDbType.Int, 4, ParameterDirection.Input, True, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(ColID)), _
        New SqlParameter("@item", SqlDbType.VarChar, 20, ParameterDirection.Input, True, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(ColItem)), _
        New SqlParameter("@Hinge", SqlDbType.Float, 20, ParameterDirection.Input, True, CType(6, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(ColHinge)), _
        New SqlParameter("@WaterAndRiver", SqlDbType.Float, 20, ParameterDirection.Input, True, CType(6, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(ColWaterAndRiver))}

        Return 1 <= SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[Gs_Manual_Auxiliary_Update]", pa)
    End Function

    Protected Overrides Function DeleteRow(ByVal row As DataRow) As Boolean
        Return True
    End Function

End Class

''' <summary>
''' Holds area names and their coefficients, using the same load and update pattern as the other
''' table classes.
''' </summary>
Public Class ManualComputeArea
    Inherits TableBase


    Public Const ColID As Integer = 0
    Public Const ColAreaName As Integer = 1
    Public Const ColAreaQuotiety As Integer = 2

    ''' <summary>
    ''' Splitting on "|" gives an empty entry, then one caption for each of the three column
    ''' constants.
    ''' </summary>
    Public Const Captions As String = "|ID|地区名称|地区系数"
    Private _conn As SqlConnection
    Private _set As DataSet

    Public Sub New(ByVal conn As SqlConnection)
        _conn = conn
        ReLoad()
    End Sub

    Public Overrides Sub ReLoad()
        _set = SqlHelper.ExecuteDataset(_conn, CommandType.StoredProcedure, "[dbo].[Gs_Manual_Area_select]")
        SetTable(_set.Tables(0))
    End Sub

    Public Overrides Function GetNextEmptyRow() As DataRow
        Return Nothing
    End Function

    Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
        Return ""
    End Function

    Public Overrides ReadOnly Property ModuleSet() As DataSet
        Get
            Return _set
        End Get
    End Property

    Protected Overrides Function InsertRow(ByVal row As DataRow) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Only ID, name and coefficient are sent. The result is True when at least one row is reported
    ''' as updated.
    ''' </summary>
    Protected Overrides Function UpdateRow(ByVal row As DataRow) As Boolean
        Dim pa As SqlParameter() = { _
        New SqlParameter("@id", SqlDbType.Int, 4, ParameterDirection.Input, True, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(ColID)), _
        New SqlParameter("@AreaName", SqlDbType.VarChar, 20, ParameterDirection.Input, True, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(ColAreaName)), _
        New SqlParameter("@AreaQuotiety", SqlDbType.Float, 20, ParameterDirection.Input, True, CType(6, Byte), CType(0, Byte), "", DataRowVersion.Proposed, row(ColAreaQuotiety))}

        Return 1 <= SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[Gs_Manual_Area_Update]", pa)
    End Function

    Protected Overrides Function DeleteRow(ByVal row As DataRow) As Boolean
        Return True
    End Function


End Class
