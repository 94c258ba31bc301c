' Manages the list of project cost categories (one row per category) for a grid and writes grid
' edits back to SQL Server. ReLoad fills a DataSet through a stored procedure, and the
' column-index constants tie the grid columns to the DataRow positions used when building defaults
' and parameters. The overridden InsertRow, UpdateRow and DeleteRow each call one stored procedure
' on the shared connection. The _nowRefresh flag lets the insert methods write the generated
' SortID into a row without UpdateRow sending it back to the database. Other members save and load
' a spreadsheet column layout and worksheet bytes per category, read a category's items for
' export, and claim or release a category through its USERNAME column.
Imports System.Data.SqlClient
Imports CommonCSharp.SqlHelper

''' <summary>
''' Supplies the table-specific parts of TableBase: loading, empty-row defaults, and the insert,
''' update and delete calls. m_dataTable and SetTable come from the base class.
''' </summary>
Public Class ProjTableSort
    Inherits TableBase
    ''' <summary>
    ''' Positions of the result columns in m_dataTable. GetNextEmptyRow and the parameter arrays
    ''' below index rows by these numbers, so they must follow the column order returned by
    ''' PR_ProjTableSort_SelectAll.
    ''' </summary>
    Public Const ColAllowEdit As Integer = 0
    Public Const ColSortID As Integer = 1
    Public Const ColSmallOrder As Integer = 2
    Public Const ColSortCode As Integer = 3
    Public Const ColSortName As Integer = 4
    Public Const ColSortTotalProce As Integer = 5
    Public Const ColIsFixture As Integer = 6
    Public Const ColSortFixtureTotal As Integer = 7
    Public Const ColIsDrive As Integer = 8
    Public Const ColSortDriveTotal As Integer = 9
    Public Const ColIsOther As Integer = 10
    Public Const ColSortOtherTotal As Integer = 11
    Public Const ColIsTypeName As Integer = 12
    Public Const ColSortType As Integer = 13
    ''' <summary>
    ''' Bar-separated headers in the same order as the Col constants. The leading bar makes the
    ''' first segment empty, so after a split on the bar the header for column n is segment n+1. For
    ''' example, ColSortCode (3) maps to segment 4, 编号.
    ''' </summary>
    Public Const Captions As String = "|编辑|SortId|SmallOrder|编号|名称|TotalPrice|设备费|SortFixtureTotal|运杂费|SortDriveTotal|SortOtherFee|SortOtherTotal|规格型号(安装)|分项工程类型"

    Private _conn As SqlConnection
    Private _set As DataSet
    ''' <summary>
    ''' While True, UpdateRow returns True without calling the database. The insert methods set it
    ''' only while they write the server-assigned SortID into the row.
    ''' </summary>
    Private _nowRefresh As Boolean

    Private Const ERowBegin As Integer = 0
    Private Const ERowEnd As Integer = 1
    Private Const EColCode As Integer = 2
    Private Const EColName As Integer = 3
    Private Const EColUnit As Integer = 4
    Private Const EColAmount As Integer = 5
    Private Const EColPrice As Integer = 6
    Private Const EColSum As Integer = 7
    Private Const EColMemo As Integer = 8
    Private Const EColWorkSheet As Integer = 9

    Public ReadOnly Property Connection() As SqlConnection
        Get
            Return _conn

        End Get
    End Property

    ''' <summary>
    ''' Exposes the same flag, so a caller that sets it True also stops UpdateRow from saving until
    ''' it is cleared.
    ''' </summary>
    Public Property NowRefresh() As Boolean
        Get
            Return _nowRefresh
        End Get
        Set(ByVal value As Boolean)
            _nowRefresh = value
        End Set
    End Property

    ''' <summary>
    ''' Holds where each field sits in an imported sheet: the first and last data rows, and a column
    ''' index for each field. It is a structure, so passing it ByVal copies it, which is why
    ''' GetExcel takes it ByRef to fill it.
    ''' </summary>
    Public Structure ExcelCols

        ''' <summary>
        ''' Both header lists end with a blank segment after the last bar. The fixture list inserts
        ''' 设备单价 and 设备合价, which correspond to ColFixturePrice and ColFixtureTotal.
        ''' </summary>
        Public Const ExcelColName As String = "编号|项目编号|名称|单位|数量|单价|合计|备注|规格名称|主要技术条款编码| "
        Public Const ExcelFixtureColName As String = "编号|项目编号|名称|单位|数量|设备单价|单价|设备合价|合计|备注|规格名称|主要技术条款编码| "
        ''' <summary>
        ''' These two lists begin with a bar rather than a name.
        ''' </summary>
        Public Const ExcelDriveColName As String = "|运杂费|运杂费合计"
        Public Const ExcelOtherColName As String = "|其他费|其他费合计"
        Public RowBegin As Integer
        Public RowEnd As Integer
        Public ColCode As Integer
        Public ColName As Integer
        Public ColUnit As Integer
        Public ColAmount As Integer
        Public ColPrice As Integer
        Public ColFixturePrice As Integer
        Public ColSum As Integer
        Public ColMemo As Integer
        Public ColDrivePrice As Integer
        Public ColOtherPrice As Integer
        Public ColTypeName As Integer
        Public ColItemCode As Integer
        Public ColMainTechCode As Integer
        Public ColFixtureTotal As Integer
        Public ColOtherTotal As Integer
        Public ColDriveTotal As Integer
        ''' <summary>
        ''' Marks every row and column as unset with -1. GetCount then returns 0.
        ''' </summary>
        Public Sub Reset()
            RowBegin = -1
            RowEnd = -1
            ColCode = -1
            ColName = -1
            ColUnit = -1
            ColAmount = -1
            ColPrice = -1
            ColSum = -1
            ColMemo = -1
            ColFixturePrice = -1
            ColDrivePrice = -1
            ColOtherPrice = -1
            ColTypeName = -1
            ColItemCode = -1
            ColMainTechCode = -1
            ColFixtureTotal = -1
            ColDriveTotal = -1
            ColOtherTotal = -1
        End Sub

        ''' <summary>
        ''' Default layout with data starting at sheet row 1 and code in column 0. Some targets
        ''' reuse the class's grid constants, so the values come out as type name 10, main tech code
        ''' 11, drive price 12 and drive total 13, followed by other price 14 and other total 15.
        ''' </summary>
        Public Sub SetDefault()
            RowBegin = 1
            RowEnd = 1
            ColCode = 0
            ColItemCode = 1
            ColName = 2
            ColUnit = 3
            ColAmount = 4
            ColFixturePrice = 5
            ColPrice = 6
            ColFixtureTotal = 7
            ColSum = 8
            ColMemo = 9
            ColTypeName = ProjTableSort.ColIsOther
            ColMainTechCode = ProjTableSort.ColSortOtherTotal
            ColDrivePrice = ProjTableSort.ColIsTypeName
            ColDriveTotal = ProjTableSort.ColSortType
            ColOtherPrice = 14
            ColOtherTotal = 15
        End Sub

        ''' <summary>
        ''' Counts fields set to a value above zero, so a field at index 0 is not counted. After
        ''' SetDefault, ColCode is 0, so 17 of the 18 fields count. After Reset the result is 0.
        ''' </summary>
        Public Function GetCount() As Integer
            Dim count As Integer = 0
            If RowBegin > 0 Then count += 1
            If RowEnd > 0 Then count += 1
            If ColCode > 0 Then count += 1
            If ColName > 0 Then count += 1
            If ColUnit > 0 Then count += 1
            If ColAmount > 0 Then count += 1
            If ColPrice > 0 Then count += 1
            If ColSum > 0 Then count += 1
            If ColMemo > 0 Then count += 1
            If ColFixturePrice > 0 Then count += 1
            If ColDrivePrice > 0 Then count += 1
            If ColOtherPrice > 0 Then count += 1
            If ColTypeName > 0 Then count += 1
            If ColItemCode > 0 Then count += 1
            If ColMainTechCode > 0 Then count += 1

            If ColFixtureTotal > 0 Then count += 1
            If ColDriveTotal > 0 Then count += 1
            If ColOtherTotal > 0 Then count += 1
            Return count
        End Function

        ''' <summary>
        ''' Maps a sheet header cell to its field by exact text. Unknown names are ignored. If the
        ''' same header appears twice, the later index wins because it overwrites the earlier one.
        ''' </summary>
        Public Sub SetColIndex(ByVal name As String, ByVal index As Integer)
            If name = "编号" Then
                ColCode = index
            ElseIf name = "名称" Then
                ColName = index
            ElseIf name = "单位" Then
                ColUnit = index
            ElseIf name = "数量" Then
                ColAmount = index
            ElseIf name = "单价" Then
                ColPrice = index
            ElseIf name = "合计" Then
                ColSum = index
            ElseIf name = "备注" Then
                ColMemo = index
            ElseIf name = "设备单价" Then
                ColFixturePrice = index
            ElseIf name = "运杂费" Then
                ColDrivePrice = index
            ElseIf name = "其他费" Then
                ColOtherPrice = index
            ElseIf name = "规格名称" Then
                ColTypeName = index
            ElseIf name = "主要技术条款编码" Then
                ColMainTechCode = index
            ElseIf name = "项目编号" Then
                ColItemCode = index
            ElseIf name = "设备合价" Then
                ColFixtureTotal = index
            ElseIf name = "运杂费合计" Then
                ColDriveTotal = index
            ElseIf name = "其他费合计" Then
                ColOtherTotal = index
            End If
        End Sub
    End Structure
    ''' <summary>
    ''' Loads the data at construction, so the connection must already be usable by SqlHelper when
    ''' the object is created.
    ''' </summary>
    Public Sub New(ByVal conn As SqlConnection)
        Me._conn = conn
        Me.ReLoad()
    End Sub
    Public Overrides Sub ReLoad()
        ' The current FoundationConnstr.UserName is passed to the select procedure. The first
        ' returned table becomes the base table, replacing the previous DataSet.
        Me._set = SqlHelper.ExecuteDataset(Me._conn, CommandType.StoredProcedure, "[dbo].[PR_ProjTableSort_SelectAll]", New SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, FoundationConnstr.UserName))
        SetTable(Me._set.Tables(0))
        ' Sorting the default view by SMALLORDER gives grid order. A row's SmallOrder is set to
        ' its new SortID after insert, so new rows sort by creation order. For example, IDs 57 and
        ' 58 appear in that order.
        Me.m_dataTable.DefaultView.Sort = "SMALLORDER ASC"
    End Sub
    ''' <summary>
    ''' Builds a detached row with defaults for all fourteen columns. Editing is allowed, IDs and
    ''' SortType are 0, code and name are empty, totals are 0D and the flags are False. The row is
    ''' not added to the table here.
    ''' </summary>
    Public Overrides Function GetNextEmptyRow() As DataRow
        Dim row As DataRow = Me.m_dataTable.NewRow

        row(0) = True
        row(2) = 0
        row(1) = 0
        row(4) = ""
        row(3) = ""
        row(5) = 0D
        row(6) = False
        row(7) = 0D
        row(8) = False
        row(9) = 0D
        row(ProjTableSort.ColIsOther) = False
        row(ProjTableSort.ColSortOtherTotal) = 0D
        row(ProjTableSort.ColIsTypeName) = False
        row(ProjTableSort.ColSortType) = 0

        Return row
    End Function
    ''' <summary>
    ''' Every row reports an empty key.
    ''' </summary>
    Public Overrides Function GetPrimaryKey(ByVal row As DataRow) As String
        Return ""
    End Function
    Public Overrides ReadOnly Property ModuleSet() As DataSet
        Get
            Return Me._set
        End Get
    End Property

    ''' <summary>
    ''' Transaction variant of SetExcel, for saving the layout together with other work under the
    ''' caller's transaction. Only RowBegin through ColMemo and the worksheet are sent, so the
    ''' fixture, drive, other, item-code and tech-code columns are not stored. workSheet must not be
    ''' Nothing, because its Length sets the parameter size.
    ''' </summary>
    Public Shared Sub SetExcel(ByVal tr As SqlTransaction, ByVal sortId As Object, ByVal ecols As ExcelCols, ByVal workSheet As Byte())
        Dim pms As SqlParameter() = New SqlParameter(11) { _
            New SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, FoundationConnstr.UserName), _
            New SqlParameter("@SortID", SqlDbType.Int, 4, ParameterDirection.Input, False, ProjTableSort.ColIsOther, 0, "", DataRowVersion.Proposed, sortId), _
            New SqlParameter("@RowBegin", SqlDbType.Int, 4, ParameterDirection.Input, False, ProjTableSort.ColIsOther, 0, "", DataRowVersion.Proposed, ecols.RowBegin), _
            New SqlParameter("@RowEnd", SqlDbType.Int, 4, ParameterDirection.Input, False, ProjTableSort.ColIsOther, 0, "", DataRowVersion.Proposed, ecols.RowEnd), _
            New SqlParameter("@ColCode", SqlDbType.Int, 4, ParameterDirection.Input, False, ProjTableSort.ColIsOther, 0, "", DataRowVersion.Proposed, ecols.ColCode), _
            New SqlParameter("@ColName", SqlDbType.Int, 4, ParameterDirection.Input, False, ProjTableSort.ColIsOther, 0, "", DataRowVersion.Proposed, ecols.ColName), _
            New SqlParameter("@ColUnit", SqlDbType.Int, 4, ParameterDirection.Input, False, ProjTableSort.ColIsOther, 0, "", DataRowVersion.Proposed, ecols.ColUnit), _
            New SqlParameter("@ColAmount", SqlDbType.Int, 4, ParameterDirection.Input, False, ProjTableSort.ColIsOther, 0, "", DataRowVersion.Proposed, ecols.ColAmount), _
            New SqlParameter("@ColPrice", SqlDbType.Int, 4, ParameterDirection.Input, False, ProjTableSort.ColIsOther, 0, "", DataRowVersion.Proposed, ecols.ColPrice), _
            New SqlParameter("@ColSum", SqlDbType.Int, 4, ParameterDirection.Input, False, ProjTableSort.ColIsOther, 0, "", DataRowVersion.Proposed, ecols.ColSum), _
            New SqlParameter("@ColMemo", SqlDbType.Int, 4, ParameterDirection.Input, False, ProjTableSort.ColIsOther, 0, "", DataRowVersion.Proposed, ecols.ColMemo), _
            New SqlParameter("@WorkSheet", SqlDbType.Image, workSheet.Length, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, workSheet)}
        SqlHelper.ExecuteNonQuery(tr, CommandType.StoredProcedure, "[dbo].[PR_ProjTableSort_UpdateExcel]", pms)
    End Sub
    ''' <summary>
    ''' Same parameters as the shared overload, but it runs on this object's connection with no
    ''' transaction.
    ''' </summary>
    Public Sub SetExcel(ByVal sortId As Object, ByVal ecols As ExcelCols, ByVal workSheet As Byte())
        Dim pms As SqlParameter() = New SqlParameter(11) { _
            New SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, FoundationConnstr.UserName), _
            New SqlParameter("@SortID", SqlDbType.Int, 4, ParameterDirection.Input, False, ProjTableSort.ColIsOther, 0, "", DataRowVersion.Proposed, sortId), _
            New SqlParameter("@RowBegin", SqlDbType.Int, 4, ParameterDirection.Input, False, ProjTableSort.ColIsOther, 0, "", DataRowVersion.Proposed, ecols.RowBegin), _
            New SqlParameter("@RowEnd", SqlDbType.Int, 4, ParameterDirection.Input, False, ProjTableSort.ColIsOther, 0, "", DataRowVersion.Proposed, ecols.RowEnd), _
            New SqlParameter("@ColCode", SqlDbType.Int, 4, ParameterDirection.Input, False, ProjTableSort.ColIsOther, 0, "", DataRowVersion.Proposed, ecols.ColCode), _
            New SqlParameter("@ColName", SqlDbType.Int, 4, ParameterDirection.Input, False, ProjTableSort.ColIsOther, 0, "", DataRowVersion.Proposed, ecols.ColName), _
            New SqlParameter("@ColUnit", SqlDbType.Int, 4, ParameterDirection.Input, False, ProjTableSort.ColIsOther, 0, "", DataRowVersion.Proposed, ecols.ColUnit), _
            New SqlParameter("@ColAmount", SqlDbType.Int, 4, ParameterDirection.Input, False, ProjTableSort.ColIsOther, 0, "", DataRowVersion.Proposed, ecols.ColAmount), _
            New SqlParameter("@ColPrice", SqlDbType.Int, 4, ParameterDirection.Input, False, ProjTableSort.ColIsOther, 0, "", DataRowVersion.Proposed, ecols.ColPrice), _
            New SqlParameter("@ColSum", SqlDbType.Int, 4, ParameterDirection.Input, False, ProjTableSort.ColIsOther, 0, "", DataRowVersion.Proposed, ecols.ColSum), _
            New SqlParameter("@ColMemo", SqlDbType.Int, 4, ParameterDirection.Input, False, ProjTableSort.ColIsOther, 0, "", DataRowVersion.Proposed, ecols.ColMemo), _
            New SqlParameter("@WorkSheet", SqlDbType.Image, workSheet.Length, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, workSheet)}
        SqlHelper.ExecuteNonQuery(Me._conn, CommandType.StoredProcedure, "[dbo].[PR_ProjTableSort_UpdateExcel]", pms)
    End Sub
    ''' <summary>
    ''' Reads the stored layout and worksheet for one category. ecols is changed only when a row
    ''' comes back, and only its first nine fields are filled from result columns 0–8. If no row is
    ''' found, or column 9 is NULL, the method returns Nothing.
    ''' </summary>
    Public Function GetExcel(ByVal sortId As Object, ByRef ecols As ExcelCols) As Byte()
        Dim workSheet As Byte() = Nothing
        Dim reader As SqlDataReader = Nothing
        Try
            reader = SqlHelper.ExecuteReader(Me._conn, CommandType.StoredProcedure, "[dbo].[PR_ProjTableSort_SelectExcel]", New SqlParameter("@SortID", SqlDbType.Int, 4, ParameterDirection.Input, False, ProjTableSort.ColIsOther, 0, "", DataRowVersion.Proposed, sortId))
            If reader.Read Then
                ecols.RowBegin = reader.GetInt32(0)
                ecols.RowEnd = reader.GetInt32(1)
                ecols.ColCode = reader.GetInt32(2)
                ecols.ColName = reader.GetInt32(3)
                ecols.ColUnit = reader.GetInt32(4)
                ecols.ColAmount = reader.GetInt32(5)
                ecols.ColPrice = reader.GetInt32(6)
                ecols.ColSum = reader.GetInt32(7)
                ecols.ColMemo = reader.GetInt32(8)
                ' Column 9 holds the saved worksheet bytes. A NULL there leaves workSheet as
                ' Nothing while the layout fields are still updated.
                If Not reader.IsDBNull(9) Then
                    workSheet = CType(reader.GetValue(9), Byte())
                End If
            End If
        Finally
            ' The reader is closed even if reading a column throws, such as GetInt32 on a NULL
            ' layout value.
            If reader IsNot Nothing Then reader.Close()
        End Try
        Return workSheet
    End Function
    ''' <summary>
    ''' Returns the category's item rows with headers aliased to the display names, ordered by
    ''' treecode. A Nothing sortId is sent as DBNull.
    ''' </summary>
    Public Function GetExceldt(ByVal sortId As Object, ByRef ecols As ExcelCols) As DataTable
        Try
            Return SqlHelper.ExecuteDataset(Me._conn, CommandType.Text, " select  Code as 编号,ItemCode as 项目编号,Name as 名称,UNit as 单位,Amount as 数量, Price as 单价,Total as 合价,FixturePrice as 设备费, FixtureTotal as 设备费合计 ,DrivePrice as  运杂费, DriveTotal as 运杂费合计 ,OtherPrice as 其他费, OtherTotal as 其他费合计 ,Memo as 备注 FROM ProjTable WHERE sortId=@SortID  order by treecode ", New SqlParameter("@SortID", If(sortId, DBNull.Value))).Tables(0)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Returns the category's current owner name. Both a missing row and a NULL column become an
    ''' empty string.
    ''' </summary>
    Public Function GetUserName(ByVal id As Object) As String
        Dim o As Object = SqlHelper.ExecuteScalar(Me._conn, CommandType.Text, "SELECT USERNAME FROM DBO.PROJTABLESORT WHERE SORTID = @SortID", New SqlParameter("@SortID", id.ToString))
        If o Is Nothing OrElse o Is DBNull.Value Then
            Return ""
        Else
            Return Convert.ToString(o)
        End If
    End Function
    ''' <summary>
    ''' Acts as a simple edit lock held in PROJTABLESORT.USERNAME. A claim succeeds only when the
    ''' row is unowned ('') or already owned by the current user. A release clears the owner only if
    ''' the current user holds it.
    ''' </summary>
    Public Function ChangeAllowEdit(ByVal id As Object, ByVal toAllowEdit As Boolean) As Boolean
        Dim userName As String = Convert.ToString(FoundationConnstr.UserName)
        If userName Is Nothing Then userName = ""
        If toAllowEdit Then
            ' The result is True only when a row was updated. If another user owns the category,
            ' zero rows change and False is returned.
            Return SqlHelper.ExecuteNonQuery(Me._conn, CommandType.Text, "UPDATE DBO.PROJTABLESORT SET USERNAME=@UserName WHERE (USERNAME='' OR USERNAME=@UserName) AND SORTID = @SortID ", New SqlParameter("@UserName", userName), New SqlParameter("@SortID", If(id, DBNull.Value))) > 0
        Else
            ' Releasing returns True whatever the row count, so a release for a category owned by
            ' someone else also reports True.
            SqlHelper.ExecuteNonQuery(Me._conn, CommandType.Text, "UPDATE DBO.PROJTABLESORT SET USERNAME='' WHERE USERNAME=@UserName AND SORTID = @SortID ", New SqlParameter("@UserName", userName), New SqlParameter("@SortID", If(id, DBNull.Value)))
            Return True
        End If
    End Function

    ''' <summary>
    ''' Inserts under the caller's transaction and copies the new SortID back into the row. Unlike
    ''' InsertRow it does not call AcceptChanges, so the row's state is left as the DataTable tracks
    ''' it.
    ''' </summary>
    Public Function TInsertRow(ByVal row As DataRow, ByVal tr As SqlTransaction) As Boolean
        Dim pms As SqlParameter() = New SqlParameter(13) { _
            New SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, FoundationConnstr.UserName), _
            New SqlParameter("@SmallOrder", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(ProjTableSort.ColSmallOrder)), _
            New SqlParameter("@SortCode", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ProjTableSort.ColSortCode)), _
            New SqlParameter("@SortName", SqlDbType.VarChar, 120, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ProjTableSort.ColSortName)), _
            New SqlParameter("@SortTotalProce", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 2, "", DataRowVersion.Proposed, row(ProjTableSort.ColSortTotalProce)), _
            New SqlParameter("@IsFixture", SqlDbType.Bit, 1, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ProjTableSort.ColIsFixture)), _
            New SqlParameter("@SortFixtureTotal", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 2, "", DataRowVersion.Proposed, row(ProjTableSort.ColSortFixtureTotal)), _
            New SqlParameter("@IsDrive", SqlDbType.Bit, 1, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ProjTableSort.ColIsDrive)), _
            New SqlParameter("@SortDriveTotal", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 2, "", DataRowVersion.Proposed, row(ProjTableSort.ColSortDriveTotal)), _
            New SqlParameter("@IsOther", SqlDbType.Bit, 1, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ProjTableSort.ColIsOther)), _
            New SqlParameter("@SortOtherTotal", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 2, "", DataRowVersion.Proposed, row(ProjTableSort.ColSortOtherTotal)), _
            New SqlParameter("@IsTypeName", SqlDbType.Bit, 1, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ProjTableSort.ColIsTypeName)), _
            New SqlParameter("@SortType", SqlDbType.Int, 4, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ProjTableSort.ColSortType)), _
            New SqlParameter("@SortID", SqlDbType.Int, 4, ParameterDirection.Output, False, ProjTableSort.ColIsOther, 0, "", DataRowVersion.Proposed, DBNull.Value)}
        ' @SortID is the last element and is an output parameter, which is why the new ID is read
        ' from pms(pms.Length - 1) afterwards.
        Dim re As Boolean = SqlHelper.ExecuteNonQuery(tr, CommandType.StoredProcedure, "[dbo].[PR_ProjTableSort_Insert]", pms) >= 1
        If re Then
            Me._nowRefresh = True
            row.BeginEdit()
            ' The flag is raised around this write so that any UpdateRow reached through the row
            ' change returns at once, instead of updating a row whose ID is being assigned.
            row(ProjTableSort.ColSortID) = pms(pms.Length - 1).Value
            row.EndEdit()
            Me._nowRefresh = False
            ' Done after the flag is cleared, so SmallOrder equals SortID. For example, a new ID
            ' of 57 gives SmallOrder 57, which places the row last in SMALLORDER order.
            row(ProjTableSort.ColSmallOrder) = row(ProjTableSort.ColSortID)
        End If
        Return re
    End Function

    ''' <summary>
    ''' Same insert as TInsertRow but on this object's connection, and it accepts the row's changes
    ''' once the generated SortID is stored.
    ''' </summary>
    Protected Overrides Function InsertRow(ByVal row As DataRow) As Boolean
        Dim pms As SqlParameter() = New SqlParameter(13) { _
            New SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, FoundationConnstr.UserName), _
            New SqlParameter("@SmallOrder", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(ProjTableSort.ColSmallOrder)), _
            New SqlParameter("@SortCode", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ProjTableSort.ColSortCode)), _
            New SqlParameter("@SortName", SqlDbType.VarChar, 120, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ProjTableSort.ColSortName)), _
            New SqlParameter("@SortTotalProce", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 2, "", DataRowVersion.Proposed, row(ProjTableSort.ColSortTotalProce)), _
            New SqlParameter("@IsFixture", SqlDbType.Bit, 1, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ProjTableSort.ColIsFixture)), _
            New SqlParameter("@SortFixtureTotal", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 2, "", DataRowVersion.Proposed, row(ProjTableSort.ColSortFixtureTotal)), _
            New SqlParameter("@IsDrive", SqlDbType.Bit, 1, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ProjTableSort.ColIsDrive)), _
            New SqlParameter("@SortDriveTotal", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 2, "", DataRowVersion.Proposed, row(ProjTableSort.ColSortDriveTotal)), _
            New SqlParameter("@IsOther", SqlDbType.Bit, 1, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ProjTableSort.ColIsOther)), _
            New SqlParameter("@SortOtherTotal", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 2, "", DataRowVersion.Proposed, row(ProjTableSort.ColSortOtherTotal)), _
            New SqlParameter("@IsTypeName", SqlDbType.Bit, 1, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ProjTableSort.ColIsTypeName)), _
            New SqlParameter("@SortType", SqlDbType.Int, 4, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ProjTableSort.ColSortType)), _
            New SqlParameter("@SortID", SqlDbType.Int, 4, ParameterDirection.Output, False, ProjTableSort.ColIsOther, 0, "", DataRowVersion.Proposed, DBNull.Value)}
        Dim re As Boolean = SqlHelper.ExecuteNonQuery(Me._conn, CommandType.StoredProcedure, "[dbo].[PR_ProjTableSort_Insert]", pms) >= 1
        If re Then
            Me._nowRefresh = True
            row.BeginEdit()
            row(ProjTableSort.ColSortID) = pms(pms.Length - 1).Value
            row.EndEdit()
            ' Accepting here marks the row as matching the database with its new SortID. The
            ' SmallOrder assignment that follows then becomes a fresh pending change.
            row.AcceptChanges()
            Me._nowRefresh = False

            row(ProjTableSort.ColSmallOrder) = row(ProjTableSort.ColSortID)

            row.EndEdit()
        End If
        Return re
    End Function

    ''' <summary>
    ''' Skips the database while _nowRefresh is set and reports success, so the base class treats
    ''' the row as saved.
    ''' </summary>
    Protected Overrides Function UpdateRow(ByVal row As DataRow) As Boolean
        If Me._nowRefresh Then
            Return True
        End If

        ' The parameters are bound by name for a stored procedure, so @SortType appearing before
        ' @IsTypeName here does not affect which value each receives.
        Dim pms As SqlParameter() = New SqlParameter(13) { _
            New SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, FoundationConnstr.UserName), _
            New SqlParameter("@SortID", SqlDbType.Int, 4, ParameterDirection.Input, False, ProjTableSort.ColIsOther, 0, "", DataRowVersion.Proposed, row(ProjTableSort.ColSortID)), _
            New SqlParameter("@SmallOrder", SqlDbType.Int, 4, ParameterDirection.Input, False, ProjTableSort.ColIsOther, 0, "", DataRowVersion.Proposed, row(ProjTableSort.ColSmallOrder)), _
            New SqlParameter("@SortCode", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ProjTableSort.ColSortCode)), _
            New SqlParameter("@SortName", SqlDbType.VarChar, 120, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ProjTableSort.ColSortName)), _
            New SqlParameter("@SortTotalProce", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 2, "", DataRowVersion.Proposed, row(ProjTableSort.ColSortTotalProce)), _
            New SqlParameter("@IsFixture", SqlDbType.Bit, 1, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ProjTableSort.ColIsFixture)), _
            New SqlParameter("@SortFixtureTotal", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 2, "", DataRowVersion.Proposed, row(ProjTableSort.ColSortFixtureTotal)), _
            New SqlParameter("@IsDrive", SqlDbType.Bit, 1, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ProjTableSort.ColIsDrive)), _
            New SqlParameter("@SortDriveTotal", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 2, "", DataRowVersion.Proposed, row(ProjTableSort.ColSortDriveTotal)), _
            New SqlParameter("@IsOther", SqlDbType.Bit, 1, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ProjTableSort.ColIsOther)), _
            New SqlParameter("@SortOtherTotal", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 2, "", DataRowVersion.Proposed, row(ProjTableSort.ColSortOtherTotal)), _
            New SqlParameter("@SortType", SqlDbType.Int, 4, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ProjTableSort.ColSortType)), _
            New SqlParameter("@IsTypeName", SqlDbType.Bit, 1, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ProjTableSort.ColIsTypeName))}
        Return SqlHelper.ExecuteNonQuery(Me._conn, CommandType.StoredProcedure, "[dbo].[PR_ProjTableSort_Update]", pms) >= 1
    End Function

    Protected Overrides Function DeleteRow(ByVal row As DataRow) As Boolean
        ' The Original version is read because the current values of a Deleted DataRow cannot be
        ' accessed. That version still holds the SortID the row had when it was loaded or
        ' accepted.
        Dim pms As SqlParameter() = New SqlParameter(0) { _
            New SqlParameter("@SortID", SqlDbType.Int, 4, ParameterDirection.Input, False, ProjTableSort.ColIsOther, 0, "", DataRowVersion.Proposed, row(ProjTableSort.ColSortID, DataRowVersion.Original))}
        Return SqlHelper.ExecuteNonQuery(Me._conn, CommandType.StoredProcedure, "[dbo].[PR_ProjTableSort_Delete]", pms) >= 1
    End Function
End Class
