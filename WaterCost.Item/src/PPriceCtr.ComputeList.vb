' Part of the PPriceCtr user control that sets up its four grids and recalculates the project
' quantity tree shown in m_GridList. SpecialInitial builds the grid helpers and hooks their
' AfterBinding handlers. ComputeList then runs four passes over the tree in a fixed order: it
' resets parent and 汇总 rows, prices every ordinary leaf, rolls leaf totals up into parent and 汇总
' rows, and copies changed cells back to each row's bound DataRow. The _nowIsFixture, _nowIsDrive
' and _nowIsOther flags decide which fee columns take part in each pass, and _Dig sets the
' rounding.
Imports WaterCost.Win
Imports WaterCost.[Module]
Imports C1.Win.C1FlexGrid

#Region "工程预算价格"
Partial Public Class PPriceCtr
    Inherits System.Windows.Forms.UserControl
    Implements IPageControls
    ' 本控件的主要功能是，编辑工程的材料单价，对应数据表ITEM_PROJPRICE
    ' 总预算、工包费、有关项目选项卡、从WBS中添加报表明细
    ' 由于添加了指标文件，各项目层有了指标文件，计算过程要周折。

#Region "变量"
    ' 这是工程层次所有相同的变量

    '单价
    '定额
    '定额本体！
    '项目工程量表

    ' 目前正在显示的材料单价的设备组成，用于计算“设备费、其他费、安装费”

#End Region

#Region "初始化"
    Private Sub SpecialInitial()
        Me.m_NowRefresh = True ' 暂停更新主页的所有选项卡
        WinUtility.SetGridFace(Me.m_GridPrice, True)
        WinUtility.SetGridFace(Me.m_GridRation, True)
        WinUtility.SetGridFace(Me.m_GridDetail, True)
        WinUtility.SetTreeFace(Me.m_GridList)

        With Me.m_GridPrice
            .SelectionMode = SelectionModeEnum.RowRange
        End With
        Me.m_GridRation.DrawMode = DrawModeEnum.OwnerDraw
        Me.m_GridPrice.DrawMode = DrawModeEnum.OwnerDraw
        Me.m_GridDetail.DrawMode = DrawModeEnum.OwnerDraw
        Me.m_GridList.DrawMode = DrawModeEnum.OwnerDraw
        Me.m_GridDetail.AllowSorting = AllowSortingEnum.None
        Me.m_GridList.CellButtonImage = Me.ImageListIcon.Images(5)

        Me.C1DropDownMemo.ShowUpDownButtons = False

        Me.m_FeeTypes = New Hashtable

        ' 工具条
        Me.PanelToolList.Controls.Add(Me.InitialTreeBar)
        Me.PanelToolPrice.Controls.Add(Me.InitialPriceBar)
        Me.PanelToolRation.Controls.Add(Me.InitialRationBar)
        Me.PanelToolDetail.Controls.Add(Me.InitialDetailBar)

        ' Each column list is split on "|", so it starts with an empty entry. ComputeList compares
        ' DataRow column m with grid column Cols.Fixed + m, so for ITEM_PROJTABLE offset m matches
        ' list entry m+1. For example, offset 7 is 数量, 11 is 单价, 15 is 合价, 18 is PriceId, 19 is 类别
        ' and 21 is 汇总.
        Me.m_HelperPrice = New GridDataHelper("ITEM_PROJPRICE", _
            "|修改|PriceID|编号|名称|单位|预算单价|取费类别|ConstructPlan".Split("|"c), "单价")
        Me.m_HelperRation = New GridDataHelper("ITEM_PROJRATION", _
            "|PriceID|RationID|AllowEdit|编号|名称|Spell|单位|系数(计算式)|Amount|人工系数|材料系数|机械系数|单价|类别|备注|子单价|LinkAcount".Split("|"c), "定额")
        Me.m_HelperDetail = New GridDataHelper("ITEM_PROJRATIONDETAIL", _
            "|SmallOrder|GljID|代号|名称|单位|预算单价|LimitPrice|定额数量|调整公式|计算数量|费率|CalState|备注|类型|Team".Split("|"c), "工料机组成")
        Me.m_HelperList = New TreeDataHelper("ITEM_PROJTABLE", _
           "|SortId|TreeCode|编号|项目编号|名称|单位|规格型号|数量|设备费|运杂费|其他费|单价|设备费合计|运杂费合计|其他费合计|合价|备注|总价承包|PriceId|类别|单价编号|汇总|主要技术条款编码".Split("|"c), 1, 2, 0)
        ' These handlers run after each helper binds its table, so any grid work that needs bound
        ' data belongs in the AfterBinding methods, not here.
        AddHandler Me.m_HelperPrice.AfterBinding, AddressOf Me.AfterBindingPrice
        AddHandler Me.m_HelperRation.AfterBinding, AddressOf Me.AfterBindingRation
        AddHandler Me.m_HelperDetail.AfterBinding, AddressOf Me.AfterBindingDetail
        AddHandler Me.m_HelperList.AfterBinding, AddressOf Me.AfterBindingList

        Me.m_NowRefresh = False ' 允许更新主页的所有选项卡

        For Each obj As Control In Me.m_GridList.Controls
        Next
    End Sub

    ' 设置材料单价的单位和数量
    Private Sub SetPriceUnit()

        ' Fills the current price row's cell only when that cell is empty and the ration grid has
        ' at least one data row, and it copies from the first ration data row. A value the user
        ' has already typed is never overwritten.
        If Me.m_GridRation.Rows.Count > Me.m_GridRation.Rows.Fixed AndAlso _
           Me.m_GridPrice.Item(Me.m_GridPrice.Row, Me.m_GridPrice.Cols.Fixed + 4).ToString.Length = 0 Then
            Me.m_GridPrice.Item(Me.m_GridPrice.Row, Me.m_GridPrice.Cols.Fixed + 4) = Me.m_GridRation.Item(Me.m_GridRation.Rows.Fixed, Me.m_GridRation.Cols.Fixed + 6)
        End If
    End Sub
