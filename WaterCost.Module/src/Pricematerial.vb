Imports System.Text
Imports System.Data.SqlClient

#Region "定额材料"
''' <summary>
''' Loads the PriceMaterial table into a grid-backed DataTable and writes row edits back through the
''' TableBase overrides. The columns after ColFirstItem are built at run time, one per formula item,
''' so ColLastItem and ColPrice are only valid after ReLoad has run.
''' </summary>
Public Class PriceMaterial
    Inherits TableBase
    ''' <summary>
    ''' _item supplies the connection and the project settings read here (LimitMaterialPrice,
    ''' RationSort), and _conn is copied from item.Connection by the constructor.
    ''' </summary>
    Private _item As ItemModule
    Dim _conn As SqlConnection

#Region "///--- 定义列名与列号"

    Public Const TableName As String = "PriceMaterial"

    Public Const KeyColName As String = "MaterialCode"

    ''' <summary>
    ''' These fixed ordinals match the order of the leading columns in GetSelectCmd's SELECT list
    ''' (AllowDelete=0 through Unit=7), so changing that list means shifting these constants too.
    ''' </summary>
    Public Const ColAllowDelete As Integer = 0
    Public Const ColTreeId As Integer = 1
    Public Const ColMaterialCode As Integer = 2
    Public Const ColName As Integer = 3
    Public Const ColNameNew As Integer = 4
    Public Const ColNameSort As Integer = 5
    Public Const ColSpell As Integer = 6
    Public Const ColUnit As Integer = 7
    ''' <summary>
    ''' Formula item columns start at this ordinal, one column for each entry in _names, in the same
    ''' order.
    ''' </summary>
    Public Const ColFirstItem As Integer = 8
    ''' <summary>
    ''' ReLoad recomputes this; with 3 formula items it is 8+3-1=10, and with none it falls back to
    ''' ColUnit (7).
    ''' </summary>
    Private _ColLastItem As Integer
    Public ReadOnly Property ColLastItem() As Integer
        Get
            Return _ColLastItem
        End Get
    End Property
    ''' <summary>
    ''' Ordinal of the Price column, set by ReLoad to one past ColLastItem, e.g. 11 with 3 formula
    ''' items, or 8 with none.
    ''' </summary>
    Public _ColPrice As Integer
    Public ReadOnly Property ColPrice() As Integer
        Get
            Return _ColPrice
        End Get
    End Property

#End Region

    ''' <summary>
    ''' _cmd is reused by GetSelectCmd, and the update and insert format strings are rebuilt from
    ''' the table schema on each ReLoad, then filled from row.ItemArray.
    ''' </summary>
    Private _cmd As New StringBuilder, _UpdateCmd As String, _InsertCmd As String
    ''' <summary>
    ''' _names and _units are parallel lists filled by PriceMaterialCalFormula.GetList, and entry i
    ''' of each describes the same formula item; they drive the SELECT list, the column ordinals and
    ''' the captions.
    ''' </summary>
    Private _names As New System.Collections.Specialized.StringCollection
    Private _units As New System.Collections.Specialized.StringCollection
    Private _set As DataSet
    ''' <summary>
    ''' Copied into the TreeId column of every row produced by GetNextEmptyRow, and starts at -1.
    ''' </summary>
    Private _treeId As Object = -1
    Private _OnlyUsed As Boolean
    ''' <summary>
    ''' _NowRefrehs is True only while InsertRow is editing a row, so an UpdateRow call made during
    ''' that window returns True without touching the database.
    ''' </summary>
    Private _NowRefrehs As Boolean, _HaveFSD As Boolean
    ''' <summary>
    ''' Guards the name sync in UpdateRow; it is False only while that sync is editing the row, so a
    ''' nested UpdateRow skips the sync, and it is set back to True afterwards.
    ''' </summary>
    Private _NowRefrehsUpdate As Boolean = True

    Public Property OnlyUsed() As Boolean
        Get
            Return _OnlyUsed
        End Get
        Set(ByVal Value As Boolean)
            _OnlyUsed = Value
        End Set
    End Property

    Public Property TreeId() As Object
        Get
            Return _treeId
        End Get
        Set(ByVal Value As Object)
            _treeId = Value
        End Set
    End Property

    ''' <summary>
    ''' The order matters here: formula names must be loaded before GetSelectCmd, because the SELECT
    ''' has one bracketed column per name, and the write formats and column ordinals are derived
    ''' only after the new table is in place.
    ''' </summary>
    Public Overrides Sub ReLoad()
        _names.Clear()
        _units.Clear()
        PriceMaterialCalFormula.GetList(_conn, _names, _units)
        Dim cmd As String = GetSelectCmd()
        ' Keeps only materials whose code is referenced by assort details, machine details,
        ' semi-ration details, or ration details other than those with symbol=4 or with calstate=0
        ' and a non-blank team; UNION removes duplicate codes.
        If _OnlyUsed Then
            cmd &= " WHERE MaterialCode IN ( SELECT DetailCode FROM dbo.PriceAssortDetail union SELECT DetailCode FROM dbo.PriceMachineDetail union SELECT GljCode FROM dbo.ProjSemiRationDetail union SELECT GljCode FROM dbo.ProjRationDetail WHERE  not (symbol=4 or (calstate=0 and Rtrim(ltrim(team)) <>'')) )"
        End If

        _set = SqlHelper.ExecuteDataset(_conn, CommandType.Text, cmd)
        _set.Tables(0).TableName = "PRICEMATERIAL"
        Me.SetTable(_set.Tables(0))

        ' Update statements are keyed on the MaterialCode column, which is why UpdateRow renames a
        ' changed code before running this format.
        _UpdateCmd = ModuleUtility.GetUpdateFormatStr(m_dataTable, ColMaterialCode)
        _InsertCmd = ModuleUtility.GetInsertFormatStr(m_dataTable)

        ' With 2 formula items, ColLastItem = 8+2-1 = 9 and ColPrice = 10; with none, the price
        ' sits right after Unit at ordinal 8.
        If _names.Count > 0 Then
            _ColLastItem = ColFirstItem + _names.Count - 1
            _ColPrice = _ColLastItem + 1
        Else
            _ColLastItem = ColUnit
            _ColPrice = ColUnit + 1
        End If
    End Sub
    ''' <summary>
    ''' Fills each column with a type-based default: Boolean columns get False except AllowDelete,
    ''' which gets True so new rows stay deletable; String columns get ""; every other type gets 0.
    ''' The current TreeId is then stamped on the row.
    ''' </summary>
    Public Overrides Function GetNextEmptyRow() As DataRow
        Dim row As DataRow = m_dataTable.NewRow()
        Dim cols As DataColumnCollection = m_dataTable.Columns
        Dim i As Integer
        For i = 0 To cols.Count - 1
            If cols(i).DataType Is System.Type.GetType("System.Boolean") Then
                If (row.Table.Columns(i).ColumnName.Equals("AllowDelete")) Then
                    row(i) = True
                Else
                    row(i) = False
                End If
            ElseIf cols(i).DataType Is System.Type.GetType("System.String") Then
                row(i) = ""
            Else
                row(i) = 0
            End If
        Next
        row(ColTreeId) = _treeId
        Return row
    End Function
    ''' <summary>
    ''' Builds display text rather than a SQL key, e.g. material code A01 gives 代号"A01".
    ''' </summary>
    Public Overrides Function GetPrimaryKey(ByVal row As DataRow) As String
        Return "代号" & Chr(34) & row(ColMaterialCode).ToString & Chr(34)
    End Function
    Public Overrides ReadOnly Property ModuleSet() As DataSet
        Get
            Return _set
        End Get
    End Property
    ''' <summary>
    ''' 获取表中物料代码按数字编号最大的代码
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetMaxCode() As String
        ' Only codes of the greatest length are considered, so numeric-looking codes compare
        ' correctly as strings: with codes "9", "10" and "11", "9" is excluded and "11" is
        ' returned. An empty table yields "".
        Dim MaxCode As Object = SqlHelper.ExecuteScalar(_conn, _
            CommandType.Text, _
            "Select Max(MaterialCode) From dbo.PriceMaterial AS M " & _
            " Where not exists(Select * from dbo.PriceMaterial AS S Where Len(S.MaterialCode)>Len(M.MaterialCode))")
        If (MaxCode Is Nothing OrElse MaxCode Is DBNull.Value) Then
            Return ""
        Else
            Return MaxCode.ToString
        End If
    End Function
    ''' <summary>
    ''' Asks the database function fun_getspell for the spell text of a name, passed as an
    ''' NVarChar(40) parameter; InsertRow stores the result in the Spell column.
    ''' </summary>
    Public Function GetSpell(ByVal o As Object) As Object
        Return SqlHelper.ExecuteScalar(_conn,
                                            CommandType.Text,
                                             "select dbo.fun_getspell(@name)",
                                             New SqlParameter("@name", SqlDbType.NVarChar, 40) With {.Value = o})
    End Function

    ''' <summary>
    ''' 删除非定额物料
    ''' </summary>
    ''' <param name="conn"></param>
    ''' <param name="r">行号</param>
    ''' <remarks></remarks>
    Public Shared Sub deleteNotUsedMaterial(ByVal conn As SqlConnection, ByVal r As Integer)
        ' The DELETE text comes from the resource entry delete_NotUsedMaterial, with r substituted
        ' into its {0} placeholder.
        SqlHelper.ExecuteNonQuery(conn, CommandType.Text, String.Format(Resource.Items("delete_NotUsedMaterial"), r))
    End Sub

    ''' <summary>
    ''' 比较定额物料名称
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetNewMaterialList() As DataTable
        Dim dt As DataTable
        ' The project's RationSort is substituted into the resource query text before it runs, and
        ' the first result table is returned.
        dt = SqlHelper.ExecuteDataset(_conn, CommandType.Text, String.Format(Resource.Items("Match_UsedAndSelfRationMaterial"), _item.TheProperty.RationSort)).Tables(0)

        Return dt
    End Function

    ''' <summary>
    ''' 比较定额物料名称
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetNewMaterialPrice() As DataTable
        Dim dt As DataTable
        ' Same as GetNewMaterialList but uses the price-matching resource query, again filtered by
        ' RationSort.
        dt = SqlHelper.ExecuteDataset(_conn, CommandType.Text, String.Format(Resource.Items("Match_UsedAndSelfRationMaterialPrice"), _item.TheProperty.RationSort)).Tables(0)

        Return dt
    End Function

    ''' <summary>
    ''' 比较定额物料名称
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetDiffMaterialName() As DataTable
        Dim dt As DataTable
        ' Joins the foundation database's GljMaterial to PriceMaterial on code and returns only
        ' codes whose names differ, with an extra bit column ISselect set to 0 on every row.
        dt = SqlHelper.ExecuteDataset(_conn, CommandType.Text, " select cast(0 as bit ) as ISselect ,A.gljcode, A.Name as NameOld, B.Name as NameItem  FROM WaterCostFoundation.dbo.GljMaterial A , PriceMaterial B where A.Gljcode=B.Materialcode and A.Name<>B.Name").Tables(0)

        Return dt
    End Function

    ''' <summary>
    ''' 比较定额物料名称
    ''' </summary>
    ''' <remarks></remarks>
    Public Function updateMaterialName() As DataTable
        ' Copies Name into NameNew only where NameNew is the empty string; rows whose NameNew is
        ' NULL do not match the comparison and are left unchanged.
        SqlHelper.ExecuteNonQuery(_conn, CommandType.Text, "Update PriceMaterial set namenew=name where  namenew=''")
    End Function

    ''' <summary>
    ''' 材料单价类别
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetNewMaterialPriceList() As DataTable
        Dim dt As DataTable
        dt = SqlHelper.ExecuteDataset(_conn, CommandType.Text, "SELECT  Sort, Name FROM WaterCostFoundation.dbo.GljMaterialPriceType").Tables(0)

        Return dt
    End Function

    ''' <summary>
    ''' {0} is either empty or an extra SET clause for the limit price, e.g. Limit=True and
    ''' PriceSort=3 gives "set A.Price=B.price ,A.limitPrice=B.LimitPrice ... B.SortID=3". Only
    ''' materials whose code appears in that price sort change.
    ''' </summary>
    Public Sub UpdateNewMaterialPriceList(ByVal PriceSort As Integer, ByVal Limit As Boolean)
        Dim Sql As String = "UPDATE A set A. Price=B.price {0} from dbo.PriceMaterial A,watercostfoundation.dbo.GljMaterialPriceTable B WHERE A.MaterialCode=B.Gljcode AND B.SortID={1}"
        If Limit Then
            Sql = String.Format(Sql, ",A.limitPrice=B.LimitPrice ", PriceSort)
        Else
            Sql = String.Format(Sql, "", PriceSort)
        End If
        SqlHelper.ExecuteNonQuery(_conn, CommandType.Text, Sql)


    End Sub

    Public Overloads Function FindReco(ByVal name As String, ByVal unit As String) As Boolean
        Dim param() As SqlParameter, o As Object
        param = New SqlParameter() {New SqlParameter("@Name", SqlDbType.NVarChar, 100) With {.Value = name},
                                    New SqlParameter("@Unit", SqlDbType.NVarChar, 20) With {.Value = unit}
                                    }
        ' ExecuteScalar returns the first code found, so the result is True when at least one
        ' material has both this name and this unit; no match gives Nothing and therefore False.
        o = SqlHelper.ExecuteScalar(_conn, CommandType.Text, "Select materialcode from dbo.pricematerial where name=@name and unit=@unit", param)
        If o Is Nothing OrElse o Is DBNull.Value Then
            Return False
        Else
            Return True
        End If
    End Function


    ''' <summary>
    ''' 选择材料列的字段名称
    ''' </summary>
    ''' <param name="conn"></param>
    ''' <returns>名称，单位</returns>
    ''' <remarks></remarks>
    Public Shared Function MaterialColTable(ByVal conn As SqlConnection) As DataTable
        ' Returns the ItemName and Unit of each formula row, the same source the formula item
        ' columns are built from.
        MaterialColTable = SqlHelper.ExecuteDataset(conn, CommandType.Text, "SELECT ItemName,Unit FROM dbo.PriceMaterialCalFormula ").Tables(0)

    End Function


    Public Shared Sub ComputeAllPrice(ByVal conn As SqlConnection)
        ' Runs the whole price computation from the resource script CompMaterial, unlike the
        ' overload below, which builds its statement from the project formula.
        Dim Csq As String = Resource.Items("CompMaterial")
        SqlHelper.ExecuteNonQuery(conn, CommandType.Text, Csq)

    End Sub

    '利用定义好的材料公式，更新表中所有物料的单价
    Public Shared Sub ComputeAllPrice(ByVal item As ItemProperty)
        ' The formula is an SQL expression over PRICEMATERIAL columns; a Nothing or empty formula
        ' leaves all prices untouched.
        Dim Csq As String = item.MaterialCalFormula
        If Csq Is Nothing Then
            Return
        End If
        If Csq.Length = 0 Then
            Return
        End If
        ' Rows where the formula evaluates to 0 keep their old price; e.g. for formula [A]+[B], a
        ' row with A=2 and B=3 gets price 5, while a row with A=0 and B=0 is skipped. Errors are
        ' rethrown with their original stack.
        Try
            SqlHelper.ExecuteNonQuery(item.Connect, CommandType.Text, "UPDATE DBO.PRICEMATERIAL SET PRICE = " _
                    & Csq & " WHERE " & "(" & Csq & ")<>0")
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Shared Sub ClearAllLimitPrice(ByVal conn As SqlConnection)
        ' Zeroes LIMITPRICE on every row, with no filter.
        Dim Csq As String = "UPDATE DBO.PRICEMATERIAL SET LIMITPRICE = 0"
        SqlHelper.ExecuteNonQuery(conn, CommandType.Text, Csq)

    End Sub

    Public Shared Sub UpdateOnePirce(ByVal conn As SqlConnection, ByVal price As Decimal, ByVal code As String)
        ' Sets one material's price; if no row has that code, nothing changes and no error is
        ' raised.
        SqlHelper.ExecuteNonQuery(conn, CommandType.Text, _
            "UPDATE DBO.PRICEMATERIAL SET PRICE = @Price WHERE MATERIALCODE=@Code", _
            New SqlParameter("@Price", SqlDbType.Decimal) With {.Value = price}, _
            New SqlParameter("@Code", SqlDbType.NVarChar) With {.Value = code})
    End Sub

    ''' <summary>
    ''' Loading happens inside the constructor, so item must already expose a Connection and
    ''' TheProperty; the collections are recreated just before ReLoad fills them.
    ''' </summary>
    Public Sub New(ByVal item As ItemModule, ByVal onlyUsed As Boolean, ByVal haveFSD As Boolean)
        _item = item
        _conn = item.Connection
        _names = New System.Collections.Specialized.StringCollection
        _units = New System.Collections.Specialized.StringCollection
        _OnlyUsed = onlyUsed
        _HaveFSD = haveFSD
        ReLoad()
    End Sub

    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        ' Matches on the original code so a row whose code was edited before deletion is still
        ' found, and rows with AllowDelete=0 are never removed, which makes this return False.
        Return SqlHelper.ExecuteNonQuery(_conn, CommandType.Text,
        "DELETE FROM DBO.PRICEMATERIAL WHERE ALLOWDELETE=1 AND MATERIALCODE=@Code",
        New SqlParameter("@Code", SqlDbType.NVarChar) With {.Value = row(ColMaterialCode, DataRowVersion.Original)}) >= 1
    End Function

    ''' <summary>
    ''' For item types 2 and 16 the stored Name is composed as NameNew + " " + NameSort (e.g. "钢筋"
    ''' and "φ12" give "钢筋 φ12"); for other types NameNew mirrors Name. The spell text is taken from
    ''' the final Name.
    ''' </summary>
    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        _NowRefrehs = True
        Select Case ItemProperty.m_ItemType_ADll
            Case 2, 16
                row(ColName) = row(ColNameNew) & " " & row(ColNameSort)
            Case Else
                row(ColNameNew) = row(ColName)
        End Select
        row(ColSpell) = GetSpell(row(ColName))
        ' EndEdit commits the computed name and spell before ItemArray is read into the INSERT
        ' format, and the flag is cleared only after that.
        row.EndEdit()
        _NowRefrehs = False
        ' FormatBool is passed as the format provider, so Boolean values in ItemArray are rendered
        ' by it inside the SQL text.
        Return SqlHelper.ExecuteNonQuery(_conn, CommandType.Text, String.Format(New FormatBool, _InsertCmd, row.ItemArray)) >= 1
    End Function

    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        If _NowRefrehs Then
            Return True
        End If
        ' Applies the same name rules as InsertRow once per outer call; the flag stays False
        ' during EndEdit so any nested call does not repeat the composition.
        If _NowRefrehsUpdate Then
            _NowRefrehsUpdate = False
            Select Case ItemProperty.m_ItemType_ADll
                Case 2, 16
                    row(ColName) = row(ColNameNew) & " " & row(ColNameSort)
                Case Else
                    row(ColNameNew) = row(ColName)
            End Select
            row.EndEdit()
        End If
        _NowRefrehsUpdate = True
        ' Because the UPDATE format is keyed by MaterialCode, a changed code is renamed first,
        ' e.g. A01 to A02 renames the row, and the full update then targets A02. Only the second
        ' statement's row count decides the result.
        If Not row(ColMaterialCode).Equals(row(ColMaterialCode, DataRowVersion.Original)) Then
            SqlHelper.ExecuteNonQuery(_conn, CommandType.Text,
            "UPDATE DBO.PRICEMATERIAL SET MATERIALCODE=@NewCode WHERE MATERIALCODE=@OldCode",
                New SqlParameter("@NewCode", SqlDbType.NVarChar) With {.Value = row(ColMaterialCode)},
                New SqlParameter("@OldCode", SqlDbType.NVarChar) With {.Value = row(ColMaterialCode, DataRowVersion.Original)})
            Return SqlHelper.ExecuteNonQuery(_conn, CommandType.Text, String.Format(New FormatBool, _UpdateCmd, row.ItemArray)) >= 1
        Else
            Return SqlHelper.ExecuteNonQuery(_conn, CommandType.Text, String.Format(New FormatBool, _UpdateCmd, row.ItemArray)) >= 1
        End If
    End Function

    ''' <summary>
    ''' The array has Columns.Count+1 slots because VB array bounds are inclusive. iPrice is
    ''' ColFirstItem plus the number of formula items, and the trailing labels shift by one
    ''' depending on LimitMaterialPrice, just as the SELECT list does.
    ''' </summary>
    Public ReadOnly Property Captions() As String()
        Get
            Dim s(m_dataTable.Columns.Count) As String
            Dim iPrice As Integer = ColFirstItem + _names.Count
            s(ColAllowDelete) = " "
            s(ColTreeId) = "AllowDelete"
            s(ColMaterialCode) = "TreeId"
            s(ColName) = "代号"
            s(ColNameNew) = "材料名称"
            s(ColNameSort) = "名称"
            s(ColSpell) = "规格型号"
            s(ColUnit) = "Spell"
            s(ColFirstItem) = "单位"
            s(iPrice + 1) = "预算单价"
            If _item.TheProperty.LimitMaterialPrice Then
                s(iPrice + 2) = "限价"
                s(iPrice + 3) = "是否主材"
                s(iPrice + 4) = "业主供材"
                s(iPrice + 5) = "不调整"
                s(iPrice + 6) = "备注"
                s(iPrice + 7) = "使用量"
            Else
                s(iPrice + 2) = "是否主材"
                s(iPrice + 3) = "业主供材"
                s(iPrice + 4) = "不调整"
                s(iPrice + 5) = "备注"
                s(iPrice + 6) = "使用量"
            End If

            ' Formula item captions start at ColFirstItem+1 and include the unit when it is not
            ' empty, e.g. name 运费 with unit 元/t gives "运费(元/t)".
            For i As Integer = 0 To _names.Count - 1
                If _units(i).Length > 0 Then
                    s(ColFirstItem + 1 + i) = _names(i) & "(" & _units(i) & ")"
                Else
                    s(ColFirstItem + 1 + i) = _names(i)
                End If
            Next
            Return s
        End Get
    End Property

    ''' <summary>
    ''' Column order here must match the Col constants; e.g. names {运费, 损耗} give "... Unit, [运费],
    ''' [损耗], Price, ...". LimitPrice is included only when LimitMaterialPrice is set, which moves
    ''' every later column one place right.
    ''' </summary>
    Private Function GetSelectCmd() As String
        _cmd.Length = 0
        _cmd.Append("SELECT AllowDelete, TreeId, MaterialCode, Name,NameNew,NameSort, Spell, Unit,")
        For i As Integer = 0 To _names.Count - 1
            _cmd.Append(" [" & _names(i) & "],")
        Next
        _cmd.Append(" Price,")
        If _item.TheProperty.LimitMaterialPrice Then
            _cmd.Append(" LimitPrice,")
        End If
        _cmd.Append(" IsMainMaterial, MasterGive, NotAdjust, Memo, Amount,iscomp FROM DBO.PRICEMATERIAL")
        Return _cmd.ToString
    End Function

