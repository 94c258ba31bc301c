''' <summary>
''' Grid page for the GljManual table of the parent's ration, exposed to the parent form through
''' IPageGridEditor. SpecialInitial must be called first: it stores the parent, adds the shared
''' toolbar, creates the binding helper and opens the table. Open builds a new table for the current
''' RationId and rebinds, and AfterBinding then sets the code editor and unit list. Insert edits
''' through a dialog, and SaveGrid commits the pending cell before saving. The sort and tree members
''' are fixed to False, and Active and AfterGridAction do nothing.
''' </summary>
Public Class ManualCtr
    Inherits System.Windows.Forms.UserControl
    Implements IPageGridEditor

    Private m_Parent As FormFoundation
    Private m_GljManual As [Module].GljManual
    Private m_Helper As Win.GridDataHelper
    ''' <summary>
    ''' Returns the same helper as GridHelper.
    ''' </summary>
    Public ReadOnly Property ManualList() As Win.GridDataHelper
        Get
            Return m_Helper
        End Get
    End Property
    Public Sub SpecialInitial(ByVal parent As FormFoundation)
        m_Parent = parent
        VEditBoxCode.XPrifix = "A"c
        Controls.Add(m_Parent.CreateGridToolBar())
        Win.WinUtility.SetGridFace(m_Grid, True)
        m_Helper = New Win.GridDataHelper("FOUNDATION_GLJMANUAL", Resource.Items("FOUNDATION_GLJMANUAL", "|"c), "人工")
        AddHandler m_Helper.AfterBinding, AddressOf AfterBinding
        Open()
    End Sub
    Public Sub Open()
        ' Commits any open cell edit before the bound table is replaced.
        m_Grid.FinishEditing()
        m_GljManual = New [Module].GljManual(m_Parent.RationId)
        m_Helper.BeginBinding(m_Grid, m_GljManual)
    End Sub
    Private Sub Reload()
        ' Rereads the existing table object instead of creating a new one, then rebinds it.
        m_GljManual.ReLoad()
        m_Helper.BeginBinding(m_Grid, m_GljManual)
    End Sub
    Private Sub AfterBinding(ByVal sender As Object, ByVal e As System.EventArgs)
        m_Grid.Cols.Item(0 + m_Grid.Cols.Fixed).Editor = Me.VEditBoxCode
        ' With no leading "|", the unit column is a fixed drop-down list.
        m_Grid.Cols.Item(2 + m_Grid.Cols.Fixed).ComboList = Resource.Items("UNIT_MANUAL")
    End Sub
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property GridHelper() As Win.GridDataHelper Implements IPageGridEditor.GridHelper
        Get
            Return m_Helper
        End Get
    End Property
    Public Sub Insert() Implements IPageGridEditor.Insert
        ' Using disposes the dialog after it closes.
        Using dlg As New GljManualDlg(m_GljManual)
            dlg.ShowDialog()
        End Using
    End Sub
    Public Sub SaveGrid() Implements IPageGridEditor.SaveGrid
        ' Commits the open edit first so the value being typed is part of the save.
        m_Grid.FinishEditing()
        m_GljManual.SaveAll()
    End Sub
    <System.ComponentModel.Browsable(False)> _
    Public Property OnlyNotSort() As Boolean Implements IPageGridEditor.OnlyNotSort
        Get
            ' Always False; the setter ignores the value.
            Return False
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property MatchTreeId() As Boolean Implements IPageGridEditor.MatchTreeId
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    Public Sub Active() Implements IPageGridEditor.Active
    End Sub

    Public Sub AfterGridAction(ByVal action As GridTreeAction) Implements IPageGridEditor.AfterGridAction
    End Sub

    Private Sub m_Grid_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Grid.Click

    End Sub
End Class
