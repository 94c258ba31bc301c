' Loads and totals the data behind a price-editing control. A sort combo chooses the quantity list
' shown as a tree in m_GridList, and the current price row picks the rations in m_GridRation,
' whose current row picks the details in m_GridDetail. Each loader creates its data object on
' first use, reloads it on later calls, and binds it to its grid through a helper. The summing
' functions total columns Fixed+12 to Fixed+15 of the list tree, either over a node's whole
' subtree or over the leaves above a row within its parent group. m_NowRefresh is set True while
' loaders and UpdatePriceEdit change controls, and is then restored to its earlier value.
Option Strict On
Imports WaterCost.Module
Imports WaterCost.Win
Imports C1.Win.C1FlexGrid

Partial Public Class PPriceCtr
    Inherits UserControl
#Region "  变量声明"

    '费用类别

    '指示是否允许编辑

#End Region

#Region "  成员方法"

    ''' <summary>
    ''' Sums column Fixed+12 of the leaf rows above row that share its parent. It scans upward and
    ''' stops at the first row with a lower tree level. Deeper leaves flagged in column Fixed+21 are
    ''' skipped, but a flagged leaf at row's own level ends the scan. Example: parent P, leaf A=10,
    ''' group B with leaf B1=5, then row C. Scanning up from C adds 5, then 10, and returns 15 at P.
    ''' Only a scan that reaches the first data row goes through RoundEx; early returns give the
    ''' total as it stands.
    ''' </summary>
    Private Function GetFixturePriceSum(ByVal row As Row) As Decimal
        Dim price As Decimal = 0D
        Dim i As Integer
        For i = row.Index - 1 To m_GridList.Rows.Fixed Step -1
            If m_GridList.Rows(i).Node.Level < row.Node.Level Then
                Return price
            End If
            ' Only leaves carry amounts. Group rows are passed over because the scan visits their
            ' leaves one by one.
            If m_GridList.Rows(i).Node.Children <= 0 Then
                If CBool(m_GridList(i, m_GridList.Cols.Fixed + 21)) Then
                    '设置不计算自由项
                    If m_GridList.Rows(i).Node.Level = row.Node.Level Then
                        '同级无自由项
                        Return price
                    End If
                Else
                    price += CDec(m_GridList(i, m_GridList.Cols.Fixed + 12))
                End If
            End If
        Next
        Return WinUtility.RoundEx(price, _Dig)
    End Function
    ''' <summary>
    ''' Same upward scan as GetFixturePriceSum(Row), totalling column Fixed+13.
    ''' </summary>
    Private Function GetDrivePriceSum(ByVal row As Row) As Decimal
        Dim price As Decimal = 0D
        Dim i As Integer
        For i = row.Index - 1 To m_GridList.Rows.Fixed Step -1
            If m_GridList.Rows(i).Node.Level < row.Node.Level Then
                Return price
            End If
            If m_GridList.Rows(i).Node.Children <= 0 Then
                If CBool(m_GridList(i, m_GridList.Cols.Fixed + 21)) Then
                    '设置不计算自由项
                    If m_GridList.Rows(i).Node.Level = row.Node.Level Then
                        '同级无自由项
                        Return price
                    End If
                Else
                    price += CDec(m_GridList(i, m_GridList.Cols.Fixed + 13))
                End If
            End If
        Next
        Return WinUtility.RoundEx(price, _Dig)
    End Function
    ''' <summary>
    ''' Same upward scan as GetFixturePriceSum(Row), totalling column Fixed+14.
    ''' </summary>
    Private Function GetOtherPriceSum(ByVal row As Row) As Decimal
        Dim price As Decimal = 0D
        Dim i As Integer
        For i = row.Index - 1 To m_GridList.Rows.Fixed Step -1
            If m_GridList.Rows(i).Node.Level < row.Node.Level Then
                Return price
            End If
            If m_GridList.Rows(i).Node.Children <= 0 Then
                If CBool(m_GridList(i, m_GridList.Cols.Fixed + 21)) Then
                    '设置不计算自由项
                    If m_GridList.Rows(i).Node.Level = row.Node.Level Then
                        '同级无自由项
                        Return price
                    End If
                Else
                    price += CDec(m_GridList(i, m_GridList.Cols.Fixed + 14))
                End If
            End If
        Next
        Return WinUtility.RoundEx(price, _Dig)
    End Function
    ''' <summary>
    ''' Recursively totals column Fixed+15 over every leaf under node. It walks the children through
    ''' FirstChild and NextSibling and descends into any child that has children. Flagged leaves
    ''' (column Fixed+21) are skipped at every depth; the row-based scans differ, because there a
    ''' flagged sibling stops the total. Each subtree's sum is rounded to _Dig before it is added to
    ''' its parent's, so rounding happens at each level. A node without children returns 0.
    ''' </summary>
    Private Function GetPriceSum(ByVal node As Node) As Decimal
        Dim child As Node = node.GetNode(NodeTypeEnum.FirstChild)
        Dim price As Decimal = 0D
        Do While Not child Is Nothing
            If child.Children > 0 Then
                price += GetPriceSum(child)
            ElseIf Not CBool(child.Row(m_GridList.Cols.Fixed + 21)) Then
                price += CDec(child.Row(m_GridList.Cols.Fixed + 15))
            End If
            child = child.GetNode(NodeTypeEnum.NextSibling)
        Loop
        Return WinUtility.RoundEx(price, _Dig)
    End Function
    ''' <summary>
    ''' Recursive subtree total as in GetPriceSum, over column Fixed+12.
    ''' </summary>
    Private Function GetFixturePriceSum(ByVal node As Node) As Decimal
        Dim child As Node = node.GetNode(NodeTypeEnum.FirstChild)
        Dim price As Decimal = 0D
        Do While Not child Is Nothing
            If child.Children > 0 Then
                price += GetFixturePriceSum(child)
            ElseIf Not CBool(child.Row(m_GridList.Cols.Fixed + 21)) Then
                price += CDec(child.Row(m_GridList.Cols.Fixed + 12))
            End If
            child = child.GetNode(NodeTypeEnum.NextSibling)
        Loop
        Return WinUtility.RoundEx(price, _Dig)
    End Function
    ''' <summary>
    ''' Recursive subtree total as in GetPriceSum, over column Fixed+13.
    ''' </summary>
    Private Function GetDrivePriceSum(ByVal node As Node) As Decimal
        Dim child As Node = node.GetNode(NodeTypeEnum.FirstChild)
        Dim price As Decimal = 0D
        Do While Not child Is Nothing
            If child.Children > 0 Then
                price += GetDrivePriceSum(child)
            ElseIf Not CBool(child.Row(m_GridList.Cols.Fixed + 21)) Then
                price += CDec(child.Row(m_GridList.Cols.Fixed + 13))
            End If
            child = child.GetNode(NodeTypeEnum.NextSibling)
        Loop
        Return WinUtility.RoundEx(price, _Dig)
    End Function
    ''' <summary>
    ''' Recursive subtree total as in GetPriceSum, over column Fixed+14.
    ''' </summary>
    Private Function GetOtherPriceSum(ByVal node As Node) As Decimal
        Dim child As Node = node.GetNode(NodeTypeEnum.FirstChild)
        Dim price As Decimal = 0D
        Do While Not child Is Nothing
            If child.Children > 0 Then
                price += GetOtherPriceSum(child)
            ElseIf Not CBool(child.Row(m_GridList.Cols.Fixed + 21)) Then
                price += CDec(child.Row(m_GridList.Cols.Fixed + 14))
            End If
            child = child.GetNode(NodeTypeEnum.NextSibling)
        Loop
        Return WinUtility.RoundEx(price, _Dig)
    End Function
    ''' <summary>
    ''' Rebuilds the sort combo from m_DataListSort. Because Items.Clear discards the old entries,
    ''' the previous selection is captured first and matched again by SortId. selId, when given,
    ''' takes precedence over the old selection. If no item matches, the combo ends with no
    ''' selection.
    ''' </summary>
    Private Sub LoadListSort(ByVal selId As Object)
        If m_DataListSort Is Nothing Then
            m_DataListSort = New ProjTableSort(m_Parent.TheItem.Connection)
        Else
            m_DataListSort.ReLoad()
        End If
        Dim OldItem As Object = Me.COMBO_LIST.SelectedItem
        Me.COMBO_LIST.Items.Clear()
        Dim row As DataRow
        For Each row In m_DataListSort.MouduleTable.Rows
            '取出类型对象信息
            Me.COMBO_LIST.Items.Add(New PPriceCtr.CListSort(row))
        Next
        If Not selId Is Nothing Then
            Dim Item As Object
            Dim ItemSort As PPriceCtr.CListSort
            For Each Item In Me.COMBO_LIST.Items
                ItemSort = CType(Item, PPriceCtr.CListSort)
                If ItemSort.SortId.Equals(selId) Then
                    Me.COMBO_LIST.SelectedItem = Item
                    Exit For
                End If
            Next
        ElseIf Not OldItem Is Nothing Then
            Dim oldSelectSort As PPriceCtr.CListSort = CType(OldItem, PPriceCtr.CListSort)
            Dim Item As Object
            Dim ItemSort As PPriceCtr.CListSort
            For Each Item In Me.COMBO_LIST.Items
                ItemSort = CType(Item, PPriceCtr.CListSort)
                If ItemSort.SortId = oldSelectSort.SortId Then
                    Me.COMBO_LIST.SelectedItem = Item
                    Exit For
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Loads the quantity list for one sort id into m_GridList. An explicit id takes precedence;
    ''' otherwise the selected sort's Row(1) is used and the _nowIs flags are copied from it. With
    ''' neither, -1 is used. When id is passed, the _nowIs flags keep their values from the previous
    ''' load.
    ''' </summary>
    Private Sub LoadList(ByVal id As Object, Optional ByVal isTreeMove As Boolean = False)
        Dim OldRefresh As Boolean = m_NowRefresh
        ' Saving and restoring the flag, instead of resetting it to False, leaves an outer load's
        ' True value intact when calls are nested.
        m_NowRefresh = True
        Dim sortId As Object = -1
        ' Editing needs both the control-wide m_AllowEdit and a selected sort whose Row(0) is
        ' true. With no selection the list is read-only.
        m_ListAllowEdit = m_AllowEdit AndAlso Not COMBO_LIST.SelectedItem Is Nothing _
         AndAlso CBool(CType(COMBO_LIST.SelectedItem, CListSort).Row(0))
        ' The corner cell shows image 7 only when a sort is selected but cannot be edited.
        m_GridList.SetCellImage(0, 0, Nothing)
        If Not m_ListAllowEdit AndAlso Not COMBO_LIST.SelectedItem Is Nothing Then
            '只读
            m_GridList.SetCellImage(0, 0, ImageListIcon.Images(7))
        End If
        If Not id Is Nothing Then
            sortId = id
        ElseIf Not Me.COMBO_LIST.SelectedItem Is Nothing Then
            Dim si As CListSort = CType(COMBO_LIST.SelectedItem, CListSort)
            sortId = si.Row(1)
            _nowIsFixture = si.IsFixture
            _nowIsDrive = si.IsDrive
            _nowIsOther = si.IsOther
            _nowIsTypeName = si.IsTypeName
        End If
        If m_DataList Is Nothing Then
            m_DataList = New ProjTable(sortId, m_Parent.TheItem.Connection)
        Else
            m_DataList.SortId = sortId
            m_DataList.ReLoad()
        End If
        m_HelperList.BeginBinding(m_GridList, m_DataList)
        ' Tree moves skip ComputeList; every other load recomputes after binding.
        If Not isTreeMove Then
            ComputeList()
        End If
        m_NowRefresh = OldRefresh
    End Sub
    ''' <summary>
    ''' Loads the rations for the current m_GridPrice row, keyed by its column Fixed+1. With no
    ''' valid current row the key stays -1, and a Nothing key returns at once without calling
    ''' UpdatePriceEdit. Data is reloaded only when must is True or the key differs from
    ''' m_DataRation.PriceID. Before m_DataRation exists, must has to be True, since only then does
    ''' OrElse skip reading PriceID.
    ''' </summary>
    Private Sub LoadRation(ByVal must As Boolean)
        Dim val As Object = -1
        If Me.m_GridPrice.Row >= Me.m_GridPrice.Rows.Fixed AndAlso Me.m_GridPrice.Row < Me.m_GridPrice.Rows.Count Then
            val = Me.m_GridPrice.Item(Me.m_GridPrice.Row, Me.m_GridPrice.Cols.Fixed + 1)
            If val Is Nothing Then Return
        End If
        '费用定额
        If must OrElse Not val.Equals(Me.m_DataRation.PriceID) Then
            If m_DataRation Is Nothing Then
                m_DataRation = New ProjRation(m_Parent.TheItem.Connection, val)
            Else
                m_DataRation.PriceID = val
                m_DataRation.ReLoad()
            End If
            m_HelperRation.BeginBinding(m_GridRation, m_DataRation)
        End If
        UpdatePriceEdit()
    End Sub
    ''' <summary>
    ''' Same pattern one level down: column Fixed+1 of the current m_GridRation row selects the
    ''' m_DataDetail rows bound to m_GridDetail. Before m_DataDetail exists, must has to be True.
    ''' </summary>
    Private Sub LoadDetail(ByVal must As Boolean)
        Dim val As Object = -1
        If Me.m_GridRation.Row >= Me.m_GridRation.Rows.Fixed AndAlso Me.m_GridRation.Row < Me.m_GridRation.Rows.Count Then
            val = Me.m_GridRation.Item(Me.m_GridRation.Row, Me.m_GridRation.Cols.Fixed + 1)
            If val Is Nothing Then Return
        End If
        '明细费用
        If must OrElse Not val.Equals(Me.m_DataDetail.RationId) Then
            If m_DataDetail Is Nothing Then
                m_DataDetail = New ProjRationDetail(m_Parent.TheItem.Connection, val)
            Else
                m_DataDetail.RationId = val
                m_DataDetail.ReLoad()
            End If
            m_HelperDetail.BeginBinding(Me.m_GridDetail, m_DataDetail)
        End If
    End Sub
    ''' <summary>
    ''' Fills both the fee-type combo and m_FeeTypes, which UpdatePriceEdit uses to map a price
    ''' row's column 6 id to a combo item. Reader column 0 is the id and column 1 the display text.
    ''' </summary>
    Private Sub LoadFeeType()
        Me.ComboBoxFeeType.Items.Clear()
        m_FeeTypes.Clear()
        Dim reader As SqlClient.SqlDataReader = ItemFetchFeeSort.GetReader(m_Parent.TheItem.Connection)
        Dim [type] As CFeeType
        Try
            Do While reader.Read
                [type] = New CFeeType(reader.GetValue(0), reader.GetString(1))
                ComboBoxFeeType.Items.Add([type])
                m_FeeTypes.Add([type].Id, [type])
            Loop
        Finally
            ' Closing in Finally releases the reader even when a read or an Add throws.
            reader.Close()
        End Try
    End Sub
    ''' <summary>
    ''' When GetUserName returns Nothing, the control is refreshed through XRefresh instead of
    ''' showing a message. Otherwise MSG_PRICE_CANNTEDIT is shown with row(3) and the user name.
    ''' </summary>
    Private Sub ShowCanntEditPrice(ByVal row As DataRow)
        Dim userName As String = m_DataPrice.GetUserName(row)
        If userName Is Nothing Then
            XRefresh()
        Else
            Resource.ShowMessage("MSG_PRICE_CANNTEDIT", row(3), userName)
        End If
    End Sub
    ''' <summary>
    ''' Syncs the fee-type combo and the plan text box to the current price row's bound DataRow:
    ''' column 6 is the key into m_FeeTypes and column 7 the text. Column 0 decides whether both can
    ''' be edited. With no valid current row, both are cleared and locked.
    ''' </summary>
    Private Sub UpdatePriceEdit()
        If Me.m_GridPrice.Row >= Me.m_GridPrice.Rows.Fixed AndAlso Me.m_GridPrice.Row < Me.m_GridPrice.Rows.Count Then
            Dim view As DataRowView = CType(Me.m_GridPrice.Rows(Me.m_GridPrice.Row).DataSource, DataRowView)
            Dim row As DataRow = view.Row
            Dim refreshOld As Boolean = m_NowRefresh
            m_NowRefresh = True
            ' LoadFeeType must have filled m_FeeTypes for this lookup to find the combo item.
            Me.ComboBoxFeeType.SelectedItem = m_FeeTypes(row(6))
            Me.TextBoxConsPlane.Text = row(7).ToString
            m_NowRefresh = refreshOld
            If CBool(row(0)) Then    '可以调整
                Me.ComboBoxFeeType.Enabled = True
                Me.TextBoxConsPlane.ReadOnly = False
            Else
                Me.ComboBoxFeeType.Enabled = False
                Me.TextBoxConsPlane.ReadOnly = True
            End If
        Else    '没有选择行
            Dim refreshOld As Boolean = m_NowRefresh
            m_NowRefresh = True
            Me.ComboBoxFeeType.SelectedIndex = -1
            Me.ComboBoxFeeType.Enabled = False
            Me.TextBoxConsPlane.Text = ""
            Me.TextBoxConsPlane.ReadOnly = True
            m_NowRefresh = refreshOld
        End If
    End Sub
    Private Sub JustComputePrice()
        ' The single-price calculation handler runs only while COMM_JUST_COMPUTED is checked, with
        ' Nothing passed as sender and arguments.
        If Me.COMM_JUST_COMPUTED.Checked Then
            COMM_PRICECOMPUTEONE_Click(Nothing, Nothing)
        End If
    End Sub
    '根据单价标识查询相应的单价信息
    ' 单价标识
    Public Sub SelPrice(ByVal priceId As Object)
        ' Runs the show-all handler first, then searches column Fixed+1 for priceId from the first
        ' data row, without wrapping.
        COMM_SHOWPRICE_ALL_Click(Me, Nothing)
        Dim row As Integer = Me.m_GridPrice.FindRow(priceId, Me.m_GridPrice.Rows.Fixed, Me.m_GridPrice.Cols.Fixed + 1, False)
        ' FindRow returns -1 when nothing matches, and the selection is then left alone. On a
        ' match the row becomes current and is scrolled to the top.
        If row >= Me.m_GridPrice.Rows.Fixed Then
            Me.m_GridPrice.Row = row
            Me.m_GridPrice.TopRow = row
        End If
    End Sub
    '根据单价表类型和子目的ID定位到工程量列表中
    Public Sub SelList(ByVal sortid As Object, ByVal treeid As Object)
        ' The combo is changed only when nothing is selected or a different sort is selected. If
        ' no item has sortid, the selection stays as it was.
        If Me.COMBO_LIST.SelectedItem Is Nothing OrElse Not CType(COMBO_LIST.SelectedItem, PPriceCtr.CListSort).SortId.Equals(sortid) Then
            Dim item As Object
            Dim Sort As PPriceCtr.CListSort
            For Each item In Me.COMBO_LIST.Items
                Sort = CType(item, PPriceCtr.CListSort)
                If Sort.SortId.Equals(sortid) Then
                    Me.COMBO_LIST.SelectedItem = item
                    Exit For
                End If
            Next
        End If
        ' treeid is searched in m_GridList at column index m_GridPrice.Cols.Fixed, from the first
        ' data row, without wrapping.
        Dim row As Integer = Me.m_GridList.FindRow(treeid, Me.m_GridList.Rows.Fixed, Me.m_GridPrice.Cols.Fixed, False)
        If row >= Me.m_GridList.Rows.Fixed Then
            Me.m_GridList.Row = row
            ' EnsureVisible expands collapsed parent nodes so the found row is on screen.
            Me.m_GridList.Rows(row).Node.EnsureVisible()
        End If
    End Sub
#End Region

End Class
