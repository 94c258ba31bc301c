' A user control that edits semi-finished material records in a grid for the parent form's current
' ration id. SpecialInitial must run before anything else: it stores the parent, adds the toolbar,
' builds the binding helper and calls Open. Open creates the data object, binds it to the grid and
' fills the unit dropdown from the shared unit list. After each binding, custom editors are
' attached to the code column and the unit column, and units typed into the grid are added to the
' list.
Imports WaterCost.Win
Imports WaterCost.Module
Public Class SemiCtr
    Inherits UserControl
    Implements IPageGridEditor

    Private m_Parent As FormFoundation
    Private m_GljSemi As GljSemi
    Private m_Helper As GridDataHelper

    Public Sub New()

        ' 此调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        ' 在 InitializeComponent() 调用之后添加任何初始化。

    End Sub
    Public Sub SpecialInitial(ByVal parent As FormFoundation)
        m_Parent = parent
        Me.VEditBoxCode.XPrifix = "Q"c

        Controls.Add(m_Parent.CreateGridToolBar()) '创建工具栏
        WinUtility.SetGridFace(Me.m_Grid, True)
        m_Helper = New GridDataHelper("FOUNDATION_GLJSEMI", Resource.Items("FOUNDATION_GLJSEMI", "|"c), "")

        ' The handler is hooked up before Open so the first binding already gets the custom
        ' editors.
        AddHandler m_Helper.AfterBinding, AddressOf AfterBinding
        Open()
    End Sub
    Public Sub Open()
        ' Commits any pending cell edit before the data source is replaced.
        m_Grid.FinishEditing()
        m_GljSemi = New GljSemi(m_Parent.RationId)
        m_Helper.BeginBinding(m_Grid, m_GljSemi)
        ' Clearing first keeps repeated calls to Open from duplicating units.
        Me.VComboBoxUnit.Items.Clear()
        For Each sUnit As String In GljSemi.Units
            Me.VComboBoxUnit.Items.Add(sUnit)
        Next
    End Sub
    Private Sub Reload()
        m_GljSemi.ReLoad()
        m_Helper.BeginBinding(m_Grid, m_GljSemi)

    End Sub
    Private Sub AfterBinding(ByVal sender As Object, ByVal e As EventArgs)
        ' Grid column indices include the fixed header columns. With one fixed column, the unit
        ' column is 3 + 1 = 4.
        m_Grid.Cols(m_Grid.Cols.Fixed).Editor = VEditBoxCode

        m_Grid.Cols(3 + m_Grid.Cols.Fixed).Editor = VComboBoxUnit

    End Sub
    Private Sub m_Grid_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_Grid.AfterEdit
        If e.Col = 3 + m_Grid.Cols.Fixed Then '单位
            Dim sUnit As String = TryCast(m_Grid.Item(e.Row, e.Col), String)
            If String.IsNullOrEmpty(sUnit) Then Exit Sub
            ' The duplicate check keeps each unit only once in both the shared list and the
            ' dropdown.
            If Not GljSemi.Units.Contains(sUnit) Then
                GljSemi.Units.Add(sUnit)
                Me.VComboBoxUnit.Items.Add(sUnit)
            End If
        End If
    End Sub
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property GridHelper() As GridDataHelper Implements IPageGridEditor.GridHelper
        Get
            Return Me.m_Helper
        End Get
    End Property
    Public Sub Insert() Implements IPageGridEditor.Insert
        m_Grid.FinishEditing()
        Using dlg As New GljSemiDlg(m_GljSemi, VComboBoxUnit)
            dlg.ShowDialog()
        End Using
    End Sub

    Public Sub SaveGrid() Implements IPageGridEditor.SaveGrid
        ' Without this, a cell still being edited would not be saved.
        m_Grid.FinishEditing()
        m_GljSemi.SaveAll()
    End Sub

    <System.ComponentModel.Browsable(False)> _
    Public Property OnlyNotSort() As Boolean Implements IPageGridEditor.OnlyNotSort
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Public Sub Active() Implements IPageGridEditor.Active

    End Sub

    Public Sub AfterGridAction(ByVal action As GridTreeAction) Implements IPageGridEditor.AfterGridAction

    End Sub

    <System.ComponentModel.Browsable(False)> _
    Public Property MatchTreeId() As Boolean Implements IPageGridEditor.MatchTreeId
        Get

        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
End Class
