' Event handlers for a cost form with three calculation sections, D, F and S, each ending in its
' own recompute call: ComputeD, ComputeF or ComputeS. In each section a parameter grid holds a
' ComputeItem in each editable row's UserData; an edit in column 3 is saved through
' FSDPara.SaveToDB, and then the section is recomputed. Detail grids list items picked in
' MachineDetailDlg, with amount = price × quantity. A manual checkbox per section swaps
' grid-driven editing for a directly typed figure. Unchecking it deletes that section's stored
' manual row from DBO.PRICEMATERIALFSD before recomputing.
Imports WaterCost.Module
Imports WaterCost.Win
Imports C1.Win.C1FlexGrid
Imports System.Data.SqlClient

Partial Public Class FormFSD
    Inherits WaterCost.Win.InheritsForms

#Region " UserControls "

#End Region

#Region " Declare "

    '′印烟
    '多点供水额

#End Region


#Region " Load and Close "

    ''' <summary>
    ''' Selecting index 1 and then index 0 shows the second tab page once before the form settles on
    ''' the first page; dropping the first assignment means the second page is never selected during
    ''' load.
    ''' </summary>
    Private Sub FormFSD_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Setting.UITheme = UIConfig.UIThemeEnum.Office2007 Then
            Me.BackColor = Color.WhiteSmoke
        End If
        Me.TabControlFSD.SelectedIndex = 1
        Me.TabControlFSD.SelectedIndex = 0
    End Sub

    Private Sub ButtonClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonClose.Click
        Me.Close()
    End Sub

#End Region


#Region "供水方案"

#Region "供水"

    Private Sub ButtonCompute_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCompute.Click
        ComputeFSD()
    End Sub

    ''' <summary>
    ''' Checked means manual mode: the price box becomes editable, and adding, deleting and grid
    ''' editing are switched off. Unchecked reverses this. Both branches recompute, but leaving
    ''' manual mode first deletes the 'ManualCompute' row, so ComputeD runs after that stored row is
    ''' gone.
    ''' </summary>
    Private Sub CheckBoxManual_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxManual.CheckedChanged
        Me.TextBoxDPrice.ReadOnly = Not CheckBoxManual.Checked
        Me.ButtonAdd.Enabled = Not CheckBoxManual.Checked
        Me.ButtonDel.Enabled = Not CheckBoxManual.Checked
        Me.GridD.AllowEditing = Not CheckBoxManual.Checked
        Me.GridDDetail.AllowEditing = Not CheckBoxManual.Checked

        If CheckBoxManual.Checked Then
            ComputeD()
        Else
            SqlHelper.ExecuteNonQuery(m_conn, CommandType.Text, "DELETE DBO.PRICEMATERIALFSD WHERE KEY_D='ManualCompute'")
            ComputeD()
        End If
    End Sub


    ''' <summary>
    ''' Only recomputes in manual mode, because otherwise the box is read-only and its text cannot
    ''' have changed.
    ''' </summary>
    Private Sub TextBoxDPrice_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxDPrice.Leave
        If CheckBoxManual.Checked Then
            ComputeD()
        End If
    End Sub


    ''' <summary>
    ''' Copies each selected dialog row into a fresh row from m_DDetail. Column 3 is left untouched,
    ''' and column 6 is set to price × quantity (e.g. 12.5 × 4 = 50). ComputeD runs once after all
    ''' rows are processed, and only if the dialog returned OK.
    ''' </summary>
    Private Sub ButtonAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAdd.Click
        Dim dlg As New MachineDetailDlg(m_conn)
        If dlg.ShowDialog = DialogResult.OK Then
            For Each dr As DataRow In dlg.SelTable.Rows
                Dim ndr As DataRow = m_DDetail.GetNextEmptyRow()

                ndr(0) = dr("代号")
                ndr(1) = dr("名称")
                ndr(2) = dr("单位")
                ndr(4) = dr("单价")
                ndr(5) = dr("数量")
                ndr(6) = Convert.ToDecimal(ndr(4)) * Convert.ToDecimal(ndr(5))

                ' An exception while adding one row is shown to the user, and the loop moves on to
                ' the next selected row. A row that is added but carries errors is passed to
                ' ErrorUtility.ParseError.
                Try
                    m_DDetail.MouduleTable.Rows.Add(ndr)
                    If ndr.HasErrors Then ErrorUtility.ParseError(ndr, m_DDetail, DataRowAction.Add, False)
                Catch ex As Exception
                    MessageBox.Show(ex.Message)

                End Try
            Next

            ComputeD()
        End If
    End Sub

    ''' <summary>
    ''' Walks the selection from its bottom row up to its top row, so if the grid drops a deleted
    ''' row, the indexes still to be visited above it do not shift. DataRow.Delete removes a newly
    ''' added row outright and marks a loaded row as Deleted. Nothing is recomputed when the
    ''' selection is not valid.
    ''' </summary>
    Private Sub ButtonDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDel.Click
        If Me.GridDDetail.Selection.IsValid Then
            Dim bottomRow As Integer = Me.GridDDetail.Selection.BottomRow
            Dim topRow As Integer = Me.GridDDetail.Selection.TopRow

            For i As Integer = bottomRow To topRow Step -1

                Dim rv As DataRowView = Me.GridDDetail.Rows(i).DataSource
                Dim dr As DataRow = rv.Row
                dr.Delete()
            Next

            ComputeD()
        End If
    End Sub

    ''' <summary>
    ''' Only column 3 is gated here; other columns fall through to the grid's AllowEditing. Rows
    ''' without a ComputeItem in UserData can never be edited in column 3, and the rest follow the
    ''' item's AllowEdit.
    ''' </summary>
    Private Sub GridD_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GridD.BeforeEdit
        If e.Col <> 3 Then
            Return
        End If
        If GridD.Rows(e.Row).UserData Is Nothing Then
            e.Cancel = True
        Else
            Dim itemCell As ComputeItem = CType(GridD.Rows(e.Row).UserData, ComputeItem)
            e.Cancel = Not itemCell.AllowEdit
        End If
    End Sub

    ''' <summary>
    ''' Blanks column 3 of data rows whose value is a boxed Decimal zero. Decimal.Equals(Object) is
    ''' false for a boxed Integer or Double 0 and for Nothing, so those still draw their own text.
    ''' Row 0 is skipped.
    ''' </summary>
    Private Sub GridD_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs) Handles GridD.OwnerDrawCell
        If e.Row <= 0 Then
            Return
        End If
        If e.Col = 3 Then
            Dim defValue As Decimal = 0D
            If defValue.Equals(GridD(e.Row, e.Col)) Then
                e.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Nothing is saved or recomputed unless ci.SaveData returns True.
    ''' </summary>
    Private Sub GridD_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GridD.AfterEdit
        Dim ci As ComputeItem = CType(GridD.Rows(e.Row).UserData, ComputeItem)
        If ci.SaveData Then
            FSDPara.SaveToDB(m_conn, ci.FSD_Key, ci.Numb)


            '地下水供水百分比的外围百分比
            If ci.FSD_Key = "D_DW_PERC" Then
                ' Keeps D_CY_PERC as the complement of D_DW_PERC both in memory and in the
                ' database: entering 30 sets D_CY_PERC to 70. Both values are stored before
                ' ComputeD reads them.
                CType(m_DHTable("D_CY_PERC"), ComputeItem).SetData(100 - ci.Numb)
                FSDPara.SaveToDB(m_conn, "D_CY_PERC", New Decimal(100) - ci.Numb)
            End If

            ComputeD()
        End If
    End Sub

    ''' <summary>
    ''' idx counts from the first non-fixed column, so with one fixed column, grid column 6 gives
    ''' idx 5. Only an edit at idx 5 rewrites idx 6 as idx 5 × idx 4 (e.g. 3 × 20 = 60) and
    ''' recomputes. An edit at idx 4 changes neither.
    ''' </summary>
    Private Sub GridDDetail_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GridDDetail.AfterEdit
        Dim idx As Integer = e.Col - GridDDetail.Cols.Fixed
        If idx = 5 Then
            ''价*数量
            GridDDetail(e.Row, GridDDetail.Cols.Fixed + 6) = Convert.ToDecimal(GridDDetail(e.Row, GridDDetail.Cols.Fixed + 5)) * Convert.ToDecimal(GridDDetail(e.Row, GridDDetail.Cols.Fixed + 4))
            ComputeD()
        End If
    End Sub

