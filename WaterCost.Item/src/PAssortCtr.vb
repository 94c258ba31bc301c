' Hosts two linked grids: a master grid of mix-ratio records and a detail grid of the components
' of the selected record. XRefresh loads and binds the master data, then LoadDetail binds the
' detail rows for the master row under the cursor, keyed by the value in the master's first data
' column. Detail edits keep the adjustment formula and the computed quantity in step in
' ValidateDetailFormula. ComputeDetail then writes quantity × price totals back into the current
' master row. The m_NowRefresh flag is shared by every rebinding path so that selection and sort
' events raised during rebinding do not trigger a second detail load.
Option Explicit On 
Option Strict On

Imports WaterCost.[Module]
Imports WaterCost.Win
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command


''' <summary>
''' Page control driven by the hosting FormItem through IPageControls; it can be used only after the
''' parent passed to the constructor is set, because setup builds toolbars and commands on that
''' parent.
''' </summary>
Public Class PAssortCtr
    Inherits System.Windows.Forms.UserControl
    Implements IPageControls



    ''' <summary>
    ''' Created in SpecialInitial and registered with the parent's command holder; XAllowEdit
    ''' toggles it, so that property must not be set before construction finishes.
    ''' </summary>
    Private WithEvents COMM_SEL_RATION As C1Command
    ''' <summary>
    ''' Created in SetMainContextMenu rather than here, and enabled by XAfterAction whenever the
    ''' master selection is valid.
    ''' </summary>
    Private WithEvents COMM_FINDINPROJ As C1Command


#Region " Windows 窗体设计器生成的代码 "

    Public Sub New(ByVal pf As FormItem)
        MyBase.New()

        'Windows 窗体设计器所必需的
        InitializeComponent()

        ' Assigned before SpecialInitial, which calls m_Parent.CreateToolbar and reads its command
        ' holder.
        m_Parent = pf

        SpecialInitial()

    End Sub

    ''' <summary>
    ''' Each helper binds its grid and raises AfterBinding, which is where the column editing and
    ''' width rules are reapplied.
    ''' </summary>
    Private m_HelperAssort, m_HelperDetail As GridDataHelper
    ''' <summary>
    ''' Nothing until the first XRefresh call, so handlers that use it assume a refresh has already
    ''' happened.
    ''' </summary>
    Private m_Assort As PriceAssort
    ''' <summary>
    ''' Holds the detail rows of the master row whose key is in AssortCode; LoadDetail creates it on
    ''' the first forced load and reuses it afterwards.
    ''' </summary>
    Private m_Detail As PriceAssortDetail
    Private m_AllowEditing As Boolean
    ''' <summary>
    ''' True while grids are being rebound or pasted into; ChangeAssortSel and AfterSortAssort
    ''' return early while it is set.
    ''' </summary>
    Private m_NowRefresh As Boolean

    Private m_Parent As FormItem


    Private Sub SpecialInitial()
        ' Raised for the whole setup so that the handlers attached below cannot load details
        ' before any data exists.
        m_NowRefresh = True

        WinUtility.SetGridFace(m_GridAssort, True)
        WinUtility.SetGridFace(m_GridDetail, True)
        m_GridDetail.DrawMode = DrawModeEnum.OwnerDraw


        Dim tb As C1ToolBar = m_Parent.CreateToolbar()
        tb.CommandLinks(0).ToolTipText = "添加配合比"

        COMM_SEL_RATION = New C1Command
        COMM_SEL_RATION.Text = Resource.Items("SEL_FROM_RATION")
        COMM_SEL_RATION.ImageIndex = 10
        m_Parent.C1HolderItemChild.Commands.Add(COMM_SEL_RATION)

        Dim lnk As C1CommandLink = New C1CommandLink(COMM_SEL_RATION)
        lnk.ButtonLook = ButtonLookFlags.TextAndImage

        ' Inserted at index 1, which shifts the later toolbar links; SetMainContextMenu runs after
        ' this and picks links 2 to 4 by their shifted positions.
        tb.CommandLinks.Insert(1, lnk)
        Me.PanelToolMain.Controls.Add(tb)
        SetMainContextMenu(tb)

        tb = m_Parent.CreateDetailToolBar
        Me.PanelToolDetail.Controls.Add(tb)
        SetDetailContextMenu(tb)

        VEditBoxCode.XPrifix = "H"c

        ' The leading "|" makes the first header entry empty.
        m_HelperAssort = New GridDataHelper("ITEM_PRICEASSORT", "|代号|名称|工程部位|混凝土强度等级|水泥强度等级|级配|水灰比|坍落度|Spell|单位|预算单价|限价|备注|是否打印|使用量".Split("|"c), "配合比")
        m_HelperDetail = New GridDataHelper("ITEM_PRICEASSORTDETAIL", "|AssortCode|代号|名称|单位|预算单价|LimitPrice|定额数量|调整公式|计算数量".Split("|"c), "配合比组成")

        AddHandler m_HelperAssort.AfterBinding, AddressOf Me.BindingAssort
        AddHandler m_HelperDetail.AfterBinding, AddressOf Me.BindingDetail

        AddHandler Me.m_GridAssort.AfterRowColChange, AddressOf ChangeAssortSel
        AddHandler Me.m_GridAssort.AfterSort, AddressOf AfterSortAssort
        AddHandler Me.m_GridDetail.ValidateEdit, AddressOf ValidateDetailFormula
        AddHandler Me.m_GridDetail.AfterEdit, AddressOf AfterEditDetail
        AddHandler Me.m_GridDetail.OwnerDrawCell, AddressOf DrawDetailCell


        m_NowRefresh = False
    End Sub
    ''' <summary>
    ''' Lets the user pick entries from a list filtered by the item's RationSort and imports them
    ''' into the master data. A non-negative import result counts as success, and is followed by a
    ''' full price recomputation over the item connection and a refresh.
    ''' </summary>
    Private Sub COMM_SEL_RATION_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_SEL_RATION.Click
        Me.Cursor = Cursors.WaitCursor
        Dim fm As AssortListDlg = New AssortListDlg(m_Parent.TheItem.TheProperty.RationSort)
        If fm.ShowDialog = DialogResult.OK Then
            If m_Assort.ImportsRation(fm.SelectedCodes, m_Parent.TheItem.TheProperty.RationSort) >= 0 Then
                PriceAssort.ComputeAllPrice(m_Parent.TheItem.Connection)
                Me.XRefresh()

            Else
                Resource.ShowMessage("ERR_IMPORT_FAILED")
            End If
        End If
        fm.Dispose()
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub COMM_FINDINPROJ_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_FINDINPROJ.Click
        ' Uses the key in the first data column of the current master row to search both the
        ' project list and the price tables, then shows the matches in a non-modal window.
        Dim val As Object = m_GridAssort(m_GridAssort.Row, m_GridAssort.Cols.Fixed + 0)
        Dim fn As FindMateInProj = New FindMateInProj(ProjTable.FindGLJInList(Me.m_Parent.TheItem.Connection, val), ProjPrice.FindMaterInPrice(Me.m_Parent.TheItem.Connection, val), m_Parent)
        fn.Show()
    End Sub

    ''' <summary>
    ''' Reapplied after every master binding, because rebinding resets column settings.
    ''' </summary>
    Private Sub BindingAssort(ByVal sender As Object, ByVal e As EventArgs)
        Me.m_GridAssort.Cols(Me.m_GridAssort.Cols.Fixed + 0).Editor = Me.VEditBoxCode
        ' Read-only because ComputeDetail writes the summed price into this column.
        Me.m_GridAssort.Cols(Me.m_GridAssort.Cols.Fixed + 10).AllowEditing = False
        Select Case ItemProperty.m_ItemType_ADll
            Case XItemTypeEnum.未核对调价暂估价, XItemTypeEnum.水利定额暂估调价
            ' For any other item type, columns 2 to 7 are hidden by zero width rather than
            ' removed, so the column offsets used elsewhere stay valid.
            Case Else
                Me.m_GridAssort.Cols(Me.m_GridAssort.Cols.Fixed + 6).Width = 0
                Me.m_GridAssort.Cols(Me.m_GridAssort.Cols.Fixed + 5).Width = 0
                Me.m_GridAssort.Cols(Me.m_GridAssort.Cols.Fixed + 2).Width = 0
                Me.m_GridAssort.Cols(Me.m_GridAssort.Cols.Fixed + 4).Width = 0
                Me.m_GridAssort.Cols(Me.m_GridAssort.Cols.Fixed + 3).Width = 0
                Me.m_GridAssort.Cols(Me.m_GridAssort.Cols.Fixed + 7).Width = 0

        End Select

    End Sub
    Private Sub BindingDetail(ByVal sender As Object, ByVal e As EventArgs)
        ' Column 4 is refreshed by AfterEditDetail and column 6 is the base quantity the formula
        ' is applied to, so neither may be typed over.
        Me.m_GridDetail.Cols(Me.m_GridDetail.Cols.Fixed + 1).AllowEditing = False
        Me.m_GridDetail.Cols(Me.m_GridDetail.Cols.Fixed + 2).AllowEditing = False
        Me.m_GridDetail.Cols(Me.m_GridDetail.Cols.Fixed + 4).AllowEditing = False
        Me.m_GridDetail.Cols(Me.m_GridDetail.Cols.Fixed + 6).AllowEditing = False
    End Sub
    ''' <summary>
    ''' Keeps two detail columns consistent. Column 7 holds an operator-prefixed adjustment formula
    ''' and column 8 the resulting quantity, and an edit to either one rewrites the other.
    ''' </summary>
    Private Sub ValidateDetailFormula(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.ValidateEditEventArgs)
        If e.Col = Me.m_GridDetail.Cols.Fixed + 7 Then
            Dim formula As String = Me.m_GridDetail.Editor.Text.Trim
            ' An unchanged formula skips validation.
            If formula.Equals(Me.m_GridDetail(e.Row, e.Col)) Then Exit Sub
            If formula.Length = 0 Then
                ' An empty formula becomes the identity "*1", and the computed quantity falls back
                ' to the base quantity in column 6.
                Me.m_GridDetail.Editor.Text = "*1"
                Me.m_GridDetail(e.Row, Me.m_GridDetail.Cols.Fixed + 8) = Me.m_GridDetail(e.Row, Me.m_GridDetail.Cols.Fixed + 6)
                e.Cancel = False
            Else
                ' A bare factor is treated as multiplication; for example, typing 1.2 becomes
                ' "*1.2".
                If formula.StartsWith("*") = False AndAlso formula.StartsWith("-") = False AndAlso formula.StartsWith("+") = False AndAlso formula.StartsWith("/") = False Then
                    formula = "*" + formula
                End If
                ' The displayed base quantity is joined to the formula into one expression. For a
                ' base of 0.5 this gives "0.5*1.2"; if evaluation fails, the edit is cancelled and
                ' the old formula stays.
                If WinUtility.GetResult(Me.m_GridDetail.GetDataDisplay(e.Row, Me.m_GridDetail.Cols.Fixed + 6) & formula, Me.m_GridDetail(e.Row, Me.m_GridDetail.Cols.Fixed + 8), False) Then
                    e.Cancel = False
                    Me.m_GridDetail.Editor.Text = formula
                Else
                    e.Cancel = True
                End If
            End If
        ElseIf e.Col = Me.m_GridDetail.Cols.Fixed + 8 Then
            Try
                ' The reverse direction: a typed quantity is turned back into a formula relative
                ' to the base quantity.
                Dim newVal As Decimal = Decimal.Parse(Me.m_GridDetail.Editor.Text)
                Dim lastAmount As Decimal = CDec(Me.m_GridDetail(e.Row, Me.m_GridDetail.Cols.Fixed + 6))
                If newVal.Equals(Me.m_GridDetail(e.Row, Me.m_GridDetail.Cols.Fixed + 8)) = False Then
                    ' A zero base cannot be divided, so the formula becomes an additive offset.
                    ' For a base of 0 and a new value of 3, it becomes "+3".
                    If lastAmount = 0 Then
                        newVal = WinUtility.RoundEx(newVal, 4)
                        Me.m_GridDetail(e.Row, Me.m_GridDetail.Cols.Fixed + 7) = "+" & newVal.ToString
                    Else
                        ' For a base of 2 and a new value of 3, the factor is 1.5 and the formula
                        ' becomes "*1.5", rounded to 4 decimals.
                        Dim formula As Decimal = newVal / lastAmount
                        formula = WinUtility.RoundEx(formula, 4)
                        Me.m_GridDetail(e.Row, Me.m_GridDetail.Cols.Fixed + 7) = "*" & formula.ToString
                    End If
                End If
            Catch ex As Exception
                ' Text that does not parse as a decimal rejects the edit.
                e.Cancel = True
                Exit Sub
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Runs after any detail edit. A change to column 3 re-fetches the price (column 4) and the
    ''' limit price (column 5) for the code in column 1; every edit then recomputes the master
    ''' totals.
    ''' </summary>
    Private Sub AfterEditDetail(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs)
        Select Case e.Col - Me.m_GridDetail.Cols.Fixed
            Case 3
                Me.m_GridDetail(e.Row, Me.m_GridDetail.Cols.Fixed + 4) = Me.m_Parent.TheItem.GetPrice(Me.m_GridDetail(e.Row, Me.m_GridDetail.Cols.Fixed + 1), Me.m_GridDetail(e.Row, Me.m_GridDetail.Cols.Fixed + 3)) '处理单价'
                Me.m_GridDetail(e.Row, Me.m_GridDetail.Cols.Fixed + 5) = Me.m_Parent.TheItem.GetLimitPrice(Me.m_GridDetail(e.Row, Me.m_GridDetail.Cols.Fixed + 1), Me.m_GridDetail(e.Row, Me.m_GridDetail.Cols.Fixed + 3)) '处理限价'
        End Select

        ComputeDetail()

    End Sub
    Private Sub DrawDetailCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs)
        ' "*1" means no adjustment, so it is painted blank even though the cell keeps the value.
        If e.Col = Me.m_GridDetail.Cols.Fixed + 7 AndAlso "*1".Equals(e.Text) Then
            e.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' After the master grid is sorted, the current row may point at a different record, so the
    ''' detail is reloaded if its key changed.
    ''' </summary>
    Private Sub AfterSortAssort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs)
        If m_NowRefresh Then Exit Sub

        Me.LoadDetail(False)
    End Sub
    Private Sub ChangeAssortSel(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs)
        If m_NowRefresh Then Exit Sub

        Me.LoadDetail(False)
    End Sub

    Private Sub m_GridAssort_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_GridAssort.AfterEdit
        Select Case e.Col - Me.m_GridAssort.Cols.Fixed
            Case 0
                ' Commits the edited key to the underlying DataRow before the detail is reloaded,
                ' so the detail is bound under the new key.
                CType(Me.m_GridAssort.Rows(e.Row).DataSource, DataRowView).Row.EndEdit()
                Me.LoadDetail(True)

        End Select
    End Sub

    ''' <summary>
    ''' Shared by all three filter buttons; it sets the master selection filter to all, used or
    ''' unused records and reloads.
    ''' </summary>
    Private Sub RadioButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton0.CheckedChanged, RadioButton1.CheckedChanged, RadioButton2.CheckedChanged
        Try
            If RadioButton0.Checked Then
                m_Assort.SelectType = PriceAssort.SelectTypeEnum.All
            ElseIf RadioButton1.Checked Then
                m_Assort.SelectType = PriceAssort.SelectTypeEnum.Used
            Else
                m_Assort.SelectType = PriceAssort.SelectTypeEnum.NotUse
            End If
            XRefresh()
        Catch ex As Exception

        End Try
    End Sub
