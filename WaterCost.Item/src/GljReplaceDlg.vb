' Lets the user review a table of item replacements from a ReplaceGlj, choose a new item for each
' row and remove rows before confirming. SpecialInitial binds the table's default view to the
' grid, so rows deleted through _Replace show up there. A button on a new-code or new-name cell
' opens DetailDlg under _Replace's transaction and writes the choice back into the row. On OK,
' rows still lacking a new code are deleted once the user confirms.
Imports WaterCost.Module
Imports WaterCost.Win
Public Class GljReplaceDlg
    Inherits WaterCost.Win.InheritsForms

#Region "成员变量定义"
    Private _Replace As ReplaceGlj
    Private _Helper As GridDataHelper
    Private _Item As ItemModule
    Private _Table As DataTable
    Private _IsSemiPrice As Boolean

#End Region
#Region "属性定义"

#End Region
#Region "方法"
    Public Sub New(ByVal replace As ReplaceGlj, ByVal helper As GridDataHelper, ByVal item As ItemModule, ByVal isSemiPrice As Boolean)
        MyBase.New()
        '该调用是设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化
        _Replace = replace
        _Helper = helper
        _Item = item
        _IsSemiPrice = isSemiPrice
        SpecialInitial()
    End Sub

    Public Sub SpecialInitial()
        WaterCost.Win.WinUtility.SetGridFace(m_Grid, True)
        _Table = _Replace.GetReplaceTable
        m_Grid.DataSource = _Table.DefaultView

        ' Entry 0 is the narrow leading column. The rest follow the data columns, so dRow(4) holds
        ' the new code. Width 0 hides RationSort and GljTypeNew.
        Dim s As String = "|RationSort|原代号|原名称|原单位|新代号|新名称|新单位|转换系数|GljTypeNew"
        Dim v() As String = s.Split("|"c)

        Dim w() As Integer = {16, 0, 60, 160, 60, 60, 160, 60, 60, 0}
        ' The two arrays hold ten entries, so the grid must have at most ten columns or v(i) and
        ' w(i) go out of range.
        For i As Integer = 0 To m_Grid.Cols.Count - 1
            m_Grid.Cols(i).Caption = v(i)
            m_Grid.Cols(i).Width = w(i)
        Next
        ' "..." gives these cells an ellipsis button, which raises CellButtonClick.
        m_Grid.Cols(m_Grid.Cols.Fixed + 4).ComboList = "..."
        m_Grid.Cols(m_Grid.Cols.Fixed + 5).ComboList = "..."
        ' Keeps the first four columns visible during horizontal scrolling.
        m_Grid.Cols.Frozen = 4

    End Sub
#End Region
#Region "event handler"
    Private Sub GljReplaceDlg_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Setting.UITheme = UIConfig.UIThemeEnum.View2003 Then
            Me.BackColor = System.Drawing.Color.WhiteSmoke
        End If
    End Sub

    Private Sub m_Grid_CellButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_Grid.CellButtonClick
        Dim dRow As DataRow = CType(m_Grid.Rows(e.Row).DataSource, DataRowView).Row

        ' dRow(1) is the original code, passed so DetailDlg can offer its replacements.
        Dim detailDlg As New DetailDlg(_Item, _Helper, True, _Replace.Transaction, dRow(1).ToString, False, Nothing)

        If detailDlg.ShowDialog = DialogResult.OK Then
            dRow(5) = detailDlg.ReplaceName
            dRow(6) = detailDlg.ReplaceUnit
            dRow(8) = detailDlg.ReplaceType
            dRow(4) = detailDlg.ReplaceCode
            ' The conversion coefficient is reset to 1 for the newly chosen item.
            dRow(7) = 1

            '强制提交数据变更
            _Table.AcceptChanges()

        End If
    End Sub

    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        '强制提交数据变更
        _Table.AcceptChanges()
        Dim flag As Boolean
        For Each dr As DataRow In _Table.Rows
            ' A row whose new code is DBNull counts as not replaced.
            If dr(4) Is DBNull.Value Then
                flag = True
                Exit For
            End If
        Next
        If flag = True Then
            ' Answering no leaves the dialog open and deletes nothing.
            If Resource.ShowYesNo("DELETE_NOT_REPLACE", True) = False Then Exit Sub
            ' Runs backwards so a deleted row does not shift the index of rows still to check.
            For i As Integer = _Table.Rows.Count - 1 To 0 Step -1
                If _Table.Rows(i).Item(4) Is DBNull.Value Then
                    _Replace.DeleteDetail(_Table.Rows(i))
                End If
            Next
        End If
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

#End Region

    Private Sub ButtonDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonDelete.Click

        If Resource.ShowYesNo("SURE_DELETE", True) = False Then Exit Sub

        Dim bottom As Integer = m_Grid.Selection.BottomRow
        With m_Grid.Selection
            ' Runs from the bottom row up, for the same reason as the OK handler.
            For i As Integer = bottom To .TopRow Step -1
                _Replace.DeleteDetail(CType(m_Grid.Rows(i).DataSource, DataRowView).Row)
            Next
        End With
    End Sub
    Private Sub m_Grid_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Grid.SelChange
        ButtonDelete.Enabled = m_Grid.Selection.IsValid

    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        If Resource.ShowYesNo("SURE_DELETE", True) = False Then Exit Sub
        ' Acts only on the current row, through DeleteDetailFoundation.
        _Replace.DeleteDetailFoundation(CType(m_Grid.Rows(m_Grid.Row).DataSource, DataRowView).Row)
    End Sub
End Class
