' Configures and drives two C1FlexGrid grids on a user control: a list grid of cost lines
' (m_GridList) and a price grid (m_GridPrice). AfterBindingList sets each list column's format,
' visibility, editability, combo list and data map. These depend on the _nowIs* flags, the item
' type and column 13 of the row selected in COMBO_LIST. The list grid's event handlers lock or
' allow edits, recompute totals through ComputeList, draw substitute text and icons, and move the
' price grid to the list row's price ID. The handlers share fixed column offsets from Cols.Fixed:
' 18 holds the price ID, 21 a formula flag and 19 the fee sort number. Most handlers return early
' while m_NowRefresh is set, so refresh code can rewrite cells without triggering them.
Imports WaterCost.Module
Imports WaterCost.Win
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports CommonCSharp
Partial Public Class PPriceCtr
    Inherits System.Windows.Forms.UserControl
    Implements IPageControls

#Region "   控件初始化    "

#Region "   ListGrid行选择对应grid使用函数    "
#End Region

#Region "    添加下拉框   "
#End Region
#End Region


#Region "   列表    "
    ''' <summary>
    ''' 初始化列表列信息
    ''' </summary>
    Private Sub AfterBindingList(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Every column is addressed by its offset from Cols.Fixed, so these offsets must stay in
        ' step with the other handlers here.
        With Me.m_GridList
            ' A ComboList of "..." gives the cell an ellipsis button, which raises CellButtonClick
            ' below to clear the matched price.
            .Cols(.Cols.Fixed + 20).ComboList = "..." '费用项目
            ' Columns 12 to 15 are shown results and cannot be typed into; editing columns 7 to 11
            ' makes AfterEdit call ComputeList instead.
            .Cols(.Cols.Fixed + 15).AllowEditing = False '最终结果
            .Cols(.Cols.Fixed + 12).AllowEditing = False '材料单价
            .Cols(.Cols.Fixed + 13).AllowEditing = False '人工单价
            .Cols(.Cols.Fixed + 14).AllowEditing = False '机械单价
            '单位
            .Cols(.Cols.Fixed + 5).ComboList = "|" & Resource.Items("M3") & "|" & Resource.Items("M2") & Resource.Items("PROJTABLE_UNITS")
            .Cols(.Cols.Fixed + 11).Format = "0.00"
            ' The number of decimals follows _Dig, so _Dig = 3 gives the format "0.000".
            .Cols(.Cols.Fixed + 15).Format = "0." & New String("0"c, _Dig)
            .Cols(.Cols.Fixed + 13).Format = "0." & New String("0"c, _Dig)
            .Cols(.Cols.Fixed + 12).Format = "0." & New String("0"c, _Dig)
            .Cols(.Cols.Fixed + 14).Format = "0." & New String("0"c, _Dig)

            ' Each flag shows or hides a pair of columns together: 8 with 12, 9 with 13 and 10
            ' with 14.
            .Cols(.Cols.Fixed + 8).Visible = Me._nowIsFixture
            .Cols(.Cols.Fixed + 12).Visible = Me._nowIsFixture

            .Cols(.Cols.Fixed + 9).Visible = Me._nowIsDrive
            .Cols(.Cols.Fixed + 13).Visible = Me._nowIsDrive

            .Cols(.Cols.Fixed + 10).Visible = Me._nowIsOther
            .Cols(.Cols.Fixed + 14).Visible = Me._nowIsOther

            .Cols(.Cols.Fixed + 6).Visible = Me._nowIsTypeName

            ' Under the BlackBlue theme only, column 15 gets a Decimal style formatted "c", so the
            ' current culture's currency format applies.
            Dim dConfig As UIConfig = ConfigManager.Read("UIConfig")
            If Not dConfig Is Nothing Then
                If dConfig.CurrTheme = UIConfig.CurrThemeEnum.BlackBlue Then '要求钱币需要加颜色
                    Dim stl As C1.Win.C1FlexGrid.CellStyle = .Styles.Add("curr")
                    stl.DataType = Type.GetType("System.Decimal")
                    stl.Format = "c"

                    .Cols(.Cols.Fixed + 15).Style = .Styles("curr") '设置后台数据表字段的列样式
                End If
            End If

            ' iOrder stays 0 when nothing is selected in COMBO_LIST; otherwise it is field 13 of
            ' the selected row, and it picks the fee sort map for column 19.
            Dim iOrder As Integer = 0
            If Not Me.COMBO_LIST.SelectedItem Is Nothing Then
                Dim dr As DataRow = DirectCast(Me.COMBO_LIST.SelectedItem, CListSort).Row
                iOrder = CInt(dr(13))
            End If
            .Cols(.Cols.Fixed + 19).DataMap = m_DataList.EngineePriceTypeDic(False, iOrder)

            .Cols(.Cols.Fixed + 19).TextAlign = TextAlignEnum.LeftCenter
            '工程总投资中建安费用
            Select Case ItemProperty.m_ItemType_ADll
                Case CostItemType.Building

                    If Not Me.COMBO_LIST.SelectedItem Is Nothing Then
                        Dim dr As DataRow = DirectCast(Me.COMBO_LIST.SelectedItem, CListSort).Row
                        If CInt(dr(13)) = 1 Then
                            '工程总投资
                            .Cols(.Cols.Fixed + 4).ComboList = Resource.Items("WayListItems")  '施工方式
                        End If
                    End If
                Case CostItemType.Other

                    If Not Me.COMBO_LIST.SelectedItem Is Nothing Then
                        Dim dr As DataRow = DirectCast(Me.COMBO_LIST.SelectedItem, CListSort).Row
                        If CInt(dr(13)) = 1 Then '工程总投资

                            ' A width of 0 hides columns 3, 20 and 17 while keeping them in the
                            ' grid, so handlers that read them still work.
                            .Cols(.Cols.Fixed + 3).Width = 0 '序号
                            .Cols(.Cols.Fixed + 20).Width = 0 '费用项目
                            .Cols(.Cols.Fixed + 17).Width = 0
                            .Cols(.Cols.Fixed + 7).Width = 100 '工程或费用名称
                            .Cols(.Cols.Fixed + 15).Width = 100 '最终结果
                            .Cols(.Cols.Fixed + 16).Width = 200 '说明
                            .Cols(.Cols.Fixed + 19).Width = 100 '费用序号


                            .Cols(.Cols.Fixed + 22).Caption = "计算基础"
                            ' The leading " " entry gives a blank choice so the cell can be
                            ' cleared, and "|" separates the choices.
                            .Cols(.Cols.Fixed + 22).ComboList = " " & _
                                                                "|" & "{工程施工费}" & _
                                                                "|" & "{工程施工费+设备购置费}"

                            .Cols(.Cols.Fixed + 19).ComboList = " " & _
                                                             "|" & "{可行性研究费}" & _
                                                             "|" & "{设计与预算编制费}" & _
                                                             "|" & "{招标代理费}" & _
                                                             "|" & "{工程监理费}" & _
                                                             "|" & "{工程复核费}" & _
                                                             "|" & "{工程验收费}" & _
                                                             "|" & "{决算编制与审计费}" & _
                                                             "|" & "{重估与登记费}" & _
                                                             "|" & "{标识设定费}" & _
                                                             "|" & "{业主管理费}"


                        ElseIf CInt(dr(13)) = 2 Then '预备费

                            .Cols(.Cols.Fixed + 3).Width = 0 '序号
                            .Cols(.Cols.Fixed + 20).Width = 0 '费用项目
                            .Cols(.Cols.Fixed + 17).Width = 0
                            .Cols(.Cols.Fixed + 7).Width = 100 '工程或费用名称
                            .Cols(.Cols.Fixed + 15).Width = 100 '最终结果
                            .Cols(.Cols.Fixed + 16).Width = 200 '说明
                            .Cols(.Cols.Fixed + 19).Width = 100 '费用序号


                            .Cols(.Cols.Fixed + 22).Caption = "计算基础"
                            .Cols(.Cols.Fixed + 22).ComboList = " " & _
                                                                "|" & "{工程施工费+设备购置费+其他费用}"

                            .Cols(.Cols.Fixed + 19).ComboList = " " & _
                                                            "|" & "{不可预见费}"

                        Else
                            ' For an Other item whose field 13 is neither 1 nor 2, column 19 gets
                            ' the map for order 0 instead of the one for iOrder.
                            .Cols(.Cols.Fixed + 19).DataMap = m_DataList.EngineePriceTypeDic(False, 0)
                        End If

                    End If
                Case Else '工程总投资

                    .Cols(.Cols.Fixed + 3).Width = 0 '序号
                    .Cols(.Cols.Fixed + 22).Width = 0 '计算基础
            End Select


        End With
    End Sub

    Private Sub COMBO_LIST_SelectionChangeCommitted(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles COMBO_LIST.SelectionChangeCommitted
        ' After the user commits a choice in the list, focus returns to the grid.
        Me.m_GridList.Focus()
    End Sub


    Private Sub COMBO_LIST_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles COMBO_LIST.SelectedIndexChanged
        ' Selecting a list entry reloads the grid and, only when COMM_SHOWPRICE_NOWLIST is
        ' checked, also runs XRefresh.
        If Me.m_NowRefresh Then Return

        Me.LoadList(Nothing, False)
        If Me.COMM_SHOWPRICE_NOWLIST.Checked Then '列表定位到grid
            Me.XRefresh()
        End If
    End Sub


    ''' <summary>
    ''' Changes only what is drawn, never the stored values, and skips fixed rows and any drawing
    ''' during a refresh.
    ''' </summary>
    Private Sub m_GridList_OwnerDrawCell(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs) Handles m_GridList.OwnerDrawCell
        If Me.m_NowRefresh Then Return
        If e.Row < Me.m_GridList.Rows.Fixed Then Return
        Select Case e.Col - Me.m_GridList.Cols.Fixed
            Case 7 To 15
                ' 0D.Equals matches only a boxed Decimal zero, so a cell holding Integer 0 still
                ' shows "0".
                If 0D.Equals(Me.m_GridList(e.Row, e.Col)) Then
                    e.Text = ""
                End If
            Case 2
                If Convert.ToBoolean( _
                    Me.m_GridList(e.Row, Me.m_GridList.Cols.Fixed + 21)) Then
                    ' The price-detail icon appears only on leaf rows whose formula flag in column
                    ' 21 is true.
                    If Me.m_GridList.Rows(e.Row).Node.Children = 0 Then
                        e.Image = Me.ImageListIcon.Images(6) '价格明细:卷
                    End If
                End If
            Case 19
                ' The sentinel fee numbers are shown as text: "-888" as {建安费用} and "-1" as blank.
                If CStr(Me.m_GridList(e.Row, Me.m_GridList.Cols.Fixed + 19)).Equals("-888") Then
                    e.Text = "{建安费用}"
                ElseIf CStr(Me.m_GridList(e.Row, Me.m_GridList.Cols.Fixed + 19)).Equals("-1") Then
                    e.Text = ""
                End If
        End Select

    End Sub

    Private Sub m_GridList_AfterRowColChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles m_GridList.AfterRowColChange
        If Me.m_NowRefresh Then Return
        ' _iListSel keeps the last data row selected, so moving onto a fixed row leaves it
        ' unchanged.
        If Me.m_GridList.Row >= Me.m_GridList.Rows.Fixed Then
            Me._iListSel = Me.m_GridList.Row
        End If
        If Me.m_GridList.Row < Me.m_GridList.Rows.Fixed Then Return
        '价目列表定位
        If Me.m_GridList.Row > Me.m_GridList.Rows.Count - 1 Then Return
        ' Only rows that carry UserData and a positive price ID move the price grid; FindRow
        ' searches that grid's column Fixed + 1 from its first data row.
        If Not Me.m_GridList.Rows(Me.m_GridList.Row).UserData Is Nothing Then
            Dim iPriceID As Integer = Convert.ToInt32(Me.m_GridList(Me.m_GridList.Row, Me.m_GridList.Cols.Fixed + 18))
            If iPriceID > 0 Then
                Dim iFind As Integer = Me.m_GridPrice.FindRow(iPriceID, Me.m_GridPrice.Rows.Fixed, Me.m_GridPrice.Cols.Fixed + 1, False) 'PriceID
                ' A result below Rows.Fixed, such as -1 when nothing is found, leaves the price
                ' grid's row as it was.
                If iFind >= Me.m_GridPrice.Rows.Fixed Then
                    Me.m_GridPrice.Row = iFind
                End If
            End If
        End If
    End Sub

    Private Sub m_GridList_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_GridList.AfterEdit
        If Me.m_NowRefresh Then Return
        Dim iRow As Integer = e.Row
        Dim iCol As Integer = e.Col
        Select Case iCol - Me.m_GridList.Cols.Fixed
            ' Edits to columns 7 to 11 all trigger a recompute of the list.
            Case 7 '工程量
                Me.ComputeList()
            Case 9, 10, 11, 8
                Me.ComputeList()
            Case 19 '费用序号
                ' "-999" opens the fee sort dialog. PriceTypeID starts at -1, so -1 is written
                ' back if the dialog returns no value. The column 19 map is then rebuilt so the
                ' choice can be shown.
                If CStr(Me.m_GridList(iRow, iCol)).Equals("-999") Then '-999
                    Dim PriceTypeID As Object = -1
                    CommDialogDic.ShowDialogOK(Me.m_Parent.TheItem.Connection, 1, "sort", "PriceType", "PriceType", "TypeName", "SmallOrder", PriceTypeID)
                    Me.m_GridList(iRow, iCol) = PriceTypeID
                    Me.m_GridList.Cols(Me.m_GridList.Cols.Fixed + 19).DataMap = Me.m_DataList.EngineePriceTypeDic(False, 0)

                ElseIf CStr(Me.m_GridList(iRow, iCol)).Equals("-888") Or CStr(Me.m_GridList(iRow, iCol)).Equals("-666") Or CStr(Me.m_GridList(iRow, iCol)).Equals("-777") Then  '-888  -666  -777

                    ' These sentinels are refused on parent rows, formula rows (column 21) and
                    ' rows with a matched price (column 18 > 0); the cell is reset to -1 and a
                    ' warning is shown.
                    If Me.m_GridList.Rows(iRow).Node.Children > 0 Then
                        Resource.ShowMessage("WAR_FatherFee_NOTFoundationFEE")
                        Me.m_GridList(iRow, iCol) = -1
                        Exit Sub

                    End If

                    If Convert.ToBoolean(Me.m_GridList(iRow, Me.m_GridList.Cols.Fixed + 21)) Then
                        Resource.ShowMessage("WAR_SUM_NOTFoundationFEE")
                        Me.m_GridList(iRow, iCol) = -1
                        Exit Sub

                    End If

                    If Convert.ToInt32(Me.m_GridList(iRow, Me.m_GridList.Cols.Fixed + 18)) > 0 Then
                        Resource.ShowMessage("WAR_MatchFee_NOTFoundationFEE")
                        Me.m_GridList(iRow, iCol) = -1
                        Exit Sub

                    End If

                ElseIf CStr(Me.m_GridList(iRow, iCol)).Equals("-850") Then  '-850
                    ' "-850" follows the same checks except the matched-price one, and it resets
                    ' the cell to the string "-1". OwnerDrawCell compares through CStr, so both
                    ' reset values draw blank.
                    If Me.m_GridList.Rows(iRow).Node.Children > 0 Then
                        Resource.ShowMessage("WAR_FatherFee_NOTFoundationFEE")
                        Me.m_GridList(iRow, iCol) = "-1"
                        Exit Sub

                    End If

                    If Convert.ToBoolean(Me.m_GridList(iRow, Me.m_GridList.Cols.Fixed + 21)) Then
                        Resource.ShowMessage("WAR_SUM_NOTFoundationFEE")
                        Me.m_GridList(iRow, iCol) = "-1"
                        Exit Sub

                    End If

                End If


        End Select
    End Sub

    Private Sub m_GridList_BeforeEdit(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_GridList.BeforeEdit
        Select Case e.Col - Me.m_GridList.Cols.Fixed
            ' ISListNeedDrop is set before the refresh guard, so it follows the edited column even
            ' during a refresh.
            Case 3, 4
                ISListNeedDrop = True
            Case Else
                ISListNeedDrop = False
        End Select

        If Me.m_NowRefresh Then Return
        ' When m_ListAllowEdit is false, every edit is cancelled.
        If Not Me.m_ListAllowEdit Then
            e.Cancel = True
            Return
        End If
        ' ter remembers the last row whose price data was reloaded. When RockeType is 1 and the
        ' edit moves to another row, PriceID and PriceCODE are fetched again by the key in column
        ' 0; if none is found, they become "-1" and "".
        If ter <> e.Row AndAlso ConstSring.RockeType = 1 Then '从上次编辑行号不一样时
            Dim dt As DataTable = ProjTable.LoadListBeforeEdit(Me.m_Parent.TheItem.Connection, Me.m_GridList(e.Row, Me.m_GridList.Cols.Fixed + 0))
            If dt.Rows.Count > 0 Then
                m_GridList.Item(e.Row, Me.m_GridList.Cols.Fixed + 18) = dt.Rows(0).Item("PriceID")

                m_GridList.Item(e.Row, Me.m_GridList.Cols.Fixed + 20) = dt.Rows(0).Item("PriceCODE")

            Else
                m_GridList.Item(e.Row, Me.m_GridList.Cols.Fixed + 18) = "-1"

                m_GridList.Item(e.Row, Me.m_GridList.Cols.Fixed + 20) = ""
            End If
            ter = CType(e.Row, Integer)
        End If

        ' These locks read column 18 after the reload above. For example, a leaf row with PriceID
        ' 5 and no formula flag can edit columns 8 to 10, but column 11 stays locked because its
        ' price ID is not <= 0.
        Select Case e.Col - Me.m_GridList.Cols.Fixed
            Case 20
                ' The fee item code can be edited only on rows that have a matched price.
                e.Cancel = Convert.ToInt32(Me.m_GridList(e.Row, Me.m_GridList.Cols.Fixed + 18)) <= 0
            Case 7
                e.Cancel = Convert.ToBoolean(Me.m_GridList(e.Row, Me.m_GridList.Cols.Fixed + 21)) '单价公式不能编辑
            Case 11
                ' The column 11 unit price can be edited only on unmatched, non-formula leaf rows.
                e.Cancel = Not ( _
                   (Convert.ToInt32(Me.m_GridList(e.Row, Me.m_GridList.Cols.Fixed + 18)) <= 0 AndAlso _
                    Not Convert.ToBoolean(Me.m_GridList(e.Row, Me.m_GridList.Cols.Fixed + 21)) AndAlso _
                    Me.m_GridList.Rows(e.Row).Node.Children <= 0))
            Case 8, 9, 10
                e.Cancel = Not ( _
                   (Not Convert.ToBoolean(Me.m_GridList(e.Row, Me.m_GridList.Cols.Fixed + 21)) AndAlso _
                   Me.m_GridList.Rows(e.Row).Node.Children <= 0))

        End Select

    End Sub


    Private Sub m_GridList_CellButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_GridList.CellButtonClick
        ' After the user confirms, the match is dropped: the code is cleared, PriceID becomes -1
        ' and column 11 is zeroed before the recompute. That unlocks column 11 and locks column 20
        ' in BeforeEdit.
        If Resource.ShowYesNo("WAR_CANCEL_MACHEFEE", True) Then
            Me.m_GridList(e.Row, e.Col) = ""
            Me.m_GridList(e.Row, Me.m_GridList.Cols.Fixed + 18) = -1 'PriceID
            Me.m_GridList(e.Row, Me.m_GridList.Cols.Fixed + 11) = 0D
            Me.ComputeList()
        End If

    End Sub
#End Region

#Region "定额"
    ''' <summary>
    ''' The total quantity column is read-only with two decimals. Column 6 shows sort names through
    ''' a map read from the current item's connection.
    ''' </summary>
    Private Sub AfterBindingPrice(ByVal sender As Object, ByVal e As System.EventArgs)
        With Me.m_GridPrice
            .Cols(.Cols.Fixed + 5).Format = "0.00" '总数量
            .Cols(.Cols.Fixed + 5).AllowEditing = False

            .Cols(.Cols.Fixed + 6).DataMap = ItemFetchFeeSort.GetSortMap(Me.m_Parent.TheItem.Connection)
            .Cols(.Cols.Fixed + 6).TextAlign = (C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter)
        End With
    End Sub
#End Region


End Class
