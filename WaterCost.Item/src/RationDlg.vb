' Lets the user pick rations from a chosen ration library, browsed by chapter, or from the
' project's appended rations or existing sub-prices. Picked rows are collected in the staging
' table _SelTable, which m_GridSel shows, and on OK they are written into the project inside one
' SQL transaction. The constructor runs SpecialInitial, which fills the library list, the chapter
' tree and the base grid. The Load handler then fills the other tabs and creates the staging
' table. FilterRows keeps _FilterGrid pointing at the active tab's grid, and ButtonSel and
' UpdateState act on that grid. _NowRefresh is raised during programmatic loads so the change
' handlers skip reloading and refiltering.
Imports WaterCost.Win
Imports WaterCost.[Module]

Public Class RationDlg

#Region "Grid中所选择的列"
    ''' <summary>
    ''' Column index in m_GridBase, counted after the fixed columns, where FoucusTheRow looks for a
    ''' chapter key.
    ''' </summary>
    Private Const ColBaseRationCode As Integer = 0
    '定额的选择类型
    Private Const SelTypeBase As Integer = 1
    Private Const SelTypeAppend As Integer = 2
    Private Const SelTypeSubPrice As Integer = 3
    '定额表中选择的列
    Private Const ColSelRationSort As Integer = (0)
    Private Const ColSelCode As Integer = (1)
    Private Const ColSelName As Integer = (2)
    Private Const ColSelUnit As Integer = (3)
    Private Const ColSelChangeFormula As Integer = (4)
    Private Const ColSelType As Integer = (5)
    Private Const ColSelFromRationId As Integer = (6)
    Private Const ColSelIsLink As Integer = (7)
    Private Const ColSelSort As Integer = (8)
    Private Const ColSelMemo As Integer = (9)
    ''' <summary>
    ''' Split on "|" this gives 11 captions, one for each m_GridSel column: the fixed column plus
    ''' the ten _SelTable columns. SetProjRation indexes it by grid column.
    ''' </summary>
    Private Const SelGridCaption As String = "|RationSort|编号|名称|单位|数量|Link|SelType|FromRationId|Sort|Memo"
#End Region

    ''' <summary>
    ''' rationHelper supplies the empty rows that receive the chosen rations, and detailHelper is
    ''' handed to GljReplaceDlg. isSemi hides the sub-price tab and switches the save path to
    ''' ProjSemiRation. IsMachineAdd with MachineCode switches OK to writing machine details.
    ''' </summary>
    Public Sub New(ByVal rationHelper As Win.GridDataHelper, ByVal detailHelper As Win.GridDataHelper, ByVal f As FormItem, ByVal isSemi As Boolean, Optional ByVal IsMachineAdd As Boolean = False, Optional ByVal MachineCode As String = "")
        MyBase.New()

        '该调用是 Windows Form 设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化

        _Parent = f
        _RationHelper = rationHelper
        _DetailHelper = detailHelper
        _IsMachineAdd = IsMachineAdd

        _MachineCode = MachineCode

        _isSemi = isSemi

        ' Runs last because it reads _isSemi and _Parent, which must already be set.
        SpecialInitial()
    End Sub

#Region "Field"
    Private _Parent As FormItem
    Private _isSemi As Boolean
    ''' <summary>
    ''' Staging table for chosen rations, created by SetProjRation during Load. Rows are filled by
    ''' position: 0 RationSort, 1 RationCode, 2 Name, 3 Unit, 4 ChangeFormula, 5 SelType, 6
    ''' FromRationId, 7 IsLink, 8 Sort, 9 Memo.
    ''' </summary>
    Private _SelTable As DataTable
    ''' <summary>
    ''' Raised while grids or combos are filled from code, so the SelectedIndexChanged,
    ''' RowColChange, TextChanged and tab handlers return early instead of cascading reloads.
    ''' </summary>
    Private _NowRefresh As Boolean
    Private _RationHelper As Win.GridDataHelper
    Private _DetailHelper As Win.GridDataHelper

    ''' <summary>
    ''' Set by FilterRows to the grid of the active tab, or Nothing if no tab matches.
    ''' ButtonSel_Click uses it to choose the insert routine, and UpdateState uses it to enable
    ''' ButtonSel.
    ''' </summary>
    Private _FilterGrid As C1.Win.C1FlexGrid.C1FlexGrid '当前被筛选的Grid

    ''' <summary>
    ''' Accumulated work-content text. AddDoType appends each new range text followed by a newline.
    ''' It must be set through DoType before a base ration is picked, because AddDoType calls
    ''' IndexOf on it.
    ''' </summary>
    Private _DoType As String
    Private _MachineCode As String
    Private _IsMachineAdd As Boolean
    Public _UnitStr As String = ""     '单位
    Public _ListNum As Double = 1        '数量
#End Region
#Region "Property"
    Public Property DoType() As String
        Get
            Return _DoType
        End Get
        Set(ByVal Value As String)
            _DoType = Value
        End Set
    End Property
