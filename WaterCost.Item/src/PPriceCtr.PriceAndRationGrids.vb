' Handles user edits in three linked grids: prices (m_GridPrice), their rations (m_GridRation) and
' each ration's detail lines (m_GridDetail), plus a plane text box and a fee-type combo bound to
' the current price row. The check box in the price grid's first data column decides what may be
' edited: other price columns and detail lines need it checked, while ration cells need it
' unchecked. Changing the price row reloads rations and detail, and changing the ration row
' reloads detail. Most edits end in JustComputePrice, and ration or detail changes also recompute
' the ration's fee cell at Fixed+12. Most handlers exit early while m_NowRefresh is set, so loads
' done in code do not fire them.
Option Explicit On
Imports WaterCost.Win
Imports WaterCost.Module


Partial Public Class PPriceCtr
    Inherits System.Windows.Forms.UserControl
    Implements IPageControls


#Region " 造价编辑 "
    ''' <summary>
    ''' Only the check box column is handled. The grid's own edit is always cancelled, and the new
    ''' state is written to the row only after m_DataPrice.ChangeAllowedit accepts it.
    ''' </summary>
    Private Sub m_GridPrice_ValidateEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.ValidateEditEventArgs) Handles m_GridPrice.ValidateEdit
        If m_NowRefresh Then Exit Sub

        If e.Col <> m_GridPrice.Cols.Fixed Then Exit Sub
        Dim _row As DataRow = CType(m_GridPrice.Rows(e.Row).DataSource, DataRowView).Row
        ' Cancelling here stops the grid from storing the value itself, so the row changes only
        ' through the branches below.
        e.Cancel = True
        If m_GridPrice.GetCellCheck(e.Row, e.Col) = C1.Win.C1FlexGrid.CheckEnum.Checked Then
            ' The state read here is the one GetCellCheck reports while validation is running. A
            ' refusal shows ShowCanntEditPrice and leaves the row as it was.
            If m_DataPrice.ChangeAllowedit(_row(1), True) Then
                '开始重新刷新
                m_DataPrice.NowRefresh = True
                _row.Item(0) = True
                _row.EndEdit()
                _row.AcceptChanges()
                m_DataPrice.NowRefresh = False
                LoadRation(True)
            Else
                ShowCanntEditPrice(_row)
            End If
        Else
            ' On the unchecked path a refusal from ChangeAllowedit shows no message; the row
            ' simply stays unchanged.
            _row.EndEdit()
            If m_DataPrice.ChangeAllowedit(_row(1), False) Then
                '开始重新刷新
                m_DataPrice.NowRefresh = True
                _row.Item(0) = False
                _row.EndEdit()
                _row.AcceptChanges()
                m_DataPrice.NowRefresh = False
                LoadRation(True)
            End If
        End If
    End Sub

    Private Sub m_GridPrice_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_GridPrice.BeforeEdit
        If m_NowRefresh Then Exit Sub

        ' Every column except the check box can be edited only while that row's check box value is
        ' True.
        If e.Col <> m_GridPrice.Cols.Fixed Then
            e.Cancel = Not CType(m_GridPrice(e.Row, m_GridPrice.Cols.Fixed), Boolean)
        End If
    End Sub
    Private Sub m_GridPrice_AfterRowColChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles m_GridPrice.AfterRowColChange
        If m_NowRefresh Then Exit Sub
        ' Moving to another price row, or sorting, can change which row is current, so the rations
        ' and then the detail lines are reloaded in that order.
        LoadRation(False)
        LoadDetail(False)
    End Sub
    Private Sub m_GridPrice_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles m_GridPrice.AfterSort
        If m_NowRefresh Then Exit Sub
        LoadRation(False)
        LoadDetail(False)
    End Sub
    '直接费的编辑
    Private Sub TextBoxConsPlane_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxConsPlane.TextChanged
        If m_NowRefresh Then Exit Sub
        ' Only marks the text as changed; the row is written once on Leave instead of on every
        ' keystroke.
        _PlaneChange = True
    End Sub
    Private Sub TextBoxConsPlane_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxConsPlane.Leave
        If m_NowRefresh Then Exit Sub
        ' Leaving without any typing does not overwrite item 7 of the row.
        If Not _PlaneChange Then Exit Sub
        _PlaneChange = False
        '开始存储直接费的数据
        Dim _row As DataRow = CType(m_GridPrice.Rows(m_GridPrice.Row).DataSource, DataRowView).Row
        _row.BeginEdit()
        _row.Item(7) = TextBoxConsPlane.Text
        _row.EndEdit()
    End Sub
    '调整费用类型
    Private Sub ComboBoxFeeType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxFeeType.SelectedIndexChanged
        If m_NowRefresh Then Exit Sub
        '改变当前费用类型的数据
        Dim _row As DataRow = CType(m_GridPrice.Rows(m_GridPrice.Row).DataSource, DataRowView).Row
        _row.BeginEdit()
        ' Having no selection stores 0 as the fee type id; otherwise the selected CFeeType's Id
        ' goes into item 6 and the price is recomputed.
        If ComboBoxFeeType.SelectedItem Is Nothing Then
            _row.Item(6) = 0
        Else
            _row.Item(6) = CType(ComboBoxFeeType.SelectedItem, CFeeType).Id
        End If
        _row.EndEdit()
        JustComputePrice()
    End Sub
    '编辑后发生
    Private Sub m_GridPrice_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_GridPrice.AfterEdit
        ' Column Fixed+6 also runs UpdatePriceEdit before the recompute; every other column only
        ' recomputes.
        If e.Col = m_GridPrice.Cols.Fixed + 6 Then
            UpdatePriceEdit()
        End If
        JustComputePrice()
    End Sub
