' Edits the adjustment data of the ration chosen in the parent FormFoundation through four linked
' grids: adjustment sorts, the methods and ranges under the selected sort, and the numbers under
' the selected method. Each grid is filled by a GridDataHelper whose BeginBinding ties it to a
' data object built from the current parent key. The Refresh methods rebuild a child object only
' when the key read from the parent grid's first data column differs from the one loaded. Methods
' are refreshed before numbers because the number refresh reads the method row that the new
' binding left current. An Application.Idle handler keeps the add and delete buttons in step with
' the grids' current rows and is removed on close.
Imports WaterCost.Module
Imports WaterCost.Win

Public Class RationAdjust
    Inherits WaterCost.Win.InheritsForms

#Region "初始化"
    ''' <summary>
    ''' Supplies the RationId, the chapter control, the GljCode lookup and the shared
    ''' InsertDetailDlg, which is created on first use and kept on the parent so every handler here
    ''' reuses one instance.
    ''' </summary>
    Private m_parent As FormFoundation
    Private m_AdjustSort As RationAdjustSort
    ''' <summary>
    ''' The method, number and range objects stay Nothing until their Refresh method first runs,
    ''' which the Nothing checks there allow for; only the sort object is built in SpecialInitial.
    ''' </summary>
    Private m_AdjustMethod As RationAdjustMethod
    Private m_AdjustNumber As RationAdjustNumber
    Private m_AdjustRange As RationAdjustRange
    Private m_AdjustSortHelper As WaterCost.Win.GridDataHelper
    Private m_AdjustMethodHelper As WaterCost.Win.GridDataHelper
    Private m_AdjustNumberHelper As WaterCost.Win.GridDataHelper
    Private m_AdjustRangeHelper As WaterCost.Win.GridDataHelper

    Public Sub New(ByVal parent As FormFoundation)
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()
        ' m_parent must be set before SpecialInitial, which reads m_parent.RationId.
        m_parent = parent
        SpecialInitial()
    End Sub

    ' 专用初始化方法
    Private Sub SpecialInitial()
        WinUtility.SetGridFace(m_GridAdjustSort, True)
        WinUtility.SetGridFace(m_GridAdjustMethod, True)
        WinUtility.SetGridFace(m_GridAdjustNumber, True)
        WinUtility.SetGridFace(m_GridAdjustRange, True)
        m_GridAdjustRange.AllowEditing = False
        m_AdjustSortHelper = New WaterCost.Win.GridDataHelper("FOUNDATION_ADJUSTSORT", Resource.Items("FOUNDATION_ADJUSTSORT", "|"c), "")

        ' The method, number and range helpers are created here but bound only in the Refresh
        ' methods, once a parent key is known.
        m_AdjustMethodHelper = New WaterCost.Win.GridDataHelper("FOUNDATION_ADJUSTMETHOD", Resource.Items("FOUNDATION_ADJUSTMETHOD", "|"c), "")

        m_AdjustNumberHelper = New WaterCost.Win.GridDataHelper("FOUNDATION_ADJUSTNUMBER", Resource.Items("FOUNDATION_ADJUSTNUMBER", "|"c), "")
        ' Subscribed before any binding so NumberBinding also runs for the first number table
        ' bound.
        AddHandler CType(m_AdjustNumberHelper, DataHelper).AfterBinding, AddressOf NumberBinding

        m_AdjustRangeHelper = New WaterCost.Win.GridDataHelper("FOUDNATION_ADJUSTRANGE", Resource.Items("FOUDNATION_ADJUSTRANGE", "|"c), "")

        m_AdjustSort = New RationAdjustSort(m_parent.RationId)
        CType(m_AdjustSortHelper, DataHelper).BeginBinding(m_GridAdjustSort, m_AdjustSort)
        m_GridAdjustRange.AllowEditing = False
        ' The "..." ComboList makes a cell with this style show an ellipsis button that raises
        ' CellButtonClick; BeforeEdit applies it only to RATIO rows.
        With m_GridAdjustNumber.Styles.Add("GljCodeSelect")
            .ComboList = "..."
        End With
    End Sub

    Private Sub RationAdjust_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Setting.UITheme = UIConfig.UIThemeEnum.Office2003 Then
            Me.BackColor = System.Drawing.Color.WhiteSmoke
        Else
            Me.BackColor = System.Drawing.SystemColors.Control
        End If
        ' Application.Idle is a shared event, so the handler is removed in RationAdjust_Closed;
        ' otherwise it would keep running against the closed form.
        AddHandler Application.Idle, AddressOf UpdateButton
    End Sub

    Private Sub UpdateButton(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Row is below Rows.Fixed when no data row is current, as in an empty grid, so the buttons
        ' that need a selected sort are disabled.
        Dim blnEnable As Boolean = m_GridAdjustSort.Row >= m_GridAdjustSort.Rows.Fixed
        ButtonAdjustSortDel.Enabled = blnEnable
        ButtonAdjustRangeNew.Enabled = blnEnable
        ButtonAdjustMethodNew.Enabled = blnEnable
        ' A new number needs a selected method, so ButtonAdjustNumberNew follows the method grid
        ' rather than the number grid.
        blnEnable = m_GridAdjustMethod.Row >= m_GridAdjustMethod.Rows.Fixed
        ButtonAdjustMethodDel.Enabled = blnEnable
        ButtonAdjustNumberNew.Enabled = blnEnable
        blnEnable = m_GridAdjustNumber.Row >= m_GridAdjustNumber.Rows.Fixed
        ButtonAdjustNumberDel.Enabled = blnEnable
        blnEnable = m_GridAdjustRange.Row >= m_GridAdjustRange.Rows.Fixed
        ButtonAdjustRangeDel.Enabled = blnEnable
    End Sub

    ''' <summary>
    ''' Runs after every binding of the number helper, so these column settings are set again for
    ''' each newly bound table. The code and name columns (Fixed+2, Fixed+3) are filled from the
    ''' GljCode dialog when a row is added, and the sign column (Fixed+4) takes its choices from
    ''' ChangeSignList.
    ''' </summary>
    Private Sub NumberBinding(ByVal sender As Object, ByVal e As System.EventArgs)
        m_GridAdjustNumber.Cols(m_GridAdjustNumber.Cols.Fixed + 2).AllowEditing = False
        m_GridAdjustNumber.Cols(m_GridAdjustNumber.Cols.Fixed + 3).AllowEditing = False
        m_GridAdjustNumber.Cols(m_GridAdjustNumber.Cols.Fixed + 4).ComboList = ModuleUtility.ChangeSignList
    End Sub

    Private Sub m_GridAdjustNumber_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_GridAdjustNumber.BeforeEdit
        ' The value column (Fixed+5) holds a number for most signs but a GljCode when the row's
        ' sign is RATIO; the style is chosen on each edit because the sign can change between
        ' edits.
        If e.Col = m_GridAdjustNumber.Cols.Fixed + 5 Then
            Dim cellStyle As C1.Win.C1FlexGrid.CellStyle = m_GridAdjustNumber.GetCellStyle(e.Row, e.Col)
            If m_GridAdjustNumber.Item(e.Row, m_GridAdjustNumber.Cols.Fixed + 4).Equals(ModuleUtility.ChangeSign(ChangeSignEnum.RATIO)) Then
                m_GridAdjustNumber.SetCellStyle(e.Row, e.Col, m_GridAdjustNumber.Styles("GljCodeSelect"))
            Else
                m_GridAdjustNumber.SetCellStyle(e.Row, e.Col, "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only cells with the GljCodeSelect style show a button, so e.Col is the value column of a
    ''' RATIO row; the cell is replaced only when the dialog returns OK.
    ''' </summary>
    Private Sub m_GridAdjustNumber_CellButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_GridAdjustNumber.CellButtonClick
        If m_parent.m_AddDetailDlg Is Nothing Then
            m_parent.m_AddDetailDlg = New InsertDetailDlg(m_parent)
        End If
        If m_parent.m_AddDetailDlg.ShowDialog(Resource.Items("ADD_REPLACE_GLJCODE"), False) = System.Windows.Forms.DialogResult.OK Then
            m_GridAdjustNumber.Item(e.Row, e.Col) = m_parent.m_AddDetailDlg.SelectedRow.Item("GljCode")
        End If
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' An edit is rejected by putting the cell's stored value back into the editor text, so the
    ''' grid commits the old value instead of the typed one.
    ''' </summary>
    Private Sub m_GridAdjustNumber_ValidateEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.ValidateEditEventArgs) Handles m_GridAdjustNumber.ValidateEdit
        Dim blnNeedCancel As Boolean = False
        If e.Col = m_GridAdjustNumber.Cols.Fixed + 4 Then
            Dim strtext As String = m_GridAdjustNumber.Editor.Text
            Dim strXiShu As String = m_GridAdjustNumber.Item(e.Row, 5 + m_GridAdjustNumber.Cols.Fixed).ToString.Trim
            ' Switching a row to RATIO needs a GljCode in the value column: a row whose code
            ' column starts with "{" is refused, an empty or unknown value opens the GljCode
            ' dialog, and cancelling that dialog refuses the sign change.
            If strtext.Equals(ModuleUtility.ChangeSign(ChangeSignEnum.RATIO)) Then
                If m_GridAdjustNumber.Item(e.Row, 2 + m_GridAdjustNumber.Cols.Fixed).ToString.StartsWith("{") Then
                    blnNeedCancel = True
                Else
                    If strXiShu.Length = 0 OrElse m_parent.FindGljCode(strXiShu, ClipRowFormatEnum.All) Is Nothing Then
                        If m_parent.m_AddDetailDlg Is Nothing Then
                            m_parent.m_AddDetailDlg = New InsertDetailDlg(m_parent)
                        End If
                        If m_parent.m_AddDetailDlg.ShowDialog(Resource.Items("ADD_REPLACE_GLJCODE"), False) = System.Windows.Forms.DialogResult.OK Then
                            m_GridAdjustNumber.Item(e.Row, 5 + m_GridAdjustNumber.Cols.Fixed) = m_parent.m_AddDetailDlg.SelectedRow.Item("GljCode")
                        Else
                            blnNeedCancel = True
                        End If
                    End If
                    Me.Refresh()
                End If
            Else
                ' Switching to any other sign keeps a value that parses as a Double and resets
                ' anything else to "0"; for example a leftover code "1001" stays, while "ABC"
                ' becomes "0".
                Try
                    Double.Parse(strXiShu)
                Catch ex As Exception
                    m_GridAdjustNumber.Item(e.Row, 5 + m_GridAdjustNumber.Cols.Fixed) = "0"
                End Try
            End If
        ElseIf e.Col = m_GridAdjustNumber.Cols.Fixed + 5 Then
            ' A typed value for a non-RATIO row must parse as a Double; RATIO values are not
            ' checked here because they come from the button dialog.
            Dim strSign As String = m_GridAdjustNumber.Item(e.Row, 4 + m_GridAdjustNumber.Cols.Fixed).ToString
            If Not ModuleUtility.ChangeSign(ChangeSignEnum.RATIO).Equals(strSign) Then
                Try
                    Double.Parse(m_GridAdjustNumber.Editor.Text)
                Catch ex As Exception
                    blnNeedCancel = True
                End Try
            End If
        End If

        If blnNeedCancel Then
            m_GridAdjustNumber.Editor.Text = m_GridAdjustNumber.Item(e.Row, e.Col).ToString
        End If
    End Sub

    Private Sub ButtonAdjustSortAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonAdjustSortAdd.Click
        Dim strName As String = WaterCost.Win.GetInput.GetInputString(Resource.Items("INPUT"), Resource.Items("INPUT_ADJUST_SORT"), "")
        ' An empty name adds no row; InsertEmptyData may also return Nothing, and then nothing is
        ' named.
        If strName.Length > 0 Then
            Dim row As DataRow = WinUtility.InsertEmptyData(m_AdjustSortHelper)
            If Not row Is Nothing Then
                row.Item(1) = strName
            End If
        End If
    End Sub

    Private Sub ButtonAdjustMethodNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonAdjustMethodNew.Click
        Dim strName As String = WaterCost.Win.GetInput.GetInputString(Resource.Items("INPUT"), Resource.Items("INPUT_ADJUST_METHOD"), "")
        If strName.Length > 0 Then
            Dim row As DataRow = WinUtility.InsertEmptyData(m_AdjustMethodHelper)
            If Not row Is Nothing Then
                row.Item(1) = strName
            End If
        End If
    End Sub

    Private Sub ButtonAdjustNumberNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonAdjustNumberNew.Click
        If m_parent.m_AddDetailDlg Is Nothing Then
            m_parent.m_AddDetailDlg = New InsertDetailDlg(m_parent)
        End If
        ' The new row comes from the current number table's next empty row and takes its code and
        ' name from the dialog's selected row; errors left on it by the add are reported through
        ' ErrorUtility.
        If m_parent.m_AddDetailDlg.ShowDialog(Resource.Items("ADD_ADJUNST_GLJCODE"), True) = System.Windows.Forms.DialogResult.OK Then
            Dim row As DataRow = m_AdjustNumber.GetNextEmptyRow
            row.Item(2) = m_parent.m_AddDetailDlg.SelectedRow.Item("GljCode")
            row.Item(3) = m_parent.m_AddDetailDlg.SelectedRow.Item("Name")
            m_AdjustNumber.MouduleTable.Rows.Add(row)
            If row.HasErrors Then ErrorUtility.ParseError(row, m_AdjustNumber, DataRowAction.Add, True)
        End If
        Me.Refresh()
    End Sub

    Private Sub ButtonAdjustRangeNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonAdjustRangeNew.Click
        ' The chosen begin and end codes go into columns 1 and 2, and the dialog is disposed
        ' whether or not it returned OK.
        Dim dlg As New RationRange(m_parent.m_RationChapterCtr)
        If dlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            Dim row As DataRow = m_AdjustRange.GetNextEmptyRow
            row.Item(1) = dlg.BeginCode
            row.Item(2) = dlg.EndCode
            m_AdjustRange.MouduleTable.Rows.Add(row)
            If row.HasErrors Then ErrorUtility.ParseError(row, m_AdjustRange, DataRowAction.Add, False)
        End If
        dlg.Dispose()
        Me.Refresh()
    End Sub


    ''' <summary>
    ''' Deleting a sort moves the current sort row, so all three child grids are refreshed; each
    ''' refresh exits early if its key is unchanged.
    ''' </summary>
    Private Sub ButtonAdjustSortDel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonAdjustSortDel.Click
        WinUtility.DeleteSelectedData(m_AdjustSortHelper)
        RefreshAdjustMethod()
        RefreshAdjustNumber()
        RefreshAdjustRange()
    End Sub

    Private Sub ButtonAdjustMethodDel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonAdjustMethodDel.Click
        WinUtility.DeleteSelectedData(m_AdjustMethodHelper)
        RefreshAdjustNumber()
    End Sub

    Private Sub ButtonAdjustNumberDel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonAdjustNumberDel.Click
        WinUtility.DeleteSelectedData(m_AdjustNumberHelper)
    End Sub

    Private Sub ButtonAdjustRangeDel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonAdjustRangeDel.Click
        WinUtility.DeleteSelectedData(m_AdjustRangeHelper)
    End Sub

    ''' <summary>
    ''' RowColChange also fires when only the column changes; the key comparison in the Refresh
    ''' methods then skips the rebinding.
    ''' </summary>
    Private Sub m_GridAdjustSort_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_GridAdjustSort.RowColChange
        RefreshAdjustMethod()
        RefreshAdjustNumber()
        RefreshAdjustRange()
    End Sub

    Private Sub m_GridAdjustMethod_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_GridAdjustMethod.RowColChange
        RefreshAdjustNumber()
    End Sub
    ''' <summary>
    ''' Sorting can put a different row under the cursor, so the children are refreshed as after a
    ''' row change.
    ''' </summary>
    Private Sub m_GridAdjustSort_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles m_GridAdjustSort.AfterSort
        RefreshAdjustMethod()
        RefreshAdjustNumber()
        RefreshAdjustRange()
    End Sub

    Private Sub m_GridAdjustMethod_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles m_GridAdjustMethod.AfterSort
        RefreshAdjustNumber()
    End Sub


    Private Sub RefreshAdjustMethod()
        Dim objSortId As Object
        ' objSortId stays Nothing when the selection is invalid and then becomes -1, so an empty
        ' sort grid still gets a method object, built for key -1.
        If m_GridAdjustSort.Selection.IsValid Then objSortId = m_GridAdjustSort.Item(m_GridAdjustSort.Row, 0 + m_GridAdjustSort.Cols.Fixed)
        If objSortId Is Nothing Then objSortId = -1
        If Not m_AdjustMethod Is Nothing AndAlso objSortId.Equals(m_AdjustMethod.ChangeId) Then Exit Sub

        '此处一定要FinishEditing，因为BeginBinding在处理时，SelectChanged事件仍会触发，
        '触发时Grid控件的Item会包含正在编辑的值，那么同样是第一条数据，因为SortId没有编辑之前改变的，因此仍旧是原来的SortId
        '结果把对方法号的未提交的更新给弄到其他变更SortID的方法号下了，但实际的此条定额调整中方法号却为""，出现了不一致
        m_GridAdjustMethod.FinishEditing()
        ' The check above compares the key with this object's ChangeId, so a new object is built
        ' only when the sort key differs.
        m_AdjustMethod = New RationAdjustMethod(objSortId)
        CType(m_AdjustMethodHelper, DataHelper).BeginBinding(m_GridAdjustMethod, m_AdjustMethod)
    End Sub


    ''' <summary>
    ''' In the sort handlers this runs after RefreshAdjustMethod, so it reads the method row that
    ''' the fresh binding left current, or uses -1 when the method grid has no valid selection.
    ''' </summary>
    Private Sub RefreshAdjustNumber()
        Dim objMethodId As Object
        If m_GridAdjustMethod.Selection.IsValid Then objMethodId = m_GridAdjustMethod.Item(m_GridAdjustMethod.Row, 0 + m_GridAdjustMethod.Cols.Fixed)
        If objMethodId Is Nothing Then objMethodId = -1
        If Not m_AdjustNumber Is Nothing AndAlso m_AdjustNumber.MehtodId.Equals(objMethodId) Then Exit Sub

        ' Commits a pending number edit before the table is replaced, for the same reason given in
        ' RefreshAdjustMethod.
        m_GridAdjustNumber.FinishEditing()
        m_AdjustNumber = New RationAdjustNumber(objMethodId)
        CType(m_AdjustNumberHelper, DataHelper).BeginBinding(m_GridAdjustNumber, m_AdjustNumber)
    End Sub


    ''' <summary>
    ''' Ranges depend only on the sort key, not on the method grid.
    ''' </summary>
    Private Sub RefreshAdjustRange()
        Dim objSortId As Object
        If m_GridAdjustSort.Selection.IsValid Then objSortId = m_GridAdjustSort.Item(m_GridAdjustSort.Row, 0 + m_GridAdjustSort.Cols.Fixed)
        If objSortId Is Nothing Then objSortId = -1
        If Not m_AdjustRange Is Nothing AndAlso objSortId.Equals(m_AdjustRange.ChangeId) Then Exit Sub

        m_GridAdjustRange.FinishEditing()
        m_AdjustRange = New RationAdjustRange(objSortId)
        CType(m_AdjustRangeHelper, DataHelper).BeginBinding(m_GridAdjustRange, m_AdjustRange)
    End Sub

    Private Sub FinishEditing()
        'the new added row which just finish editing but not commit has no RowState when just leave page
        'so then the row is not catched by procedure of judging whether data has been modified
        'in main form
        m_GridAdjustSort.FinishEditing()
        m_GridAdjustMethod.FinishEditing()
        m_GridAdjustNumber.FinishEditing()
        m_GridAdjustRange.FinishEditing()
    End Sub

    ''' <summary>
    ''' Unhooks the Idle handler first so UpdateButton no longer runs, then commits every grid's
    ''' pending edit.
    ''' </summary>
    Private Sub RationAdjust_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        RemoveHandler Application.Idle, AddressOf UpdateButton
        FinishEditing()
    End Sub

#End Region


End Class
