' Hosts a project's fee-setting page: a grid of fee categories (取费类别) and, for the selected
' category, a tree of its fee rows with name, unit, calculation base and rate. Selecting a
' category row drives LoadTree, which rebinds the tree through m_DataTree and m_HelperTree.
' m_NowRefesh blocks that reload while XRefresh rebinds the whole page. The parent form calls the
' IPageControls members to refresh, add, copy, paste and update command states, and the page's own
' commands replace the whole fee setup with rows copied from the foundation database. A
' three-stage check (duplicate names, undefined names, unresolvable references) queries the
' project tables and fills a result grid; double-clicking a result highlights the tree rows it
' concerns.
Imports C1.Win.C1FlexGrid
Imports WaterCost.Module
Imports WaterCost.Win

Public Class PFeeCtr
    Inherits System.Windows.Forms.UserControl
    Implements IPageControls

#Region " Windows 窗体设计器生成的代码 "

    ''' <summary>
    ''' The parent is stored before SpecialInitial runs, because that method builds the toolbars and
    ''' registers the commands through m_Parent.
    ''' </summary>
    Public Sub New(ByVal parent As FormItem)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        m_Parent = parent
        Me.SpecialInitial()
    End Sub

#End Region

    ''' <summary>
    ''' Each kind matches one stage of Checkfee. The stages run as duplicates, then undefined names,
    ''' then circular references, and only the first stage that finds something reports.
    ''' </summary>
    Private Enum CheckErrorType
        ''' <summary>名字重复错误</summary>
        RepeatError
        ''' <summary>公式错误[未定义名字]</summary>
        NotDim
        ''' <summary>循环引用错误</summary>
        Circle
    End Enum
    ''' <summary>
    ''' Describes one check finding. Key1 and Key2 carry different data per ErrorType: the
    ''' duplicated name for RepeatError; the undefined token plus the calculation-base text (or an
    ''' empty string for the category's own formula) for NotDim; an ArrayList of unresolved row
    ''' names for Circle.
    ''' </summary>
    Private Class CheckResult
        ''' <summary>检查的结果类型(重复名字错误,未定义错误,循环引用错误等)</summary>
        Private _errorType As CheckErrorType
        ''' <summary>错误关键字</summary>
        Private _key1 As Object
        Private _key2 As Object
        ''' <summary>
        ''' 错误所在的取费类别
        ''' </summary>
        ''' <remarks>foreign  ItemFetchFeeSort.FeeSortId</remarks>
        Public Property FeeSortId() As Int32
        ''' <summary>
        ''' 关键字2，
        ''' </summary>
        ''' <remarks>有可能用于定位该错误所在的行</remarks>
        Public Property FeeTreeId() As Int32

        ''' <summary>检查的结果类型(重复名字错误,未定义错误,循环引用错误等)</summary>
        Public Property ErrorType() As CheckErrorType
            Get
                Return _errorType
            End Get
            Set(ByVal Value As CheckErrorType)
                _errorType = Value
            End Set
        End Property
        ''' <summary>
        ''' 主关键字
        ''' </summary>
        ''' <remarks>定位错误的实际意义有不同意义</remarks>
        Public Property Key1() As Object
            Get
                Return _key1
            End Get
            Set(ByVal Value As Object)
                _key1 = Value
            End Set
        End Property
        ''' <summary>
        ''' 辅助关键字，
        ''' </summary>
        ''' <remarks>定位错误的实际意义有不同意义</remarks>
        Public Property Key2() As Object
            Get
                Return _key2
            End Get
            Set(ByVal Value As Object)
                _key2 = Value
            End Set
        End Property
        ''' <summary>
        ''' Key2 defaults to Nothing. CheckNotDim always passes a string, so ToString and the
        ''' double-click handler can test its length, while RepeatError and Circle results leave it
        ''' unset.
        ''' </summary>
        Public Sub New(ByVal terrorType As CheckErrorType, ByVal tFeeSortId As Int32, ByVal tkey1 As Object, Optional ByVal tkey2 As Object = Nothing)
            _errorType = terrorType
            _key1 = tkey1
            _feeSortId = tFeeSortId
            _key2 = tkey2
        End Sub
        ''' <summary>
        ''' Looks up the category's display name for the result grid. It runs one query per call, so
        ''' filling the grid costs one round trip per finding.
        ''' </summary>
        Public Function GetFeeSortName(ByVal conn As SqlClient.SqlConnection) As String
            Return SqlHelper.ExecuteScalar(conn, CommandType.Text, "select feesort from dbo.itemfetchfeesort where feesortid=" & Me._feeSortId.ToString).ToString()
        End Function
        ''' <summary>
        ''' Builds the message shown in the result grid. For NotDim, an empty Key2 means the token
        ''' came from the category's own unit-price formula; otherwise Key2 names the calculation
        ''' base that used it and the second message is returned.
        ''' </summary>
        Public Overrides Function ToString() As String
            Select Case _errorType
                Case CheckErrorType.NotDim
                    If Me._key2.ToString.Length = 0 Then Return "单价计算公式中使用的【" & _key1.ToString() & "】没有定义"
                    Return "取费基础【" & _key2.ToString() & "】中用到的【" & _key1.ToString() & "】没有定义"
                Case CheckErrorType.RepeatError
                    Return "名称【" & _key1.ToString() & "】出现重复"
                Case CheckErrorType.Circle
                    Return "取费基础中存在无法计算的项,可能是由循环引用导致"
                Case Else
                    Return _errorType.ToString() & "：" & _feeSortId.ToString() & "：" & _key1.ToString() & "：" & _key2.ToString()
            End Select
        End Function
    End Class

    ''' <summary>
    ''' Exposes the category grid's helper as this page's main helper; the tree helper is exposed
    ''' separately through XTreeHelper, and XDetailHelper returns Nothing.
    ''' </summary>
    Public ReadOnly Property XHelper() As GridDataHelper Implements IPageControls.XHelper
        Get
            Return m_HelperSort
        End Get
    End Property

#Region " =======分体积======= "

    Private m_Parent As FormItem
    ''' <summary>
    ''' Mirrors XAllowEdit; when it is false, XAfterAction only disables ButtonCal and leaves the
    ''' other command states untouched.
    ''' </summary>
    Private m_AllowEdit As Boolean
    Private m_HelperSort As GridDataHelper
    Private m_HelperTree As TreeDataHelper


    ''' <summary>
    ''' Category table for the project; created on the first XRefresh and reloaded on later ones.
    ''' </summary>
    Private m_DataSort As ItemFetchFeeSort
    ''' <summary>
    ''' Fee rows of one category. LoadTree switches its FeeSortId and reloads it instead of building
    ''' a new object.
    ''' </summary>
    Private m_DataTree As ItemFetchFee
    ''' <summary>
    ''' Set while XRefresh rebinds the category grid so that GridSortRowColChange does not reload
    ''' the tree mid-refresh; XRefresh then loads the tree once itself.
    ''' </summary>
    Private m_NowRefesh As Boolean

    ''' <summary>
    ''' Created in SpecialInitial and registered with the parent's command holder; WithEvents lets
    ''' the Handles clauses below receive their clicks.
    ''' </summary>
    Private WithEvents COMM_CHECKFEE As C1.Win.C1Command.C1Command
    Private WithEvents COMM_ADDOTHER As C1.Win.C1Command.C1Command
    Private WithEvents COMM_ALLFIX As C1.Win.C1Command.C1Command
    Private WithEvents COMM_ALLFOUND As C1.Win.C1Command.C1Command
    Private WithEvents COMM_ADDOTHER_E As C1.Win.C1Command.C1Command

    ''' <summary>
    ''' Sets up the grids' look, the toolbars and context menus, the data helpers and the event
    ''' wiring. It must run after InitializeComponent because it uses the designer-created grids and
    ''' panels.
    ''' </summary>
    Private Sub SpecialInitial()
        WinUtility.SetTreeFace(m_GridTree)
        WinUtility.SetGridFace(m_GridSort, True)
        WinUtility.SetGridFace(m_GridCheck, True)
        m_GridCheck.AllowEditing = False
        ' The check grid starts with only its header row; column 0 is a narrow indicator column,
        ' and columns 1 and 2 hold the category name and the message.
        m_GridCheck.Rows.Count = 1
        m_GridCheck.Rows.Fixed = 1
        m_GridCheck.Cols.Count = 3
        m_GridCheck(0, 1) = "取费类别"
        m_GridCheck(0, 2) = "检查结果"
        m_GridCheck.Cols(0).Width = 16
        m_GridCheck.Cols(1).Width = 200
        m_GridCheck.FocusRect = FocusRectEnum.None
        ' Owner drawing lets m_GridTree_OwnerDrawCell blank the rate cell of rows whose unit is
        ' not "%".
        m_GridTree.DrawMode = DrawModeEnum.OwnerDraw

        Dim link As C1.Win.C1Command.C1CommandLink
        ' CreateToolbar returns a toolbar that already holds the parent's links. The first link is
        ' retitled as adding a category, and SetMainContextMenu later reuses links by position, so
        ' the order of additions here matters.
        Dim toolBar As C1.Win.C1Command.C1ToolBar = m_Parent.CreateToolbar()
        toolBar.CommandLinks(0).ToolTipText = "添加取费类别"

        COMM_ADDOTHER_E = New C1.Win.C1Command.C1Command
        COMM_ADDOTHER_E.Text = "工程类别"
        COMM_ADDOTHER_E.ToolTipText = "选择其他工程类别取费"
        COMM_ADDOTHER_E.ImageIndex = 8
        ' Each command is added to the parent's command holder before a link is made to it; the
        ' same holder later attaches the context menus.
        m_Parent.C1HolderItemChild.Commands.Add(COMM_ADDOTHER_E)
        link = New C1.Win.C1Command.C1CommandLink(COMM_ADDOTHER_E)
        link.Delimiter = True
        link.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Text Or C1.Win.C1Command.ButtonLookFlags.Image
        toolBar.CommandLinks.Add(link)

        COMM_ADDOTHER = New C1.Win.C1Command.C1Command
        COMM_ADDOTHER.Text = "取费模板"
        COMM_ADDOTHER.ToolTipText = "选择其他取费模板"
        COMM_ADDOTHER.ImageIndex = 21
        m_Parent.C1HolderItemChild.Commands.Add(COMM_ADDOTHER)
        link = New C1.Win.C1Command.C1CommandLink(COMM_ADDOTHER)
        link.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Text Or C1.Win.C1Command.ButtonLookFlags.Image
        toolBar.CommandLinks.Add(link)

        ' The two category-type commands get no toolbar link; they are reachable only through the
        ' category grid's context menu.
        COMM_ALLFOUND = New C1.Win.C1Command.C1Command
        COMM_ALLFOUND.Text = "设置为建筑工程"
        COMM_ALLFOUND.ToolTipText = "类别设置为建筑工程"
        m_Parent.C1HolderItemChild.Commands.Add(COMM_ALLFOUND)

        COMM_ALLFIX = New C1.Win.C1Command.C1Command
        COMM_ALLFIX.Text = "设置为安装工程"
        COMM_ALLFIX.ToolTipText = "类别设置为安装工程"
        m_Parent.C1HolderItemChild.Commands.Add(COMM_ALLFIX)

        SetMainContextMenu(toolBar)
        PanelToolLeft.Controls.Add(toolBar)

        ' The second toolbar serves the fee tree and carries the check command.
        toolBar = m_Parent.CreateTreeToolBar()
        COMM_CHECKFEE = New C1.Win.C1Command.C1Command
        COMM_CHECKFEE.Text = "检查"
        COMM_CHECKFEE.ToolTipText = "检查取费设置是否正确"
        COMM_CHECKFEE.ImageIndex = 41
        m_Parent.C1HolderItemChild.Commands.Add(COMM_CHECKFEE)
        link = New C1.Win.C1Command.C1CommandLink(COMM_CHECKFEE)
        link.Delimiter = True
        link.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Text Or C1.Win.C1Command.ButtonLookFlags.Image
        toolBar.CommandLinks.Add(link)
        SetTreeContextMenu(toolBar)
        PanelToolRight.Controls.Add(toolBar)
        SetTreeContextMenu(toolBar)
        PanelToolRight.Controls.Add(toolBar)

        ' The leading "|" makes Split yield an empty first entry, so each column list starts with
        ' a blank name. The code below addresses columns by offset from Cols.Fixed: in the
        ' category grid, offset 0 is the id, 1 the name, 2 the formula and 6 the category type.
        m_HelperSort = New GridDataHelper("ITEM_ITEMFETCHFEESORT", "|FeeSortId|取费类别名称|CalFormula|人工系数|材料系数|机械系数|类别".Split("|"c), "")
        ' In the tree grid, as the code uses it, offset 3 is the name, 4 the unit, 5 the
        ' calculation base and 6 the rate.
        m_HelperTree = New TreeDataHelper("ITEM_ITEMFETCHFEE", "|TreeID|TreeCode|编号|名称|单位|计算基础|费率(%)|是否打印".Split("|"c), 1, 2, 0)
        ' The AfterBinding handlers re-apply combo lists, data maps and the silent check after
        ' every rebinding.
        AddHandler m_HelperTree.AfterBinding, AddressOf AfterTreeBingding
        AddHandler m_HelperSort.AfterBinding, AddressOf AfterGrigSortBingding
        AddHandler m_GridSort.AfterRowColChange, AddressOf GridSortRowColChange

        RichTextBoxHelp.Text = "  取费管理中关于 中间单价 的说明：" & vbCr & _
            "  中间单价可不参与取费，具体可在模版中实施，方法如下：" & vbCr & _
            "1. 中间单价自身可以选择土方工程石方工程等等取费类别。" & vbCr & _
            "2. 工程单价中若需引用中间单价，在相应的费用明细中添加一行，在计算基础的公式常量列表中选择{中间单价}。" & vbCr & _
            "3. 对新加的行取名 石渣运输 混凝土运输等等(名称不限制)，将 石渣运输 混凝土运输 添加需要处理的计算基础中。" & vbCr & _
            "     如 税金 的计算基础为 直接费+间接费+利润+石渣运输 ，合计 的计算基础为 直接费+间接费+利润+税金+石渣运输 " & vbCr & _
            "4.报表中取费列表中的中间单价行不显示，显示其明细项，如 水平运输 和 垂直运输，编号可在编号中统一输入如  a b c   以空格间隔。" & vbCr & _
            "5. 用户可灵活处理，如有疑问请和公司联系！"
        ' UpdateBtn runs on every application idle cycle to keep BtnMatch in step with the current
        ' category row.
        AddHandler Application.Idle, AddressOf UpdateBtn
    End Sub

    Public ReadOnly Property XPageType() As CanDoEnum Implements IPageControls.XPageType
        Get
            Return CanDoEnum.ItemFetchFee
        End Get
    End Property

    ''' <summary>
    ''' Reloads the categories, then forces the tree to reload for whatever row is current after
    ''' rebinding; m_NowRefesh stays set only across this span.
    ''' </summary>
    Public Sub XRefresh() Implements IPageControls.XRefresh
        m_NowRefesh = True
        If m_DataSort Is Nothing Then
            m_DataSort = New ItemFetchFeeSort(m_Parent.TheItem.Connection)
        Else
            m_DataSort.ReLoad()
        End If
        m_HelperSort.BeginBinding(m_GridSort, m_DataSort)
        LoadTree(True)
        m_NowRefesh = False
    End Sub

    ''' <summary>
    ''' Prompts for a category name, and an empty answer adds nothing. Column 1 of the new row
    ''' receives the name and the row is appended to the table, with any row error shown through
    ''' ErrorUtility. The tree is reloaded in either case.
    ''' </summary>
    Public Sub XAdd() Implements IPageControls.XAdd
        Dim val As String = GetInput.GetInputString(Resource.Items("INPUT_FEESORT_CAPTION"), Resource.Items("INPUT_FEESORT_DESCRIPTION"), "")
        If val.Length > 0 Then
            Dim newRow As DataRow = m_DataSort.GetNextEmptyRow
            newRow(1) = val
            m_DataSort.MouduleTable.Rows.Add(newRow)
            If newRow.HasErrors Then
                ErrorUtility.ParseError(newRow, m_DataSort, DataRowAction.Add, False)
            End If
        End If
        Me.LoadTree(True)
    End Sub


    ''' <summary>
    ''' Handles the parent's notifications. UpdateState sets command availability from the two
    ''' selections; Delete reloads the tree for the new current category; TreeDelete clears the
    ''' category formula once the last tree row is gone; TreeInsert re-enables the formula button.
    ''' </summary>
    Public Sub XAfterAction(ByVal type As XActionTypeEnum) Implements IPageControls.XAfterAction
        If type = XActionTypeEnum.UpdateState Then
            If m_AllowEdit Then
                Dim sel As Boolean = m_HelperSort.SelValid
                m_Parent.COMM_COPY.Enabled = sel
                m_Parent.COMM_DELETE.Enabled = sel
                m_Parent.COMM_PASTE.Enabled = ClipDataRow.CanPaste(m_Parent.TheItem, ClipRowFormatEnum.ItemFetchFee)
                If sel Then
                    If m_HelperTree.SelValid Then
                        ButtonCal.Enabled = True
                        m_Parent.SetTreeToolBar(True)
                        m_Parent.COMM_LOCKDRAG.Checked = m_HelperTree.CanDrag
                    Else
                        ButtonCal.Enabled = False
                        m_Parent.SetTreeToolBar(False)
                        ' With a category but no tree row selected, only inserting a first child
                        ' stays available; this is how an empty tree gets its first row.
                        m_Parent.COMM_INSERT_SUBFIRST.Enabled = True
                    End If
                Else
                    m_Parent.SetTreeToolBar(False)
                End If
            Else
                ButtonCal.Enabled = False
            End If
        ElseIf type = XActionTypeEnum.Delete Then
            LoadTree(False)
        ElseIf type = XActionTypeEnum.TreeDelete Then
            ' Acts only when the tree has no data rows left; otherwise a formula referring to
            ' deleted rows would remain in column 2 of the category row.
            If m_GridTree.Rows.Count = m_GridTree.Rows.Fixed Then
                Dim sortRow As DataRow = CType(m_GridSort.Rows(m_GridSort.Row).DataSource, DataRowView).Row
                sortRow.BeginEdit()
                sortRow.Item(2) = ""
                Me.TextBoxCal.Text = ""
                Me.ButtonCal.Enabled = False
                sortRow.EndEdit()
            End If
        ElseIf type = XActionTypeEnum.TreeInsert Then
            Me.ButtonCal.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Editing rights go straight to both grids, and XAfterAction reads the same flag.
    ''' </summary>
    Public Property XAllowEdit() As Boolean Implements IPageControls.XAllowEdit
        Get
            Return m_AllowEdit
        End Get
        Set(ByVal Value As Boolean)
            m_AllowEdit = Value
            m_GridSort.AllowEditing = Value
            m_GridTree.AllowEditing = Value
        End Set
    End Property

    ''' <summary>
    ''' Commits the cell editors in both grids so that pending text reaches the bound data before
    ''' the parent acts.
    ''' </summary>
    Public Sub XFinishEditing() Implements IPageControls.XFinishEditing
        m_GridTree.FinishEditing()
        m_GridSort.FinishEditing()
    End Sub

    Public ReadOnly Property XTreeHelper() As TreeDataHelper Implements IPageControls.XTreeHelper
        Get
            Return m_HelperTree
        End Get
    End Property
    Public ReadOnly Property XDetailHelper() As GridDataHelper Implements IPageControls.XDetailHelper
        Get
            Return Nothing
        End Get
    End Property
#End Region

#Region " =======剪切和粘帖============= "

    ''' <summary>
    ''' Copies the selected category rows, from the selection's TopRow to its BottomRow, into a
    ''' table with the same schema and marks them unchanged with AcceptChanges. m_DataTree then adds
    ''' its part for those categories to the same DataSet, and the result goes to the clipboard
    ''' under the fee format. A single selected row copies one category.
    ''' </summary>
    Public Sub XCopy(ByVal isMaster As Boolean) Implements IPageControls.XCopy
        Dim ds As New DataSet
        Dim tblDetail As DataTable = m_DataSort.MouduleTable.Clone
        Dim i As Integer = m_GridSort.Selection.TopRow
        Dim r As CellRange = m_GridSort.Selection
        For i = i To r.BottomRow
            tblDetail.ImportRow(CType(m_GridSort.Rows(i).DataSource, DataRowView).Row)
        Next
        tblDetail.AcceptChanges()
        ds.Tables.Add(tblDetail)
        m_DataTree.CopyDetail(ds)
        ClipDataRow.Copy(m_Parent.TheItem, ClipRowFormatEnum.ItemFetchFee, ds)
    End Sub

    ''' <summary>
    ''' Nothing happens when the clipboard holds no data in the fee format; otherwise m_DataTree
    ''' writes the pasted data and the whole page is refreshed.
    ''' </summary>
    Public Sub XPaste(ByVal isMaster As Boolean) Implements IPageControls.XPaste
        Dim ds As DataSet = ClipDataRow.GetPasteData(m_Parent.TheItem, ClipRowFormatEnum.ItemFetchFee)
        If ds Is Nothing Then Exit Sub
        m_DataTree.PasteDetail(ds)
        Me.XRefresh()

    End Sub
#End Region

    Public Sub XReplace(ByVal code As Object, ByVal unit As Object, ByVal type As Object, ByVal reAll As Boolean, ByVal Name As Object) Implements IPageControls.XReplace

    End Sub

    Public Sub XSetTitleVisual(ByVal b As Boolean) Implements IPageControls.XSetTitleVisual

    End Sub

    Public Sub XSetEditableColumnCorlor(ByVal setting As ItemSetting) Implements IPageControls.XSetEditableColumnCorlor

    End Sub

    ''' <summary>
    ''' After each tree binding, the unit column offers blank, 元 or %, the calculation-base column
    ''' gets an ellipsis button that opens the formula editor, and the tree is expanded to ten
    ''' levels.
    ''' </summary>
    Private Sub AfterTreeBingding(ByVal sender As Object, ByVal e As System.EventArgs)
        With m_GridTree
            .Cols(.Cols.Fixed + 4).ComboList = "|元|%"
            .Cols(.Cols.Fixed + 5).ComboList = "..."

            .Tree.Show(10)
        End With
    End Sub

    ''' <summary>
    ''' After the category binding, the type column shows names through FetchFeeSortMap, and a
    ''' silent check runs so the result panel matches the freshly loaded data.
    ''' </summary>
    Private Sub AfterGrigSortBingding(ByVal sender As Object, ByVal e As System.EventArgs)
        With m_GridSort
            .Cols(.Cols.Fixed + 6).DataMap = ModuleUtility.FetchFeeSortMap
            CheckfeeAfterChanged(True)
        End With
    End Sub

    ''' <summary>
    ''' The formula editor is offered the names of the current tree rows, and the edited formula
    ''' replaces the cell only on OK.
    ''' </summary>
    Private Sub GridTreeCellButtonClick(ByVal sender As Object, ByVal e As RowColEventArgs) Handles m_GridTree.CellButtonClick
        Dim dlg As New FormulaEditDlg
        If dlg.ShowDialog(GetNameList, m_GridTree.GetDataDisplay(e.Row, e.Col), True, False) = DialogResult.OK Then
            m_GridTree(e.Row, e.Col) = dlg.Formula
        End If
    End Sub

    ''' <summary>
    ''' Ignored during XRefresh; otherwise the tree is reloaded only if the selected category
    ''' differs from the one loaded.
    ''' </summary>
    Private Overloads Sub GridSortRowColChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs)
        If Me.m_NowRefesh Then Exit Sub
        Me.LoadTree(False)
    End Sub

    ''' <summary>
    ''' Edits the selected category's unit-price formula, using the tree row names as the
    ''' vocabulary, and writes it to column 2 of the bound row. The check grid also calls it with
    ''' Nothing arguments to open a formula that contains an undefined name.
    ''' </summary>
    Private Overloads Sub ButtonCal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCal.Click
        Dim dlg As New FormulaEditDlg
        If dlg.ShowDialog(GetNameList, TextBoxCal.Text, True, False) = DialogResult.OK Then
            TextBoxCal.Text = dlg.Formula
            Dim sortRow As DataRow = CType(m_GridSort.Rows(m_GridSort.Row).DataSource, DataRowView).Row
            sortRow.BeginEdit()
            sortRow.Item(2) = dlg.Formula
            sortRow.EndEdit()
        End If
    End Sub

    ''' <summary>
    ''' Rate cells (offset 6) can be edited only when the row's unit is "%".
    ''' </summary>
    Private Sub m_GridTree_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_GridTree.BeforeEdit

        Dim c As Integer = e.Col - m_GridTree.Cols.Fixed
        If c = 6 Then
            e.Cancel = Not ("%".Equals(m_GridTree(e.Row, m_GridTree.Cols.Fixed + 4)))
        End If

    End Sub