End Class
#End Region

#Region "专业预算的手工计算"
''' <summary>
''' Edits the manual-calculation rows of one material code through stored procedures, and returns to
''' each inserted row the TreeID that the database assigned.
''' </summary>
Public Class PriceManualCal
    Inherits TableBase
#Region "///--- 列定义"
    ''' <summary>
    ''' Pipe-separated captions in the same order as the Col constants, starting with an empty first
    ''' field.
    ''' </summary>
    Public Const Captions As String = "|TreeID|TreeCode|GljCode|编号|名称|单位|计算公式|计算式|单价|是否计价|备注"

    Public Const ColTreeID As Integer = 0
    Public Const ColTreeCode As Integer = 1
    Public Const ColGLjCode As Integer = 2
    Public Const ColUserCode As Integer = 3
    Public Const ColName As Integer = 4
    Public Const ColUnit As Integer = 5
    Public Const ColFormula As Integer = 6
    Public Const ColCalBase As Integer = 7
    Public Const ColPrice As Integer = 8
    Public Const ColIsPrice As Integer = 9
    Public Const ColMemo As Integer = 10
    Public Const TableName As String = "PriceManualCal"
    Public Const KeyColName As String = "treeid"

#End Region

    Private m_conn As SqlConnection
    Private m_set As DataSet
    ''' <summary>
    ''' Filters ReLoad and GetMaxLevel and is copied into new rows; setting the property does not
    ''' reload, so ReLoad must be called afterwards to see the new code's rows.
    ''' </summary>
    Private _gljcode As Object
    Private _refresh As Boolean

    Public Sub New(ByVal conn As SqlConnection, ByVal gljcode As Object)
        m_conn = conn
        _gljcode = gljcode
        ReLoad()
    End Sub

    Public Property gljcode() As Object
        Get
            Return _gljcode
        End Get
        Set(ByVal value As Object)
            _gljcode = value
        End Set
    End Property

    Public Overrides Sub ReLoad()
        ' The procedure receives the current code as NVarChar(50), and its first result table
        ' becomes the bound table.
        m_set = SqlHelper.ExecuteDataset(m_conn, CommandType.StoredProcedure, _
            "[dbo].[GS_ManualCal_Select]", _
            New SqlParameter("@gljcode", SqlDbType.NVarChar, 50) With {.Value = _gljcode})
        Me.SetTable(m_set.Tables(0))
    End Sub

    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
        ' TreeID is left unset here because InsertRow obtains it from the database; IsPrice starts
        ' False and the text fields start "".
        Dim row As DataRow = m_dataTable.NewRow()
        row.Item(ColTreeCode) = ""
        row.Item(ColGLjCode) = _gljcode
        row.Item(ColUserCode) = ""
        row.Item(ColName) = ""
        row.Item(ColUnit) = ""
        row.Item(ColCalBase) = ""
        row.Item(ColFormula) = ""
        row.Item(ColPrice) = 0
        row.Item(ColIsPrice) = False '新增手工计算条目「是否计价」指定为False值
        row.Item(ColMemo) = ""
        Return row
    End Function

    Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
        ' Returns "" for every row.
        Return ""
    End Function

    Public Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
        Get
            Return m_set
        End Get
    End Property

    Public Overrides Function GetMaxLevel() As Integer
        ' A NULL or missing result is treated as level 0.
        Dim o As Object = SqlHelper.ExecuteScalar(m_conn, CommandType.StoredProcedure, "[dbo].[PR_ManualCal_GetMaxLevel]",
                                                  New SqlParameter("@gljcode", SqlDbType.NVarChar, 50) With {.Value = _gljcode})
        If o Is Nothing OrElse o Is DBNull.Value Then
            Return 0
        Else
            Return Convert.ToInt32(o)
        End If
    End Function

    ''' <summary>
    ''' 新增物料
    ''' </summary>
    ''' <param name="row">表格行</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        ' @TreeID is an output parameter sent as NULL; the insert procedure fills it with the new
        ' row's id.
        Dim RET As Boolean, param() As SqlParameter = New SqlParameter() {
             New SqlParameter("@TreeID", SqlDbType.Int, 4) With {.Direction = ParameterDirection.Output, .IsNullable = True, .Precision = 10, .Value = DBNull.Value},
             New SqlParameter("@GLjCode", SqlDbType.NVarChar, 20) With {.IsNullable = True, .Value = row(ColGLjCode)},
             New SqlParameter("@TreeCode", SqlDbType.NVarChar, 50) With {.IsNullable = True, .Value = row(ColTreeCode)},
             New SqlParameter("@UserCode", SqlDbType.NVarChar, 50) With {.IsNullable = True, .Value = row(ColUserCode)},
             New SqlParameter("@Name", SqlDbType.NVarChar, 150) With {.IsNullable = True, .Value = row(ColName)},
             New SqlParameter("@Unit", SqlDbType.NVarChar, 20) With {.IsNullable = True, .Value = row(ColUnit)},
             New SqlParameter("@Formula", SqlDbType.NVarChar, 100) With {.IsNullable = True, .Value = row(ColFormula)},
             New SqlParameter("@Price", SqlDbType.Decimal, 18) With {.IsNullable = True, .Precision = 18, .Scale = 4, .Value = row(ColPrice)},
             New SqlParameter("@IsPrice", SqlDbType.Bit, 1) With {.IsNullable = True, .Value = row(ColIsPrice)},
             New SqlParameter("@Memo", SqlDbType.NVarChar, 250) With {.IsNullable = True, .Value = row(ColMemo)}}

        RET = SqlHelper.ExecuteNonQuery(m_conn, CommandType.StoredProcedure, "[dbo].[GS_ManualCal_Insert]", param) >= 1
        ' On success the generated id is written into ColTreeID (ordinal 0), and AcceptChanges
        ' marks the row unchanged, so later edits update it by that TreeID.
        If RET Then
            row.BeginEdit()
            row.Item(0) = param(0).Value
            row.EndEdit()
            row.AcceptChanges()
        End If

        Return RET
    End Function

    ''' <summary>
    ''' 更新物料
    ''' </summary>
    ''' <param name="row">表格行</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        ' The update is keyed by the row's current TreeID and, unlike InsertRow, also sends
        ' calbase from ColCalBase.
        Dim param() As SqlParameter = New SqlParameter() {
             New SqlParameter("@TreeID", SqlDbType.Int, 4) With {.IsNullable = True, .Precision = 10, .Value = row(ColTreeID)},
             New SqlParameter("@calbase", SqlDbType.NVarChar, 100) With {.IsNullable = True, .Value = row(ColCalBase)},
             New SqlParameter("@TreeCode", SqlDbType.NVarChar, 50) With {.IsNullable = True, .Value = row(ColTreeCode)},
             New SqlParameter("@UserCode", SqlDbType.NVarChar, 50) With {.IsNullable = True, .Value = row(ColUserCode)},
             New SqlParameter("@Name", SqlDbType.NVarChar, 150) With {.IsNullable = True, .Value = row(ColName)},
             New SqlParameter("@Unit", SqlDbType.NVarChar, 20) With {.IsNullable = True, .Value = row(ColUnit)},
             New SqlParameter("@Formula", SqlDbType.NVarChar, 100) With {.IsNullable = True, .Value = row(ColFormula)},
             New SqlParameter("@Price", SqlDbType.Decimal, 18) With {.IsNullable = True, .Precision = 18, .Scale = 4, .Value = row(ColPrice)},
             New SqlParameter("@IsPrice", SqlDbType.Bit, 1) With {.IsNullable = True, .Value = row(ColIsPrice)},
             New SqlParameter("@Memo", SqlDbType.NVarChar, 250) With {.IsNullable = True, .Value = row(ColMemo)}}
        Return SqlHelper.ExecuteNonQuery(m_conn, CommandType.StoredProcedure, "[dbo].[GS_ManualCal_Update]", param) >= 1

    End Function

    ''' <summary>
    ''' 数据源集合中提交更新到数据库
    ''' </summary>
    ''' <param name="row">删除的行</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        Dim param() As SqlParameter
        param = New SqlParameter() {
             New SqlParameter("@treeid", SqlDbType.Int, 4) With {.Precision = 10, .Value = row(ColTreeID, DataRowVersion.Original)}}
        Return SqlHelper.ExecuteNonQuery(m_conn, CommandType.StoredProcedure, "[dbo].[GS_ManualCal_Delete]", param) >= 1
    End Function

    ''' <summary>
    ''' 取回包含该工程类别的工程常数的哈希表 
    ''' </summary>
    ''' 工程常数的Key为常数的名称，Value是工程常数的数据值
    ''' <param name="grade">工程级别</param>
    ''' <param name="EngineeType">工程类型</param>
    ''' <param name="AreaKind">地区类别</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetManualConstantHash(ByVal grade As Integer, ByVal EngineeType As Integer, ByVal AreaKind As Integer) As Hashtable
        ' Maps each constant name to its value for the given grade, engineering type and area kind
        ' (passed as @AreaCode). If a name appears twice, the later row overwrites the earlier
        ' one.
        Dim hash As New Hashtable

        Dim ds As DataSet, row As DataRow

        ds = SqlHelper.ExecuteDataset(Me.m_conn, CommandType.StoredProcedure, "[dbo].[PR_MANUAL_CONST_Get]",
                                                    New SqlParameter("@Grade", SqlDbType.Int, 20) With {.IsNullable = True, .Value = grade},
                                                    New SqlParameter("@EngineeType", SqlDbType.Int, 20) With {.IsNullable = True, .Value = EngineeType},
                                                    New SqlParameter("@AreaCode", SqlDbType.Int, 20) With {.IsNullable = True, .Value = AreaKind})

        For Each row In ds.Tables(0).Rows
            hash.Item(row("name")) = row("value")
        Next

        Return hash
    End Function

End Class
#End Region