#End Region

    Private WithEvents COMM As C1.Win.C1Command.C1Command
    Private Sub SpecialInitial()
        _NowRefresh = True

        WinUtility.SetGridFace(m_GridChapter, True)
        WinUtility.SetGridFace(m_GridBase, True)
        WinUtility.SetGridFace(m_GridAdded, True)
        WinUtility.SetGridFace(m_GridPrice, True)
        WinUtility.SetGridFace(m_GridSel, True)

        m_GridBase.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        m_GridAdded.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        m_GridPrice.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row

        m_GridSel.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw

        m_GridChapter.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None

        m_GridBase.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
        m_GridAdded.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
        m_GridPrice.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None

        m_GridChapter.AllowEditing = False
        m_GridBase.AllowEditing = False
        m_GridAdded.AllowEditing = False
        m_GridPrice.AllowEditing = False

        m_GridChapter.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        ' One fixed row. Column 0 is the narrow tree margin, column 1 shows the chapter name with
        ' the tree lines, and the hidden columns 2 and 3 keep the two texts that LoadRation shows
        ' in LabelChapter.
        m_GridChapter.Rows.Count = 1
        m_GridChapter.Cols.Count = 4
        m_GridChapter.Cols(0).Width = 16
        m_GridChapter.Cols(1).Caption = Item.Resource.Items("CAPTION_CHAPTER_NAME")

        m_GridChapter.Cols(2).Visible = False
        m_GridChapter.Cols(3).Visible = False
        m_GridChapter.Tree.Column = 1

        If _isSemi Then
            ' Semi-finished items cannot pick sub-prices, so the tab is removed. FilterRows then
            ' never selects m_GridPrice.
            MagicTab.TabPages.Remove(PagePrice)
        End If


        Dim rat As DataTable
        Dim dr As SqlClient.SqlDataReader = RationSort.GetRationList()
        rat = RationSort.GetRationSortandName()
        Dim count As Integer

        Try

            Dim tt As Integer = ADLL.U
            Dim macControl As Long = CLng(ADLL.RDE)

            Dim rvsHashTable As Hashtable = ADLL.GetHSRationsort(False)

            Select Case tt
                Case 567894800, 666888070  '对定额库加密 
                    While dr.Read
                        ' A library is listed only if GetRationSortandName has exactly one row
                        ' whose Name is "id*name". For example, id 3 with name "A" must match a
                        ' single row named "3*A".
                        If rat.Select("Name='" & dr.GetInt32(0).ToString & "*" & dr.GetString(1) & "'").Length = 1 Then
                            ComboBoxRation.Items.Add(New CRationSort(dr.GetString(1), dr.GetInt32(0)))
                        End If
                    End While
                Case Else
                    While dr.Read
                        If rat.Select("Name='" & dr.GetInt32(0).ToString & "*" & dr.GetString(1) & "'").Length = 1 Then
                            ' Any other ADLL.U value also needs a bit mask for the library, and
                            ' the mask's bits must all be inside macControl. For example, with
                            ' macControl 7 a mask of 5 gives 5 Or 7 = 7 and the library is listed,
                            ' while a mask of 8 gives 15 and it is skipped. A library without a
                            ' mask is skipped.
                            If rvsHashTable(dr.GetInt32(0)) IsNot Nothing AndAlso (CLng(rvsHashTable(dr.GetInt32(0))) Or macControl) = macControl Then
                                ComboBoxRation.Items.Add(New CRationSort(dr.GetString(1), dr.GetInt32(0)))
                            End If
                        End If
                    End While
            End Select

        Catch ex As Exception
        Finally
            ' A read error is swallowed, so the combo keeps whatever libraries were added before
            ' it. The reader is closed either way.
            dr.Close()
        End Try

        ' Preselects the library the project uses. If it was not listed, the first entry is taken,
        ' and an empty list leaves nothing selected.
        count = _Parent.TheItem.TheProperty.RationSort

        For i As Integer = 0 To ComboBoxRation.Items.Count - 1
            If CType(ComboBoxRation.Items(i), CRationSort).ID = count Then
                ComboBoxRation.SelectedItem = ComboBoxRation.Items(i)
            End If
        Next i

        If ComboBoxRation.SelectedItem Is Nothing Then
            If ComboBoxRation.Items.Count > 0 Then
                ComboBoxRation.SelectedIndex = 0
            End If
        End If
        ' _NowRefresh is still True here, so setting SelectedItem above did not fire a reload. The
        ' chapter tree and the base grid are loaded once, explicitly.
        LoadChapter()
        LoadRation(True)
        _FilterGrid = m_GridBase
        _NowRefresh = False
    End Sub

    Private Sub RationDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _NowRefresh = True
        ' The append and sub-price grids are filled at Load rather than in the constructor. The
        ' staging table must exist before any insert routine runs, so SetProjRation comes before
        ' the Idle handler starts enabling buttons.
        LoadAppendRation()
        If Not _isSemi Then
            LoadSubPrice()
        End If

        SetProjRation()

        ' UpdateState runs whenever the message loop is idle and keeps the buttons in step with
        ' the grid state.
        AddHandler Application.Idle, AddressOf Me.UpdateState
        _NowRefresh = False
    End Sub

    Private Sub RationDialog_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' Application.Idle is a static event, so without removing the handler it would keep the
        ' closed form referenced and keep calling UpdateState.
        RemoveHandler Application.Idle, AddressOf Me.UpdateState
    End Sub

    Private Sub UpdateState(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' ButtonSel is disabled when no tab grid is active, or when its cursor is on a fixed row
        ' or past the last row.
        If _FilterGrid Is Nothing OrElse _FilterGrid.Row >= _FilterGrid.Rows.Count OrElse _FilterGrid.Row < _FilterGrid.Rows.Fixed Then
            ButtonSel.Enabled = False
        Else
            ButtonSel.Enabled = True
        End If
        ButtonOk.Enabled = m_GridSel.Rows.Count > m_GridSel.Rows.Fixed
        ButtonUnSel.Enabled = m_GridSel.Selection.IsValid
    End Sub

    Private Sub MagicTab_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MagicTab.SelectionChanged
        If _NowRefresh Then Return
        If Not MagicTab.SelectedTab Is PageBase Then
            PanelChapter.Visible = False
        Else
            PanelChapter.Visible = True
        End If
        ' Switching tabs must refilter, because FilterRows also retargets _FilterGrid and applies
        ' the current search text to the new tab's view.
        FilterRows()
    End Sub

    Private Sub SetProjRation()
        If _SelTable Is Nothing Then
            '如果已经选择的定额为空，则创建表
            _SelTable = New DataTable
            _SelTable.Columns.Add(New DataColumn("RationSort", GetType(Integer)))
            _SelTable.Columns.Add(New DataColumn("RationCode", GetType(String)))
            _SelTable.Columns.Add(New DataColumn("Name", GetType(String)))
            _SelTable.Columns.Add(New DataColumn("Unit", GetType(String)))
            _SelTable.Columns.Add(New DataColumn("ChangeFormula", GetType(String)))
            _SelTable.Columns.Add(New DataColumn("SelType", GetType(Integer)))   '本列不显示，记录定额的类型
            _SelTable.Columns.Add(New DataColumn("FromRationId", GetType(Integer)))  '当绑定的规则是是子单价时，保存子单价的记录ID
            _SelTable.Columns.Add(New DataColumn("IsLink", GetType(Boolean)))  '当绑定的规则是是子单价时，是否是连接
            _SelTable.Columns.Add(New DataColumn("Sort", GetType(Integer)))  '相同定额的标志
            _SelTable.Columns.Add(New DataColumn("Memo", GetType(String)))

            ' Binding to the DefaultView creates the grid columns from the table, so the loop
            ' below can set width and caption for each grid column. SelGridWidths must have at
            ' least as many entries as the grid has columns.
            m_GridSel.DataSource = _SelTable.DefaultView

            Dim captions() As String = SelGridCaption.Split("|")
            For i As Integer = 0 To m_GridSel.Cols.Count - 1
                m_GridSel.Cols(i).Width = SelGridWidths(i)
                m_GridSel.Cols(i).Caption = captions(i)
                m_GridSel.Cols(i).AllowEditing = False
            Next
            m_GridSel.Cols(0).ImageAlign = C1.Win.C1FlexGrid.ImageAlignEnum.RightCenter
            ' ChangeFormula is the only editable column, and m_GridSel_ValidateEdit checks its
            ' value.
            m_GridSel.Cols("ChangeFormula").AllowEditing = True
        Else
            ' On a later Load the old choices are discarded. AcceptChanges drops the removed rows
            ' from the table.
            _SelTable.Rows.Clear()
            _SelTable.AcceptChanges()
        End If
    End Sub

    ''' <summary>
    ''' Widths for m_GridSel columns. The zeros hide RationSort and the bookkeeping columns after
    ''' the type column.
    ''' </summary>
    Private SelGridWidths() As Integer = {16, 0, 60, 230, 60, 6, 0, 0, 0, 0, 0}

    Private Sub m_GridSel_ValidateEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.ValidateEditEventArgs) Handles m_GridSel.ValidateEdit
        ' Cols.Fixed + 4 is the ChangeFormula column when there is one fixed column. An empty
        ' entry becomes "1". Text that WinUtility.GetResult cannot evaluate cancels the edit, so
        ' the value is never committed.
        If e.Col = m_GridSel.Cols.Fixed + 4 Then
            Dim s As String = m_GridSel.Editor.Text
            If s.Length = 0 Then
                m_GridSel.Editor.Text = "1"
            Else
                Dim o As New Object
                If WinUtility.GetResult(s, o, True) Then
                    m_GridSel.Editor.Text = s
                Else
                    e.Cancel = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Top-level chapter key whose rations are in m_GridBase. LoadRation compares against it to
    ''' skip reloading when the user moves within the same top-level chapter. The value -1 means no
    ''' chapter.
    ''' </summary>
    Private _NowTreeId As Object = -1

    Private Sub m_GridSel_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs) Handles m_GridSel.OwnerDrawCell
        ' Column Fixed + 1 shows the code. Rows whose IsLink field (index 7) is True get the first
        ' icon, which marks linked sub-prices.
        If e.Col = m_GridSel.Cols.Fixed + 1 AndAlso Not m_GridSel.Rows(e.Row).DataSource Is Nothing Then
            Dim v As Object = CType(m_GridSel.Rows(e.Row).DataSource, DataRowView).Row(7)
            If v IsNot DBNull.Value AndAlso Convert.ToBoolean(v) Then
                e.Image = ImageListIcon.Images(0)
            Else
                e.Image = Nothing
            End If
        End If
    End Sub

#Region "插入工程定额"

    ''' <summary>
    ''' Adds the selected base ration to _SelTable and returns its code for AddDoType, or "" if
    ''' nothing was added. Rows that share a non-blank NumberSort inside the same TreeID form a
    ''' numeric series. The user enters a value, and the value is matched to a row, interpolated
    ''' between two rows or extrapolated beyond them, by giving the chosen rows fractional
    ''' quantities.
    ''' </summary>
    Private Function InsertBase() As String
        If m_GridBase.Row < m_GridBase.Rows.Fixed OrElse m_GridBase.Row >= m_GridBase.Rows.Count Then
            Return ""
        End If

        Dim from As DataRow = CType(m_GridBase.Rows(m_GridBase.Row).DataSource, DataRowView).Row
        Dim RationCodeTemp As String = from("RationCode").ToString

        ' With ckbNotSort checked the series logic is skipped and the clicked row goes in with
        ' quantity 1.
        If Me.ckbNotSort.Checked Then
            InsertRow(from, "1")
            Return RationCodeTemp
        End If
        Dim NumberSort As String = CType(from("NumberSort"), String)
        If NumberSort.Trim.Length > 0 Then
            Dim dv As New DataView(from.Table)
            dv.RowFilter = String.Format("NumberSort = '{0}' AND TreeID = {1}", NumberSort, from("TreeId"))
            dv.Sort = "Number ASC"

            If dv.Count >= 1 Then
                ' Sorted ascending by Number, so the first row holds the smallest value and the
                ' last row holds the largest.
                Dim MaxNumber As Decimal = CType(dv.Item(dv.Count - 1).Row("Number"), Decimal)
                Dim MinNumber As Decimal = CType(dv.Item(0).Row("Number"), Decimal)
                Dim Num As Double = GetInput.GetInputDouble(Resource.Items("INPUT"), Resource.Items("INPUT_NUMBER_SORT", NumberSort), Convert.ToDouble(from("Number")))
                ' NaN means the input box was cancelled, and nothing is inserted.
                If Double.IsNaN(Num) Then Return ""
                Dim NumDec As Decimal = WinUtility.RoundEx(CDec(Num), 3)
                ' A value below the series is not extrapolated. The smallest row goes in with
                ' quantity 1, even when it is not the clicked row.
                If NumDec < MinNumber Then
                    InsertRow(dv.Item(0).Row, "1")
                    Return RationCodeTemp
                ElseIf NumDec > MaxNumber Then
                    Dim dv2 As New DataView(from.Table)
                    ' Looks in the same TreeID for a step row, one whose NumberSort is one of the
                    ' two literals. Its Number is the size of one step beyond the maximum.
                    dv2.RowFilter = "NumberSort IN( '增量', '增运')  AND TreeID =  " & from("TreeId").ToString
                    If dv2.Count > 0 Then
                        Dim LjNum As Decimal = CType(dv2.Item(0).Row("Number"), Decimal)
                        ' A zero step would divide by zero, so nothing is inserted and "" is
                        ' returned.
                        If LjNum = 0 Then
                            Return ""
                        Else
                            InsertRow(dv.Item(dv.Count - 1).Row, "1")
                            ' The largest row goes in once, plus the step row for the excess. For
                            ' example, with a maximum of 30, a step of 5 and an input of 42, the
                            ' step row gets RoundEx(12 / 5, 4) = 2.4.
                            InsertRow(dv2.Item(0).Row, WinUtility.RoundEx((NumDec - MaxNumber) / LjNum, 4).ToString)
                            Return RationCodeTemp
                        End If
                    Else
                        ' With no step row, the two largest rows are extrapolated through
                        ' InsertMidRow. A group of one row inserts that row with 1.
                        If dv.Count >= 2 Then
                            InsertMidRow(dv.Item(dv.Count - 1).Row, dv.Item(dv.Count - 2).Row, NumDec)
                        Else
                            InsertRow(dv.Item(0).Row, "1")
                        End If
                        Return RationCodeTemp
                    End If
                Else
                    ' Here MinNumber <= NumDec <= MaxNumber. Row 0 equals or is below NumDec, so
                    ' the first row above NumDec has index 1 or more and i - 1 is valid. For
                    ' example, with Numbers 10, 20 and 30 and an input of 25, rows 30 and 20 are
                    ' passed to InsertMidRow.
                    For i As Integer = 0 To dv.Count - 1
                        Dim nNums As Decimal = CType(dv.Item(i).Row("Number"), Decimal)
                        If nNums = NumDec Then
                            InsertRow(dv.Item(i).Row, "1")
                            Return RationCodeTemp
                        ElseIf nNums > NumDec Then
                            InsertMidRow(dv.Item(i).Row, dv.Item(i - 1).Row, NumDec)
                            Return RationCodeTemp
                        End If
                    Next
                End If
            End If
        End If
        ' Reached when NumberSort is blank or no series row was found. The clicked row is inserted
        ' as is.
        InsertRow(from, "1")
        Return RationCodeTemp

    End Function


    ''' <summary>
    ''' 插入中间值
    ''' </summary>
    ''' <param name="maxRow">大数</param>
    ''' <param name="minRow">小数</param>
    ''' <param name="dIns">需要插入的数</param>
    ''' <remarks></remarks>
    Private Sub InsertMidRow(ByVal maxRow As DataRow, ByVal minRow As DataRow, ByVal dIns As Decimal)
        ' Shares the value linearly between the two rows: minRow gets (Max - dIns) / (Max - Min)
        ' and maxRow gets (dIns - Min) / (Max - Min), each rounded to 4 places. With 20 and 30 and
        ' dIns 22 that gives 0.8 and 0.2. Above the maximum, dIns 35 gives -0.5 and 1.5, which
        ' extrapolates.
        Dim MaxNumber As Decimal = CType(maxRow("Number"), Decimal)
        Dim MinNumber As Decimal = CType(minRow("Number"), Decimal)

        Dim dDistance As Decimal = (MaxNumber - MinNumber)
        If dDistance <> 0 Then
            InsertRow(minRow, Decimal.Round((MaxNumber - dIns) / dDistance, 4).ToString)
            InsertRow(maxRow, Decimal.Round((dIns - MinNumber) / dDistance, 4).ToString)
        Else
            ' Two rows with equal Numbers cannot be divided between, so the smaller row is taken
            ' once.
            InsertRow(minRow, "1")
        End If
    End Sub
    Private Sub InsertRow(ByVal from As DataRow, ByVal changeformula As String)
        Dim dr As DataRow = _SelTable.NewRow
        ' Records the library the ration came from. ButtonOk_Click compares it with the project's
        ' library to decide between a direct detail copy and replacement.
        dr(0) = CType(ComboBoxRation.SelectedItem, CRationSort).ID
        dr(1) = from("RationCode")
        dr(2) = from("Name")
        dr(3) = from("Unit")
        dr(4) = changeformula
        dr(5) = 1


        If _IsMachineAdd Then			'提供给机械连接时定额只插一条用的
            ' In machine mode each new base row replaces the previous choice.
            _SelTable.Rows.Clear()
            _SelTable.AcceptChanges()

        End If
        ' AcceptChanges keeps every row Unchanged, so Clear and Delete drop rows at once instead
        ' of leaving them marked deleted.
        _SelTable.Rows.Add(dr)
        _SelTable.AcceptChanges()

    End Sub

#End Region

#Region "章节"

    Private Sub LoadChapter()
        ' Redraw is turned off during the bulk AddItem calls and turned back on in Finally.
        ' _NowRefresh stops the RowColChange events raised while rows are added from reloading the
        ' base grid.
        m_GridChapter.Redraw = False
        m_GridChapter.Rows.Count = 1
        _NowRefresh = True

        If ComboBoxRation.SelectedItem Is Nothing Then Return
        Cursor = Cursors.WaitCursor
        Dim dr As SqlClient.SqlDataReader = FoundationRationChapter.GetChapterName(CType(ComboBoxRation.SelectedItem, CRationSort).ID)
        Try
            While dr.Read
                ' Reader fields: 0 is the chapter ID, kept as the row's UserData; 1 is the name; 2
                ' is the tree level; 3 and 4 are stored in the hidden columns.
                Dim r As C1.Win.C1FlexGrid.Row = m_GridChapter.AddItem(New Object() {"", dr.GetString(1), dr.GetString(3), dr.GetString(4)})
                r.IsNode = True
                r.Node.Level = dr.GetInt32(2)
                CType(r, C1.Win.C1FlexGrid.RowCol).UserData = dr.GetValue(0)
            End While
        Finally
            ' Collapses the tree to the top level after loading.
            m_GridChapter.Tree.Show(0)
            dr.Close()

            _NowRefresh = False
            m_GridChapter.Redraw = True
            Cursor = Cursors.Default
            m_GridChapter.Focus()
        End Try
    End Sub
    ''' <summary>
    ''' Loads the base rations of the top-level chapter that contains the current chapter row. The
    ''' grid is reloaded only when must is True or that top-level key changed. Afterwards the
    ''' current chapter, or its first descendant found in the grid, is focused.
    ''' </summary>
    Private Sub LoadRation(ByVal must As Boolean)
        ' As in LoadChapter: no library listed (none licensed) leaves the base tab empty.
        If ComboBoxRation.SelectedItem Is Nothing Then Return
        Dim findNode As C1.Win.C1FlexGrid.Node
        Dim NowIdDo As Object = -1
        If m_GridChapter.Row >= m_GridChapter.Rows.Fixed AndAlso m_GridChapter.Row < m_GridChapter.Rows.Count Then
            Dim n As C1.Win.C1FlexGrid.Node = m_GridChapter.Rows(m_GridChapter.Row).Node
            findNode = n
            ' Walks up to the level-0 ancestor, because rations are fetched for whole top-level
            ' chapters.
            While n.Level > 0
                n = n.GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.Parent)
            End While
            NowIdDo = n.Key
            ' Shows the hidden columns 2 and 3 of the current chapter row.
            LabelChapter.Text = m_GridChapter(m_GridChapter.Row, 2).ToString & Environment.NewLine & m_GridChapter(m_GridChapter.Row, 3).ToString
        End If
        If must OrElse Not NowIdDo.Equals(_NowTreeId) Then
            m_GridBase.Redraw = False
            _NowTreeId = NowIdDo
            Dim dtSource As DataTable = FoundationRation.GetRationList(CType(ComboBoxRation.SelectedItem, CRationSort).ID, _NowTreeId)
            m_GridBase.DataSource = dtSource.DefaultView
            ' Widths and captions are read from settings only on the first load. Later reloads
            ' reuse the arrays, and m_GridBase_AfterResizeColumn keeps them up to date, so column
            ' sizes the user set survive reloads while the dialog is open.
            If Widths Is Nothing Then
                Widths = CType(Win.Setting.WidthGroup("BASE_RATION_CAPTION"), Integer())
                Captions = Resource.Items("BASE_RATION_CAPTION", "|"c)
            End If
            For i As Integer = 0 To m_GridBase.Cols.Count - 1
                m_GridBase.Cols(i).Caption = Captions(i)
                m_GridBase.Cols(i).Width = Widths(i)
            Next
            m_GridBase.Redraw = True
        End If

        '选择具体行
        FoucusTheRow(findNode)

    End Sub

    ''' <summary>
    ''' Changing the library rebuilds the chapter tree and forces a reload, because the tree key may
    ''' be the same in another library.
    ''' </summary>
    Private Sub ComboBoxRation_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxRation.SelectedIndexChanged
        If _NowRefresh Then Return
        LoadChapter()
        LoadRation(True)
    End Sub


    Private Sub m_GridChapter_RowColChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_GridChapter.RowColChange
        ' The context menu is rebuilt even during refreshes. Only the ration reload is suppressed.
        SetChapterContextMenu()
        If _NowRefresh Then Return
        ' must is False, so moving within the same top-level chapter only moves the focused row.
        LoadRation(False)
    End Sub

    Private Sub m_GridChapter_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_GridChapter.DoubleClick
        Dim iRow As Integer = m_GridChapter.MouseRow
        If iRow > m_GridChapter.Rows.Count - 1 Then Return
        If iRow < m_GridChapter.Rows.Fixed Then Return
        m_GridChapter.Rows(iRow).Node.Expanded = Not m_GridChapter.Rows(iRow).Node.Expanded
    End Sub