#Region " 验证和清理数据 "

    ''' <summary>
    ''' Names are trimmed before they are accepted, so the duplicate and reference checks compare
    ''' them without stray spaces.
    ''' </summary>
    Private Sub m_GridTree_ValidateEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.ValidateEditEventArgs) Handles m_GridTree.ValidateEdit
        Dim c As Integer = e.Col - m_GridTree.Cols.Fixed
        Select Case c
            Case 3
                m_GridTree.Editor.Text = m_GridTree.Editor.Text.Trim
        End Select

    End Sub
    ''' <summary>
    ''' Keeps the rate rule consistent: switching a unit away from "%" resets the rate to 100. Line
    ''' breaks in a name become spaces, so a name typed as "a", line feed, "b" is stored as "a b".
    ''' </summary>
    Private Sub m_GridTree_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_GridTree.AfterEdit
        Dim c As Integer = e.Col - m_GridTree.Cols.Fixed
        Select Case c
            Case 4
                If Not ("%".Equals(m_GridTree(e.Row, e.Col))) Then
                    m_GridTree(e.Row, m_GridTree.Cols.Fixed + 6) = 100D
                End If
            Case 3
                m_GridTree(e.Row, e.Col) = CStr(m_GridTree(e.Row, e.Col)).Replace(ChrW(10), " "c).Replace(ChrW(13), " "c)
        End Select

    End Sub
    ''' <summary>
    ''' Paints the rate cells of non-"%" rows blank, so the stored 100 is not shown.
    ''' </summary>
    Private Sub m_GridTree_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs) Handles m_GridTree.OwnerDrawCell

        If e.Row >= m_GridTree.Rows.Fixed AndAlso e.Col = (m_GridTree.Cols.Fixed + 6) Then
            If Not "%".Equals(m_GridTree(e.Row, m_GridTree.Cols.Fixed + 4)) Then
                e.Text = ""
            End If
        End If

    End Sub

    ''' <summary>
    ''' Empties the result grid back to its header row and hides the panel and its splitter.
    ''' </summary>
    Private Sub ButtonHideGrid_Click(ByVal sender As Object, ByVal e As EventArgs)
        m_GridCheck.Rows.Count = 1
        PanelCheck.Visible = False
        SplitterRight.Visible = False
    End Sub


    Private Sub COMM_CHECKFEE_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_CHECKFEE.Click
        Me.CheckfeeAfterChanged(False)   '点击按钮可以弹出消息
    End Sub
    ''' <summary>
    ''' Replaces or extends the project's fee setup with a template taken from the foundation
    ''' database.
    ''' </summary>
    Private Sub COMM_ADDOTHER_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_ADDOTHER.Click
        ' Lists every template name from tblFeeSort. Names with no matching RationSort in
        ' FetchFeeSort come back with RationSort -1 and the 【未安装】 prefix, and the descending sort
        ' puts those last.
        Dim sqlStr As String = "select cast(0 as bit) as Issel ,  x.RationSort  as RationSort" & _
        ",Case X.RationSort when  -1  then '【未安装】' + X.name  else X.name end  as Name,X.Memo as Memo" & _
         " from " & _
         "(select isnull(B.RationSort,-1) as RationSort,A.Name,A.Memo " & _
         " from  dbo.tblFeeSort A  left join ( select distinct Rationsort from  dbo.FetchFeeSort)  B on A.Rationsort=B.Rationsort) " & _
         "X order by X.rationsort desc"         'sqlStr为要运行的查询sql 
        Dim datanew As DataTable = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.Text, sqlStr).Tables(0)
        Dim dlg As New FeesortAdd(datanew)
        dlg.ShowDialog()
        ' The dialog leaves RationSortID at -1 when nothing was chosen.
        If dlg.RationSortID = -1 Then Exit Sub
        If DialogResult.Yes = MessageBox.Show("替换操作需要重新设置单价的取费，是否替换？", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) Then
            ' Declining this second question keeps the existing categories and inserts the
            ' template's categories alongside them.
            If DialogResult.Yes = MessageBox.Show("替换操作需要删除当前项目采用的取费模板，是否删除？", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) Then
                Dim delStr As String = "delete from  dbo.ItemFetchFeeSort "
                SqlHelper.ExecuteNonQuery(m_Parent.TheItem.Connection, CommandType.Text, delStr)
            End If
            ' Identity insert lets the copied categories keep their foundation FeeSortID values,
            ' which the copied fee rows reference. It is switched off after the inserts whether or
            ' not they failed.
            Dim insertID_On As String = " set   identity_insert   ItemFetchFeeSort   on"
            Dim insertID_Off As String = " set   identity_insert   ItemFetchFeeSort   off "
            ' The three coefficient columns start at 1, and {0} receives the chosen RationSort.
            ' The foundation tables are read by their three-part names through the project
            ' connection.
            Dim sqlInsert As String = "Insert into  ItemFetchFeeSort ( FeeSortID, FeeSort, CalFormula, ManualNum, MaterialNum, MachineNum, FetchFeeSortType) select  FeeSortID, FeeSort, CalFormula, 1,1,1,FetchFeeSortType from watercostfoundation..FetchFeeSort where rationsort={0}"
            Dim sqlInsertDetail As String = "Insert into  ItemFetchFee ( FeeSortID,  TreeCode, UserCode, Name, Unit, CalBase, Fee, IsShow) select    FeeSortID,  TreeCode, UserCode, Name, unit, CalBase, Fee, IsShow from watercostfoundation..FetchFee  where  FeeSortID in (select FeeSortID from  watercostfoundation..FetchFeeSort  where rationsort={0})"
            SqlHelper.ExecuteNonQuery(m_Parent.TheItem.Connection, CommandType.Text, insertID_On)
            Try
                SqlHelper.ExecuteNonQuery(m_Parent.TheItem.Connection, CommandType.Text, String.Format(sqlInsert, dlg.RationSortID))
                SqlHelper.ExecuteNonQuery(m_Parent.TheItem.Connection, CommandType.Text, String.Format(sqlInsertDetail, dlg.RationSortID))
            Catch ex As Exception
                ' A failed insert is only reported: rows written before the failure stay, and the
                ' refresh below shows whatever was written.
                MessageBox.Show(ex.Message, "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)

            End Try
            SqlHelper.ExecuteNonQuery(m_Parent.TheItem.Connection, CommandType.Text, insertID_Off)

        End If
        ' Also runs when the user declined the replacement.
        Me.XRefresh()
    End Sub


#End Region


    ''' <summary>
    ''' Replaces the fee setup with the categories of a chosen engineering type within the project's
    ''' own RationSort.
    ''' </summary>
    Private Sub COMM_ADDOTHER_E_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_ADDOTHER_E.Click

        ' The batch holds two queries and returns two tables: one for the EgType column of
        ' FetchFeeSort and one for the FetchFeeEgTypeDic table. If either comes back empty, the
        ' foundation database lacks the needed schema and the user is told to upgrade it.
        Dim tsql As String = "Select * from  WaterCostFoundation.dbo.syscolumns Where Name='EgType' And ID=OBject_ID('FetchFeeSort') " & _
        " Select * from  WaterCostFoundation.DBO.SYSOBJECTS WHERE ID = OBJECT_ID(N'[dbo].[FetchFeeEgTypeDic]') and xtype = N'U'"
        Dim datas As DataSet = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.Text, tsql)
        If datas.Tables(0).Rows.Count <= 0 Or datas.Tables(1).Rows.Count <= 0 Then
            MessageBox.Show("基础库取费数据未更新，请升级基础库！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Exit Sub
        End If

        Dim sqlStr As String = "select cast(0 as bit) as isSel,EgType,SameType, EgTypeName from  WaterCostFoundation.dbo.FetchFeeEgTypeDic where rationsort={0}"
        ' Engineering types are limited to the project's RationSort and fetched through the
        ' project connection.
        Dim datanew As DataTable = SqlHelper.ExecuteDataset(m_Parent.TheItem.Connection, CommandType.Text, String.Format(sqlStr, m_Parent.TheItem.TheProperty.RationSort)).Tables(0)
        Dim dlg As New FeeSortEtypeAdd(datanew)
        dlg.ShowDialog()

        ' EtypeID stays -1 when nothing was chosen. SameID is the second value placed in the IN
        ' lists below.
        If dlg.EtypeID = -1 Then Exit Sub

        If DialogResult.Yes = MessageBox.Show("替换操作需要删除当前项目采用的取费，并重新设置单价的取费，是否替换？", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) Then

            ' Unlike the template command, this one always deletes the existing categories once
            ' the user confirms.
            Dim delStr As String = "delete from  dbo.ItemFetchFeeSort "
            SqlHelper.ExecuteNonQuery(m_Parent.TheItem.Connection, CommandType.Text, delStr)

            Dim insertID_On As String = " set   identity_insert   ItemFetchFeeSort   on"
            Dim insertID_Off As String = " set   identity_insert   ItemFetchFeeSort   off"

            ' {0} is the project's RationSort and {1} and {2} are the two type values from the
            ' dialog, so categories of either type are copied.
            Dim sqlInsert As String = "Insert into  ItemFetchFeeSort ( FeeSortID, FeeSort, CalFormula, ManualNum, MaterialNum, MachineNum, FetchFeeSortType) select  FeeSortID, FeeSort, CalFormula, 1,1,1,FetchFeeSortType from watercostfoundation..FetchFeeSort where rationsort={0} and EgType in ({1},{2})"
            Dim sqlInsertDetail As String = "Insert into  ItemFetchFee ( FeeSortID,  TreeCode, UserCode, Name, Unit, CalBase, Fee, IsShow) select    FeeSortID,  TreeCode, UserCode, Name, unit, CalBase, Fee, IsShow from watercostfoundation..FetchFee  where  FeeSortID in (select FeeSortID from  watercostfoundation..FetchFeeSort  where rationsort={0} and EgType in ({1},{2}))"
            SqlHelper.ExecuteNonQuery(m_Parent.TheItem.Connection, CommandType.Text, insertID_On)
            Try
                SqlHelper.ExecuteNonQuery(m_Parent.TheItem.Connection, CommandType.Text, String.Format(sqlInsert, m_Parent.TheItem.TheProperty.RationSort, dlg.EtypeID, dlg.SameID))
                SqlHelper.ExecuteNonQuery(m_Parent.TheItem.Connection, CommandType.Text, String.Format(sqlInsertDetail, m_Parent.TheItem.TheProperty.RationSort, dlg.EtypeID, dlg.SameID))
            Catch ex As Exception
                MessageBox.Show(ex.Message, "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)

            End Try
            SqlHelper.ExecuteNonQuery(m_Parent.TheItem.Connection, CommandType.Text, insertID_Off)

        End If
        Me.XRefresh()

    End Sub

#Region " 智能检查 "
    ''' <summary>
    ''' Runs Checkfee and shows the outcome. b True means silent: no message when all is well, as
    ''' used after binding and on tree navigation. b False shows CHECK_OK. All tree highlight styles
    ''' are cleared first.
    ''' </summary>
    Private Sub CheckfeeAfterChanged(ByVal b As Boolean)
        Me.Cursor = Cursors.WaitCursor
        For i As Integer = m_GridTree.Rows.Fixed To m_GridTree.Rows.Count - 1
            m_GridTree.Rows(i).Style = Nothing
        Next

        Dim feeSortStr As ArrayList = Checkfee()
        If feeSortStr Is Nothing OrElse feeSortStr.Count = 0 Then
            If Not b Then
                Resource.ShowMessage("CHECK_OK")
            End If
            SplitterRight.Visible = False
            PanelCheck.Visible = False

        Else

            SplitterRight.Visible = True
            PanelCheck.Visible = True
            m_GridCheck.Rows.Count = 1
            Dim gridRow As C1.Win.C1FlexGrid.Row
            ' Each result row keeps its CheckResult in UserData so that a double-click can locate
            ' it; the category name costs one query per row.
            For i As Integer = 0 To feeSortStr.Count - 1
                gridRow = m_GridCheck.Rows.Add
                gridRow.UserData = feeSortStr(i)
                gridRow(1) = CType(feeSortStr(i), CheckResult).GetFeeSortName(m_Parent.TheItem.Connection)
                gridRow(2) = feeSortStr(i).ToString()
            Next

        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Jumps from a finding to its place. It selects the category row whose id matches FeeSortId,
    ''' which reloads the tree through GridSortRowColChange, then highlights the matching tree rows
    ''' in yellow.
    ''' </summary>
    Private Sub m_GridCheck_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_GridCheck.DoubleClick
        ' The highlight style is created on first use and reused afterwards.
        If Not m_GridTree.Styles.Contains("CheckeResult") Then
            Dim sty As C1.Win.C1FlexGrid.CellStyle = m_GridTree.Styles.Add("CheckeResult")
            sty.BackColor = Color.Yellow
        End If
        If m_GridCheck.Row < m_GridCheck.Rows.Fixed OrElse m_GridCheck.Row >= m_GridCheck.Rows.Count Then
            Exit Sub
        End If
        Dim result As CheckResult = CType(m_GridCheck.Rows(m_GridCheck.Row).UserData, CheckResult)
        Dim sortRow As Integer
        sortRow = m_GridSort.FindRow(result.FeeSortId, m_GridSort.Rows.Fixed, m_GridSort.Cols.Fixed + 0, False)
        ' A result of zero or below stops here, and this includes FindRow's -1 for an id that is
        ' not in the grid.
        If sortRow <= 0 Then Exit Sub
        m_GridSort.Row = sortRow
        m_GridTree.Tree.Show(m_GridTree.Tree.Indent)

        m_GridTree.Row = -1
        Select Case result.ErrorType
            Case CheckErrorType.NotDim
                ' An empty Key2 marks a token from the category formula, so the formula editor
                ' opens instead. Otherwise every tree row whose calculation base equals Key2 is
                ' highlighted.
                If result.Key2.ToString.Length = 0 Then
                    ButtonCal_Click(Nothing, Nothing)

                Else

                    For i As Integer = m_GridTree.Rows.Fixed To m_GridTree.Rows.Count - 1
                        If m_GridTree(i, m_GridTree.Cols.Fixed + 5).Equals(result.Key2) Then
                            m_GridTree.Rows(i).Style = m_GridTree.Styles("CheckeResult")
                        Else
                            m_GridTree.Rows(i).Style = Nothing
                        End If
                    Next

                End If
            ' Duplicates are located by comparing the name column with Key1.
            Case CheckErrorType.RepeatError
                For i As Integer = m_GridTree.Rows.Fixed To m_GridTree.Rows.Count - 1
                    If m_GridTree(i, m_GridTree.Cols.Fixed + 3).Equals(result.Key1) Then
                        m_GridTree.Rows(i).Style = m_GridTree.Styles("CheckeResult")
                    Else
                        m_GridTree.Rows(i).Style = Nothing
                    End If
                Next
            ' Rows whose names are among the unresolved names held in Key1 are highlighted.
            Case CheckErrorType.Circle
                Dim cell As ArrayList
                For i As Integer = m_GridTree.Rows.Fixed To m_GridTree.Rows.Count - 1
                    cell = CType(result.Key1, ArrayList)
                    If cell.Contains(m_GridTree(i, m_GridTree.Cols.Fixed + 3)) Then
                        m_GridTree.Rows(i).Style = m_GridTree.Styles("CheckeResult")
                    Else
                        m_GridTree.Rows(i).Style = Nothing
                    End If
                Next
        End Select

    End Sub

    ''' <summary>
    ''' Runs the stages in order and returns the first non-empty list, or Nothing when all pass. The
    ''' order matters: CheckCircle loads names into a Hashtable, whose Add throws on a duplicate
    ''' key, so duplicates must be ruled out first. An undefined name would otherwise also show up
    ''' as a false circular reference.
    ''' </summary>
    Private Function Checkfee() As ArrayList

        Dim result As New ArrayList
        Dim tSortTable As DataTable

        result = CheckRepeat()       '重复错误
        If result IsNot Nothing Then Return result

        ' Categories are taken in name order, so findings are listed in that order.
        tSortTable = SqlHelper.ExecuteDataset(m_Parent.TheItem.Connection, CommandType.Text, "select feesortid from dbo.itemfetchfeesort order by feesort").Tables(0)
        result = CheckNotDim(tSortTable)
        If result IsNot Nothing Then Return result


        result = CheckCircle(tSortTable)    '循环引用
        If result IsNot Nothing Then Return result

        Return Nothing
    End Function

    ''' <summary>
    ''' Groups fee rows by category and name and keeps the groups with more than one row; each
    ''' becomes a RepeatError with the name in Key1. It returns Nothing when there are no
    ''' duplicates, since re is assigned only in the found branch.
    ''' </summary>
    Private Function CheckRepeat() As ArrayList
        Dim tTable As DataTable = SqlHelper.ExecuteDataset(m_Parent.TheItem.Connection, CommandType.Text, "select feesortid, name from dbo.itemfetchfee group by feesortid, name having count(*) >1").Tables(0)
        Dim re As ArrayList
        If tTable.Rows.Count > 0 Then
            re = New ArrayList
            For Each repeatRow As DataRow In tTable.Rows
                re.Add(New CheckResult(CheckErrorType.RepeatError, Convert.ToInt32(repeatRow(0)), repeatRow(1)))
            Next
            Return re
        End If
        Return re
    End Function

    ''' <summary>
    ''' Finds fee rows whose calculation base can never be resolved. For each category it maps every
    ''' name to the names its base uses, starts from the seven built-in tokens, and repeatedly marks
    ''' a name resolved once everything it uses is resolved. Names still unresolved after at most
    ''' one pass per name become a Circle result.
    ''' </summary>
    Private Function CheckCircle(ByVal sortTable As DataTable) As ArrayList
        Dim result As ArrayList = New ArrayList
        Dim htName As Hashtable = New Hashtable
        Dim tName As Object
        Dim tSqr As SqlClient.SqlDataReader
        Dim tbResult As Boolean

        Dim tList As Collections.Specialized.StringCollection
        Dim cResult As ArrayList = Nothing

        ' The seven built-in tokens occupy indexes 0 to 6; the RemoveRange(7, ...) call below
        ' relies on this count to reset the list for each category.
        result.Add("{价差}")
        result.Add("{机械使用费}")
        result.Add("{人工费}")
        result.Add("{材料费}")
        result.Add("{未计价装置性材料费}")
        result.Add("{其它费用}")
        result.Add("{中间单价}")

        For Each tRow As DataRow In sortTable.Rows
            htName.Clear()
            tSqr = SqlHelper.ExecuteReader(m_Parent.TheItem.Connection, CommandType.Text, "select name, calbase from dbo.itemfetchfee where feesortid=" & tRow(0).ToString)
            While tSqr.Read
                htName.Add(tSqr.GetString(0), CustomFormula.FormulaParser.GetFormulaParam(tSqr.GetString(1)))
            End While
            tSqr.Close()

            result.RemoveRange(7, result.Count - 7)    '去掉以前所加的项
            For i As Integer = 0 To htName.Count - 1
                ' Stops early once every name is resolved. Example: A uses {人工费}, B uses A and C,
                ' and C uses B. Pass one resolves only A and later passes add nothing, so the
                ' count stays 8 instead of 10 and B and C are reported.
                If result.Count = htName.Count + 7 Then Exit For
                For Each tName In htName.Keys
                    If Not result.Contains(tName) Then
                        tList = CType(htName(tName), Collections.Specialized.StringCollection)
                        tbResult = True
                        For ii As Integer = 0 To tList.Count - 1
                            If Not result.Contains(tList(ii)) Then
                                tbResult = False
                                Exit For
                            End If
                        Next
                        If tbResult Then
                            result.Add(tName)
                        End If
                    End If
                Next
            Next
            ' Names still missing from the resolved list are collected as the cycle members for
            ' this category.
            If result.Count <> htName.Count + 7 Then
                If cResult Is Nothing Then
                    cResult = New ArrayList
                End If
                Dim temp As ArrayList = New ArrayList
                For Each tName In htName.Keys
                    If Not result.Contains(tName) Then
                        temp.Add(tName)
                    End If
                Next
                cResult.Add(New CheckResult(CheckErrorType.Circle, Convert.ToInt32(tRow(0)), temp))
            End If

        Next
        Return cResult
    End Function

    ''' <summary>
    ''' Reports names that formulas use but nothing defines. For each category, the allowed set is
    ''' the seven built-in tokens plus the names of that category's fee rows. The category's
    ''' unit-price formula and each distinct calculation base are parsed, and every parameter
    ''' outside the set becomes a NotDim result.
    ''' </summary>
    Private Function CheckNotDim(ByVal sortTable As DataTable) As ArrayList
        Dim result As ArrayList = New ArrayList
        result.Add("{价差}")
        result.Add("{机械使用费}")
        result.Add("{人工费}")
        result.Add("{材料费}")
        result.Add("{未计价装置性材料费}")
        result.Add("{其它费用}")
        result.Add("{中间单价}")

        Dim cResult As ArrayList = Nothing
        Dim tSqr, ssqr As SqlClient.SqlDataReader
        Dim calDetail As Collections.Specialized.StringCollection
        Dim feeSortResult As Object
        Dim tRow As DataRow

        For Each tRow In sortTable.Rows
            ' Resets the allowed set to the built-in tokens before this category's names are
            ' added.
            result.RemoveRange(7, result.Count - 7)    '去掉以前所加的项
            ssqr = SqlHelper.ExecuteReader(m_Parent.TheItem.Connection, CommandType.Text, "select  name from dbo.itemfetchfee where feesortid=" & tRow(0).ToString)
            While ssqr.Read
                result.Add(ssqr.GetValue(0))
            End While
            ssqr.Close()



            '取费选项公式
            feeSortResult = SqlHelper.ExecuteScalar(m_Parent.TheItem.Connection, CommandType.Text, "select calformula from dbo.itemfetchfeesort where feesortid=" & tRow(0).ToString)

            ' Convert.ToString turns a null formula into an empty string before parsing. Key2 is
            ' left empty to mark the category formula as the source.
            calDetail = CustomFormula.FormulaParser.GetFormulaParam(Convert.ToString(feeSortResult))
            For jj As Integer = 0 To calDetail.Count - 1
                If Not result.Contains(calDetail(jj)) Then
                    If cResult Is Nothing Then
                        cResult = New ArrayList
                    End If
                    cResult.Add(New CheckResult(CheckErrorType.NotDim, Convert.ToInt32(tRow(0)), calDetail(jj), ""))
                End If
            Next

            tSqr = SqlHelper.ExecuteReader(m_Parent.TheItem.Connection, CommandType.Text, "select  distinct(calbase) from dbo.itemfetchfee where feesortid=" & tRow(0).ToString)
            While tSqr.Read
                calDetail = CustomFormula.FormulaParser.GetFormulaParam(tSqr.GetString(0))

                For jj As Integer = 0 To calDetail.Count - 1
                    If Not result.Contains(calDetail(jj)) Then
                        If cResult Is Nothing Then
                            cResult = New ArrayList
                        End If
                        ' Key2 holds the full calculation-base text so that the double-click
                        ' handler can match tree rows by it.
                        cResult.Add(New CheckResult(CheckErrorType.NotDim, Convert.ToInt32(tRow(0)), calDetail(jj), tSqr.GetString(0)))
                    End If
                Next

            End While
            tSqr.Close()


        Next    'tRow In sortTable.Rows
        Return cResult
    End Function
#End Region

    ''' <summary>
    ''' Takes the current category id, or -1 without a valid row, and rebinds the tree when must is
    ''' True or the id differs from the one loaded. must is True on the first call, so m_DataTree is
    ''' never read before it exists. Afterwards the formula box shows the category's formula, and
    ''' ButtonCal is enabled only when a category is selected and its tree has rows.
    ''' </summary>
    Private Sub LoadTree(ByVal must As Boolean)
        Dim feeId As Object = -1
        If m_GridSort.Row >= m_GridSort.Rows.Fixed AndAlso m_GridSort.Row < m_GridSort.Rows.Count Then
            feeId = m_GridSort(m_GridSort.Row, m_GridSort.Cols.Fixed)
        End If
        If Not must Then
            must = Not m_DataTree.FeeSortId.Equals(feeId)
        End If
        If must Then
            If m_DataTree Is Nothing Then
                m_DataTree = New ItemFetchFee(m_Parent.TheItem.Connection, feeId)
            Else
                m_DataTree.FeeSortId = feeId
                m_DataTree.ReLoad()
            End If
            m_HelperTree.BeginBinding(m_GridTree, m_DataTree)
        End If
        If feeId.Equals(-1) Then
            TextBoxCal.Text = ""
            Me.ButtonCal.Enabled = False
        ElseIf m_GridTree.Rows.Count > m_GridTree.Rows.Fixed Then
            TextBoxCal.Text = m_GridSort(m_GridSort.Row, m_GridSort.Cols.Fixed + 2).ToString
            ButtonCal.Enabled = True
        Else
            TextBoxCal.Text = ""
            ButtonCal.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Collects the distinct non-empty names from the tree's name column as the vocabulary for the
    ''' formula editor.
    ''' </summary>
    Private Function GetNameList() As Collections.Specialized.StringCollection
        Dim result As Collections.Specialized.StringCollection = New Collections.Specialized.StringCollection
        Dim col As Integer = 3 + m_GridTree.Cols.Fixed
        Dim nameText As String
        For i As Integer = m_GridTree.Rows.Fixed To m_GridTree.Rows.Count - 1
            nameText = Convert.ToString(m_GridTree(i, col))
            If nameText.Length > 0 And Not result.Contains(nameText) Then
                result.Add(nameText)
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Builds the category grid's right-click menu from the toolbar's commands at positions 2, 3
    ''' and 1, followed by the two category-type commands. It depends on the link order set by
    ''' CreateToolbar and SpecialInitial.
    ''' </summary>
    Private Sub SetMainContextMenu(ByVal toolBar As C1.Win.C1Command.C1ToolBar)
        Dim link As C1.Win.C1Command.C1CommandLink
        Dim link2 As C1.Win.C1Command.C1CommandLink
        Dim link3 As C1.Win.C1Command.C1CommandLink
        Dim mainMenu As New C1.Win.C1Command.C1ContextMenu
        link3 = New C1.Win.C1Command.C1CommandLink(toolBar.CommandLinks(2).Command)
        mainMenu.CommandLinks.Add(link3)
        link3 = New C1.Win.C1Command.C1CommandLink(toolBar.CommandLinks(3).Command)
        mainMenu.CommandLinks.Add(link3)


        link3 = New C1.Win.C1Command.C1CommandLink(toolBar.CommandLinks(1).Command)
        link3.Delimiter = True
        mainMenu.CommandLinks.Add(link3)


        '按照指定费用值设置按钮
        link = New C1.Win.C1Command.C1CommandLink(COMM_ALLFIX)
        link2 = New C1.Win.C1Command.C1CommandLink(COMM_ALLFOUND)


        mainMenu.CommandLinks.Add(link2)
        mainMenu.CommandLinks.Add(link)
        m_Parent.C1HolderItemChild.SetC1ContextMenu(Me.m_GridSort, mainMenu)
    End Sub

#Region " 工程树的右键菜单 "

    ''' <summary>
    ''' Builds the tree's right-click menu from the parent's insert, move and delete-node commands,
    ''' with separators before the move group and before delete.
    ''' </summary>
    Private Sub SetTreeContextMenu(ByVal toolBar As C1.Win.C1Command.C1ToolBar)
        Dim linkInsertBrother, linkInsertChild, link1, linkMoveLeft As C1.Win.C1Command.C1CommandLink, linkMoveRight As C1.Win.C1Command.C1CommandLink, linkMoveUp As C1.Win.C1Command.C1CommandLink, linkMoveDown As C1.Win.C1Command.C1CommandLink

        Dim treeMenu As New C1.Win.C1Command.C1ContextMenu

        '添加下层取费行
        linkInsertChild = New C1.Win.C1Command.C1CommandLink(m_Parent.COMM_INSERT_SUBFIRST)
        ''添加同级取费行
        linkInsertBrother = New C1.Win.C1Command.C1CommandLink(m_Parent.COMM_INSERT_BROTHERFIRST)

        '删除选项命令
        link1 = New C1.Win.C1Command.C1CommandLink(m_Parent.COMM_DELETE_NODE)
        linkMoveLeft = New C1.Win.C1Command.C1CommandLink(m_Parent.COMM_MOVELEFT)
        linkMoveRight = New C1.Win.C1Command.C1CommandLink(m_Parent.COMM_MOVERIGHT)
        linkMoveUp = New C1.Win.C1Command.C1CommandLink(m_Parent.COMM_MOVEUP)
        linkMoveDown = New C1.Win.C1Command.C1CommandLink(m_Parent.COMM_MOVEDOWN)

        treeMenu.CommandLinks.Add(linkInsertChild)
        treeMenu.CommandLinks.Add(linkInsertBrother)
        linkMoveLeft.Delimiter = True
        treeMenu.CommandLinks.Add(linkMoveLeft)
        treeMenu.CommandLinks.Add(linkMoveRight)
        treeMenu.CommandLinks.Add(linkMoveUp)
        treeMenu.CommandLinks.Add(linkMoveDown)


        '删除选项命令
        link1.Delimiter = True
        treeMenu.CommandLinks.Add(link1)

        m_Parent.C1HolderItemChild.SetC1ContextMenu(Me.m_GridTree, treeMenu)

    End Sub

#End Region

    ''' <summary>
    ''' BtnMatch is enabled only for categories with a positive type (see UpdateBtn). After
    ''' confirmation, m_DataTree matches this category's fee rows and totals using the id at offset
    ''' 0 and the type at offset 6, then the page is refreshed. Any failure is shown as a message.
    ''' </summary>
    Private Sub BtnMatch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnMatch.Click
        Dim sureStr As String = "SURE_MATCH_FEE"
        '确认用【默认取费设置】同步【工程类别】取费明细中的【科目名称】相同的 取费类别的取费明细的编号、单位、名称，费率等。

        If Resource.ShowYesNo(sureStr, ModuleUtility.FetchFeeSortMap(m_GridSort(m_GridSort.Row, m_GridSort.Cols.Fixed + 6)), m_GridSort(m_GridSort.Row, m_GridSort.Cols.Fixed + 1)) Then
            Try
                m_DataTree.Match_Fee(m_GridSort(m_GridSort.Row, m_GridSort.Cols.Fixed + 0), m_GridSort(m_GridSort.Row, m_GridSort.Cols.Fixed + 6))
                m_DataTree.Match_Fee_total(m_GridSort(m_GridSort.Row, m_GridSort.Cols.Fixed + 0), m_GridSort(m_GridSort.Row, m_GridSort.Cols.Fixed + 6))
                Me.XRefresh()

            Catch ex As Exception
                MessageBox.Show(ex.Message, "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)

            End Try
        End If

    End Sub

    ''' <summary>
    ''' Any exception, such as no current row or an empty type cell, is swallowed and leaves the
    ''' button as it was.
    ''' </summary>
    Private Sub UpdateBtn(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Me.BtnMatch.Enabled = CInt(m_GridSort(m_GridSort.Row, m_GridSort.Cols.Fixed + 6)) > 0
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Shows the table returned by Get_Match_FeeTable in a dialog along with the project
    ''' connection; errors are reported rather than thrown.
    ''' </summary>
    Private Sub BtnSetAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSetAll.Click
        Try
            Dim frmShowFee As New FetchFeeShowSpecial(m_DataTree.Get_Match_FeeTable(), m_Parent.TheItem.Connection)
            frmShowFee.ShowDialog()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

    ''' <summary>
    ''' While the Check box is ticked, every tree cell move re-runs the silent check, which also
    ''' clears the highlight styles.
    ''' </summary>
    Private Sub m_GridTree_AfterRowColChange(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles m_GridTree.AfterRowColChange

        If Check.Checked Then
            CheckfeeAfterChanged(True)
        End If
    End Sub

    Public Sub XBeforeAction(ByVal type As XActionTypeEnum) Implements IPageControls.XBeforeAction

    End Sub

    ''' <summary>
    ''' Writes type value 2, the value behind the 安装工程 command, into every selected category row
    ''' from r1 to r2 through the grid, so the bound rows change; COMM_ALLFOUND below does the same
    ''' with 1 for 建筑工程.
    ''' </summary>
    Private Sub COMM_ALLFIX_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_ALLFIX.Click
        For r As Integer = m_GridSort.Selection.r1 To m_GridSort.Selection.r2
            m_GridSort.Rows(r)(m_GridSort.Cols.Fixed + 6) = 2
        Next
    End Sub

    Private Sub COMM_ALLFOUND_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_ALLFOUND.Click
        For r As Integer = m_GridSort.Selection.r1 To m_GridSort.Selection.r2
            m_GridSort.Rows(r)(m_GridSort.Cols.Fixed + 6) = 1
        Next
    End Sub

End Class
