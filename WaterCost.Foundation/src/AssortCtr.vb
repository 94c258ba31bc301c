' Configures the base TreeGridDetail's tree, main grid and detail grid by building one data helper
' for each from resource-keyed column lists, then binds the tree and the grid to objects created
' from the parent's RationId. The base class calls the overrides for the detail table, the insert
' dialog and the add-dialog caption keys. Once the detail grid is bound, DetailAfterBinding locks
' some detail columns and attaches editors to main-grid columns.
Imports C1.Win.C1FlexGrid
Imports System.ComponentModel
Imports WaterCost.[Module]
Imports WaterCost.Win
Imports C1.Win.C1Input

Public Class AssortCtr
    Inherits TreeGridDetail

    Protected Overrides Sub InitialMember()
        m_DatailFormat = ClipRowFormatEnum.Material
        VEditBoxGljCode = New VEditBox
        VEditBoxGljCode.BorderStyle = BorderStyle.None
        VEditBoxGljCode.Visible = False
        VEditBoxGljCode.XPrifix = "H"C
        m_TreeHelper = New TreeDataHelper("FOUNDATION_GLJASSORTSORT", _
            Resource.Items("FOUNDATION_GLJASSORTSORT", "|"c), 1, 2, 0)
        m_GridHelper = New GridDataHelper("FOUNDATION_GLJASSORT", _
            Resource.Items("FOUNDATION_GLJASSORT", "|"c), "配合比")
        ' GridAfterBinding is attached but has an empty body, so binding the main grid has no
        ' extra effect.
        AddHandler m_GridHelper.AfterBinding, AddressOf GridAfterBinding
        m_DetailHelper = New GridDataHelper("FOUNDATION_GLJASSORTDETAIL", _
            Resource.Items("FOUNDATION_GLJASSORTDETAIL", "|"c), "配合比组成项")
        AddHandler m_DetailHelper.AfterBinding, AddressOf DetailAfterBinding
    End Sub

    Protected Overrides Sub LoadData()
        m_ItemSort = New GljAssortSort(m_Parent.RationId)
        m_TreeHelper.BeginBinding(m_Tree, m_ItemSort)
        ' The tree and the grid are bound from separate objects, both keyed by the parent's
        ' RationId.
        m_Item = New GljAssort(m_Parent.RationId, -1I)
        m_GridHelper.BeginBinding(m_Grid, m_Item)
    End Sub

    Protected Overrides Function CreateDetail(ByVal Ration As Object, ByVal GljCode As Object) As DetailTableBase
        Return New GljAssortDetail(Ration, GljCode)
    End Function

    Protected Overrides Function CreateInsertDlg() As InsertDlgBase
        ' The cast relies on m_Item being the GljAssort assigned in LoadData.
        Return New GljAssortDlg(CType(m_Item, GljAssort))
    End Function

    Protected Overrides Function GetAddDlgCaptionKey() As String
        Return "ADDDETAIL_ASSORT"
    End Function

    Protected Overrides Function GetAddDlgDescriptionKey() As String
        Return "ADDDETAIL_ASSORT_DESCRIPTION"
    End Function

    Private Sub GridAfterBinding(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub DetailAfterBinding(ByVal sender As Object, ByVal e As System.EventArgs)
        ' These detail column indexes are absolute and do not add Cols.Fixed, unlike the main-grid
        ' indexes further down.
        CType(m_Detail.Cols(1), RowCol).AllowEditing = False
        CType(m_Detail.Cols(2), RowCol).AllowEditing = False
        CType(m_Detail.Cols(3), RowCol).AllowEditing = False
        ' Main-grid editors are assigned only when the detail grid binds. Data column 0 gets the
        ' hidden code box, and data column 4 reuses the unit combo owned by the parent's material
        ' control, so that control must already exist.
        CType(m_Grid.Cols(0 + m_Grid.Cols.Fixed), RowCol).Editor = VEditBoxGljCode
        CType(m_Grid.Cols(4 + m_Grid.Cols.Fixed), RowCol).Editor = m_Parent.m_MaterialCtr.VComboBoxUnit
    End Sub
End Class