#End Region

#Region "多点供水"

    ''' <summary>
    ''' F_DWXH is editable only while GridFSB has no data rows. With one fixed row, a count of 1
    ''' allows the edit and a count of 3 cancels it. This matches ButtonFSBAdd_Click, which resets
    ''' F_DWXH to 0 whenever it adds a row. Other items follow AllowEdit.
    ''' </summary>
    Private Sub GridF_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GridF.BeforeEdit
        If e.Col <> 3 Then
            Return
        End If
        If GridF.Rows(e.Row).UserData Is Nothing Then
            e.Cancel = True
            Return
        Else
            Dim itemCell As ComputeItem = CType(GridF.Rows(e.Row).UserData, ComputeItem)
            If itemCell.FSD_Key = "F_DWXH" Then
                e.Cancel = GridFSB.Rows.Count > GridFSB.Rows.Fixed
            Else
                e.Cancel = Not itemCell.AllowEdit
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same zero-blanking rule as GridD_OwnerDrawCell, applied to column 3 of GridF.
    ''' </summary>
    Private Sub GridF_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs) Handles GridF.OwnerDrawCell
        If e.Row <= 0 Then
            Return
        End If
        If e.Col = 3 Then
            Dim defValue As Decimal = 0D
            If defValue.Equals(GridF(e.Row, e.Col)) Then
                e.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike the GridD handler, no paired item is adjusted; only the edited key is saved before
    ''' ComputeF.
    ''' </summary>
    Private Sub GridF_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GridF.AfterEdit

        Dim ci As ComputeItem = CType(GridF.Rows(e.Row).UserData, ComputeItem)
        If ci.SaveData Then
            FSDPara.SaveToDB(m_conn, ci.FSD_Key, ci.Numb)
            ComputeF()
        End If
    End Sub

