Imports WaterCost.Module
Imports WaterCost.Win
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command

''' <summary>
''' Page for the project's material prices (PriceMaterial). Its columns follow the material
''' price formula: one column per formula item between the unit and the price.
''' </summary>
Public Class PMaterialCtr
    Inherits System.Windows.Forms.UserControl
    Implements IPageControls

    Public Sub New(ByVal p As FormItem)
        MyBase.New()
        InitializeComponent()
        m_Parent = p
        SpecialInitial()
    End Sub

    Private m_Parent As FormItem
    Private m_Helper As GridDataHelper
    Private m_Material As PriceMaterial
    ''' <summary>
    ''' Set by XAllowEdit; XAfterAction reads it to decide whether to touch the commands.
    ''' </summary>
    Private m_AllowEdit As Boolean

#Region " 设计器 "
    Friend WithEvents PanelToolMain As System.Windows.Forms.Panel
    Friend WithEvents LabelTitle As System.Windows.Forms.Label
    Friend WithEvents CheckBoxOnlyUsed As System.Windows.Forms.CheckBox
    Friend WithEvents m_GridMaterial As C1.Win.C1FlexGrid.C1FlexGrid
    ''' <summary>
    ''' Hidden, and used only as the cell editor of the unit column and as the unit list given to
    ''' the add dialog.
    ''' </summary>
    Friend WithEvents VComboBoxUnit As WaterCost.Win.VComboBox

    Private Sub InitializeComponent()
        Me.PanelToolMain = New System.Windows.Forms.Panel
        Me.LabelTitle = New System.Windows.Forms.Label
        Me.CheckBoxOnlyUsed = New System.Windows.Forms.CheckBox
        Me.m_GridMaterial = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.VComboBoxUnit = New WaterCost.Win.VComboBox
        Me.SuspendLayout()
        Me.PanelToolMain.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelToolMain.Size = New System.Drawing.Size(613, 24)
        Me.LabelTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelTitle.Size = New System.Drawing.Size(613, 22)
        Me.LabelTitle.Text = " 材料预算单价:"
        Me.LabelTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CheckBoxOnlyUsed.Location = New System.Drawing.Point(139, 25)
        Me.CheckBoxOnlyUsed.Size = New System.Drawing.Size(160, 20)
        Me.CheckBoxOnlyUsed.Text = "只显示使用的材料"
        Me.m_GridMaterial.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_GridMaterial.Rows.DefaultSize = 18
        Me.VComboBoxUnit.Visible = False
        Me.Controls.Add(Me.CheckBoxOnlyUsed)
        Me.Controls.Add(Me.m_GridMaterial)
        Me.Controls.Add(Me.LabelTitle)
        Me.Controls.Add(Me.PanelToolMain)
        Me.Controls.Add(Me.VComboBoxUnit)
        Me.CheckBoxOnlyUsed.BringToFront()
        Me.Name = "PMaterialCtr"
        Me.Size = New System.Drawing.Size(613, 559)
        Me.ResumeLayout(False)
    End Sub
#End Region

    Private Sub SpecialInitial()
        WinUtility.SetGridFace(m_GridMaterial, True)
        Dim tb As C1ToolBar = m_Parent.CreateToolbar()
        tb.CommandLinks(0).ToolTipText = "添加材料"
        PanelToolMain.Controls.Add(tb)
        ' The unit list is filled once, in the order of GljMaterial.Units.
        For Each u As String In GljMaterial.Units
            VComboBoxUnit.Items.Add(u)
        Next
    End Sub

    ''' <summary>
    ''' The name columns follow the item type as PriceMaterial writes them: types 2 and 16 edit
    ''' 材料名称 and 名称 (the full name is made from them), the others the full name.
    ''' </summary>
    Private Sub BindingMaterial(ByVal sender As Object, ByVal e As EventArgs)
        Dim f As Integer = m_GridMaterial.Cols.Fixed
        ' This reads the shared item type on every binding, so the visible name columns follow its
        ' current value.
        Dim sorted As Boolean = ItemProperty.m_ItemType_ADll = 2 OrElse ItemProperty.m_ItemType_ADll = 16
        m_GridMaterial.Cols(f + PriceMaterial.ColAllowDelete).Visible = False
        m_GridMaterial.Cols(f + PriceMaterial.ColTreeId).Visible = False
        m_GridMaterial.Cols(f + PriceMaterial.ColSpell).Visible = False
        m_GridMaterial.Cols(f + PriceMaterial.ColName).Visible = Not sorted
        m_GridMaterial.Cols(f + PriceMaterial.ColNameNew).Visible = sorted
        m_GridMaterial.Cols(f + PriceMaterial.ColNameSort).Visible = sorted
        m_GridMaterial.Cols(f + PriceMaterial.ColUnit).Editor = VComboBoxUnit
        ' The last two columns are the amount used and iscomp.
        m_GridMaterial.Cols(m_GridMaterial.Cols.Count - 2).AllowEditing = False
        m_GridMaterial.Cols(m_GridMaterial.Cols.Count - 1).Visible = False
    End Sub

    Private Sub CheckBoxOnlyUsed_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBoxOnlyUsed.CheckedChanged
        ' A change before the first refresh is ignored; the first XRefresh reads the box itself.
        If m_Material Is Nothing Then Return
        XRefresh()
    End Sub

    ''' <summary>
    ''' The helper takes its captions from the first load, which sets the formula columns.
    ''' </summary>
    Public Sub XRefresh() Implements IPageControls.XRefresh
        ' The helper and its AfterBinding handler are created only on the first load, so the
        ' handler is attached once however often the page refreshes.
        If m_Material Is Nothing Then
            m_Material = New PriceMaterial(m_Parent.TheItem, CheckBoxOnlyUsed.Checked, m_Parent.TheItem.HaveFSD())
            m_Helper = New GridDataHelper("ITEM_PRICEMATERIAL", m_Material.Captions, "材料")
            AddHandler m_Helper.AfterBinding, AddressOf BindingMaterial
        Else
            ' OnlyUsed must be set before ReLoad so the reload applies the current filter.
            m_Material.OnlyUsed = CheckBoxOnlyUsed.Checked
            m_Material.ReLoad()
        End If
        m_Helper.BeginBinding(m_GridMaterial, m_Material)
    End Sub

    Public Sub XAdd() Implements IPageControls.XAdd
        ' The hidden unit combo is handed over so the dialog can offer the same unit list.
        Dim dlg As New PriceMaterialDlg(m_Material, VComboBoxUnit)
        dlg.ShowDialog()
    End Sub

    Public Property XAllowEdit() As Boolean Implements IPageControls.XAllowEdit
        Get
            Return m_AllowEdit
        End Get
        Set(ByVal value As Boolean)
            m_AllowEdit = value
            m_GridMaterial.AllowEditing = value
        End Set
    End Property

    ''' <summary>
    ''' Rows are not copied on this page.
    ''' </summary>
    Public Sub XAfterAction(ByVal type As XActionTypeEnum) Implements IPageControls.XAfterAction
        If type <> XActionTypeEnum.UpdateState OrElse Not m_AllowEdit Then Return
        ' m_Helper is Nothing until the first XRefresh, and delete stays disabled until then.
        m_Parent.COMM_DELETE.Enabled = m_Helper IsNot Nothing AndAlso m_Helper.SelValid
        m_Parent.COMM_COPY.Enabled = False
        m_Parent.COMM_PASTE.Enabled = False
    End Sub

    Public Sub XBeforeAction(ByVal type As XActionTypeEnum) Implements IPageControls.XBeforeAction
    End Sub

    Public Sub XFinishEditing() Implements IPageControls.XFinishEditing
        m_GridMaterial.FinishEditing()
    End Sub

    Public ReadOnly Property XPageType() As CanDoEnum Implements IPageControls.XPageType
        Get
            Return CanDoEnum.MaterialEnum
        End Get
    End Property

    Public ReadOnly Property XHelper() As GridDataHelper Implements IPageControls.XHelper
        Get
            ' Returns Nothing until the first XRefresh creates the helper.
            Return m_Helper
        End Get
    End Property

    Public ReadOnly Property XTreeHelper() As TreeDataHelper Implements IPageControls.XTreeHelper
        Get
            Return Nothing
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
        ' The filter box sits in the title area and is hidden along with the title.
        CheckBoxOnlyUsed.Visible = b
    End Sub

    Public Sub XSetEditableColumnCorlor(ByVal setting As ItemSetting) Implements IPageControls.XSetEditableColumnCorlor
    End Sub
End Class
