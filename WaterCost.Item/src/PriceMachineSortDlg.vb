''' <summary>
''' Edits price machine sort values in a tree grid that is bound through a helper to a sort object
''' built on the given connection. Only the fourth data column can be edited. Parent rows show it
''' blank. A confirmed edit on a parent row copies the value to every leaf row beneath it, then
''' resets the parent cell to 1.0.
''' </summary>
Public Class PriceMachineSortDlg

    Public Sub New(ByVal conn As SqlClient.SqlConnection)
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        m_MachineSort = New WaterCost.Module.PriceMachineSort(conn)
    End Sub

    Private m_Helper As WaterCost.Win.TreeDataHelper
    Private m_MachineSort As WaterCost.Module.PriceMachineSort

    Private Sub PriceMachineSort_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Win.Setting.UITheme = Win.UIConfig.UIThemeEnum.XPBlue Then
            Me.BackColor = System.Drawing.Color.WhiteSmoke
        End If
        Win.WinUtility.SetTreeFace(m_Grid)
        m_Helper = New WaterCost.Win.TreeDataHelper("ITEM_PRICEMACHINESORT", Resource.Items("ITEM_PRICEMACHINESORT", "|"c), 1, 2, 0)
        m_Helper.BeginBinding(m_Grid, m_MachineSort)
        Me.m_Grid.Cols(Me.m_Grid.Cols.Fixed + 0).AllowEditing = False
        Me.m_Grid.Cols(Me.m_Grid.Cols.Fixed + 2).AllowEditing = False
        Me.m_Grid.Cols(Me.m_Grid.Cols.Fixed + 1).AllowEditing = False
        m_Grid.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw
        m_Grid.Tree.Show(2)
    End Sub

    Private Sub m_Grid_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs) Handles m_Grid.OwnerDrawCell
        ' Parent rows hold no value of their own, so only their text is cleared. Handled stays
        ' False so the grid still paints the rest of the cell.
        If e.Row >= Me.m_Grid.Rows.Fixed _
            AndAlso e.Col = Me.m_Grid.Cols.Fixed + 3 _
            AndAlso Me.m_Grid.Rows(e.Row).Node.Children > 0 _
            Then
            e.Text = ""
            e.Handled = False
        Else
            e.Handled = False
        End If
    End Sub

    Private Sub m_Grid_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_Grid.AfterEdit
        If e.Col = Me.m_Grid.Cols.Fixed + 3 AndAlso Me.m_Grid.Rows(e.Row).Node.Children > 0 Then
            ' Declining restores the parent cell to 1.0 without touching any children.
            If Not Resource.ShowYesNo("SURE_EDIT_ALLCHILDREN", True) Then
                m_Grid.SetData(e.Row, e.Col, 1.0)
                Exit Sub
            End If
            Dim _value As Object = m_Grid.GetData(e.Row, e.Col)
            Dim _node As C1.Win.C1FlexGrid.Node = m_Grid.Rows(e.Row).Node
            Me.Cursor = Cursors.WaitCursor
            Dim i As Integer = e.Row
            Dim _end As Integer = e.Row
            ' Subtree rows are contiguous, so the range ends at the deepest last descendant. For
            ' example, parent row 5 whose last child, row 8, has last child row 10 gives rows 5 to
            ' 10.
            Do While _node.Children > 0
                _node = _node.GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.LastChild)
            Loop
            _end = _node.Row.Index
            For i = i To _end
                ' Only leaf rows take the value, which is written to the bound DataRow at index 3
                ' and to the grid cell.
                If m_Grid.Rows(i).Node.Children = 0 Then
                    CType(m_Grid.Rows(i).UserData, DataRow)(3) = _value
                    m_Grid.Rows(i)(Me.m_Grid.Cols.Fixed + 3) = _value
                End If
            Next
            m_Grid.SetData(e.Row, e.Col, 1.0)
            Me.Cursor = Cursors.Default
        End If
    End Sub
End Class
