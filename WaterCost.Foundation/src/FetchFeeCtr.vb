' Pairs a grid of fee sorts with a tree of the fees that belong to the selected sort, each bound
' through a helper created in SpecialInitial. Open rebinds the grid and calls RefeshFeeTree, which
' rebinds the tree when the selected sort's key changes and keeps the formula text box and button
' in step with grid column 2. Formula editing, for a tree cell or for the selected sort, goes
' through FormulaEditDlg, offering the distinct names from tree column 3. SpecialInitial must run
' first, because it sets m_Parent and both helpers that the other members use.
Imports C1.Win.C1FlexGrid
Imports WaterCost.Win
Imports System.Collections.Specialized
Imports WaterCost.[Module]

Public Class FetchFeeCtr
    Inherits System.Windows.Forms.UserControl
    Implements IPageGridEditor, IPageTreeEditor

    Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private m_Parent As FormFoundation
    Private m_GridHelper As GridDataHelper
    Private m_TreeHelper As TreeDataHelper
    ''' <summary>
    ''' The AfterBinding handlers are attached before Open, so the first binding already applies the
    ''' tree button column and the grid data map.
    ''' </summary>
    Public Sub SpecialInitial(ByVal parent As FormFoundation)
        m_Parent = parent
        PanelLeft.Controls.Add(m_Parent.CreateGridToolBar)
        PanelRight.Controls.Add(m_Parent.CreateTreeToolBar)
        WinUtility.SetTreeFace(m_Tree)
        WinUtility.SetGridFace(m_Grid, True)
        m_Grid.SelectionMode = SelectionModeEnum.Row
        m_GridHelper = New GridDataHelper("FOUNDATION_FETCHFEESORT", _
            Resource.Items("FOUNDATION_FETCHFEESORT", "|"c), "")
        m_TreeHelper = New TreeDataHelper("FOUNDATION_FETCHFEE", _
            Resource.Items("FOUNDATION_FETCHFEE", "|"c), 1, 2, 0)
        AddHandler m_TreeHelper.AfterBinding, AddressOf AfterTreeBinding
        AddHandler m_GridHelper.AfterBinding, AddressOf AfterGridBinding
        Open()
        AddHandler m_Tree.OwnerDrawCell, AddressOf DrawTree
    End Sub

    Public Sub Open()
        ' Pending edits are committed before rebinding, and the selection handler is detached so
        ' row changes caused by binding don't call RefeshFeeTree on a half-bound grid.
        m_Grid.FinishEditing()
        m_Tree.FinishEditing()
        RemoveHandler m_Grid.AfterRowColChange, AddressOf ChangeSelRow
        m_FeeSort = New FetchFeeSort(m_Parent.RationId)
        m_GridHelper.BeginBinding(m_Grid, m_FeeSort)

        RefeshFeeTree(True)
        AddHandler m_Grid.AfterRowColChange, AddressOf ChangeSelRow
    End Sub

    Private Sub RefeshFeeTree(ByVal must As Boolean)
        ' With no valid selection, id stays at -1. Because the first call from Open passes must =
        ' True and OrElse short-circuits, m_Fee is already set before a False call reads
        ' FeeSortId.
        Dim id As Object = -1
        If m_Grid.Selection.IsValid Then
            id = m_Grid.Item(m_Grid.Row, m_Grid.Cols.Fixed + 0)
        End If
        ' For example, if the user reselects a row whose key equals m_Fee.FeeSortId, the tree is
        ' not rebuilt.
        If must OrElse Not id.Equals(m_Fee.FeeSortId) Then
            m_Fee = New FetchFee(id)
            m_TreeHelper.BeginBinding(m_Tree, m_Fee)
            m_Tree.Tree.Show(1I)
        End If

        If id.Equals(-1I) Then
            TextBoxCal.Text = ""
            ButtonCalFormula.Enabled = False
        ElseIf m_Tree.Rows.Count > m_Tree.Rows.Fixed Then
            TextBoxCal.Text = m_Grid.Item(m_Grid.Row, m_Grid.Cols.Fixed + 2).ToString
            ButtonCalFormula.Enabled = True
        Else
            TextBoxCal.Text = ""
            ButtonCalFormula.Enabled = False
        End If
    End Sub

    Private Function GetNameList() As StringCollection
        Dim col As Integer = 3 + m_Tree.Cols.Fixed
        Dim nameList As New StringCollection
        Dim name As String
        Dim row As Integer
        For row = m_Tree.Rows.Fixed To m_Tree.Rows.Count - 1
            name = Convert.ToString(m_Tree.Item(row, col))
            ' Convert.ToString turns empty cells into "", which is skipped, and repeated names are
            ' kept once, in the order they first appear.
            If name.Length > 0 And Not nameList.Contains(name) Then
                nameList.Add(name)
            End If
        Next row
        Return nameList
    End Function

    Private Sub ChangeSelRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs)
        RefeshFeeTree(False)
    End Sub

    Private Sub DrawTree(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs)

    End Sub

    Private Sub FormulaEdit(ByVal sender As Object, _
        ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) _
        Handles m_Tree.CellButtonClick
        Dim dlg As New FormulaEditDlg
        ' This opens when the cell button is clicked. AfterTreeBinding gives tree data column 5 a
        ' "..." ComboList, which shows that button.
        If dlg.ShowDialog(GetNameList, m_Tree.GetDataDisplay(e.Row, e.Col), True, False) = DialogResult.OK Then
            m_Tree.Item(e.Row, e.Col) = dlg.Formula
        End If
    End Sub

    Private Sub AfterTreeBinding(ByVal sender As Object, ByVal e As System.EventArgs)
        m_Tree.Cols(5 + m_Tree.Cols.Fixed).ComboList = "..."
    End Sub

    Private Sub AfterGridBinding(ByVal sender As Object, ByVal e As System.EventArgs)
        m_Grid.Cols(3 + m_Grid.Cols.Fixed).DataMap = ModuleUtility.FetchFeeSortMap
    End Sub

    Private m_FeeSort As FetchFeeSort
    Private m_Fee As FetchFee
    Private m_OnlyNotSort As Boolean

    Private Sub ButtonCalFormula_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCalFormula.Click
        Dim dlg As New FormulaEditDlg
        If dlg.ShowDialog(GetNameList, TextBoxCal.Text, True, False) = DialogResult.OK Then
            TextBoxCal.Text = dlg.Formula
            ' The formula is written straight into data column 2 of the selected sort's DataRow.
            ' It reaches the database only when SaveGrid runs.
            Dim r As DataRow = CType(m_Grid.Rows(m_Grid.Row).DataSource, DataRowView).Row
            r.BeginEdit()
            r.Item(2) = dlg.Formula
            r.EndEdit()
        End If
    End Sub