#End Region

#Region "印烟"
    ''' <summary>
    ''' Same price × quantity rule as GridDDetail_AfterEdit, but the F section is recomputed.
    ''' </summary>
    Private Sub GridFKY_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GridFKY.AfterEdit
        Dim idx As Integer = e.Col - GridFKY.Cols.Fixed
        If idx = 5 Then
            ''价*数量
            GridFKY(e.Row, GridFKY.Cols.Fixed + 6) = Convert.ToDecimal(GridFKY(e.Row, GridFKY.Cols.Fixed + 5)) * Convert.ToDecimal(GridFKY(e.Row, GridFKY.Cols.Fixed + 4))
            ComputeF()
        End If
    End Sub

    ''' <summary>
    ''' Same price × quantity rule for GridFSB, and the F section is recomputed.
    ''' </summary>
    Private Sub GridFSB_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GridFSB.AfterEdit
        Dim idx As Integer = e.Col - GridFSB.Cols.Fixed
        If idx = 5 Then
            ''价*数量
            GridFSB(e.Row, GridFSB.Cols.Fixed + 6) = Convert.ToDecimal(GridFSB(e.Row, GridFSB.Cols.Fixed + 5)) * Convert.ToDecimal(GridFSB(e.Row, GridFSB.Cols.Fixed + 4))
            ComputeF()
        End If
    End Sub

#End Region