#End Region


#Region " 配比编辑 "
    Private Sub AfterBindingRation(ByVal sender As Object, ByVal e As System.EventArgs)
        '绑定后应该设置的内容
        m_GridRation.Cols.Frozen = 5
        ' Column Fixed+14 gets a drop-down memo editor, and Fixed+13 shows EngineeRationTypeDic
        ' names in place of raw values.
        m_GridRation.Cols(m_GridRation.Cols.Fixed + 14).Editor = C1DropDownMemo
        m_GridRation.Cols(m_GridRation.Cols.Fixed + 13).DataMap = m_DataRation.EngineeRationTypeDic
        m_GridRation.Cols(m_GridRation.Cols.Fixed + 13).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
    End Sub
    Private Sub m_GridRation_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs) Handles m_GridRation.OwnerDrawCell
        '开始处理图示的问题
        If e.Col <> m_GridRation.Cols.Fixed + 3 Then Exit Sub
        If e.Row = 0 Then Exit Sub
        If m_GridRation.Rows(e.Row).DataSource Is Nothing Then Exit Sub
        With CType(m_GridRation.Rows(e.Row).DataSource, DataRowView).Row
            Try
                ' With the price row unchecked and ration item 2 True, image 1 marks rows whose
                ' item 16 exceeds 1 and other rows get no icon. In every other case item 16 above
                ' 1 gives image 2 and the rest get image 0. A failed cast leaves e.Image
                ' untouched.
                If m_GridPrice.GetCellCheck(m_GridPrice.Row, m_GridPrice.Cols.Fixed) = C1.Win.C1FlexGrid.CheckEnum.Unchecked AndAlso CType(.Item(2), Boolean) Then
                    If CType(.Item(16), Integer) > 1 Then
                        e.Image = ImageListIcon.Images.Item(1)
                    Else
                        e.Image = Nothing
                    End If
                Else
                    If CType(.Item(16), Integer) > 1 Then
                        e.Image = ImageListIcon.Images.Item(2)
                    Else
                        e.Image = ImageListIcon.Images.Item(0)
                    End If
                End If
            Catch ex As Exception

            End Try
        End With
    End Sub

    Private Sub m_GridRation_ValidateEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.ValidateEditEventArgs) Handles m_GridRation.ValidateEdit
        If e.Col = m_GridRation.Cols.Fixed + 7 Then
            '开始处理配比数量编辑
            e.Cancel = Not WinUtility.GetResult(m_GridRation.Editor.Text, m_GridRation.Item(e.Row, m_GridRation.Cols.Fixed + 8), True)
        End If
    End Sub
    Private Sub m_GridRation_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_GridRation.BeforeEdit
        ' A checked price row locks the whole ration grid. Otherwise a ration row is editable only
        ' while its item 2 is True.
        If m_GridPrice.GetCellCheck(m_GridPrice.Row, m_GridPrice.Cols.Fixed) = C1.Win.C1FlexGrid.CheckEnum.Checked Then
            e.Cancel = True
            Exit Sub
        End If
        If m_GridRation.Rows(e.Row).DataSource Is Nothing Then Exit Sub
        e.Cancel = Not CType(CType(m_GridRation.Rows(e.Row).DataSource, DataRowView).Row.Item(2), Boolean)
        ' Fixed+12 holds the computed ration fee, so it is never typed in.
        If e.Col = m_GridRation.Cols.Fixed + 12 Then
            e.Cancel = True
        End If
    End Sub
    Private Sub m_GridRation_AfterRowColChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles m_GridRation.AfterRowColChange
        If m_NowRefresh Then Exit Sub
        LoadDetail(False)
    End Sub
    Private Sub m_GridRation_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles m_GridRation.AfterSort
        If m_NowRefresh Then Exit Sub
        LoadDetail(False)
    End Sub
    Private Sub m_GridRation_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_GridRation.AfterEdit
        With CType(m_GridRation.Rows(e.Row).DataSource, DataRowView).Row
            ' The row edit is committed first so the recompute below reads the new values.
            .EndEdit()

            Try
                Select Case e.Col - m_GridRation.Cols.Fixed
                    Case 13 '价格来源
                        ' -999 in the price-source map opens a dialog to pick or add a price type.
                        ' _Value starts at -1 and holds the chosen value afterwards. The DataMap
                        ' is assigned again so entries added in the dialog can be shown.
                        If CType(m_GridRation.Item(e.Row, e.Col), Integer) = -999 Then
                            Dim _Value As Object = -1
                            CommDialogDic.ShowDialogOK(m_Parent.TheItem.Connection, CommDialogKind.PriceType, "sort", "PriceType", "PriceType", "TypeName", "SmallOrder", _Value)
                            m_GridRation.Item(e.Row, e.Col) = _Value
                            m_GridRation.Cols(m_GridRation.Cols.Fixed + 13).DataMap = m_DataRation.EngineeRationTypeDic
                        End If
                    Case 7, 8, 9, 10, 11, 16 '修改数量和单位
                        ' Quantity and unit columns recompute the price, then the ration fee. The
                        ' fee uses price column Fixed+6, ration Fixed+1, price Fixed+1 and the
                        ' ration quantity in Fixed+8. Exceptions here are swallowed.
                        JustComputePrice()
                        m_GridRation.Item(e.Row, m_GridRation.Cols.Fixed + 12) = ProjFee.ComputeOneRationFee(m_Parent.TheItem.Connection, CInt(m_GridPrice.Item(m_GridPrice.Row, m_GridPrice.Cols.Fixed + 6)), CInt(m_GridRation.Item(e.Row, m_GridRation.Cols.Fixed + 1)), CInt(m_GridPrice.Item(m_GridPrice.Row, m_GridPrice.Cols.Fixed + 1)), Convert.ToDecimal(m_GridRation.Item(e.Row, m_GridRation.Cols.Fixed + 8)))


                End Select
            Catch ex As Exception

            End Try
        End With
    End Sub