#Region "Interface IPageGridEdit"
    Public ReadOnly Property GridHelper() As GridDataHelper _
    Implements IPageGridEditor.GridHelper
        Get
            Return m_GridHelper
        End Get
    End Property

    Public Sub Insert() _
    Implements IPageGridEditor.Insert
        Dim dlg As New NewFromFetch(m_Parent.RationId)
        If dlg.ShowDialog = DialogResult.OK Then
            ' Data column 0 takes the sort chosen in the dialog, and data column 1 takes the typed
            ' name. On a row error only ParseError runs; otherwise Open rebinds the grid and the
            ' tree.
            Dim newRow As DataRow = m_FeeSort.GetNextEmptyRow
            newRow.Item(1) = dlg.TextBoxName.Text
            newRow.Item(0) = dlg.FromFeeSortId
            m_FeeSort.MouduleTable.Rows.Add(newRow)
            If newRow.HasErrors Then
                ErrorUtility.ParseError(newRow, m_FeeSort, DataRowAction.Add, False)
            Else
                Open()
            End If
        End If
    End Sub

    Public Sub SaveGrid() _
    Implements IPageGridEditor.SaveGrid
        m_FeeSort.SaveAll()
    End Sub

    Public Sub Active() _
    Implements IPageGridEditor.Active
    End Sub

    Public Sub AfterGridAction(ByVal action As GridTreeAction) _
    Implements IPageGridEditor.AfterGridAction
    End Sub

    Public Property MatchTreeId() As Boolean _
    Implements IPageGridEditor.MatchTreeId
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    Public Property OnlyNotSort() As Boolean Implements IPageGridEditor.OnlyNotSort
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

#End Region

#Region "Interface IPageTreeEdit"
    Public Sub AfterTreeAction(ByVal action As GridTreeAction, ByVal affectedKeys() As Object) Implements IPageTreeEditor.AfterTreeAction
        Select Case action
            ' Adding a node enables formula editing. Deleting the last node clears the sort's
            ' formula in column 2 and in the text box, and disables the button.
            Case GridTreeAction.InsertNode
                ButtonCalFormula.Enabled = True
            Case GridTreeAction.DeleteNode
                If m_Tree.Rows.Count = m_Tree.Rows.Fixed Then
                    Dim gridRow As DataRow = CType(m_Grid.Rows(m_Grid.Row).DataSource, DataRowView).Row
                    gridRow.BeginEdit()
                    gridRow.Item(2) = ""
                    TextBoxCal.Text = ""
                    ButtonCalFormula.Enabled = False
                    gridRow.EndEdit()
                End If
        End Select
    End Sub

    Public Sub SaveTree() _
    Implements IPageTreeEditor.SaveTree
        m_Fee.SaveAll()
    End Sub

    Public ReadOnly Property TreeHelper() As TreeDataHelper _
    Implements IPageTreeEditor.TreeHelper
        Get
            Return m_TreeHelper
        End Get
    End Property

#End Region
End Class
