Imports WaterCost.Module
Imports WaterCost.Win
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command

''' <summary>
''' Page for labour prices. The upper grid lists the labour types (PriceManual); the lower tree
''' holds the calculation steps of the selected one (PriceManualCal), from which ComputeCurrent
''' derives its price.
''' </summary>
Public Class PManualCtr
    Inherits System.Windows.Forms.UserControl
    Implements IPageControls

    ''' <summary>
    ''' The parent is stored before SpecialInitial, which creates the labour toolbars from it.
    ''' </summary>
    Public Sub New(ByVal p As FormItem)
        MyBase.New()
        InitializeComponent()
        m_Parent = p
        SpecialInitial()
    End Sub

    Private m_Parent As FormItem
    Private m_HelperManual As GridDataHelper
    Private m_HelperCal As TreeDataHelper
    ''' <summary>
    ''' m_Manual and m_Cal are created on first use, by XRefresh and LoadCal, and reused afterwards
    ''' with ReLoad.
    ''' </summary>
    Private m_Manual As PriceManual
    Private m_Cal As PriceManualCal
    Private m_AllowEdit As Boolean
    ''' <summary>
    ''' While True, row changes of the labour grid do not reload the steps.
    ''' </summary>
    Private m_NowRefresh As Boolean

#Region " 设计器 "
    Friend WithEvents PanelToolMain As System.Windows.Forms.Panel
    Friend WithEvents LabelTitle As System.Windows.Forms.Label
    Friend WithEvents m_GridManual As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents SplitterH As System.Windows.Forms.Splitter
    Friend WithEvents PanelDetail As System.Windows.Forms.Panel
    Friend WithEvents PanelToolDetail As System.Windows.Forms.Panel
    Friend WithEvents LabelDetail As System.Windows.Forms.Label
    Friend WithEvents m_GridCal As C1.Win.C1FlexGrid.C1FlexGrid

    Private Sub InitializeComponent()
        Me.PanelToolMain = New System.Windows.Forms.Panel
        Me.LabelTitle = New System.Windows.Forms.Label
        Me.m_GridManual = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.SplitterH = New System.Windows.Forms.Splitter
        Me.PanelDetail = New System.Windows.Forms.Panel
        Me.PanelToolDetail = New System.Windows.Forms.Panel
        Me.LabelDetail = New System.Windows.Forms.Label
        Me.m_GridCal = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.SuspendLayout()
        Me.PanelToolMain.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelToolMain.Size = New System.Drawing.Size(613, 24)
        Me.LabelTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelTitle.Size = New System.Drawing.Size(613, 18)
        Me.LabelTitle.Text = " 人工预算单价:"
        Me.m_GridManual.Dock = System.Windows.Forms.DockStyle.Top
        Me.m_GridManual.Rows.DefaultSize = 18
        Me.m_GridManual.Size = New System.Drawing.Size(613, 240)
        Me.SplitterH.Dock = System.Windows.Forms.DockStyle.Top
        Me.SplitterH.Size = New System.Drawing.Size(613, 3)
        Me.PanelToolDetail.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelToolDetail.Size = New System.Drawing.Size(613, 24)
        Me.LabelDetail.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelDetail.Size = New System.Drawing.Size(613, 18)
        Me.LabelDetail.Text = " 人工预算单价计算:"
        Me.m_GridCal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_GridCal.Rows.DefaultSize = 18
        Me.PanelDetail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelDetail.Controls.Add(Me.m_GridCal)
        Me.PanelDetail.Controls.Add(Me.LabelDetail)
        Me.PanelDetail.Controls.Add(Me.PanelToolDetail)
        Me.Controls.Add(Me.PanelDetail)
        Me.Controls.Add(Me.SplitterH)
        Me.Controls.Add(Me.m_GridManual)
        Me.Controls.Add(Me.LabelTitle)
        Me.Controls.Add(Me.PanelToolMain)
        Me.Name = "PManualCtr"
        Me.Size = New System.Drawing.Size(613, 559)
        Me.ResumeLayout(False)
    End Sub
#End Region

    Private Sub SpecialInitial()
        WinUtility.SetGridFace(m_GridManual, True)
        ' The steps grid is set up as a tree, and TreeDataHelper builds the hierarchy from the
        ' tree code, name and tree id columns.
        WinUtility.SetTreeFace(m_GridCal)

        Dim tb As C1ToolBar = m_Parent.CreateToolbarManual()
        tb.CommandLinks(0).ToolTipText = "添加人工"
        PanelToolMain.Controls.Add(tb)
        PanelToolDetail.Controls.Add(m_Parent.CreateTreetoolBarManulDetail())

        m_HelperManual = New GridDataHelper("ITEM_PRICEMANUAL", PriceManual.Captions.Split("|"c), "人工")
        m_HelperCal = New TreeDataHelper("ITEM_PRICEMANUALCAL", PriceManualCal.Captions.Split("|"c), _
            PriceManualCal.ColTreeCode, PriceManualCal.ColName, PriceManualCal.ColTreeID)
        AddHandler m_HelperManual.AfterBinding, AddressOf BindingManual
        AddHandler m_HelperCal.AfterBinding, AddressOf BindingCal
        AddHandler m_GridManual.AfterRowColChange, AddressOf ChangeManualSel
    End Sub

    ''' <summary>
    ''' Area, engineering type and grade show by name; AllowDelete and Spell are hidden and the
    ''' amount used is read-only.
    ''' </summary>
    Private Sub BindingManual(ByVal sender As Object, ByVal e As EventArgs)
        Dim f As Integer = m_GridManual.Cols.Fixed
        m_GridManual.Cols(f + PriceManual.ColAllowDelete).Visible = False
        m_GridManual.Cols(f + PriceManual.ColSpell).Visible = False
        ' The area names depend on the item's RationSort. m_Manual is already set here, because
        ' XRefresh assigns it before calling BeginBinding.
        m_GridManual.Cols(f + PriceManual.ColAreaKind).DataMap = m_Manual.ManualAreaDic(m_Parent.TheItem.TheProperty.RationSort)
        m_GridManual.Cols(f + PriceManual.ColEngineeType).DataMap = m_Manual.ManualEngineeTypeDic()
        m_GridManual.Cols(f + PriceManual.ColGrade).DataMap = m_Manual.ManualGradeDic()
        m_GridManual.Cols(f + PriceManual.ColAmount).AllowEditing = False
    End Sub

    ''' <summary>
    ''' The step's formula text with its numbers (计算式) comes from ComputeCurrent only.
    ''' </summary>
    Private Sub BindingCal(ByVal sender As Object, ByVal e As EventArgs)
        Dim f As Integer = m_GridCal.Cols.Fixed
        m_GridCal.Cols(f + PriceManualCal.ColTreeID).Visible = False
        m_GridCal.Cols(f + PriceManualCal.ColTreeCode).Visible = False
        m_GridCal.Cols(f + PriceManualCal.ColGLjCode).Visible = False
        m_GridCal.Cols(f + PriceManualCal.ColCalBase).AllowEditing = False
    End Sub

    Private Sub ChangeManualSel(ByVal sender As Object, ByVal e As RangeEventArgs)
        ' XRefresh sets the flag during its own binding and then forces LoadCal itself.
        If m_NowRefresh Then Return
        LoadCal(False)
    End Sub

    ''' <summary>
    ''' Loads the steps of the selected labour type ("" when none is selected); unless must, only
    ''' when that type changed.
    ''' </summary>
    Private Sub LoadCal(ByVal must As Boolean)
        Dim code As Object = ""
        ' With no valid labour row selected, the empty string is used as the code.
        If m_HelperManual.SelValid Then code = m_GridManual(m_GridManual.Row, m_GridManual.Cols.Fixed + PriceManual.ColManualCode)
        If m_Cal Is Nothing Then
            m_Cal = New PriceManualCal(m_Parent.TheItem.Connection, code)
        ElseIf must OrElse Not code.Equals(m_Cal.gljcode) Then
            m_Cal.gljcode = code
            m_Cal.ReLoad()
        Else
            Return
        End If
        m_HelperCal.BeginBinding(m_GridCal, m_Cal)
    End Sub

    ''' <summary>
    ''' Computes the selected labour price from its steps, in tree order. A step's formula takes
    ''' the constants of the labour's grade, engineering type and area (PR_MANUAL_CONST_Get) and the
    ''' prices of earlier steps by their 编号; 计算式 gets the formula with the numbers put in and
    ''' 单价 its value to 2 places. The labour price is the sum of the steps marked 是否计价.
    ''' </summary>
    Public Sub ComputeCurrent()
        ' Open edits are committed first, so the formulas, flags and prices read below are the
        ' current ones.
        XFinishEditing()
        If Not m_HelperManual.SelValid OrElse m_Cal Is Nothing Then Return
        ' The DataRow behind the selected grid row is the row whose price gets written. The grade,
        ' engineering type and area are converted to Double and then to Integer before the
        ' constants are looked up.
        Dim man As DataRow = CType(m_GridManual.Rows(m_GridManual.Row).DataSource, DataRowView).Row
        Dim values As Hashtable = m_Cal.GetManualConstantHash(CInt(ModuleUtility.CDouble(man(PriceManual.ColGrade))), _
            CInt(ModuleUtility.CDouble(man(PriceManual.ColEngineeType))), CInt(ModuleUtility.CDouble(man(PriceManual.ColAreaKind))))
        Dim parser As New CustomFormula.FormulaParser
        Dim total As Decimal = 0
        ' Rows are sorted by TreeCode, so a step can use the price of an earlier step. A 编号 that
        ' sorts later is not yet in values when the formula is read.
        For Each r As DataRow In m_Cal.MouduleTable.Select("", "TreeCode")
            Dim formula As String = Convert.ToString(r(PriceManualCal.ColFormula))
            ' When the formula has no names, the row's stored 计算式 and 单价 are kept as they are.
            Dim names() As String = parser.SetFormula(formula)
            If names IsNot Nothing Then
                Dim nums(names.Length - 1) As Double
                For i As Integer = 0 To names.Length - 1
                    ' A name's braces are trimmed to form the lookup key, and the name is replaced
                    ' by its value with up to four decimals. For example, "{A}*{B}" with A = 10
                    ' and B = 1.25 becomes "10*1.25", and 单价 becomes 12.5.
                    nums(i) = ModuleUtility.CDouble(values(names(i).Trim("{"c, "}"c)))
                    formula = formula.Replace(names(i), nums(i).ToString("0.####"))
                Next
                r.BeginEdit()
                r(PriceManualCal.ColCalBase) = formula
                ' GetResult receives the numbers in the same order as the names. The result is
                ' rounded to 2 places.
                r(PriceManualCal.ColPrice) = WinUtility.RoundEx(CDec(parser.GetResult(nums)), 2)
                r.EndEdit()
            End If
            ' The price is read back from the row whether it was just computed or kept, so steps
            ' without names still take part.
            Dim price As Decimal = CDec(ModuleUtility.CDouble(r(PriceManualCal.ColPrice)))
            Dim userCode As String = Convert.ToString(r(PriceManualCal.ColUserCode)).Trim
            ' The step's 编号 then holds its price and overrides any constant of the same name. A
            ' step with 编号 "A" priced 12.5 lets a later "{A}*2" give 25.
            If userCode.Length > 0 Then values(userCode) = price
            ' A null 是否计价 counts as not priced. Steps of 12.5 and 25 that are both marked give a
            ' total of 37.5.
            If Not r.IsNull(PriceManualCal.ColIsPrice) AndAlso CBool(r(PriceManualCal.ColIsPrice)) Then total += price
        Next
        man(PriceManual.ColPrice) = total
        ' Writing the total may set row errors, which are reported through ErrorUtility for a
        ' change action.
        If man.HasErrors Then ErrorUtility.ParseError(man, m_Manual, DataRowAction.Change, True)
    End Sub

    Public Sub XRefresh() Implements IPageControls.XRefresh
        ' The flag is set before binding so row changes do not reload the steps; LoadCal(True)
        ' then reloads by force.
        m_NowRefresh = True
        If m_Manual Is Nothing Then
            m_Manual = New PriceManual(m_Parent.TheItem.Connection)
        Else
            m_Manual.ReLoad()
        End If
        m_HelperManual.BeginBinding(m_GridManual, m_Manual)
        LoadCal(True)
        m_NowRefresh = False
    End Sub

    Public Sub XAdd() Implements IPageControls.XAdd
        ' This expects XRefresh to have run, since only XRefresh assigns m_Manual.
        Dim dlg As New PriceManualDlg(m_Manual)
        dlg.ShowDialog()
    End Sub

    Public Property XAllowEdit() As Boolean Implements IPageControls.XAllowEdit
        Get
            Return m_AllowEdit
        End Get
        Set(ByVal value As Boolean)
            m_AllowEdit = value
            m_GridManual.AllowEditing = value
            ' Unlike the machine page, no page command is toggled here; XAfterAction enables
            ' commands on each state update.
            m_GridCal.AllowEditing = value
        End Set
    End Property

    ''' <summary>
    ''' Rows are not copied on this page. The step commands need a selected labour type, whose
    ''' code a new step takes.
    ''' </summary>
    Public Sub XAfterAction(ByVal type As XActionTypeEnum) Implements IPageControls.XAfterAction
        Select Case type
            Case XActionTypeEnum.UpdateState
                If Not m_AllowEdit Then Return
                ' The tree step commands follow the same condition as delete: a valid labour row.
                m_Parent.COMM_DELETE.Enabled = m_HelperManual.SelValid
                m_Parent.COMM_COPY.Enabled = False
                m_Parent.COMM_PASTE.Enabled = False
                m_Parent.SetTreeToolBar(m_HelperManual.SelValid)
            Case XActionTypeEnum.Delete
                ' After a delete, the steps are reloaded by force, because the selected labour
                ' type or its steps may have changed.
                LoadCal(True)
        End Select
    End Sub

    Public Sub XBeforeAction(ByVal type As XActionTypeEnum) Implements IPageControls.XBeforeAction
    End Sub

    Public Sub XFinishEditing() Implements IPageControls.XFinishEditing
        m_GridManual.FinishEditing()
        m_GridCal.FinishEditing()
    End Sub

    Public ReadOnly Property XPageType() As CanDoEnum Implements IPageControls.XPageType
        Get
            Return CanDoEnum.ManualEnum
        End Get
    End Property

    Public ReadOnly Property XHelper() As GridDataHelper Implements IPageControls.XHelper
        Get
            Return m_HelperManual
        End Get
    End Property

    Public ReadOnly Property XTreeHelper() As TreeDataHelper Implements IPageControls.XTreeHelper
        Get
            ' The steps are served through the tree helper; this page has no detail grid helper.
            Return m_HelperCal
        End Get
    End Property

    Public ReadOnly Property XDetailHelper() As GridDataHelper Implements IPageControls.XDetailHelper
        Get
            Return Nothing
        End Get
    End Property

    Public Sub XCopy(ByVal isMaster As Boolean) Implements IPageControls.XCopy
    End Sub

    Public Sub XPaste(ByVal isMaster As Boolean) Implements IPageControls.XPaste
    End Sub

    Public Sub XReplace(ByVal code As Object, ByVal unit As Object, ByVal type As Object, ByVal reAll As Boolean, ByVal Name As Object) Implements IPageControls.XReplace
    End Sub

    Public Sub XSetTitleVisual(ByVal b As Boolean) Implements IPageControls.XSetTitleVisual
        LabelTitle.Visible = b
        LabelDetail.Visible = b
    End Sub

    Public Sub XSetEditableColumnCorlor(ByVal setting As ItemSetting) Implements IPageControls.XSetEditableColumnCorlor
    End Sub
End Class