#End Region

#Region " 明细编辑 "
    Private Sub AfterBindingDetail(ByVal sender As Object, ByVal e As System.EventArgs)
        '绑定后应该设置的内容
        m_GridDetail.Cols.Frozen = 4
        m_GridDetail.Cols(m_GridDetail.Cols.Fixed + 13).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
        ' Columns 2, 3, 5 and 7 are filled by code, so they are read-only. Column 5 shows two
        ' decimals.
        m_GridDetail.Cols(m_GridDetail.Cols.Fixed + 2).AllowEditing = False
        m_GridDetail.Cols(m_GridDetail.Cols.Fixed + 3).AllowEditing = False
        m_GridDetail.Cols(m_GridDetail.Cols.Fixed + 7).AllowEditing = False
        m_GridDetail.Cols(m_GridDetail.Cols.Fixed + 5).AllowEditing = False
        m_GridDetail.Cols(m_GridDetail.Cols.Fixed + 5).Format = "0.00"
        m_GridDetail.Cols(m_GridDetail.Cols.Fixed + 3).ImageAlign = C1.Win.C1FlexGrid.ImageAlignEnum.RightCenter
    End Sub

    Private Sub m_GridDetail_ValidateEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.ValidateEditEventArgs) Handles m_GridDetail.ValidateEdit
        Dim _NewText As String
        ' Fixed+8 holds an operator and operand applied to the base value in Fixed+7, giving
        ' Fixed+9. Example: base shown as 12.5, user types 2, the text becomes "*2" and "12.5*2"
        ' is passed to GetResult.
        If e.Col = m_GridDetail.Cols.Fixed + 8 Then
            _NewText = m_GridDetail.Editor.Text.Trim()
            ' String.Equals(Object) is True only when the cell already holds an identical string,
            ' so re-entering the same text skips the work.
            If _NewText.Equals(CType(m_GridDetail.Item(e.Row, e.Col), Object)) Then
                Exit Sub
            End If
            If _NewText.Length = 0 Then
                '设置为相等
                m_GridDetail.Editor.Text = "*1"
                m_GridDetail.Item(e.Row, m_GridDetail.Cols.Fixed + 9) = m_GridDetail.Item(e.Row, m_GridDetail.Cols.Fixed + 7)
                e.Cancel = False
            Else
                '必须的符号
                If _NewText.StartsWith("*") _
                    OrElse _NewText.StartsWith("-") _
                    OrElse _NewText.StartsWith("+") _
                    OrElse _NewText.StartsWith("/") _
                    Then
                Else
                    ' Text without a leading *, -, + or / is treated as a multiplier.
                    _NewText = "*" + _NewText
                End If
                Dim _Exp As String = m_GridDetail.GetDataDisplay(e.Row, m_GridDetail.Cols.Fixed + 7) + _NewText
                If WinUtility.GetResult(_Exp, m_GridDetail.Item(e.Row, m_GridDetail.Cols.Fixed + 9), False) Then
                    e.Cancel = False
                    m_GridDetail.Editor.Text = _NewText
                Else
                    e.Cancel = True
                End If
            End If
        ElseIf e.Col = m_GridDetail.Cols.Fixed + 9 Then
            '重新设置费用
            Try
                ' Typing a result in Fixed+9 works backwards to the Fixed+8 text. Example: base 8
                ' and new value 10 give 1.25, stored as "*1.25". With base 0 no ratio exists, so
                ' the value itself is stored as an addition, e.g. "+3".
                Dim _NewValue As Decimal = Decimal.Parse(m_GridDetail.Editor.Text)
                Dim _Value As Decimal = CType(m_GridDetail.Item(e.Row, m_GridDetail.Cols.Fixed + 7), Decimal)
                If _NewValue.Equals(m_GridDetail.Item(e.Row, m_GridDetail.Cols.Fixed + 9)) Then
                    Exit Sub
                End If
                If _Value = 0 Then
                    _NewValue = WinUtility.RoundEx(_NewValue, 4)
                    m_GridDetail.Item(e.Row, m_GridDetail.Cols.Fixed + 8) = "+" + _NewValue.ToString
                Else
                    Dim _NewValue1 As Decimal = _NewValue / _Value
                    _NewValue1 = WinUtility.RoundEx(_NewValue1, 4)
                    m_GridDetail.Item(e.Row, m_GridDetail.Cols.Fixed + 8) = "*" + _NewValue1.ToString
                End If
            Catch ex As Exception
                ' Text that cannot be parsed as Decimal, or a base that cannot be cast, rejects
                ' the edit.
                e.Cancel = True
            End Try
        End If
    End Sub
    Private Sub m_GridDetail_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_GridDetail.BeforeEdit
        If m_NowRefresh Then Exit Sub
        ' Detail lines can be edited only when the price row is checked and the current ration's
        ' Fixed+2 flag is True.
        If Not Convert.ToBoolean(m_GridPrice.Item(m_GridPrice.Row, m_GridPrice.Cols.Fixed)) Then
            e.Cancel = True
            Exit Sub
        End If
        If Not Convert.ToBoolean(m_GridRation.Item(m_GridRation.Row, m_GridRation.Cols.Fixed + 2)) Then
            e.Cancel = True
            Exit Sub
        End If
        With CType(m_GridDetail.Rows(e.Row).DataSource, DataRowView).Row
            Dim _Code As String = .Item(14).ToString
            ' A row with a code in item 14 and item 11 False keeps its default material.
            If _Code.Length > 0 AndAlso Not Convert.ToBoolean(.Item(11)) Then
                '子目设置了默认材料，不能被修改
                e.Cancel = True
                Exit Sub
            End If
            Select Case e.Col - m_GridDetail.Cols.Fixed
                Case 13
                    ' Column 13's list depends on the first letter of item 2: C or H use
                    ' MaterialMap, R uses SemiMap, and any other letter makes the cell read-only.
                    Select Case .Item(2).ToString.Chars(0)
                        Case "C"c, "H"c
                            m_GridDetail.Cols(m_GridDetail.Cols.Fixed + 13).DataMap = ModuleUtility.MaterialMap
                        Case "R"c
                            m_GridDetail.Cols(m_GridDetail.Cols.Fixed + 13).DataMap = ModuleUtility.SemiMap
                        Case Else
                            e.Cancel = True
                            Exit Sub
                        End Select
            End Select
        End With
    End Sub

    Private Sub m_GridDetail_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_GridDetail.AfterEdit
        Try
            Select Case e.Col - m_GridDetail.Cols.Fixed
                ' Changing column 4 refreshes the price (Fixed+5) and limit price (Fixed+6) from
                ' column 2 together with the new column 4 value.
                Case 4
                    m_GridDetail.Item(e.Row, m_GridDetail.Cols.Fixed + 5) = m_Parent.TheItem.GetPrice(m_GridDetail.Item(e.Row, m_GridDetail.Cols.Fixed + 2), m_GridDetail.Item(e.Row, m_GridDetail.Cols.Fixed + 4))
                    m_GridDetail.Item(e.Row, m_GridDetail.Cols.Fixed + 6) = m_Parent.TheItem.GetLimitPrice(m_GridDetail.Item(e.Row, m_GridDetail.Cols.Fixed + 2), m_GridDetail.Item(e.Row, m_GridDetail.Cols.Fixed + 4))
            End Select

            JustComputePrice()
            ' The current ration's fee is recomputed the same way as after a ration quantity edit,
            ' so a detail change shows up in the ration grid.
            m_GridRation.Item(m_GridRation.Row, m_GridRation.Cols.Fixed + 12) = ProjFee.ComputeOneRationFee(m_Parent.TheItem.Connection, CInt(m_GridPrice.Item(m_GridPrice.Row, m_GridPrice.Cols.Fixed + 6)), CInt(m_GridRation.Item(m_GridRation.Row, m_GridRation.Cols.Fixed + 1)), CInt(m_GridPrice.Item(m_GridPrice.Row, m_GridPrice.Cols.Fixed + 1)), Convert.ToDecimal(m_GridRation.Item(m_GridRation.Row, m_GridRation.Cols.Fixed + 8)))
        Catch ex As Exception
            ' Unlike the ration grid, errors here are shown to the user as a warning with the
            ' control's Text as the caption.
            System.Windows.Forms.MessageBox.Show(ex.Message, Me.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
        End Try
    End Sub
#End Region

End Class
