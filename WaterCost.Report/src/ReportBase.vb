Imports System
Imports System.IO
Imports System.Data.SqlClient

Imports AxCELL50Lib

Imports WaterCost.Module


''' <summary>
''' Base for every report plug-in: derived classes supply the name, template file and sheet-writing
''' code, while this class reads and writes that report's settings in the dbo.ItemReports row keyed
''' by ReportName.
''' </summary>
Public MustInherit Class ReportBase
    Implements IComparable

    ''' <summary>
    ''' Full template path; it stays Nothing until SetPath runs, and TempletFileFullName returns it
    ''' unchanged.
    ''' </summary>
    Protected _fileFullName As String
    ''' <summary>
    ''' Sort position read once from the database at construction; SetSmallOrder does not refresh
    ''' it.
    ''' </summary>
    Protected _SmallOrder As Integer
    Protected _item As ItemModule


    ''' <summary>
    ''' 构建对象时，设置描述部分（数据库字段）
    ''' </summary>
    ''' <param name="item"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal item As ItemModule)
        ' _item must be set before GetSmallOrder, which uses its connection; GetSmallOrder also
        ' calls ReportName, so a derived override must work before the derived constructor body
        ' has run.
        _item = item
        _SmallOrder = GetSmallOrder()
    End Sub

    Public Overrides Function ToString() As String
        ' ToString is the public route to the protected ReportName; ReportUtility uses it as the
        ' key for the IsPrint lookup.
        Return Me.ReportName
    End Function

    ''' <summary>
    ''' 报表列表排序
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SmallOrder() As Integer
        Get
            Return _SmallOrder
        End Get
    End Property


    ''' <summary>
    ''' 模板全路径
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property TempletFileFullName() As String
        Get
            Return _fileFullName
        End Get
    End Property

    ''' <summary>
    ''' 模板文件明
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property TempletFile() As String
        Get
            Return TempletFileName
        End Get
    End Property


    ''' <summary>
    ''' Joins the folder and TempletFileName with exactly one backslash: "C:\R" and "C:\R\" both
    ''' give "C:\R\a.xls" for template "a.xls", and a null or empty path leaves just "a.xls".
    ''' </summary>
    Public Sub SetPath(ByVal path As String)
        If path Is Nothing OrElse path.Length = 0 Then
            _fileFullName = TempletFileName
            Return
        End If
        If path(path.Length - 1) = "\"c Then
            _fileFullName = path + TempletFileName
        Else
            _fileFullName = path + "\" + TempletFileName
        End If
    End Sub

    Public Sub SetSmallOrder(ByVal tr As SqlTransaction, ByVal order As Integer)
        ' Runs inside the caller's transaction so several reports can be reordered and rolled back
        ' together; this instance's cached _SmallOrder keeps its old value.
        SqlHelper.ExecuteScalar(tr, CommandType.StoredProcedure, "[dbo].[PR_ItemReports_UpdateSmallOrder]", _
         New SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, ReportName), _
         New SqlParameter("@SmallOrder", SqlDbType.Int, 4, ParameterDirection.Input, False, CByte(10), CByte(0), "", DataRowVersion.Proposed, order))
    End Sub
    Overridable Function SetReportInformation(ByVal ctl As System.Windows.Forms.Control) As Boolean
        Return False
    End Function
    ''' <summary>
    ''' 设置报表格式  [底部控制]
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overridable Function SetReportFormat() As Boolean
        Return False
    End Function



    Overridable ReadOnly Property ParameterFileName() As String
        Get
            Return ""
        End Get
    End Property

    '2.单价业务添加属性名称  
    Overridable ReadOnly Property ReportModelSortName() As String
        Get
            Return ReportName
        End Get
    End Property

    '3.添加页码控制 
    Overridable ReadOnly Property ReportIsSetPage() As Boolean
        Get
            ' True only when ReportModelSortName is exactly "单价分析表"; since that defaults to
            ' ReportName, a report gets page control either through that name or by overriding one
            ' of the two properties.
            Return ReportModelSortName = "单价分析表"
        End Get
    End Property

    '4.用来控制报表类型 显示的字段内容
    Public Property ReportIsBatchCreate() As Boolean
        Get
            Return _IsBatchCreate
        End Get
        Set(ByVal Value As Boolean)
            _IsBatchCreate = Value
        End Set
    End Property
    Private _IsBatchCreate As Boolean = False


    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        ' Orders by ReportName with String.CompareTo; a non-ReportBase argument falls through and
        ' yields 0, so it counts as equal.
        If TypeOf obj Is ReportBase Then
            Dim other As ReportBase = DirectCast(obj, ReportBase)
            Return ReportName.CompareTo(other.ReportName)
        End If
    End Function

    ''' <summary>
    ''' 保存报表
    ''' </summary>
    ''' <param name="buffer">报表二进制原始文件</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SaveReport(ByVal buffer As Byte()) As Object
        ' Stores the raw template bytes under ReportName; buffer must not be Nothing, since its
        ' Length sizes the Image parameter.
        SqlHelper.ExecuteScalar(_item.Connection, CommandType.StoredProcedure, "[dbo].[PR_ItemReports_SaveReportFile]", _
           New SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, ReportName), _
           New SqlParameter("@ReportFile", SqlDbType.Image, buffer.Length, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, buffer))
    End Function


    ''' <summary>
    ''' 读取报表二进制原始文件
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function OpenReport() As Byte()

    End Function

    Public MustOverride Function WriteWorkSheet(ByVal cell As AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
    Public MustOverride ReadOnly Property ReportSortName() As String


    Public MustOverride ReadOnly Property NeedSetFormat() As Boolean


    ''' <summary>
    ''' Key for every dbo.ItemReports read and update here and for sorting, so two reports returning
    ''' the same name share one row.
    ''' </summary>
    Protected MustOverride ReadOnly Property ReportName() As String
    Protected MustOverride ReadOnly Property TempletFileName() As String

    Public Sub SetReportInform(ByVal cn As SqlConnection, ByVal ExportReportname As String, ByVal pagesum As Integer, ByVal pageID As Integer, ByVal isPrint As Boolean)
        Dim isprint1 As Integer = 0
        If isPrint Then
            isprint1 = 1
        End If

        ' The three integers are formatted into the SQL text, while the file name and report name
        ' go as parameters; a Nothing export name or report name is sent as an empty string.
        SqlHelper.ExecuteNonQuery(cn, CommandType.Text, String.Format("update dbo.ItemReports set pagesum={0},PageBeginID={1},isprint={2},exportFilename=@ExportFilename where name=@Name", pagesum, pageID, isprint1), _
            New SqlParameter("@ExportFilename", SqlDbType.NVarChar) With {.Value = If(ExportReportname, String.Empty)}, _
            New SqlParameter("@Name", SqlDbType.VarChar, 100) With {.Value = If(ReportName, String.Empty)})
    End Sub


    '5.保存报表选项
    Protected Function LoadOption()
        Try
            ' Reads the blob written by SaveOption and rebuilds it with BinaryFormatter, so the
            ' stored type must still be loadable.
            Dim i As Object = SqlHelper.ExecuteScalar(_item.Connection, CommandType.StoredProcedure, "dbo.PR_ItemReports_GetOption", _
                         New SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, ReportName))
            If i Is Nothing OrElse i Is DBNull.Value Then
                Return Nothing
            End If
            Dim formater As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            Dim buffer() As Byte = i
            Dim o As Object = formater.Deserialize(New System.IO.MemoryStream(buffer))
            Return o
        Catch ex As Exception
            ' Any failure, including an unreadable blob, gives Nothing exactly like a missing
            ' option, so callers cannot tell the cases apart.
            Return Nothing
        End Try
    End Function
    Protected Function SaveOption(ByVal o As Object)
        Dim buffer() As Byte
        Dim formater As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim m As New MemoryStream
        ' o and everything it references must be serializable, or Serialize throws before the
        ' database is touched.
        formater.Serialize(m, o)
        buffer = m.ToArray()
        SqlHelper.ExecuteScalar(_item.Connection, CommandType.StoredProcedure, "dbo.PR_ItemReports_SetOption", _
                    New SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, ReportName), _
                    New SqlParameter("@OptionObject", SqlDbType.Image, buffer.Length, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, buffer))
        m.Close()
    End Function

    Protected Function GeteOptionAddPar() As String
        ' Takes the first column of the first row; if no row has this name, Rows(0) throws.
        Dim SelValue As Object = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "select ParAdd from  dbo.ItemReports where Name=@Name", _
            New SqlParameter("@Name", SqlDbType.VarChar, 100) With {.Value = If(ReportName, String.Empty)}).Tables(0).Rows(0)(0)
        ' Concatenating with "" turns a NULL ParAdd into an empty string.
        Return SelValue & ""
    End Function

    Protected Function SaveOptionAddPar(ByVal o As String)
        ' Counterpart of GeteOptionAddPar; a Nothing value is saved as an empty string rather than
        ' NULL.
        SqlHelper.ExecuteNonQuery(_item.Connection, CommandType.Text, "update dbo.ItemReports set ParAdd =@ParAdd where Name=@Name", _
            New SqlParameter("@ParAdd", SqlDbType.NVarChar) With {.Value = If(o, String.Empty)}, _
            New SqlParameter("@Name", SqlDbType.VarChar, 100) With {.Value = If(ReportName, String.Empty)})
    End Function

    Private Function GetSmallOrder() As Integer
        ' Convert.ToInt32 turns a Nothing result from the procedure into 0, so such a report gets
        ' SmallOrder 0.
        Return Convert.ToInt32(SqlHelper.ExecuteScalar(_item.Connection, CommandType.StoredProcedure, "[dbo].[PR_ItemReports_GetSmallOrder]", _
         New SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Proposed, ReportName)))
    End Function

End Class