#End Region

#Region "工程定额"
    Private Widths() As Integer
    Private Captions() As String
    Private Sub m_GridBase_AfterResizeColumn(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_GridBase.AfterResizeColumn
        ' Remembers the new width so that the next LoadRation keeps it.
        Widths(e.Col) = m_GridBase.Cols(e.Col).Width
    End Sub

#End Region

#Region "补充定额"
    Private AppendWidths() As Integer
    Private AppendCaptions() As String
    Private Sub LoadAppendRation()
        Dim dt As DataTable = AppendRation.GetTable(_Parent.TheItem.Connection)
        m_GridAdded.DataSource = dt.DefaultView
        If AppendWidths Is Nothing Then
            AppendWidths = CType(Win.Setting.WidthGroup("ITEM_APPENDRATION"), Integer())
            ' Split on "|" the captions start with an empty entry for the fixed column, which the
            ' loop skips by starting at 1.
            AppendCaptions = "|定额号|名称|Spell|单位".Split("|")
        End If
        m_GridAdded.Cols(0).Width = 16
        For i As Integer = 1 To m_GridAdded.Cols.Count - 1
            m_GridAdded.Cols(i).Caption = AppendCaptions(i)
            ' Stored widths are shown at 60 percent with integer division. For example, 100
            ' becomes 60 and 45 becomes 27.
            m_GridAdded.Cols(i).Width = AppendWidths(i) * 60 \ 100
        Next
    End Sub
    Private Sub InsertAppend()
        ' A cursor past the last row adds nothing, and neither does a cursor on a fixed row.
        If m_GridAdded.Row < m_GridAdded.Rows.Count Then
            If m_GridAdded.Row < m_GridAdded.Rows.Fixed Then Return
            Dim from As DataRow = CType(m_GridAdded.Rows(m_GridAdded.Row).DataSource, DataRowView).Row
            Dim dr As DataRow = _SelTable.NewRow
            dr(1) = from("AppendRationCode")
            dr(2) = from("Name")
            dr(3) = from("Unit")
            dr(4) = "1"
            dr(5) = 2
            ' Sort is -2 for appended rations, and Memo gets the literal marker. Column 0
            ' (RationSort) stays DBNull because the row comes from the project, not from a
            ' library.
            dr(8) = -2
            dr(9) = "{补}"
            If _IsMachineAdd Then			'提供给机械连接时定额只插一条用的

                _SelTable.Rows.Clear()
                _SelTable.AcceptChanges()

            End If
            _SelTable.Rows.Add(dr)
            _SelTable.AcceptChanges()
        End If
    End Sub
#End Region

#Region "子单价"

    Private PriceWidths() As Integer
    Private PriceCaptions() As String
    Private Sub LoadSubPrice()
        Dim dt As DataTable = ProjRation.GetSubPriceList(_Parent.TheItem.Connection)
        m_GridPrice.DataSource = dt.DefaultView
        If PriceWidths Is Nothing Then
            ' Zero widths hide the RationID and Spell columns.
            PriceWidths = New Integer() {16, 0, 54, 221, 0, 63, 59, 55, 62, 30}
            PriceCaptions = "|RationID|编号|名称|Spell|单位|人工系数|材料系数|机械系数|备注".Split("|"c)
        End If
        For i As Integer = 0 To m_GridPrice.Cols.Count - 1
            m_GridPrice.Cols(i).Width = PriceWidths(i)
            m_GridPrice.Cols(i).Caption = PriceCaptions(i)
        Next
    End Sub
    Private Sub m_GridPrice_AfterResizeColumn(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_GridPrice.AfterResizeColumn
        PriceWidths(e.Col) = m_GridPrice.Cols(e.Col).Width
    End Sub
    Private Sub InsertSubPrice()
        If m_GridPrice.Row < m_GridPrice.Rows.Count Then
            If m_GridPrice.Row < m_GridPrice.Rows.Fixed Then Return
            Dim from As DataRow = CType(m_GridPrice.Rows(m_GridPrice.Row).DataSource, DataRowView).Row
            Dim dr As DataRow = _SelTable.NewRow
            dr(1) = from("RationCode")
            dr(2) = from("Name")
            dr(3) = from("Unit")
            dr(4) = "1"
            dr(5) = 3
            ' FromRationId keeps the source record's ID. On OK it becomes RationID when the row is
            ' a link, or is used to copy the sub-price details when it is not.
            dr(6) = from("RationId")
            ' The link choice is fixed when the row is added. Toggling CheckBoxLink later does not
            ' change rows already chosen.
            dr(7) = CheckBoxLink.Checked
            _SelTable.Rows.Add(dr)
            _SelTable.AcceptChanges()
        End If
    End Sub
#End Region

#Region "模糊定位"

    Private Sub TextBoxFind_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxFind.TextChanged
        If _NowRefresh Then Return
        FilterRows()
    End Sub

    Private Sub CheckBoxBlur_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxBlur.CheckedChanged
        If _NowRefresh Then Return
        TextBoxFind.Focus()
        FilterRows()

    End Sub

    Private Sub FilterRows()
        _FilterGrid = Nothing
        ' Tab order decides which grid is targeted. When no page matches, _FilterGrid stays
        ' Nothing and ButtonSel is disabled.
        If MagicTab.SelectedTab Is PageBase Then
            _FilterGrid = m_GridBase
        ElseIf MagicTab.SelectedTab Is PageAdded Then
            _FilterGrid = m_GridAdded
        ElseIf MagicTab.SelectedTab Is PagePrice Then
            _FilterGrid = m_GridPrice
        End If

        If _FilterGrid Is Nothing Then Return

        If _FilterGrid.DataSource Is Nothing Then Return

        Dim dv As DataView = CType(_FilterGrid.DataSource, DataView)
        If TextBoxFind.Text.Length = 0 Then
            ' An empty search clears both the filter and any sort on the view.
            dv.RowFilter = ""
            dv.Sort = ""
        Else
            Dim Filter As String
            ' Quotes, percent signs, asterisks and brackets are removed so the text cannot end the
            ' LIKE literal, add wildcards or form an invalid pattern. Without the fuzzy box, the
            ' whole field must equal the text.
            Dim s As String = TextBoxFind.Text.Replace("'", "").Replace("%", "").Replace("*", "").Replace("[", "").Replace("]", "")
            ' With the fuzzy box, "ab" becomes "%ab%" and matches any field that contains it.
            If CheckBoxBlur.Checked Then s = "%" & s & "%"
            Filter = "Spell LIKE '" & s & _
                "' OR Name LIKE '" & s & "'"
            ' Appended rations keep their code in AppendRationCode, while the base and sub-price
            ' views use RationCode.
            If _FilterGrid Is m_GridAdded Then
                Filter &= " OR AppendRationCode Like '" & s & "'"
            Else
                Filter &= " OR RationCode Like '" & s & "'"
            End If
            dv.RowFilter = Filter
            ' Moves the cursor to the first matching row so that ButtonSel acts on a visible
            ' match.
            If _FilterGrid.Rows.Count > _FilterGrid.Rows.Fixed Then
                _FilterGrid.Row = _FilterGrid.Rows.Fixed
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks for the node's key in the base grid's code column. If it is not found, the node's
    ''' first child is tried, and so on down the tree until a match or a leaf. The match becomes the
    ''' current and top row.
    ''' </summary>
    Private Sub FoucusTheRow(ByVal node As C1.Win.C1FlexGrid.Node)
        If node Is Nothing Then Return
        Dim iRow As Integer = -1
        While iRow < 0
            iRow = Me.m_GridBase.FindRow(node.Key, m_GridBase.Rows.Fixed, m_GridBase.Cols.Fixed + ColBaseRationCode, False)
            ' FindRow returns -1 when nothing is found.
            If iRow > 0 Then
                Me.m_GridBase.Row = iRow
                Me.m_GridBase.TopRow = iRow
                Exit While
            End If
            node = node.GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.FirstChild)
            If node Is Nothing Then Return
        End While
    End Sub

    Private Sub AddDoType(ByVal rationSort As Integer, ByVal rationCode As String)
        ' Looks up the range text of the ration in the foundation database. A null, DBNull or
        ' empty result adds nothing.
        Dim s As Object = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, Resource.Items("GET_RANGE", rationSort, rationCode))
        If s Is Nothing Then Return
        If s Is DBNull.Value Then Return
        If s.ToString.Length = 0 Then Return
        Dim ss As String = s.ToString
        ' The text is appended only when CheckBoxCont allows it, and only if _DoType does not
        ' already contain it, so repeated picks do not duplicate lines.
        If Not CheckBoxCont.Checked Then Return	'不允许引用到工作内容中
        If _DoType.IndexOf(ss) < 0 Then
            _DoType = _DoType + ss + System.Environment.NewLine
        End If
    End Sub

    Private Sub ButtonSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSel.Click
        If _FilterGrid Is m_GridBase Then
            ' Only base rations add work-content text. InsertBase returns "" when nothing was
            ' inserted.
            Dim s As String = InsertBase()
            If s.Length > 0 Then
                AddDoType(CType(ComboBoxRation.SelectedItem, CRationSort).ID, s)
            End If
        ElseIf _FilterGrid Is m_GridAdded Then
            InsertAppend()
        ElseIf _FilterGrid Is m_GridPrice Then
            InsertSubPrice()
        End If
    End Sub

    Private Sub ButtonUnSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonUnSel.Click
        If m_GridSel.Selection.IsValid Then
            ' Deletes from the bottom row up. Each Delete followed by AcceptChanges removes the
            ' row from the view and shifts the rows below it, so going upward keeps the remaining
            ' indices valid.
            For i As Integer = m_GridSel.Selection.BottomRow To m_GridSel.Selection.TopRow Step -1
                CType(m_GridSel.Rows(i).DataSource, DataRowView).Row.Delete()
                _SelTable.AcceptChanges()
            Next
        End If
    End Sub

    Private Sub m_GridBase_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_GridBase.DoubleClick
        Dim s As String = InsertBase()
        If s.Length > 0 Then
            AddDoType(CType(ComboBoxRation.SelectedItem, CRationSort).ID, s)
        End If
    End Sub

    Private Sub m_GridAdded_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_GridAdded.DoubleClick
        InsertAppend()
    End Sub

    Private Sub m_GridPrice_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_GridPrice.DoubleClick
        InsertSubPrice()
    End Sub
#End Region
    Private Sub AddrationforMachine()
        ' Machine mode writes one detail statement per chosen row, filled in from resource
        ' templates with the machine code. Sub-price rows have no case here and are ignored.
        For Each dr As DataRow In _SelTable.Rows
            Select Case CInt(dr(5))
                Case SelTypeBase
                    Dim s As String = String.Format(Item.Resource.Items("InsertMachineDetailFromRation"), _MachineCode, _Parent.TheItem.TheProperty.RationSort, dr(1))
                    SqlHelper.ExecuteNonQuery(_Parent.TheItem.Connection, CommandType.Text, s)
                Case SelTypeAppend
                    Dim s As String = String.Format(Item.Resource.Items("InsertMachineDetailFromAppendRation"), _MachineCode, dr(1))
                    SqlHelper.ExecuteNonQuery(_Parent.TheItem.Connection, CommandType.Text, s)
            End Select
        Next

    End Sub

    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click

        If _IsMachineAdd Then
            AddrationforMachine()

            Me.DialogResult = DialogResult.OK
            Me.Close()
            Return
        End If


        Dim result As Boolean
        Dim rep As [Module].ReplaceGlj = Nothing
        Dim tran As SqlClient.SqlTransaction = Nothing
        Try
            Cursor = Cursors.WaitCursor
            ' All project inserts and the replacement data share one transaction. It is committed
            ' only on success and only if the replacement dialog, when shown, returns OK.
            tran = _Parent.TheItem.Connection.BeginTransaction
            rep = New WaterCost.Module.ReplaceGlj(tran, _Parent.TheItem.TheProperty.RationSort)

            For Each dr As DataRow In _SelTable.Rows
                ' Each chosen row takes the next empty row that the caller's GridDataHelper
                ' provides.
                Dim newRow As DataRow = _RationHelper.Data.GetNextEmptyRow
                newRow("RationCode") = dr(1)
                newRow("Name") = dr(2)
                newRow("Unit") = dr(3)
                newRow("ChangeFormula") = dr(4)
                Dim s_ChangeFormula As String = dr("ChangeFormula").ToString
                ' The ChangeFormula text is passed to WinUtility.GetResult together with the new
                ' row's Amount cell.
                WinUtility.GetResult(s_ChangeFormula, newRow("Amount"), True)
                ' A linked sub-price points RationID at the source record instead of copying its
                ' details.
                If dr(7) IsNot DBNull.Value AndAlso Convert.ToBoolean(dr(7)) Then
                    newRow("RationID") = dr(6)
                End If

                If _isSemi Then
                    newRow("Memo") = dr(9)
                    [Module].ProjSemiRation.InsertRation(tran, newRow)
                    Select Case CInt(dr(5))
                        Case SelTypeBase
                            ' A base ration from the project's own library copies its details
                            ' directly. A ration from another library is queued in rep so that its
                            ' details can be mapped through GljReplaceDlg.
                            If dr(0).Equals(_Parent.TheItem.TheProperty.RationSort) Then
                                [Module].ProjSemiRation.InsertBaseDetail(tran, newRow, _Parent.TheItem.TheProperty.RationSort)
                            Else
                                rep.InserNeedReplace(newRow(0), dr(0), dr(1))
                            End If
                        Case SelTypeAppend
                            [Module].ProjSemiRation.InsertAppendDetail(tran, newRow)
                    End Select
                Else
                    newRow("Sort") = dr(8)
                    [Module].ProjRation.InsertRation(tran, newRow)
                    Select Case CInt(dr(5))
                        Case SelTypeBase
                            If dr(0).Equals(_Parent.TheItem.TheProperty.RationSort) Then
                                [Module].ProjRation.InsertBaseDetail(tran, newRow, _Parent.TheItem.TheProperty.RationSort)
                            Else
                                rep.InserNeedReplace(newRow(1), dr(0), dr(1))
                            End If
                        Case SelTypeAppend
                            [Module].ProjRation.InsertAppendDetail(tran, newRow)
                        Case SelTypeSubPrice
                            ' Only an unlinked sub-price copies the detail rows of its source
                            ' record.
                            If Convert.ToBoolean(dr(7)) = False Then
                                [Module].ProjRation.InsertSubPriceDetail(tran, newRow, dr(6))
                            End If
                    End Select
                End If

            Next

            ' The replacement dialog appears only when rations from another library were queued.
            ' Cancelling it rolls back every insert made above.
            If rep.HaveDetail Then
                Dim dlg As New GljReplaceDlg(rep, _DetailHelper, _Parent.TheItem, _isSemi)
                If dlg.ShowDialog() = DialogResult.OK Then
                    rep.SaveDetail(_isSemi, dlg.CheckBoxSaveMap.Checked)
                    rep.Close()
                    tran.Commit()
                    result = True
                Else
                    rep.Close()
                    tran.Rollback()
                End If
            Else
                rep.Close()
                tran.Commit()
                result = True
            End If
        Catch ex As Exception
            If Not rep Is Nothing Then rep.Close()
            If Not tran Is Nothing Then tran.Rollback()
            Resource.ShowError("INSERT_RATION_FAILED")
        End Try
        Me.Cursor = Cursors.Default
        If result Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub


    Private Sub RationDlg_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Clearing the search fires TextBoxFind_TextChanged, which removes the current tab's row
        ' filter.
        TextBoxFind.Text = ""
    End Sub



    Private _chapterTreeid As New ArrayList()
    Private _chapterMenu As C1.Win.C1Command.C1ContextMenu

    ''' <summary>
    ''' This builds a context menu of the top-level chapters, and each tooltip holds the chapter ID.
    ''' The method runs on every row change, and it replaces the previous command, menu and IDs each time.
    ''' COMM_Click uses the first matching ID.
    ''' </summary>
    Private Sub SetChapterContextMenu()

        ' The menu lists the top-level chapters, so it is built from the first child of the root
        ' when there is one, and otherwise from the current node's first child.
        If m_GridChapter.Row < m_GridChapter.Rows.Fixed Then Return

        Dim menuCommand As C1.Win.C1Command.C1CommandLink
        Dim cMenu As C1.Win.C1Command.C1ContextMenu
        Dim NodeOld As C1.Win.C1FlexGrid.Node

        Dim chapterRow As C1.Win.C1FlexGrid.Row = m_GridChapter.Rows(m_GridChapter.Row)
        If chapterRow.Node Is Nothing Then Return
        NodeOld = chapterRow.Node.GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.Root)
        If NodeOld Is Nothing Then
            NodeOld = chapterRow.Node.GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.FirstChild)
        Else
            NodeOld = NodeOld.GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.FirstChild)
        End If
        If NodeOld Is Nothing Then Return

        ' The previous command and menu are taken out of C1HolderItemChild before the new ones are
        ' made, so they do not pile up over many row changes.
        If COMM IsNot Nothing AndAlso C1HolderItemChild.Commands.Contains(COMM) Then C1HolderItemChild.Commands.Remove(COMM)
        If _chapterMenu IsNot Nothing AndAlso C1HolderItemChild.Commands.Contains(_chapterMenu) Then C1HolderItemChild.Commands.Remove(_chapterMenu)
        _chapterTreeid.Clear()

        cMenu = New C1.Win.C1Command.C1ContextMenu
        _chapterMenu = cMenu
        COMM = New C1.Win.C1Command.C1Command()
        C1HolderItemChild.Commands.Add(COMM)
        While Not NodeOld Is Nothing
            _chapterTreeid.Add(CType(NodeOld.Row, C1.Win.C1FlexGrid.RowCol).UserData)

            menuCommand = New C1.Win.C1Command.C1CommandLink(COMM)
            menuCommand.Text = NodeOld.Row.Item(1)
            menuCommand.ToolTipText = CStr(CType(NodeOld.Row, C1.Win.C1FlexGrid.RowCol).UserData)
            cMenu.CommandLinks.Add(menuCommand)
            NodeOld = NodeOld.GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.NextSibling)
        End While

        C1HolderItemChild.SetC1ContextMenu(m_GridChapter, cMenu)
    End Sub

    ''' <summary>
    ''' Called from the chapter context menu. The link's tooltip holds the chapter ID. After
    ''' collapsing to the top level, the matching top-level chapter is expanded and its first child,
    ''' or the chapter itself, becomes current. Its children are collapsed, and every other
    ''' top-level chapter is collapsed.
    ''' </summary>
    Private Sub COMM_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM.Click

        For i As Integer = 0 To _chapterTreeid.Count - 1
            If (e.CallerLink.ToolTipText = CStr(_chapterTreeid.Item(i))) Then
                Dim temp As Integer
                ' Showing level 0 collapses the whole tree, so m_GridChapter.Row is read after the
                ' collapse.
                Me.m_GridChapter.Tree.Show(0)
                temp = Me.m_GridChapter.Row

                If temp > Me.m_GridChapter.Rows.Count - 1 Then
                    Exit For
                End If
                If temp < Me.m_GridChapter.Rows.Fixed Then
                    Exit Sub
                End If
                Dim node As C1.Win.C1FlexGrid.Node
                node = Me.m_GridChapter.Rows(temp).Node.GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.Root)
                If node Is Nothing Then
                    Me.m_GridChapter.Rows(temp).Node.Expanded = True
                    node = Me.m_GridChapter.Rows(temp).Node.GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.FirstChild)
                Else
                    node.Expanded = True
                    node = node.GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.FirstChild)
                End If
                If node Is Nothing Then
                    Return
                End If
                Dim temNode2 As C1.Win.C1FlexGrid.Node

                While Not node Is Nothing
                    If CStr(CType(node.Row, C1.Win.C1FlexGrid.RowCol).UserData) = CStr(_chapterTreeid.Item(i)) Then
                        node.Expanded = True
                        temNode2 = node.GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.FirstChild)
                        If Not temNode2 Is Nothing Then
                            ' Setting Row raises RowColChange, which reloads the base grid for
                            ' this chapter and rebuilds the menu.
                            Me.m_GridChapter.Row = temNode2.Row.Index
                        Else
                            Me.m_GridChapter.Row = node.Row.Index
                        End If

                        If Not temNode2 Is Nothing Then
                            While Not temNode2 Is Nothing
                                temNode2.Expanded = False
                                temNode2 = temNode2.GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.NextSibling)
                            End While
                        End If
                    Else
                        ' Collapses every top-level sibling that does not match, so that only the
                        ' chosen chapter stays open.
                        node.Expanded = False
                    End If
                    node = node.GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.NextSibling)
                End While
                Exit For
            End If
        Next
    End Sub
End Class