#Region "水费"
    ''' <summary>
    ''' Manual mode for the F section disables adding, deleting and editing on all three F grids at
    ''' once. Leaving it deletes the 'FManualCompute' row before ComputeF runs.
    ''' </summary>
    Private Sub CheckBoxFManual_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxFManual.CheckedChanged
        Me.TextBoxFFee.ReadOnly = Not CheckBoxFManual.Checked

        Me.ButtonFKYAdd.Enabled = Not CheckBoxFManual.Checked
        Me.ButtonFSBAdd.Enabled = Not CheckBoxFManual.Checked
        Me.ButtonFKYDel.Enabled = Not CheckBoxFManual.Checked
        Me.ButtonFSBDel.Enabled = Not CheckBoxFManual.Checked

        Me.GridF.AllowEditing = Not CheckBoxFManual.Checked
        Me.GridFKY.AllowEditing = Not CheckBoxFManual.Checked
        Me.GridFSB.AllowEditing = Not CheckBoxFManual.Checked

        If CheckBoxFManual.Checked Then
            ComputeF()
        Else
            SqlHelper.ExecuteNonQuery(m_conn, CommandType.Text, "DELETE DBO.PRICEMATERIALFSD WHERE KEY_D='FManualCompute'")
            ComputeF()
        End If
    End Sub

    ''' <summary>
    ''' Recomputes only in manual mode, for the same reason as TextBoxDPrice_Leave.
    ''' </summary>
    Private Sub TextBoxFFee_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxFFee.Leave
        If CheckBoxFManual.Checked Then
            ComputeF()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Same copy-and-multiply flow as ButtonAdd_Click, into m_FKYDetail, followed by one ComputeF
    ''' call.
    ''' </summary>
    Private Sub ButtonFKYAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonFKYAdd.Click
        Dim dlg As New MachineDetailDlg(m_conn)
        If dlg.ShowDialog = DialogResult.OK Then
            For Each dr As DataRow In dlg.SelTable.Rows
                Dim ndr As DataRow = m_FKYDetail.GetNextEmptyRow()

                ndr(0) = dr("代号")
                ndr(1) = dr("名称")
                ndr(2) = dr("单位")
                ndr(4) = dr("单价")
                ndr(5) = dr("数量")
                ndr(6) = Convert.ToDecimal(ndr(4)) * Convert.ToDecimal(ndr(5))

                Try
                    m_FKYDetail.MouduleTable.Rows.Add(ndr)
                    If ndr.HasErrors Then ErrorUtility.ParseError(ndr, m_FKYDetail, DataRowAction.Add, False)
                Catch ex As Exception
                    MessageBox.Show(ex.Message)

                End Try
            Next

            ComputeF()
        End If
    End Sub

    ''' <summary>
    ''' Same copy flow into m_FSBDetail. Each row that is added without errors also sets F_DWXH to 0
    ''' before ComputeF. A row that throws or carries errors leaves F_DWXH unchanged.
    ''' </summary>
    Private Sub ButtonFSBAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonFSBAdd.Click
        Dim dlg As New MachineDetailDlg(m_conn)
        If dlg.ShowDialog = DialogResult.OK Then
            For Each dr As DataRow In dlg.SelTable.Rows
                Dim ndr As DataRow = m_FSBDetail.GetNextEmptyRow()

                ndr(0) = dr("代号")
                ndr(1) = dr("名称")
                ndr(2) = dr("单位")
                ndr(4) = dr("单价")
                ndr(5) = dr("数量")
                ndr(6) = Convert.ToDecimal(ndr(4)) * Convert.ToDecimal(ndr(5))

                Try
                    m_FSBDetail.MouduleTable.Rows.Add(ndr)
                    If ndr.HasErrors Then
                        ErrorUtility.ParseError(ndr, m_FSBDetail, DataRowAction.Add, False)
                    Else
                        'F_DWXH
                        CType(m_FHTable("F_DWXH"), ComputeItem).SetData(0D)
                    End If
                Catch ex As Exception
                    MessageBox.Show(ex.Message)

                End Try
            Next

            ComputeF()
        End If
    End Sub

    ''' <summary>
    ''' Bottom-to-top deletion as in ButtonDel_Click, followed by ComputeF.
    ''' </summary>
    Private Sub ButtonFKYDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonFKYDel.Click
        If Me.GridFKY.Selection.IsValid Then
            Dim bottomRow As Integer = Me.GridFKY.Selection.BottomRow
            Dim topRow As Integer = Me.GridFKY.Selection.TopRow

            For i As Integer = bottomRow To topRow Step -1

                Dim rv As DataRowView = Me.GridFKY.Rows(i).DataSource
                Dim dr As DataRow = rv.Row
                dr.Delete()
            Next

            ComputeF()
        End If

    End Sub

    ''' <summary>
    ''' Removing every GridFSB row makes F_DWXH editable again through GridF_BeforeEdit. This
    ''' handler leaves its current value as it is.
    ''' </summary>
    Private Sub ButtonFSBDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonFSBDel.Click
        If Me.GridFSB.Selection.IsValid Then
            Dim bottomRow As Integer = Me.GridFSB.Selection.BottomRow
            Dim topRow As Integer = Me.GridFSB.Selection.TopRow

            For i As Integer = bottomRow To topRow Step -1

                Dim rv As DataRowView = Me.GridFSB.Rows(i).DataSource
                Dim dr As DataRow = rv.Row
                dr.Delete()
            Next

            ComputeF()
        End If
    End Sub
#End Region