#End Region

    ' 计算工程量列表的各项
    Private Sub ComputeList()

        Dim nowCode As String = ""
        Dim mainSum As Decimal = Decimal.Zero ' 项目工程量表中，建筑栏汇总
        Dim fixtureSum As Decimal = Decimal.Zero ' 项目工程量表中，设备费栏汇总
        Dim driveSum As Decimal = Decimal.Zero ' 项目工程量表中，运杂费栏汇总
        Dim otherSum As Decimal = Decimal.Zero ' 项目工程量表中，其他费栏汇总
        Dim p1 As Decimal = Decimal.Zero ' 项目工程量表中，每行材料单价
        Dim p2 As Decimal = Decimal.Zero ' 项目工程量表中，每行设备费
        Dim i, j As Integer

        ' First pass: clears the price link on rows that cannot carry their own price, so the
        ' later passes start from known values.
        For i = Me.m_GridList.Rows.Fixed To Me.m_GridList.Rows.Count - 1
            ' A parent row loses its 汇总 flag, 单价编号, PriceId (set to -1), 单价 and all three fees,
            ' and its 类别 becomes "-1". Its totals are filled in by the third pass.
            If Me.m_GridList.Rows(i).Node.Children > 0 Then
                '非叶子节点 不能直接选择，将是否含有内容置为否。
                Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 21) = False
                Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 20) = ""
                Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 18) = -1
                Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 11) = 0
                '只有这一部分单价会由下面的节点生成
                Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 8) = 0
                Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 9) = 0
                Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 10) = 0
                Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 19) = "-1"
            ElseIf Convert.ToBoolean(Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 21)) Then
                Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 20) = ""
                Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 18) = -1
                Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 11) = 0
                '只有这一部分单价会由下面的节点生成
                Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 8) = 0
                Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 9) = 0
                Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 10) = 0
                Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 7) = 0
                Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 19) = "-1"
            ElseIf Convert.ToInt32(Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 18)) <= 0 Then
                Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 20) = ""
                Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 18) = -1
            End If
        Next


        mainSum = Decimal.Zero '这是每栏的合价，并不是汇总的数字，汇总的数字，只累加了第一个Level的节点。
        fixtureSum = Decimal.Zero
        driveSum = Decimal.Zero
        otherSum = Decimal.Zero
        p1 = Decimal.Zero
        p2 = Decimal.Zero
        ' Second pass: only ordinary leaves (no children, 汇总 False) get 合价. The four sums add up
        ' the rounded row values across every such leaf.
        For i = Me.m_GridList.Rows.Fixed To Me.m_GridList.Rows.Count - 1
            If Me.m_GridList.Rows(i).Node.Children <= 0 AndAlso _
                  Not Convert.ToBoolean(Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 21)) Then
                ' For a percent price, 合价 = 单价 × 数量 × 设备费 / 100. For example, 5 × 200 × 10 / 100 =
                ' 100.
                If Me.m_DataPrice.IsPercent(Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 18)) Then
                    p1 = Decimal.Multiply(Decimal.Multiply( _
                        Convert.ToDecimal(Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 11)), _
                        Convert.ToDecimal(Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 7))), _
                        Convert.ToDecimal(Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 8))) / New Decimal(100)
                ElseIf CStr(Me.m_GridList.Rows.Item(i).Item(Me.m_GridList.Cols.Fixed + 19)).Equals("-777") Or _
                       CStr(Me.m_GridList.Rows.Item(i).Item(Me.m_GridList.Cols.Fixed + 19)).Equals("-888") Or _
                       CStr(Me.m_GridList.Rows.Item(i).Item(Me.m_GridList.Cols.Fixed + 19)).Equals("-666") Or _
                       CStr(Me.m_GridList.Rows.Item(i).Item(Me.m_GridList.Cols.Fixed + 19)).Equals("-555") Or _
                       CStr(Me.m_GridList.Rows.Item(i).Item(Me.m_GridList.Cols.Fixed + 19)).Equals("-333") Then
                    p1 = Decimal.Multiply( _
                        Convert.ToDecimal(Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 11)), _
                        Convert.ToDecimal(Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 7))) / _
                        New Decimal(100)
                Else
                    p1 = Decimal.Multiply( _
                        Convert.ToDecimal(Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 11)), _
                        Convert.ToDecimal(Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 7)))
                End If
                ' Rounding happens before accumulation, so mainSum equals the sum of the displayed
                ' 合价 cells.
                p1 = WinUtility.RoundEx(p1, Me._Dig)
                Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 15) = p1
                mainSum = mainSum + p1

                ' When a fee flag is off, that fee's total column is neither recomputed nor added,
                ' and its old cell value stays in place.
                If Me._nowIsFixture Then
                    p2 = Decimal.Multiply( _
                        Convert.ToDecimal(Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 8)), _
                        Convert.ToDecimal(Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 7)))
                    p2 = WinUtility.RoundEx(p2, Me._Dig)
                    Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 12) = p2
                    fixtureSum = fixtureSum + p2
                End If
                If Me._nowIsDrive Then
                    p2 = Decimal.Multiply( _
                        Convert.ToDecimal(Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 9)), _
                        Convert.ToDecimal(Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 7)))
                    p2 = WinUtility.RoundEx(p2, Me._Dig)
                    Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 13) = p2
                    driveSum = driveSum + p2
                End If
                If Me._nowIsOther Then
                    p2 = Decimal.Multiply( _
                        Convert.ToDecimal(Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 10)), _
                        Convert.ToDecimal(Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 7)))
                    p2 = WinUtility.RoundEx(p2, Me._Dig)
                    Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 14) = p2
                    otherSum = otherSum + p2
                End If
            End If
        Next

        ' 再循环一次只录入非子表的数据
        For j = Me.m_GridList.Rows.Fixed To Me.m_GridList.Rows.Count - 1
            ' Third pass: it must follow the second pass because it reads the leaf 合价 and fee
            ' totals written there. Parents are totalled through their Node, and 汇总 leaves through
            ' their Row.
            If Me.m_GridList.Rows(j).Node.Children > 0 Then
                Me.m_GridList.Item(j, Me.m_GridList.Cols.Fixed + 15) = Me.GetPriceSum(Me.m_GridList.Rows(j).Node)

                If Me._nowIsFixture Then

                    Me.m_GridList.Item(j, Me.m_GridList.Cols.Fixed + 12) = Me.GetFixturePriceSum(Me.m_GridList.Rows(j).Node)
                End If
                If Me._nowIsDrive Then

                    Me.m_GridList.Item(j, Me.m_GridList.Cols.Fixed + 13) = Me.GetDrivePriceSum(Me.m_GridList.Rows(j).Node)
                End If
                If Me._nowIsOther Then

                    Me.m_GridList.Item(j, Me.m_GridList.Cols.Fixed + 14) = Me.GetOtherPriceSum(Me.m_GridList.Rows(j).Node)
                End If

            ElseIf Convert.ToBoolean(Me.m_GridList.Item(j, Me.m_GridList.Cols.Fixed + 21)) Then

                ' For example, take parent P with leaves A (合价 100), B (50) and the 汇总 leaf S
                ' under it. S gets 150, as traced in GetPriceSum.
                Me.m_GridList.Item(j, Me.m_GridList.Cols.Fixed + 15) = Me.GetPriceSum(Me.m_GridList.Rows(j))

                If Me._nowIsFixture Then

                    Me.m_GridList.Item(j, Me.m_GridList.Cols.Fixed + 12) = Me.GetFixturePriceSum(Me.m_GridList.Rows(j))
                End If
                If Me._nowIsDrive Then

                    Me.m_GridList.Item(j, Me.m_GridList.Cols.Fixed + 13) = Me.GetDrivePriceSum(Me.m_GridList.Rows(j))
                End If
                If Me._nowIsOther Then

                    Me.m_GridList.Item(j, Me.m_GridList.Cols.Fixed + 14) = Me.GetOtherPriceSum(Me.m_GridList.Rows(j))
                End If
            End If
        Next

        ' 再次循环能修改节点的：
        Dim currdr As DataRow
        Dim bHasChanged As Boolean
        ' Fourth pass: pushes grid results back into the DataRow held in each row's UserData. Grid
        ' column Cols.Fixed + m corresponds to DataRow column m.
        For k As Integer = Me.m_GridList.Rows.Fixed To Me.m_GridList.Rows.Count - 1
            currdr = CType(Me.m_GridList.Rows(k).UserData, DataRow)
            bHasChanged = False
            ' A row with no DataRow, or a comparison that throws, is caught here and leaves
            ' bHasChanged False, so that row is skipped rather than stopping the pass.
            Try
                For m As Integer = 0 To currdr.Table.Columns.Count - 1
                    If Convert.ToString(currdr.Item(m)) <> Convert.ToString(Me.m_GridList.Item(k, Me.m_GridList.Cols.Fixed + m)) Then
                        bHasChanged = True
                        Exit For
                    End If
                Next
            Catch ex As Exception
            End Try
            ' Only the columns the earlier passes touch are written back. Fee columns are written
            ' only when their flag is on, matching the second pass, and BeginEdit/EndEdit applies
            ' them as one edit.
            If bHasChanged Then
                currdr.BeginEdit()
                currdr.Item(20) = Me.m_GridList.Item(k, Me.m_GridList.Cols.Fixed + 20)
                currdr.Item(18) = Me.m_GridList.Item(k, Me.m_GridList.Cols.Fixed + 18)
                currdr.Item(21) = Me.m_GridList.Item(k, Me.m_GridList.Cols.Fixed + 21)
                currdr.Item(11) = Me.m_GridList.Item(k, Me.m_GridList.Cols.Fixed + 11)
                currdr.Item(7) = Me.m_GridList.Item(k, Me.m_GridList.Cols.Fixed + 7)
                currdr.Item(15) = Me.m_GridList.Item(k, Me.m_GridList.Cols.Fixed + 15)
                If Me._nowIsFixture Then
                    currdr.Item(8) = Me.m_GridList.Item(k, Me.m_GridList.Cols.Fixed + 8)
                    currdr.Item(12) = Me.m_GridList.Item(k, Me.m_GridList.Cols.Fixed + 12)
                End If
                If Me._nowIsDrive Then
                    currdr.Item(9) = Me.m_GridList.Item(k, Me.m_GridList.Cols.Fixed + 9)
                    currdr.Item(13) = Me.m_GridList.Item(k, Me.m_GridList.Cols.Fixed + 13)
                End If
                If Me._nowIsOther Then
                    currdr.Item(10) = Me.m_GridList.Item(k, Me.m_GridList.Cols.Fixed + 10)
                    currdr.Item(14) = Me.m_GridList.Item(k, Me.m_GridList.Cols.Fixed + 14)
                End If
                currdr.EndEdit()
            End If

        Next


        nowCode = ""
        ' The "(只读)" marker only appears in the admin label text below.
        If Not Me.m_ListAllowEdit Then
            nowCode = "(只读)"
        End If

        ' The list totals are stored in columns 5, 7, 9 and 11 of the selected CListSort row, with
        ' fee totals written only when their flag is on.
        If Not Me.COMBO_LIST.SelectedItem Is Nothing Then
            Dim cr As DataRow = CType(Me.COMBO_LIST.SelectedItem, CListSort).Row
            cr.Item(5) = mainSum
            If Me._nowIsFixture Then cr.Item(7) = fixtureSum
            If Me._nowIsDrive Then cr.Item(9) = driveSum
            If Me._nowIsOther Then cr.Item(11) = otherSum

            ' A non-admin user gets the empty description unless IsS is set, in which case the
            ' label keeps its current text. Only "admin" sees the selected entry's column 3 and
            ' the new total.
            If Not FoundationConnstr.UserName.Equals("admin") Then
                If Not FoundationConnstr.IsS Then
                    Me.LabelList.Text = Resource.Items("PROJ_LIST_DESCRIPTION_NULL")

                End If
            Else
                Me.LabelList.Text = Resource.Items("PROJ_LIST_DESCRIPTION", nowCode, cr.Item(3), cr.Item(5))
            End If
        Else
            Me.LabelList.Text = Resource.Items("PROJ_LIST_DESCRIPTION_NULL")
        End If
    End Sub

    ''' <summary>
    ''' Walks upward from the row just above the 汇总 row and adds the 合价 of every ordinary leaf it
    ''' passes, at any depth. Rows with children add nothing themselves, but their leaves are still
    ''' counted.
    ''' </summary>
    Private Function GetPriceSum(ByVal row As Row) As Decimal
        Dim sumValue As Decimal = Decimal.Zero
        For i As Integer = row.Index - 1 To Me.m_GridList.Rows.Fixed Step -1
            ' Reaching a row with a lower level means the scan has left the parent's group, so it
            ' stops.
            If Me.m_GridList.Rows(i).Node.Level < row.Node.Level Then
                Return sumValue
            End If
            If Me.m_GridList.Rows(i).Node.Children <= 0 Then

                ' Another 汇总 leaf at the same level marks the end of the previous subtotal block.
                ' In the example P, A, B, S, the scan from S adds B (50) and A (100), then meets P
                ' and returns 150.
                If Convert.ToBoolean(Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 21)) Then
                    ' 是最底层节点
                    If Me.m_GridList.Rows(i).Node.Level = row.Node.Level Then
                        ' 到了本节点平行的底层节点，停
                        Return sumValue
                    End If
                Else
                    sumValue = sumValue + Convert.ToDecimal(Me.m_GridList.Item(i, Me.m_GridList.Cols.Fixed + 15))
                End If
            End If
        Next
        Return WinUtility.RoundEx(sumValue, Me._Dig)
    End Function

End Class
#End Region
