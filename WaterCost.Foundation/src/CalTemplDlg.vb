' Edits calculation templates: a list of template sorts, with a formula per sort, and a grid of
' named items for the selected sort. Selecting a row in m_List builds m_Cal from that row's first
' data column and rebinds m_Grid through m_GridHelper. When nothing is selected, an empty template
' with id -1 is bound instead. The add and delete buttons first commit pending edits in both
' grids, then add or delete DataRows and pass row errors to ErrorUtility. An Application.Idle
' handler, attached on load and removed on close, keeps the buttons' enabled states in step with
' both selections.
Imports WaterCost.Module
Imports WaterCost.Win
Imports MagicLibrary
Imports C1.Win.C1FlexGrid

Public Class CalTemplDlg
  Inherits InheritsForms
  Private m_GridHelper As GridDataHelper
  Private m_Cal As GljMaterialCalTemplet
  Private m_CalSort As GljMaterialCalTempletSort
  Private m_FormuDlg As FormulaEditDlg

  Private Sub CalTemplDlg_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
    ' A UITheme value of 1 selects WhiteSmoke; any other value uses the system control color.
    If Setting.UITheme = 1 Then
      Me.BackColor = System.Drawing.Color.WhiteSmoke
    Else
      Me.BackColor = System.Drawing.SystemColors.Control
    End If
    LabelFormula.Text = ""
    WinUtility.SetGridFace(m_Grid, True)
    WinUtility.SetGridFace(m_List, True)
    '初始化禁止排序
    m_Grid.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
    '绑定数据参考点一
    m_GridHelper = New GridDataHelper("FOUNDATION_GLJMATERIALCALTEMPLET", Resource.Items("FOUNDATION_GLJMATERIALCALTEMPLET", "|"c), "")
    m_CalSort = New GljMaterialCalTempletSort()
    m_List.DataSource = m_CalSort.MouduleTable
    ' Hides the first two data columns of the sort list: the id passed to GljMaterialCalTemplet
    ' and the formula shown in LabelFormula.
    m_List.Cols(m_List.Cols.Fixed).Visible = False
    m_List.Cols(m_List.Cols.Fixed + 1).Visible = False
    m_List.Cols(0).Width = 16
    ' With no fixed rows, row 0 is a data row, so the range check below accepts it.
    m_List.Rows.Fixed = 0
    m_List.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
    ' ListSelChange is called directly here because the RowColChange handler is attached only at
    ' the end of Load.
    If m_List.Row >= m_List.Rows.Fixed And m_List.Row < m_List.Rows.Count Then
      ListSelChange(Nothing, Nothing)
    Else
      m_Cal = New GljMaterialCalTemplet(-1)
      m_GridHelper.BeginBinding(m_Grid, m_Cal)
    End If
    m_Grid.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
    AddHandler m_List.RowColChange, AddressOf ListSelChange
    AddHandler Application.Idle, AddressOf UpdateSate
  End Sub

  Private Sub ListSelChange(ByVal sender As Object, ByVal e As EventArgs)
    '注意：更换模板必须先保存模板
    m_List.FinishEditing()
    ' Both grids finish editing before m_Cal is replaced, so edited values land in the old
    ' template's table rather than being lost with it.
    m_Grid.FinishEditing()
    If m_List.Row >= m_List.Rows.Fixed And m_List.Row < m_List.Rows.Count Then
      ' Data column 0 gives the template id and column 1 gives the formula.
      m_Cal = New GljMaterialCalTemplet(m_List.Rows(m_List.Row).Item(m_List.Cols.Fixed + 0))
      m_GridHelper.BeginBinding(m_Grid, m_Cal)
      LabelFormula.Text = m_List.Rows(m_List.Row).Item(m_List.Cols.Fixed + 1).ToString()
    Else
      m_Cal = New GljMaterialCalTemplet(-1)
      m_GridHelper.BeginBinding(m_Grid, m_Cal)
      LabelFormula.Text = ""
    End If
  End Sub

  Private Sub ButtonNewSort_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonNewSort.Click
    m_List.FinishEditing()
    m_Grid.FinishEditing()
    Dim STR As String = GetInput.GetInputString(Resource.Items("INPUT_CALSROT_CAPTION"), Resource.Items("INPUT_CALSORT_DESCRIPTION"), "")
    ' A blank or cancelled input adds nothing.
    If STR.Length > 0 Then
      Dim Row As DataRow = m_CalSort.GetNextEmptyRow
      ' The entered name goes to column 2; the other columns come from GetNextEmptyRow.
      Row.Item(2) = STR
      m_CalSort.MouduleTable.Rows.Add(Row)
      If Row.HasErrors Then ErrorUtility.ParseError(Row, m_CalSort, DataRowAction.Add, False)

    End If
  End Sub

  Private Sub ButtonFormula_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonFormula.Click
    '判断是否已经选中模板行
    If m_List.Row >= m_List.Rows.Fixed Then
      If m_List.Row >= m_List.Rows.Count Then Exit Sub
      '增加公式
      If m_FormuDlg Is Nothing Then m_FormuDlg = New FormulaEditDlg()
      ' The dialog is offered the item names from the grid and starts from the current formula. On
      ' OK, the formula is written to the label and to column 1 of the sort row, the same column
      ' ListSelChange reads.
      If m_FormuDlg.ShowDialog(GetItemNameList, LabelFormula.Text, False, False) = DialogResult.OK Then
        LabelFormula.Text = m_FormuDlg.Formula
        Dim Row As DataRow = CType(m_List.Rows(m_List.Row).DataSource, DataRowView).Row
        Row.Item(1) = m_FormuDlg.Formula
      End If
    End If

  End Sub

  Private Sub ButtonDeleteSort_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonDeleteSort.Click
    m_List.FinishEditing()
    m_Grid.FinishEditing()
    If m_List.Row >= m_List.Rows.Fixed And m_List.Row < m_List.Rows.Count Then
      If Resource.ShowOkCancel("SURE_DELETE") Then
        Dim DataRow As DataRow = CType(m_List.Rows(m_List.Row).DataSource, DataRowView).Row
        DataRow.Delete()
        If DataRow.HasErrors Then ErrorUtility.ParseError(DataRow, m_CalSort, DataRowAction.Delete, False)
        ' Rerunning the selection logic rebinds the grid and label to whatever row is now current,
        ' or to the empty template.
        ListSelChange(Nothing, Nothing)
      End If
    End If
  End Sub

  Private Sub ButtonNewCal_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonNewCal.Click
    '库返处理
    If m_Grid.Rows.Count - m_Grid.Rows.Fixed >= 8 Then
      Resource.ShowMessage("ERR_TOO_CALITEMS")
      Exit Sub
    End If
    '增加材料计算模板目录
    Dim STR As String = GetInput.GetInputString(Resource.Items("INPUT_CAL_CAPTION"), Resource.Items("INPUT_CAL_DESCRIPTION"), "")
    If STR.Length > 0 Then
      For i As Integer = 0 To STR.Length - 1
        ' Any digit rejects the whole name; spaces are then stripped. This matches
        ' m_Grid_ValidateEdit, which rejects spaces and digits in edits.
        If Char.IsDigit(STR.Chars(i)) Then Resource.ShowMessage("INPUT_DISABLE_NUM") : Exit Sub
      Next
      STR = STR.Replace(" ", "")
      Dim DataRow As DataRow = m_Cal.GetNextEmptyRow

      ' Column 0 gets the current item count, so the first item gets 0 and the second gets 1.
      DataRow.Item(0) = m_Grid.Rows.Count - m_Grid.Rows.Fixed
      DataRow.Item(1) = STR
      m_Cal.MouduleTable.Rows.Add(DataRow)
      If DataRow.HasErrors Then ErrorUtility.ParseError(DataRow, m_Cal, DataRowAction.Add, False)
    End If
  End Sub

  Private Sub ButtonDeleteCal_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonDeleteCal.Click
    '删除选中项
    m_List.FinishEditing()
    m_Grid.FinishEditing()

    If m_Grid.Row >= m_Grid.Rows.Fixed AndAlso m_Grid.Row < m_Grid.Rows.Count Then
      If Resource.ShowOkCancel("SURE_DELETE") Then
        Dim DataRow As DataRow = CType(m_Grid.Rows(m_Grid.Row).DataSource, DataRowView).Row
        DataRow.Delete()
        If DataRow.HasErrors Then
          ErrorUtility.ParseError(DataRow, m_Cal, DataRowAction.Delete, False)
        ElseIf m_Cal.MouduleTable.Rows.Count = 0 Then
          If LabelFormula.Text.Length > 0 Then
            LabelFormula.Text = ""
            m_List.Rows(m_List.Row).Item(m_List.Cols.Fixed + 1) = ""
          End If
        End If
      End If
    End If
  End Sub

  Private Sub UpdateSate(ByVal sender As Object, ByVal e As EventArgs)
    ' Item buttons need a selected sort, Delete needs a grid selection, and Formula needs at least
    ' one item row.
    If m_List.Selection.IsValid Then
      ButtonDeleteSort.Enabled = True
      ButtonNewCal.Enabled = True
      ButtonDeleteCal.Enabled = m_Grid.Selection.IsValid
      ButtonFormula.Enabled = m_Grid.Rows.Count > m_Grid.Rows.Fixed
    Else
      ButtonDeleteSort.Enabled = False
      ButtonNewCal.Enabled = False
      ButtonDeleteCal.Enabled = False
      ButtonFormula.Enabled = False
    End If
  End Sub

  Private Sub CalTemplDlg_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Closed
    ' Application.Idle is a shared event, so the handler must be removed or the closed form would
    ' keep being called.
    RemoveHandler Application.Idle, AddressOf UpdateSate
  End Sub

  ''' <summary>
  ''' Collects distinct non-empty names from data column 1 in row order; for example, rows "A", "",
  ''' "A", "B" give A, B.
  ''' </summary>
  Private Function GetItemNameList() As Collections.Specialized.StringCollection
    Dim List As New Collections.Specialized.StringCollection
    Dim Col As Integer = 1 + m_Grid.Cols.Fixed
    Dim Str As String
    For i As Integer = m_Grid.Rows.Fixed To m_Grid.Rows.Count - 1
      Str = DirectCast(m_Grid(i, Col), String)
      If Str.Length > 0 And Not List.Contains(Str) Then List.Add(Str)
    Next
    Return List
  End Function

  Private Sub m_Grid_ValidateEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.ValidateEditEventArgs) Handles m_Grid.ValidateEdit
    ' Only the name column is checked; a space or digit anywhere in the editor text cancels the
    ' edit.
    If e.Col = m_Grid.Cols.Fixed + 1 Then
      For i As Integer = 0 To m_Grid.Editor.Text.Length - 1
        If m_Grid.Editor.Text.Chars(i) = " "c OrElse Char.IsDigit(m_Grid.Editor.Text.Chars(i)) Then
          e.Cancel = True
        End If
      Next
    End If
  End Sub
End Class
