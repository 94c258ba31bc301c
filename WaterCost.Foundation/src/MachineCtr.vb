''' <summary>
''' Machine page for the parent's current ration, built on a tree, a grid and a detail grid.
''' InitialMember creates the hidden cell editors and three binding helpers: machine sorts for the
''' tree, machines for the grid, and machine components for the detail. It also attaches
''' AfterBinding handlers that set up columns after each bind. SpecialGridToolBar creates
''' COMM_ONENUM, and LoadData then enables it and binds the tree and grid for m_Parent.RationId, so
''' both must run first. The command opens a list of sorts and then an edit dialog for the chosen
''' sort.
''' </summary>
Public Class MachineCtr
    Inherits Foundation.TreeGridDetail

    Protected Overrides Sub InitialMember()
        ' Borderless editor kept hidden until the grid hosts it in the code column; its prefix is
        ' "J".
        VEditBoxGljCode = New Win.VEditBox
        VEditBoxGljCode.BorderStyle = BorderStyle.None
        VEditBoxGljCode.Visible = False
        VEditBoxGljCode.XPrifix = "J"c
        VComboBoxUnit = New Win.VComboBox
        VComboBoxUnit.Visible = False
        VComboBoxUnit.DropDownStyle = ComboBoxStyle.DropDownList
        ' This is the same '|'-split list that DetailAfterBinding turns into the data map for the
        ' column this combo edits.
        VComboBoxUnit.Items.AddRange(Resource.Items("TYPE_MACHINE", "|"c))
        ' Or joins the three flags bitwise, so the detail accepts all three row formats.
        m_DatailFormat = ClipRowFormatEnum.Manual Or ClipRowFormatEnum.Material Or ClipRowFormatEnum.Machine
        m_TreeHelper = New Win.TreeDataHelper("FOUNDATION_GLJMACHINESORT", Resource.Items("FOUNDATION_GLJMACHINESORT", "|"c), 1, 2, 0)
        m_GridHelper = New Win.GridDataHelper("FOUNDATION_GLJMACHINE", Resource.Items("FOUNDATION_GLJMACHINE", "|"c), "机械")
        ' The handler is attached before any BeginBinding call, so the column setup runs after
        ' every bind, including the first.
        AddHandler m_GridHelper.AfterBinding, AddressOf GridAfterBinding
        m_DetailHelper = New Win.GridDataHelper("FOUNDATION_GLJMACHINEDETAIL", Resource.Items("FOUNDATION_GLJMACHINEDETAIL", "|"c), "机械组成项")
        AddHandler m_DetailHelper.AfterBinding, AddressOf DetailAfterBinding
    End Sub
    Protected Overrides Sub LoadData()
        ' With RationId -1 the command is disabled, so the sort dialog only opens for another
        ' ration id.
        COMM_ONENUM.Enabled = Not m_Parent.RationId.Equals(-1)
        m_ItemSort = New [Module].GljMachineSort(m_Parent.RationId)
        m_TreeHelper.BeginBinding(m_Tree, m_ItemSort)
        m_Item = New [Module].GljMachine(m_Parent.RationId, -1)
        m_GridHelper.BeginBinding(m_Grid, m_Item)
    End Sub
    Protected Overrides Sub SpecialGridToolBar(ByVal toolbar As C1.Win.C1Command.C1ToolBar)
        Me.COMM_ONENUM = New C1.Win.C1Command.C1Command
        Me.COMM_ONENUM.Text = Resource.Items("COMM_ONENUM_TEXT")
        Me.COMM_ONENUM.ImageIndex = 16
        ' The command is registered in the parent's holder before it is linked on this toolbar.
        m_Parent.C1CommandHolderF.Commands.Add(Me.COMM_ONENUM)
        Dim itm As New C1.Win.C1Command.C1CommandLink(Me.COMM_ONENUM)
        itm.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage
        ' Delimiter draws a separator before this link.
        itm.Delimiter = True
        toolbar.CommandLinks.Add(itm)
    End Sub
    Protected Overrides Function CreateDetail(ByVal Ration As Object, ByVal GljCode As Object) As [Module].DetailTableBase
        Return New [Module].GljMachineDetail(Ration, GljCode)
    End Function

    Protected Overrides Function CreateInsertDlg() As Win.InsertDlgBase
        Return New GljMachineDlg(m_Item)
    End Function

    Protected Overrides Function GetAddDlgCaptionKey() As String
        Return "ADDDETAIL_MACHINE"
    End Function

    Protected Overrides Function GetAddDlgDescriptionKey() As String
        Return "ADDDETAIL_MACHINE_DESCRIPTION"
    End Function

#Region "OneNum"
    Friend WithEvents COMM_ONENUM As C1.Win.C1Command.C1Command
    ''' <summary>
    ''' On OK, SelRow(0) is passed as the sort id and SelRow(1) as its name. The dialog is disposed
    ''' whatever the result.
    ''' </summary>
    Private Sub Comm_OneNumClick(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_ONENUM.Click
        Dim oneNumFolder As [Module].GljMachineOneNumSort
        Dim dlg As New ListMange
        dlg.Text = Resource.Items("CAPTION_ONENUMSORT")
        dlg.LabelDescription.Text = Resource.Items("DESCRIPTION_ONENUMSORT", m_Parent.RationName)
        dlg.InputCaption = Resource.Items("INPUT_ONENUMSORT_CAPTION")
        dlg.InputDescription = Resource.Items("INPUT_ONENUMSORT_DESCRIPTION")
        oneNumFolder = New [Module].GljMachineOneNumSort(m_Parent.RationId)
        If dlg.ShowDialog(oneNumFolder, 1) = Windows.Forms.DialogResult.OK Then
            OpenOneNum(dlg.SelRow(0), dlg.SelRow(1).ToString)
        End If
        dlg.Dispose()
    End Sub
    Private Sub OpenOneNum(ByVal OneNumSortId As Object, ByVal name As String)
        ' The cursor is reset before the modal dialog opens. An exception while loading leaves the
        ' wait cursor showing.
        Me.Cursor = Cursors.WaitCursor
        Dim oneNum As New [Module].GljMachineOneNum(m_Parent.RationId, OneNumSortId)
        Dim frm As New EditOneNumDlg
        frm.m_Grid.DataSource = oneNum.MouduleTable()
        frm.LabelDescription.Text = Resource.Items("DESCRIPTION_ONENUM", m_Parent.RationName, name)
        Me.Cursor = Cursors.Default
        frm.ShowDialog()
        frm.Dispose()
    End Sub
#End Region
#Region "Initial Cols' Data"
    Private Sub GridAfterBinding(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Indexes are offset by Cols.Fixed, so data column 0 is the first non-fixed column.
        m_Grid.Cols.Item(0 + m_Grid.Cols.Fixed).Editor = VEditBoxGljCode
        ' In C1FlexGrid a leading "|" makes the drop-down editable, so typed units other than the
        ' listed ones are allowed.
        m_Grid.Cols.Item(7 + m_Grid.Cols.Fixed).ComboList = "|" + Resource.Items("UNIT_MACHINE")
    End Sub
    Private Sub DetailAfterBinding(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Item(1) is absolute while the next two are offset. With Fixed = 1, absolute columns 1, 2
        ' and 3 become read-only, which are data columns 0, 1 and 2.
        m_Detail.Cols.Item(1).AllowEditing = False
        m_Detail.Cols.Item(1 + m_Detail.Cols.Fixed).AllowEditing = False
        m_Detail.Cols.Item(2 + m_Detail.Cols.Fixed).AllowEditing = False
        Dim map As New Hashtable
        Dim myArray() As String = Resource.Items("TYPE_MACHINE", "|"c)
        ' Keys are 1-based. For a two-item list, 1 maps to the first item and 2 to the second, so
        ' a stored 2 shows the second item's text.
        For i As Integer = 0 To myArray.Length - 1
            map.Add(i + 1, myArray(i))
        Next
        ' Data column 5 shows the mapped text left-aligned and is edited with the hidden combo.
        With m_Detail.Cols.Item(5 + m_Detail.Cols.Fixed)
            .TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
            .DataMap = map
            .Editor = VComboBoxUnit
        End With
    End Sub
#End Region
End Class