#Region " 水费"

    ''' <summary>
    ''' Same column 3 gate as GridD_BeforeEdit, with no special key handling.
    ''' </summary>
    Private Sub GridS_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GridS.BeforeEdit
        If e.Col <> 3 Then
            Return
        End If
        If GridS.Rows(e.Row).UserData Is Nothing Then
            e.Cancel = True
        Else
            Dim itemCell As ComputeItem = CType(GridS.Rows(e.Row).UserData, ComputeItem)
            e.Cancel = Not itemCell.AllowEdit
        End If
    End Sub

    ''' <summary>
    ''' Same zero-blanking rule for column 3 of GridS.
    ''' </summary>
    Private Sub GridS_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs) Handles GridS.OwnerDrawCell
        If e.Row <= 0 Then
            Return
        End If
        If e.Col = 3 Then
            Dim defValue As Decimal = 0D
            If defValue.Equals(GridS(e.Row, e.Col)) Then
                e.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves the edited item and recomputes the S section only when ci.SaveData returns True.
    ''' </summary>
    Private Sub GridS_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GridS.AfterEdit

        Dim ci As ComputeItem = CType(GridS.Rows(e.Row).UserData, ComputeItem)
        If ci.SaveData Then
            FSDPara.SaveToDB(m_conn, ci.FSD_Key, ci.Numb)
            ComputeS()
        End If
    End Sub

    ''' <summary>
    ''' Same idx 5 trigger and idx 5 × idx 4 product as the other detail grids, followed by
    ''' ComputeS.
    ''' </summary>
    Private Sub GridSDetail_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GridSDetail.AfterEdit
        Dim idx As Integer = e.Col - GridSDetail.Cols.Fixed
        If idx = 5 Then
            ''价*数量
            GridSDetail(e.Row, GridSDetail.Cols.Fixed + 6) = Convert.ToDecimal(GridSDetail(e.Row, GridSDetail.Cols.Fixed + 5)) * Convert.ToDecimal(GridSDetail(e.Row, GridSDetail.Cols.Fixed + 4))
            ComputeS()
        End If
    End Sub

    ''' <summary>
    ''' Manual mode for the S section. Leaving it deletes the 'SManualCompute' row before ComputeS
    ''' runs.
    ''' </summary>
    Private Sub CheckBoxSManual_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxSManual.CheckedChanged

        Me.TextBoxSFee.ReadOnly = Not CheckBoxSManual.Checked

        Me.ButtonSAdd.Enabled = Not CheckBoxSManual.Checked
        Me.ButtonSDel.Enabled = Not CheckBoxSManual.Checked
        Me.GridS.AllowEditing = Not CheckBoxSManual.Checked
        Me.GridSDetail.AllowEditing = Not CheckBoxSManual.Checked

        If CheckBoxSManual.Checked Then
            ComputeS()
        Else
            SqlHelper.ExecuteNonQuery(m_conn, CommandType.Text, "DELETE DBO.PRICEMATERIALFSD WHERE KEY_D='SManualCompute'")
            ComputeS()
        End If
    End Sub

    ''' <summary>
    ''' Recomputes only in manual mode, because the fee box is read-only otherwise.
    ''' </summary>
    Private Sub TextBoxSFee_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxSFee.Leave
        If CheckBoxSManual.Checked Then
            ComputeS()
        End If
    End Sub

    ''' <summary>
    ''' Same copy-and-multiply flow into m_SDetail, with ComputeS run once after the loop.
    ''' </summary>
    Private Sub ButtonSAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSAdd.Click
        Dim dlg As New MachineDetailDlg(m_conn)
        If dlg.ShowDialog = DialogResult.OK Then
            For Each dr As DataRow In dlg.SelTable.Rows
                Dim ndr As DataRow = m_SDetail.GetNextEmptyRow()

                ndr(0) = dr("代号")
                ndr(1) = dr("名称")
                ndr(2) = dr("单位")
                ndr(4) = dr("单价")
                ndr(5) = dr("数量")
                ndr(6) = Convert.ToDecimal(ndr(4)) * Convert.ToDecimal(ndr(5))

                Try
                    m_SDetail.MouduleTable.Rows.Add(ndr)
                    If ndr.HasErrors Then ErrorUtility.ParseError(ndr, m_SDetail, DataRowAction.Add, False)
                Catch ex As Exception
                    MessageBox.Show(ex.Message)

                End Try
            Next

            ComputeS()
        End If
    End Sub

    ''' <summary>
    ''' Bottom-to-top deletion from GridSDetail, with ComputeS run only when the selection is valid.
    ''' </summary>
    Private Sub ButtonSDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSDel.Click
        If Me.GridSDetail.Selection.IsValid Then
            Dim bottomRow As Integer = Me.GridSDetail.Selection.BottomRow
            Dim topRow As Integer = Me.GridSDetail.Selection.TopRow

            For i As Integer = bottomRow To topRow Step -1

                Dim rv As DataRowView = Me.GridSDetail.Rows(i).DataSource
                Dim dr As DataRow = rv.Row
                dr.Delete()
            Next

            ComputeS()
        End If
    End Sub

#End Region

End Class
