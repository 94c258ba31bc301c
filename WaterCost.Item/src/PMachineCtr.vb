Imports WaterCost.Module
Imports WaterCost.Win
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command

''' <summary>
''' Page for machine prices (台时费). The upper grid lists the machines (PriceMachine), shown with
''' their category (PriceMachineSort); the lower grid holds the makeup of the selected machine
''' (PriceMachineDetail), whose first, second and third class lines Compute Current totals.
''' </summary>
Public Class PMachineCtr
    Inherits System.Windows.Forms.UserControl
    Implements IPageControls

    ''' <summary>
    ''' The parent has to be stored before SpecialInitial, because that method builds both toolbars
    ''' and the command from the parent.
    ''' </summary>
    Public Sub New(ByVal p As FormItem)
        MyBase.New()
        InitializeComponent()
        m_Parent = p
        SpecialInitial()
    End Sub

    ''' <summary>
    ''' Splitting at the pipe gives an empty first entry, because the string starts with a
    ''' separator. The order must stay in step with the PriceMachine column constants that
    ''' BindingMachine offsets by the fixed columns.
    ''' </summary>
    Private Const Captions As String = "|AllowDelete|类别|代号|名称|规格|型号|Spell|是否主材|单位|台时费|限价|一类费用|二类费用|三类费用|" _
        & "一类费用(限价)|二类费用(限价)|三类费用(限价)|三类费用(另计)|机械类型|年份|使用量|备注"

    Private m_Parent As FormItem
    Private m_HelperMachine, m_HelperDetail As GridDataHelper
    ''' <summary>
    ''' m_Machine and m_Detail are created on first use, by XRefresh and LoadDetail. Later calls
    ''' reuse them and only reload their data.
    ''' </summary>
    Private m_Machine As PriceMachine
    Private m_Detail As PriceMachineDetail
    Private m_AllowEdit As Boolean
    ''' <summary>
    ''' While True, row changes of the machine grid do not reload the makeup.
    ''' </summary>
    Private m_NowRefresh As Boolean
    ''' <summary>
    ''' Created in SpecialInitial and registered with the parent's command holder. WithEvents lets
    ''' COMM_SORT_Click receive its clicks.
    ''' </summary>
    Private WithEvents COMM_SORT As C1Command

#Region " 设计器 "
    Friend WithEvents PanelToolMain As System.Windows.Forms.Panel
    Friend WithEvents LabelTitle As System.Windows.Forms.Label
    Friend WithEvents m_GridMachine As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents SplitterH As System.Windows.Forms.Splitter
    Friend WithEvents PanelDetail As System.Windows.Forms.Panel
    Friend WithEvents PanelToolDetail As System.Windows.Forms.Panel
    Friend WithEvents LabelDetail As System.Windows.Forms.Label
    Friend WithEvents m_GridDetail As C1.Win.C1FlexGrid.C1FlexGrid

    Private Sub InitializeComponent()
        Me.PanelToolMain = New System.Windows.Forms.Panel
        Me.LabelTitle = New System.Windows.Forms.Label
        Me.m_GridMachine = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.SplitterH = New System.Windows.Forms.Splitter
        Me.PanelDetail = New System.Windows.Forms.Panel
        Me.PanelToolDetail = New System.Windows.Forms.Panel
        Me.LabelDetail = New System.Windows.Forms.Label
        Me.m_GridDetail = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.SuspendLayout()
        Me.PanelToolMain.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelToolMain.Size = New System.Drawing.Size(613, 24)
        Me.LabelTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelTitle.Size = New System.Drawing.Size(613, 18)
        Me.LabelTitle.Text = " 机械台时费:"
        Me.m_GridMachine.Dock = System.Windows.Forms.DockStyle.Top
        Me.m_GridMachine.Rows.DefaultSize = 18
        Me.m_GridMachine.Size = New System.Drawing.Size(613, 300)
        Me.SplitterH.Dock = System.Windows.Forms.DockStyle.Top
        Me.SplitterH.Size = New System.Drawing.Size(613, 3)
        Me.PanelToolDetail.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelToolDetail.Size = New System.Drawing.Size(613, 24)
        Me.LabelDetail.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelDetail.Size = New System.Drawing.Size(613, 18)
        Me.LabelDetail.Text = " 台时费组成:"
        Me.m_GridDetail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_GridDetail.Rows.DefaultSize = 18
        Me.PanelDetail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelDetail.Controls.Add(Me.m_GridDetail)
        Me.PanelDetail.Controls.Add(Me.LabelDetail)
        Me.PanelDetail.Controls.Add(Me.PanelToolDetail)
        Me.Controls.Add(Me.PanelDetail)
        Me.Controls.Add(Me.SplitterH)
        Me.Controls.Add(Me.m_GridMachine)
        Me.Controls.Add(Me.LabelTitle)
        Me.Controls.Add(Me.PanelToolMain)
        Me.Name = "PMachineCtr"
        Me.Size = New System.Drawing.Size(613, 559)
        Me.ResumeLayout(False)
    End Sub
#End Region

    Private Sub SpecialInitial()
        WinUtility.SetGridFace(m_GridMachine, True)
        WinUtility.SetGridFace(m_GridDetail, True)

        ' The first link of the shared toolbar is the add command; the category command is
        ' appended after a delimiter as a text-only button.
        Dim tb As C1ToolBar = m_Parent.CreateToolbar()
        tb.CommandLinks(0).ToolTipText = "添加机械"
        COMM_SORT = New C1Command
        COMM_SORT.Text = "类别系数"
        m_Parent.C1HolderItemChild.Commands.Add(COMM_SORT)
        tb.CommandLinks.Add(New C1CommandLink(COMM_SORT) With {.Delimiter = True, .ButtonLook = ButtonLookFlags.Text})
        PanelToolMain.Controls.Add(tb)
        PanelToolDetail.Controls.Add(m_Parent.CreateDetailToolBar())

        ' Each helper raises AfterBinding after BeginBinding binds its grid. The handlers hide,
        ' lock and map columns at that point, so they run again on every rebind.
        m_HelperMachine = New GridDataHelper("ITEM_PRICEMACHINE", Captions.Split("|"c), "机械")
        m_HelperDetail = New GridDataHelper("ITEM_PRICEMACHINEDETAIL", PriceMachineDetail.Cpations.Split("|"c), "台时费组成")
        AddHandler m_HelperMachine.AfterBinding, AddressOf BindingMachine
        AddHandler m_HelperDetail.AfterBinding, AddressOf BindingDetail
        ' Moving the selection in the machine grid leads to LoadDetail, which shows the makeup of
        ' the newly selected machine.
        AddHandler m_GridMachine.AfterRowColChange, AddressOf ChangeMachineSel
    End Sub

    ''' <summary>
    ''' The category shows by name; the totals come from the compute and are read-only.
    ''' </summary>
    Private Sub BindingMachine(ByVal sender As Object, ByVal e As EventArgs)
        ' Data column indexes are offset by the number of fixed columns, so column k of the table
        ' sits at grid column f + k.
        Dim f As Integer = m_GridMachine.Cols.Fixed
        Dim sorts As New Specialized.ListDictionary
        ' The category list is read again from a new PriceMachineSort on every binding, so edits
        ' made in the category dialog show after the next refresh. ListDictionary.Add throws on a
        ' repeated tree id.
        For Each r As DataRow In New PriceMachineSort(m_Parent.TheItem.Connection).MouduleTable.Rows
            sorts.Add(r(PriceMachineSort.ColTreeId), r(PriceMachineSort.ColName))
        Next
        m_GridMachine.Cols(f + PriceMachine.ColTreeId).DataMap = sorts
        m_GridMachine.Cols(f + PriceMachine.ColAllowDelete).Visible = False
        m_GridMachine.Cols(f + PriceMachine.ColSpell).Visible = False
        ' Both bounds are exclusive. For example, if ColLimitPrice were 5 and ColPthirdFee 9, grid
        ' columns f + 6 through f + 8 would become read-only.
        For c As Integer = PriceMachine.ColLimitPrice + 1 To PriceMachine.ColPthirdFee - 1
            m_GridMachine.Cols(f + c).AllowEditing = False
        Next
        m_GridMachine.Cols(f + PriceMachine.ColAmount).AllowEditing = False
    End Sub

    ''' <summary>
    ''' Only the formula, the computed amount and the class of a line are written back.
    ''' </summary>
    Private Sub BindingDetail(ByVal sender As Object, ByVal e As EventArgs)
        Dim f As Integer = m_GridDetail.Cols.Fixed
        ' Keys 1 to 3 are the class values stored in the ColType column; the DataMap shows their
        ' names and restricts the editor to these three.
        Dim types As New Specialized.ListDictionary
        types.Add(1, "一类费用")
        types.Add(2, "二类费用")
        types.Add(3, "三类费用")
        m_GridDetail.Cols(f + PriceMachineDetail.ColMachineCode).Visible = False
        ' The range is inclusive at both ends. The line code is changed only through XReplace.
        For c As Integer = PriceMachineDetail.ColDetailCode To PriceMachineDetail.ColOldAmount
            m_GridDetail.Cols(f + c).AllowEditing = False
        Next
        m_GridDetail.Cols(f + PriceMachineDetail.ColType).DataMap = types
    End Sub

    Private Sub ChangeMachineSel(ByVal sender As Object, ByVal e As RangeEventArgs)
        ' XRefresh sets this flag while it rebinds the machine grid, then forces its own reload.
        ' This skips the reloads that each intermediate row change would cause.
        If m_NowRefresh Then Return
        LoadDetail(False)
    End Sub

    ''' <summary>
    ''' Loads the makeup of the selected machine ("" when none is selected); unless must, only when
    ''' that machine changed.
    ''' </summary>
    Private Sub LoadDetail(ByVal must As Boolean)
        ' When no valid row is selected, the code stays the empty string and is still passed on to
        ' the makeup.
        Dim code As Object = ""
        If m_HelperMachine.SelValid Then code = m_GridMachine(m_GridMachine.Row, m_GridMachine.Cols.Fixed + PriceMachine.ColMachineCode)
        If m_Detail Is Nothing Then
            m_Detail = New PriceMachineDetail(m_Parent.TheItem.Connection, code)
        ElseIf must OrElse Not code.Equals(m_Detail.MachineCode) Then
            m_Detail.MachineCode = code
            m_Detail.ReLoad()
        Else
            ' The same machine without force keeps the current grid binding and its scroll and
            ' selection state.
            Return
        End If
        m_HelperDetail.BeginBinding(m_GridDetail, m_Detail)
    End Sub

    Private Sub COMM_SORT_Click(ByVal sender As Object, ByVal e As ClickEventArgs) Handles COMM_SORT.Click
        ' The category names shown in the machine grid update only when BindingMachine runs again
        ' on the next binding.
        Dim dlg As New PriceMachineSortDlg(m_Parent.TheItem.Connection)
        dlg.ShowDialog()
    End Sub

    Public Sub XRefresh() Implements IPageControls.XRefresh
        ' The flag must be set before binding, because binding moves the row. LoadDetail(True)
        ' then reloads even when the selected code is unchanged, since the makeup data may have
        ' changed.
        m_NowRefresh = True
        If m_Machine Is Nothing Then
            m_Machine = New PriceMachine(m_Parent.TheItem.Connection)
        Else
            m_Machine.ReLoad()
        End If
        m_HelperMachine.BeginBinding(m_GridMachine, m_Machine)
        LoadDetail(True)
        m_NowRefresh = False
    End Sub

    Public Sub XAdd() Implements IPageControls.XAdd
        ' This expects XRefresh to have run, because only XRefresh assigns m_Machine.
        Dim dlg As New PriceMachineDlg(m_Machine)
        dlg.ShowDialog()
    End Sub

    Public Property XAllowEdit() As Boolean Implements IPageControls.XAllowEdit
        Get
            Return m_AllowEdit
        End Get
        Set(ByVal value As Boolean)
            m_AllowEdit = value
            m_GridMachine.AllowEditing = value
            m_GridDetail.AllowEditing = value
            ' The category command follows the editing right; the grids' editing flags are set
            ' with it.
            COMM_SORT.Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' Rows are not copied on this page; the makeup commands need a selected machine.
    ''' </summary>
    Public Sub XAfterAction(ByVal type As XActionTypeEnum) Implements IPageControls.XAfterAction
        Select Case type
            Case XActionTypeEnum.UpdateState
                ' With editing off, the commands keep whatever state they had.
                If Not m_AllowEdit Then Return
                Dim bl As Boolean = m_HelperMachine.SelValid
                m_Parent.COMM_DELETE.Enabled = bl
                m_Parent.COMM_COPY.Enabled = False
                m_Parent.COMM_PASTE.Enabled = False
                m_Parent.COMM_DETAIL_ADD.Enabled = bl
                ' Deleting makeup lines needs both a valid machine and a valid makeup selection.
                bl = bl AndAlso m_HelperDetail.SelValid
                m_Parent.COMM_DETAIL_DEL.Enabled = bl
                ' Replacing is enabled only when the selection covers a single row (r1 = r2),
                ' since XReplace acts on the current row alone.
                m_Parent.COMM_DETAIL_REPLACE.Enabled = bl AndAlso m_GridDetail.Selection.r1 = m_GridDetail.Selection.r2
                m_Parent.COMM_DETAIL_COPY.Enabled = False
                m_Parent.COMM_DETAIL_PASTE.Enabled = False
            Case XActionTypeEnum.Delete
                ' After a delete, the makeup is reloaded by force, because the selected machine or
                ' its lines may have changed.
                LoadDetail(True)
        End Select
    End Sub

    Public Sub XBeforeAction(ByVal type As XActionTypeEnum) Implements IPageControls.XBeforeAction
    End Sub

    Public Sub XFinishEditing() Implements IPageControls.XFinishEditing
        ' Commits any open cell editor in both grids so pending edits reach the bound tables
        ' before an action.
        m_GridMachine.FinishEditing()
        m_GridDetail.FinishEditing()
    End Sub

    Public ReadOnly Property XPageType() As CanDoEnum Implements IPageControls.XPageType
        Get
            Return CanDoEnum.MachineEnum
        End Get
    End Property

    Public ReadOnly Property XHelper() As GridDataHelper Implements IPageControls.XHelper
        Get
            ' The machine helper is the main helper and the makeup helper the detail one; this
            ' page has no tree.
            Return m_HelperMachine
        End Get
    End Property

    Public ReadOnly Property XTreeHelper() As TreeDataHelper Implements IPageControls.XTreeHelper
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property XDetailHelper() As GridDataHelper Implements IPageControls.XDetailHelper
        Get
            Return m_HelperDetail
        End Get
    End Property

    Public Sub XCopy(ByVal isMaster As Boolean) Implements IPageControls.XCopy
    End Sub

    Public Sub XPaste(ByVal isMaster As Boolean) Implements IPageControls.XPaste
    End Sub

    ''' <summary>
    ''' Replaces the code of the selected makeup line, in this machine or (reAll) in every one. The
    ''' line keeps its class (一类/二类/三类), which is what Type holds here.
    ''' </summary>
    Public Sub XReplace(ByVal code As Object, ByVal unit As Object, ByVal type As Object, ByVal reAll As Boolean, ByVal Name As Object) Implements IPageControls.XReplace
        Dim f As Integer = m_GridDetail.Cols.Fixed
        ' Replace gets the old line code and its class from the current grid row. When it returns
        ' False, a warning is shown from the resource key; on success the makeup is reloaded by
        ' force to show the new codes.
        If Not m_Detail.Replace(m_GridDetail(m_GridDetail.Row, f + PriceMachineDetail.ColDetailCode), code, unit, _
            m_GridDetail(m_GridDetail.Row, f + PriceMachineDetail.ColType), reAll) Then
            Resource.ShowMessage("WAR_REPLACE_FAILED")
        Else
            LoadDetail(True)
        End If
    End Sub

    Public Sub XSetTitleVisual(ByVal b As Boolean) Implements IPageControls.XSetTitleVisual
        LabelTitle.Visible = b
        LabelDetail.Visible = b
    End Sub

    Public Sub XSetEditableColumnCorlor(ByVal setting As ItemSetting) Implements IPageControls.XSetEditableColumnCorlor
    End Sub
End Class
