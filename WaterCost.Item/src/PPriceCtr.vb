' Declares the fields and construction of a Windows Forms user control that lays out three
' C1FlexGrid grids and a list area in panels divided by splitters, and exposes C1 commands and
' menus for its actions. Each data object (ProjPrice, ProjRation, ProjRationDetail, ProjTable,
' ProjTableSort) sits alongside helper fields: three GridDataHelper instances and one
' TreeDataHelper. Construction must run InitializeComponent first, because every control field
' declared here is Nothing until that call creates it. Editing permission, view state and dialog
' references are kept as private fields shared by the class's members.
Imports WaterCost.Module
Imports WaterCost.Win
Imports C1.Win
Imports C1.Win.C1Command
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Partial Public Class PPriceCtr
    Inherits System.Windows.Forms.UserControl
    Implements IPageControls

    'UserControl は、コンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Contained components are released only on an explicit Dispose (disposing True); on the
        ' finalizer path managed objects are left alone.
        If disposing Then
            ' components stays Nothing when the designer created nothing that needs a container,
            ' so the check avoids a NullReferenceException.
            If Not (Me.components Is Nothing) Then
                Me.components.Dispose()
            End If
        End If
        ' The base call runs on both paths, so the control's own window handle and children are
        ' always released.
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents PanelPrice As System.Windows.Forms.Panel
    Friend WithEvents SplitterV As System.Windows.Forms.Splitter
    Friend WithEvents PanelRation As System.Windows.Forms.Panel
    Friend WithEvents SplitterH As System.Windows.Forms.Splitter
    Friend WithEvents PanelDetail As System.Windows.Forms.Panel
    Friend WithEvents m_GridPrice As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents m_GridRation As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents PanelPrieDetail As System.Windows.Forms.Panel
    Friend WithEvents ImageListIcon As System.Windows.Forms.ImageList
    Friend WithEvents TextBoxConsPlane As System.Windows.Forms.TextBox
    Friend WithEvents ComboBoxFeeType As System.Windows.Forms.ComboBox
    Friend WithEvents LabelFeeSort As System.Windows.Forms.Label
    Friend WithEvents SplitterLH As System.Windows.Forms.Splitter
    Friend WithEvents m_GridDetail As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents PanelList As System.Windows.Forms.Panel
    Friend WithEvents SplitterMain As System.Windows.Forms.Splitter
    ''' <summary>
    ''' WithEvents lets handler methods bind to these commands through Handles clauses; reassigning
    ''' a field rebinds those handlers to the new object.
    ''' </summary>
    Friend WithEvents COMM_LIST_DISMERGE As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_LIST_PASTE As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_LIST_COPY As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_RATION_REPLACEASSORT As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_PRICE_MERGE As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_ADDPRICEFROMLIST As C1.Win.C1Command.C1Command
    Friend WithEvents COMBO_LIST As System.Windows.Forms.ComboBox
    Friend WithEvents COMM_LISTMANAGE As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_LISTEXCEL As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_NEWRATION As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_DELETERATION As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_VIEWRATIONFEE As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_UP As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_LISTSETSUM As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_LISTADD As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_MATCHFEE As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_DOWN As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_FINDLIST As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_LOG As C1.Win.C1Command.C1Command
    ''' <summary>
    ''' COMM_SHOWPRICE and COMM_PRICE are C1CommandMenu rather than C1Command, so they can hold
    ''' child commands as a submenu.
    ''' </summary>
    Friend WithEvents COMM_SHOWPRICE As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents COMM_SHOWPRICE_NOWLIST As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_SHOWPRICE_ALL As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_SHOWPRICE_EDITALE As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_SHOWPRICE_NOTUSED As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_JUST_COMPUTED As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_PRICE As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents COMM_VIEWPRICEFEE As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_PRICECOMPUTEONE As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_ADDRATION As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_PRICECOMPUTEALL As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_FINDPRICE As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_FINDPRICEINLIST As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_ADJUST_SELECTALL As C1.Win.C1Command.C1Command

    '临时使用的数据表
    Private CopyObject As DataTable = Nothing
#Region "成员变量和常量"
    '父级窗体
    Private m_Parent As FormItem

    '数据类型数组,收费项目
    Private m_FeeTypes As Hashtable
    '数据对象
    Private m_DataPrice As ProjPrice
    Private m_DataRation As ProjRation
    Private m_DataDetail As ProjRationDetail
    Private m_DataList As ProjTable
    Private m_DataListSort As ProjTableSort
    '数据控制对象
    Private m_HelperPrice As GridDataHelper
    Private m_HelperRation As GridDataHelper
    Private m_HelperDetail As GridDataHelper
    Private m_HelperList As TreeDataHelper
    '是否允许编辑
    Private m_AllowEdit As Boolean
    ''' <summary>
    ''' Kept separate from m_AllowEdit, so the list area's editability can differ from the other
    ''' grids.
    ''' </summary>
    Private m_ListAllowEdit As Boolean
    '是否更新了计算标准下的配额,在进行了显示所有项目中是否显示没有样本和配额的标准配额
    Private m_NowRefresh As Boolean


#Region "FlagShow"
    ''' <summary>
    ''' Stays Nothing until a dialog is assigned; code using it must check for that first.
    ''' </summary>
    Private _rationDialog As RationDlg

#Region "判断是什么级别的标准和调整标准的编号方式是否用人工编号"
    ''' <summary>
    ''' All four flags start False, so each is off until the code sets it.
    ''' </summary>
    Private _nowIsFixture, _nowIsDrive, _nowIsOther, _nowIsTypeName As Boolean
#End Region

#End Region
#Region "一些常量"
    '界面中默认的顺序等级数
    Private _iListSel As Integer
    ''' <summary>
    ''' An Integer field starts at 0 until it is assigned.
    ''' </summary>
    Private _Dig As Integer

    Private Const HNT As String = "HNT"
    Private Const BCP As String = "BCP"
#End Region


    ''' <summary>
    ''' InitializeComponent builds the controls before anything else touches them. m_Parent is
    ''' assigned before SpecialInitial runs, so the parent form is already available to that call.
    ''' </summary>
    Public Sub New(ByVal p As FormItem)
        InitializeComponent()
        m_Parent = p
        Call SpecialInitial()
    End Sub
#End Region

#Region "分组窗口的显隐"
    ''' <summary>
    ''' Starts False, so the list panel begins in its non-dropped state.
    ''' </summary>
    Private ISListNeedDrop As Boolean = False
#End Region

#Region "其他事件"
    Private IsNetForShowAllPrice As Boolean = False
    '记录标准下的项目是否显示所有项目，true标示已显示所有项目，false标示未显示所有项目
    Private ter As Integer = -1
    '工具栏显示所有项目ter的值是-1，未显示所有项目ter的值是-2
    Private _PlaneChange As Boolean
    ''' <summary>
    ''' Starts True for the control's first entry; any code that treats only the first pass
    ''' specially relies on this initial value.
    ''' </summary>
    Private firstIn As Boolean = True


#End Region




#Region "单位的替换"
    ''' <summary>
    ''' A regular-expression character class matching any one separator: hyphen, dot, backslash
    ''' (escaped as \\), space, comma, colon, em dash, full-width colon, slash, underscore or left
    ''' quote. A leading hyphen inside brackets is literal. For example, Regex.Split("m3/h",
    ''' CodeSplic) would return "m3" and "h".
    ''' </summary>
    Private Const CodeSplic As String = "[-.\\ ,:—：/_‘]"

#End Region
End Class