#End Region

    ''' <summary>
    ''' First call constructs the master data object, and later calls reload it. The detail is
    ''' always rebound afterwards, because the current master row may have changed.
    ''' </summary>
    Public Sub XRefresh() Implements IPageControls.XRefresh
        m_NowRefresh = True
        If m_Assort Is Nothing Then
            m_Assort = New PriceAssort(Me.m_Parent.TheItem.Connection)
        Else
            m_Assort.ReLoad()
        End If

        m_HelperAssort.BeginBinding(Me.m_GridAssort, m_Assort)

        LoadDetail(True)

        ' Column 11 holds the limit-price total and is hidden when the item does not limit
        ' material prices.
        If Me.m_Parent.TheItem.TheProperty.LimitMaterialPrice = False Then Me.m_GridAssort.Cols(11 + Me.m_GridAssort.Cols.Fixed).Width = 0

        m_NowRefresh = False
    End Sub

    Public Sub XAdd() Implements IPageControls.XAdd
        Dim fn As PriceAssortDlg = New PriceAssortDlg(m_Assort)
        fn.ShowDialog()
        fn.Dispose()
    End Sub

    ''' <summary>
    ''' Applies one editing state to both grids and to the import command.
    ''' </summary>
    Public Property XAllowEdit() As Boolean Implements IPageControls.XAllowEdit
        Get
            Return Me.m_AllowEditing
        End Get
        Set(ByVal Value As Boolean)
            Me.m_AllowEditing = Value
            Me.m_GridAssort.AllowEditing = Value
            Me.m_GridDetail.AllowEditing = Value
            COMM_SEL_RATION.Enabled = Value
        End Set
    End Property

    ''' <summary>
    ''' UpdateState enables commands from the current selection: detail commands only when the
    ''' master selection is valid, and replace only when the detail selection covers one row. Delete
    ''' reloads the detail, and adding or deleting detail rows recomputes the totals.
    ''' </summary>
    Public Sub XAfterAction(ByVal type As XActionTypeEnum) Implements IPageControls.XAfterAction
        Select Case type
            Case XActionTypeEnum.UpdateState
                If Me.m_AllowEditing Then
                    Dim bl As Boolean = Me.m_HelperAssort.SelValid
                    Me.m_Parent.COMM_COPY.Enabled = bl
                    Me.m_Parent.COMM_DELETE.Enabled = bl
                    Me.m_Parent.COMM_PASTE.Enabled = ClipDataRow.CanPaste(Me.m_Parent.TheItem, ClipRowFormatEnum.PriceAssortMaster)
                    COMM_FINDINPROJ.Enabled = bl

                    If bl Then
                        Me.m_Parent.COMM_DETAIL_ADD.Enabled = True

                        bl = Me.m_HelperDetail.SelValid
                        Me.m_Parent.COMM_DETAIL_COPY.Enabled = bl
                        Me.m_Parent.COMM_DETAIL_DEL.Enabled = bl
                        Me.m_Parent.COMM_DETAIL_PASTE.Enabled = ClipDataRow.CanPaste(Me.m_Parent.TheItem, ClipRowFormatEnum.PriceAssortDetail)
                        Me.m_Parent.COMM_DETAIL_REPLACE.Enabled = bl AndAlso Me.m_GridDetail.Selection.r1 = Me.m_GridDetail.Selection.r2
                    Else
                        m_Parent.SetDetailToolBar(False)
                    End If
                Else
                    ' Read-only mode still allows searching from the current master row.
                    COMM_FINDINPROJ.Enabled = Me.m_HelperAssort.SelValid
                End If
            Case XActionTypeEnum.Delete
                Me.LoadDetail(True)
            Case XActionTypeEnum.DetailAdd, XActionTypeEnum.DetailDelete
                ComputeDetail()
        End Select

    End Sub

    Public Sub XFinishEditing() Implements IPageControls.XFinishEditing
        Me.m_GridAssort.FinishEditing()
        Me.m_GridDetail.FinishEditing()


    End Sub

    Public ReadOnly Property XHelper() As GridDataHelper Implements IPageControls.XHelper
        Get
            Return Me.m_HelperAssort
        End Get
    End Property

    Public ReadOnly Property XPageType() As CanDoEnum Implements IPageControls.XPageType
        Get
            Return CanDoEnum.AssortEnum
        End Get
    End Property

    Public ReadOnly Property XTreeHelper() As TreeDataHelper Implements IPageControls.XTreeHelper
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property XDetailHelper() As GridDataHelper Implements IPageControls.XDetailHelper
        Get
            Return Me.m_HelperDetail
        End Get
    End Property

    ''' <summary>
    ''' Builds a DataSet with the cloned table schema and the selected rows, accepted so they are
    ''' marked unchanged, and hands it to the shared clipboard. For a master copy, m_Detail.FillSet
    ''' is given the same DataSet before copying.
    ''' </summary>
    Public Sub XCopy(ByVal isMaster As Boolean) Implements IPageControls.XCopy
        If isMaster Then
            Dim data As DataSet = New DataSet
            Dim tb As DataTable = Me.m_Assort.MouduleTable.Clone
            Dim i As Integer
            Dim r As CellRange = Me.m_GridAssort.Selection
            ' Selection rows are used as-is, so the range must lie inside data rows, each bound to
            ' a DataRowView.
            For i = r.TopRow To r.BottomRow
                tb.ImportRow(CType(m_GridAssort.Rows(i).DataSource, DataRowView).Row)
            Next
            tb.AcceptChanges()
            data.Tables.Add(tb)
            m_Detail.FillSet(data)

            ClipDataRow.Copy(m_Parent.TheItem, ClipRowFormatEnum.PriceAssortMaster, data)

        Else
            Dim data As DataSet = New DataSet
            Dim tb As DataTable = Me.m_Detail.MouduleTable.Clone
            Dim i As Integer
            Dim r As CellRange = Me.m_GridDetail.Selection
            For i = r.TopRow To Me.m_GridDetail.Selection.BottomRow
                tb.ImportRow(CType(m_GridDetail.Rows(i).DataSource, DataRowView).Row)
            Next
            tb.AcceptChanges()
            data.Tables.Add(tb)

            ClipDataRow.Copy(m_Parent.TheItem, ClipRowFormatEnum.PriceAssortDetail, data)

        End If
    End Sub
    ''' <summary>
    ''' Pauses the detail redraw and raises the refresh flag during the paste. The Finally block
    ''' reloads the detail, recomputes the totals and restores both, including on the early exits
    ''' when the clipboard has no data.
    ''' </summary>
    Public Sub XPaste(ByVal isMaster As Boolean) Implements IPageControls.XPaste
        Me.m_NowRefresh = True
        Me.m_GridDetail.Redraw = False
        Try
            If isMaster Then

                Dim data As DataSet = ClipDataRow.GetPasteData(Me.m_Parent.TheItem, ClipRowFormatEnum.PriceAssortMaster)

                If data Is Nothing Then Exit Sub

                Dim i, index As Integer
                Dim row As DataRow
                For index = 0 To data.Tables(0).Rows.Count - 1
                    ' Fields are copied by position, so the pasted table must have the same column
                    ' order as the master table.
                    row = m_Assort.GetNextEmptyRow
                    For i = 0 To row.ItemArray.Length - 1
                        row.Item(i) = data.Tables(0).Rows(index)(i)
                    Next

                    ' When pasting into the same item, the key gets a suffix so the copy does not
                    ' reuse the original key.
                    If ClipDataRow.IsSameItem Then
                        row.Item(0) = CStr(row.Item(0)) + "_复制"

                    End If
                    Me.m_Assort.MouduleTable.Rows.Add(row)

                    If row.HasErrors Then
                        ' A row with errors is reported and its components are not pasted.
                        ErrorUtility.ParseError(row, m_Assort, DataRowAction.Add, True)
                    Else
                        ' Components are taken from the clipboard row's child rows through the
                        ' relation named "R", and stored under the possibly renamed key.
                        m_Detail.Paste(row.Item(0), data.Tables(0).Rows(index).GetChildRows("R"))
                    End If


                Next

            Else
                Dim data As DataSet = ClipDataRow.GetPasteData(m_Parent.TheItem, ClipRowFormatEnum.PriceAssortDetail)
                If data Is Nothing Then Exit Sub

                Dim rows(data.Tables(0).Rows.Count - 1) As DataRow
                Dim i As Integer
                For i = 0 To rows.Length - 1
                    rows(i) = data.Tables(0).Rows(i)
                Next


                ' Detail rows are pasted under the master key currently loaded in m_Detail.
                m_Detail.Paste(m_Detail.AssortCode, rows)

            End If
        Finally
            Me.LoadDetail(True)
            Me.ComputeDetail()
            Me.m_NowRefresh = False
            Me.m_GridDetail.Redraw = True
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the component code in column 1 of the current detail row. Replace-all can affect
    ''' other master records, so it triggers a full refresh; a single replace only reloads this
    ''' detail and its totals.
    ''' </summary>
    Public Sub XReplace(ByVal code As Object, ByVal unit As Object, ByVal type As Object, ByVal reAll As Boolean, ByVal Name As Object) Implements IPageControls.XReplace
        If m_Detail.Replace(m_GridDetail(m_GridDetail.Row, m_GridDetail.Cols.Fixed + 1), code, unit, reAll) = False Then
            Resource.ShowMessage("WAR_REPLACE_FAILED")
        ElseIf reAll Then
            Me.XRefresh()
        Else
            Me.LoadDetail(True)
            Me.ComputeDetail()
        End If
    End Sub

    Public Sub XSetEditableColumnCorlor(ByVal setting As ItemSetting) Implements IPageControls.XSetEditableColumnCorlor

    End Sub

    ''' <summary>
    ''' Writes two sums into the current master row, each rounded to 2 decimals: quantity (column 8)
    ''' × price (column 4) into column 10, and quantity × limit price (column 5) into column 11.
    ''' Rows (2, 10.5) and (1.5, 4) give 21 + 6 = 27.00.
    ''' </summary>
    Private Sub ComputeDetail()
        Dim total As Decimal = 0

        Dim i As Integer
        For i = Me.m_GridDetail.Rows.Fixed To Me.m_GridDetail.Rows.Count - 1
            total += Decimal.Multiply(CType(Me.m_GridDetail(i, Me.m_GridDetail.Cols.Fixed + 8), Decimal), _
                CType(Me.m_GridDetail(i, Me.m_GridDetail.Cols.Fixed + 4), Decimal))
        Next
        Me.m_GridAssort(Me.m_GridAssort.Row, Me.m_GridAssort.Cols.Fixed + 10) = WinUtility.RoundEx(total, 2)

        total = 0
        For i = Me.m_GridDetail.Rows.Fixed To Me.m_GridDetail.Rows.Count - 1
            total += Decimal.Multiply(CType(Me.m_GridDetail(i, Me.m_GridDetail.Cols.Fixed + 8), Decimal), _
                CType(Me.m_GridDetail(i, Me.m_GridDetail.Cols.Fixed + 5), Decimal))
        Next
        Me.m_GridAssort(Me.m_GridAssort.Row, Me.m_GridAssort.Cols.Fixed + 11) = WinUtility.RoundEx(total, 2)

    End Sub

    ''' <summary>
    ''' The key is read only when the master cursor is on a data row, otherwise "" is used. Without
    ''' must, the detail is reloaded only if that key differs from the loaded AssortCode. Callers
    ''' that pass False rely on m_Detail already existing from an earlier forced load.
    ''' </summary>
    Private Sub LoadDetail(ByVal must As Boolean)
        Dim kl As Object = ""
        If Me.m_GridAssort.Row >= Me.m_GridAssort.Rows.Fixed AndAlso Me.m_GridAssort.Row < Me.m_GridAssort.Rows.Count Then
            kl = Me.m_GridAssort(Me.m_GridAssort.Row, Me.m_GridAssort.Cols.Fixed + 0)
        End If
        If must = False Then
            must = kl.Equals(m_Detail.AssortCode) = False
        End If
        If must Then
            If m_Detail Is Nothing Then
                m_Detail = New PriceAssortDetail(Me.m_Parent.TheItem.Connection, kl)
            Else
                m_Detail.AssortCode = kl
                m_Detail.ReLoad()
            End If
            m_HelperDetail.BeginBinding(Me.m_GridDetail, m_Detail)
        End If
    End Sub

    ''' <summary>
    ''' The menu holds the search command, followed by toolbar links 3, 4 and 2 at their positions
    ''' after the import link was inserted.
    ''' </summary>
    Private Sub SetMainContextMenu(ByVal toolBar As C1ToolBar)
        Dim menu As C1ContextMenu = New C1ContextMenu
        COMM_FINDINPROJ = New C1Command
        COMM_FINDINPROJ.Text = "在清单或单价中查找"

        Dim lnk As C1CommandLink = New C1CommandLink(COMM_FINDINPROJ)
        menu.CommandLinks.Add(lnk)

        lnk = New C1CommandLink(toolBar.CommandLinks(3).Command)
        lnk.Delimiter = True
        menu.CommandLinks.Add(lnk)

        lnk = New C1CommandLink(toolBar.CommandLinks(4).Command)
        menu.CommandLinks.Add(lnk)

        lnk = New C1CommandLink(toolBar.CommandLinks(2).Command)
        lnk.Delimiter = True
        menu.CommandLinks.Add(lnk)

        Me.m_Parent.C1HolderItemChild.SetC1ContextMenu(Me.m_GridAssort, menu)

    End Sub
    ''' <summary>
    ''' Reuses detail toolbar links 3, 4, 2 and 1 in that order.
    ''' </summary>
    Private Sub SetDetailContextMenu(ByVal toolBar As C1ToolBar)
 

        Dim menu As C1ContextMenu = New C1ContextMenu


        Dim lnk As C1CommandLink = New C1CommandLink(toolBar.CommandLinks(3).Command)
        menu.CommandLinks.Add(lnk)

        lnk = New C1CommandLink(toolBar.CommandLinks(4).Command)
        menu.CommandLinks.Add(lnk)

        lnk = New C1CommandLink(toolBar.CommandLinks(2).Command)
        lnk.Delimiter = True
        menu.CommandLinks.Add(lnk)

        lnk = New C1CommandLink(toolBar.CommandLinks(1).Command)
        menu.CommandLinks.Add(lnk)

        Me.m_Parent.C1HolderItemChild.SetC1ContextMenu(Me.m_GridDetail, menu)
    End Sub

    ''' <summary>
    ''' Shows or hides the titles together with the filter buttons.
    ''' </summary>
    Public Sub XSetTitleVisual(ByVal b As Boolean) Implements IPageControls.XSetTitleVisual
        LabelDetail.Visible = b
        LabelTitle.Visible = b
        Me.RadioButton1.Visible = b
        Me.RadioButton2.Visible = b
        RadioButton0.Visible = b
    End Sub

    Public Sub XBeforeAction(ByVal type As XActionTypeEnum) Implements IPageControls.XBeforeAction
    End Sub
End Class
