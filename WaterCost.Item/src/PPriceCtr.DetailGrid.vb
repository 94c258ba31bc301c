' Drives the detail grid of the price control. Owner drawing sets each material row's prompt, icon
' and red zero-value warning, and a click on the team column opens a drop-down chooser. The click
' picks one of three choosers from the row's kind name. Each chooser returns its pick through a
' callback that brings the parent window back to the front, writes the choice into the detail
' data, reloads the detail list and recomputes prices. The BCP and HNT callbacks write into
' whichever grid row is current when the chooser returns.
Imports WaterCost.Module
Imports WaterCost.Win
Imports C1.Win.C1FlexGrid

Partial Public Class PPriceCtr
    Inherits System.Windows.Forms.UserControl
    Implements IPageControls


#Region " 列表中双击表格，显示生产班组及费率设置窗口 "
    ''' <summary>
    ''' Runs for each cell and only changes the text, image and style the grid then draws. Every
    ''' column test adds a Column value to Cols.Fixed, so Column values are offsets into the data
    ''' columns.
    ''' </summary>
    Private Sub m_GridDetail_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs) Handles m_GridDetail.OwnerDrawCell
        If e.Row < Me.m_GridDetail.Rows.Fixed Then Return
        If e.Col < Me.m_GridDetail.Cols.Fixed Then Return

        If m_GridDetail.DataSource Is Nothing Then Return
        Dim dr As DataRow = CType(m_GridDetail.Rows(e.Row).DataSource, DataRowView).Row
        Dim bind, team As Boolean

        ' A row is a team row when its kind name is non-empty. It is also unbound while its team
        ' is not frozen: the team cell then shows a select prompt with icon 3, and every other
        ' cell in that row is blanked.
        team = dr(Column.GljTypeName).ToString().Length > 0
        bind = team AndAlso Not Convert.ToBoolean(dr(Column.IsTeamFreeze))

        If bind Then
            If e.Col = Me.m_GridDetail.Cols.Fixed + Column.ProduceTeamName2 Then
                e.Text = Resource.Items("PLEASE_SELECT_TEAM", dr(Column.GljTypeName))
                e.Image = ImageListIcon.Images(3)
            Else : e.Text = ""
            End If

        Else
            Select Case e.Col
                Case Me.m_GridDetail.Cols.Fixed + Column.ProduceTeamName2
                    If Not team Then Exit Select
                    e.Image = ImageListIcon.Images(3)
                Case Me.m_GridDetail.Cols.Fixed + Column.Unit2
                    ' On rows that are not unbound, a secondary unit of "*1" is drawn blank.
                    If Not dr(Column.Unit2).Equals("*1") Then Exit Select
                    e.Text = ""
                Case Me.m_GridDetail.Cols.Fixed + Column.UnitPrice
                    ' On rows whose unit is "%", the unit price text is blanked.
                    If Not dr(Column.Unit).Equals("%") Then Exit Select
                    e.Text = ""
                Case Me.m_GridDetail.Cols.Fixed + Column.GljType
                    ' A type stored as a number, such as "2", is shown through
                    ' ModuleUtility.GljMap. Text that does not start with a digit is left
                    ' unchanged.
                    If Not String.IsNullOrEmpty(e.Text) AndAlso Char.IsDigit(e.Text.Chars(0)) Then e.Text = ModuleUtility.GljMap(Convert.ToInt32(e.Text)).ToString()
                Case Else : Exit Select
            End Select
        End If

        ' Non-"%" rows with a unit price of 0 or less, and "%" rows with an amount of 0 or less,
        ' get a red back color. The hovered cell shows a zero notice. Once the value is valid
        ' again, the custom style is cleared. Conversion failures are swallowed so drawing still
        ' goes on.
        Try
            If e.Col = Me.m_GridDetail.Cols.Fixed + Column.UnitPrice Then
                ' Example: unit "m3" with price 0 turns red, while unit "%" with price 0 does not.
                ' "And" evaluates both sides, so a null price throws into the Catch.
                If (Not CStr(dr(Column.Unit)).Trim.Equals("%")) And CDbl(dr(Column.UnitPrice)) <= 0 Then
                    Dim cr As CellRange = Me.m_GridDetail.GetCellRange(e.Row, e.Col)
                    cr.StyleNew.BackColor = Color.Red
                    If Me.m_GridDetail.MouseRow = e.Row AndAlso Me.m_GridDetail.MouseCol = e.Col Then
                        e.Text = "单价=0"
                    End If
                    Return
                ElseIf Not Me.m_GridDetail.GetCellStyle(e.Row, e.Col) Is Nothing Then
                    Me.m_GridDetail.SetCellStyle(e.Row, e.Col, CType(Nothing, CellStyle))
                End If
            ElseIf e.Col = Me.m_GridDetail.Cols.Fixed + Column.Amount Then
                If CStr(dr(Column.Unit)).Trim.Equals("%") And CDbl(dr(Column.Amount)) <= 0 Then
                    Dim cr As CellRange = Me.m_GridDetail.GetCellRange(e.Row, e.Col)
                    cr.StyleNew.BackColor = Color.Red
                    If Me.m_GridDetail.MouseRow = e.Row AndAlso Me.m_GridDetail.MouseCol = e.Col Then
                        e.Text = "数量=0"
                    End If
                ElseIf Not Me.m_GridDetail.GetCellStyle(e.Row, e.Col) Is Nothing Then
                    Me.m_GridDetail.SetCellStyle(e.Row, e.Col, CType(Nothing, CellStyle))
                End If
            End If

        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Opens a chooser only for the team column of a row with a kind name. The selected price row
    ''' must have IsUsed set, and the selected ration row must have IsTeamFreeze set.
    ''' </summary>
    Private Sub m_GridDetail_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_GridDetail.Click
        Dim r, c As Integer
        r = Me.m_GridDetail.MouseRow
        c = Me.m_GridDetail.MouseCol

        If r < 1 Then Return
        If c < 1 Then Return

        If Me.m_GridDetail.Rows(r).DataSource Is Nothing Then Return
        If c <> Me.m_GridDetail.Cols.Fixed + Column.ProduceTeamName2 Then Return

        Dim dr As DataRow = CType(Me.m_GridDetail.Rows(r).DataSource, DataRowView).Row
        Dim kind As String = dr(Column.GljTypeName).ToString()

        If kind.Length = 0 Then Return

        If Not Convert.ToBoolean(Me.m_GridPrice.Item(Me.m_GridPrice.Row, Me.m_GridPrice.Cols.Fixed + PriceColumn.IsUsed)) Then Return
        If Not Convert.ToBoolean(Me.m_GridRation.Item(Me.m_GridRation.Row, Me.m_GridRation.Cols.Fixed + RationColumn.IsTeamFreeze)) Then Return

        ' BCP and HNT rows choose from fixed tables, with 0 and the row's Bid as the last
        ' arguments. Any other kind chooses from a team table built from this row, with 5 and
        ' ProduceTeamId. The dialog opens over the clicked cell's rectangle.
        If kind = BCP Then
            Dim dlg As New DropGridDlg(New AfterSelectedHandler(AddressOf AfterSelectedBCP), Me.m_GridDetail, Me.m_GridDetail.GetCellRect(r, c), Me.m_DataDetail.GetBCPTable(), 0, Me.m_GridDetail.Item(r, Me.m_GridDetail.Cols.Fixed + Column.Bid))
            dlg.Show()
        ElseIf kind = HNT Then
            Dim dlg As New DropGridDlg(New AfterSelectedHandler(AddressOf AfterSelectedHNT), Me.m_GridDetail, Me.m_GridDetail.GetCellRect(r, c), Me.m_DataDetail.GetHNTTable(), 0, Me.m_GridDetail.Item(r, Me.m_GridDetail.Cols.Fixed + Column.Bid))
            dlg.Show()
        Else
            Dim dlg As New DropGridDlg(New AfterSelectedHandler(AddressOf AfterSelectedTeam), Me.m_GridDetail, Me.m_GridDetail.GetCellRect(r, c), Me.m_DataDetail.GetTeamTable(dr), 5, Me.m_GridDetail.Item(r, Me.m_GridDetail.Cols.Fixed + Column.ProduceTeamId))
            dlg.Show()
        End If
    End Sub
    ''' <summary>
    ''' Prices are recomputed even when the chooser returns Nothing. The BCP and HNT callbacks
    ''' return early in that case.
    ''' </summary>
    Private Sub AfterSelectedTeam(ByVal row As DataRow)
        Me.m_Parent.BringToFront()
        Me.m_Parent.Activate()
        Me.m_Parent.Focus()
        If Not row Is Nothing Then
            Me.m_DataDetail.SeleteTeamRow(row)
            LoadDetail(True)
        End If
        JustComputePrice()
    End Sub
    Private Sub AfterSelectedBCP(ByVal r As DataRow)
        Me.m_Parent.BringToFront()
        Me.m_Parent.Activate()
        Me.m_Parent.Focus()
        If r Is Nothing Then Return
        Dim dr As DataRow = CType(Me.m_GridDetail.Rows(Me.m_GridDetail.Row).DataSource, DataRowView).Row
        ' Commits any pending grid edit first, so the chosen values go in as one new edit.
        dr.EndEdit()

        dr.BeginEdit()
        dr(Column.Bid) = r("代号")

        ' An existing unit is kept. The price and limit-price lookups use the code together with
        ' this unit, so the unit must be set before them.
        If dr(Column.Unit).ToString.Length = 0 Then dr(Column.Unit) = r("单位")

        dr(Column.UnitPrice) = Me.m_Parent.TheItem.GetPrice(r("代号"), dr(Column.Unit))
        dr(Column.UnitLimitPrice) = Me.m_Parent.TheItem.GetLimitPrice(r("代号"), dr(Column.Unit))

        dr(Column.GljType) = GljTypeEnum.BCP

        dr.EndEdit()

        ' If the row has errors after EndEdit, ErrorUtility.ParseError is called, and both the
        ' reload and the recompute are skipped.
        If dr.HasErrors = True Then
            Dim tips As String = ErrorUtility.ParseError(dr, Me.m_DataDetail, DataRowAction.Change, False)
            Return
        End If
        LoadDetail(True)
        JustComputePrice()
    End Sub
    ''' <summary>
    ''' Works the same way as AfterSelectedBCP, but marks the row's type as HNT.
    ''' </summary>
    Private Sub AfterSelectedHNT(ByVal r As DataRow)
        Me.m_Parent.BringToFront()
        Me.m_Parent.Activate()
        Me.m_Parent.Focus()

        If r Is Nothing Then Return
        Dim dr As DataRow = CType(Me.m_GridDetail.Rows(Me.m_GridDetail.Row).DataSource, DataRowView).Row
        dr.EndEdit()

        dr.BeginEdit()
        dr(Column.Bid) = r("代号")

        If dr(Column.Unit).ToString.Length = 0 Then dr(Column.Unit) = r("单位")
        dr(Column.UnitPrice) = Me.m_Parent.TheItem.GetPrice(r("代号"), dr(Column.Unit))
        dr(Column.UnitLimitPrice) = Me.m_Parent.TheItem.GetLimitPrice(r("代号"), dr(Column.Unit))
        dr(Column.GljType) = GljTypeEnum.HNT

        dr.EndEdit()

        If dr.HasErrors = True Then
            Dim tips As String = ErrorUtility.ParseError(dr, Me.m_DataDetail, DataRowAction.Change, False)
            Return
        End If

        LoadDetail(True)
        JustComputePrice()
    End Sub

#End Region

#Region " 费率设置"
#End Region

#Region " 编辑定额调整量 "

#End Region

#Region " 预结算"
#End Region

#Region " 综合单价费用"

#End Region

#Region " 定额查找、匹配查找"
#End Region

#Region " 计算表"

#End Region

End Class
