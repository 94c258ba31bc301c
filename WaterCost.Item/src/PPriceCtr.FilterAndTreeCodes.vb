' Handles the price-list page's grid interactions: picking an item code into the list grid,
' showing a popup for price cells, filtering list rows by text, and rebuilding or swapping the
' list's code columns. For the tree rebuild, the list's code column is copied into m_GridListCopy.
' SetTreeCode then derives a level for each row and builds a hierarchical code of 4-digit
' segments, which is written back into the DataRows bound to m_GridList before XRefresh reloads
' the page. The list grid's rows carry their DataRow in UserData, and both the item-code pick and
' the write-back rely on this.
Imports WaterCost.Module

Partial Public Class PPriceCtr
  Inherits System.Windows.Forms.UserControl
  Implements IPageControls

  ''' <summary>
  ''' Only a non-fixed row is copied, into both the visible cells and the DataRow behind the list
  ''' row, so grid and data agree; editing then resumes and the picker hides even when a header was
  ''' clicked.
  ''' </summary>
  Private Sub m_GridItemCode_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_GridItemCode.DoubleClick
    If m_GridItemCode.Row >= m_GridItemCode.Rows.Fixed AndAlso m_GridItemCode.Row < m_GridItemCode.Rows.Count Then
      m_GridList.Item(m_GridList.Row, m_GridList.Cols.Fixed + 4) = CStr(m_GridItemCode.Item(m_GridItemCode.Row, "项目名称"))
      m_GridList.Item(m_GridList.Row, m_GridList.Cols.Fixed + 3) = CStr(m_GridItemCode.Item(m_GridItemCode.Row, "项目编号"))
      Dim dr As DataRow = m_GridList.Rows(m_GridList.Row).UserData
      dr.BeginEdit()
      dr.Item(4) = CStr(m_GridItemCode.Item(m_GridItemCode.Row, "项目名称"))
      dr.Item(3) = CStr(m_GridItemCode.Item(m_GridItemCode.Row, "项目编号"))
      dr.EndEdit()
    End If

    m_GridList.StartEditing(m_GridList.Row, m_GridList.Col)
    m_GridItemCode.Visible = False
  End Sub


#Region "IPageControl 接口"
  Public Sub XBeforeAction(ByVal type As XActionTypeEnum) Implements IPageControls.XBeforeAction

  End Sub
  ''' <summary>
  ''' Points the list data at the given sort id, reloads it and rebinds the list grid through the
  ''' helper.
  ''' </summary>
  Private Sub LoadListBeforeTree(ByVal id As Object)
    Dim ownerid As Object = -1
    ownerid = id
    m_DataList.SortId = ownerid
    m_DataList.ReLoad()
    m_HelperList.BeginBinding(m_GridList, m_DataList)
  End Sub
#End Region

#Region " Owner Draw "
  Private Sub m_GridPrice_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs) Handles m_GridPrice.OwnerDrawCell

  End Sub

  ''' <summary>
  ''' Only columns Fixed+5 and Fixed+6 of data rows whose cell range carries a UserData string open
  ''' a popup; it opens at the cell's top-left corner, converted from grid client coordinates to the
  ''' screen.
  ''' </summary>
  Private Sub m_GridPrice_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_GridPrice.Click
    If m_GridPrice.Row >= m_GridPrice.Rows.Fixed AndAlso m_GridPrice.Row < m_GridPrice.Rows.Count AndAlso _
       (m_GridPrice.Col = m_GridPrice.Cols.Fixed + 5 Or m_GridPrice.Col = m_GridPrice.Cols.Fixed + 6) Then
      Dim rng As C1.Win.C1FlexGrid.CellRange = m_GridPrice.GetCellRange(m_GridPrice.Row, m_GridPrice.Col)
      If rng.UserData Is Nothing Then Return
      Dim locate As System.Drawing.Point = m_GridPrice.RectangleToScreen( _
          m_GridPrice.GetCellRect(m_GridPrice.Row, m_GridPrice.Col)).Location
      Dim sCon As String = rng.UserData
      Dim lblForm As New Win.DropForm(locate, sCon)
      lblForm.Show()
    End If

  End Sub
#End Region

#Region " 过滤 "
  ''' <summary>
  ''' Refreshes only when the checkbox differs from the price data's current Smallorder setting.
  ''' </summary>
  Private Sub CheckBoxSmallorder_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxSmallorder.CheckedChanged
    If m_DataPrice.Smallorder = CheckBoxSmallorder.Checked Then
      Return
    Else
      XRefresh()
    End If
    Return
  End Sub
  ''' <summary>
  ''' With b true, a row stays visible if the filter text occurs, case-sensitively, in column
  ''' Fixed+4, +3, +2 or +6; an empty filter keeps every row, since IndexOf("") returns 0. With b
  ''' false all rows are shown.
  ''' </summary>
  Private Sub FiltRows(ByVal b As Boolean)
    If (m_GridList.Rows.Count >= 1) Then '只针对价表
      Dim sValue As String = TextBoxFilter.Text
      For i As Integer = m_GridList.Rows.Fixed To m_GridList.Rows.Count - 1
        m_GridList.Rows(i).Visible = True
        If b Then
          Dim strDrimens As String = Convert.ToString(m_GridList.Rows(i).Item(m_GridList.Cols.Fixed + 4))
          Dim strMove As String = Convert.ToString(m_GridList.Rows(i).Item(m_GridList.Cols.Fixed + 3))
          Dim strNorm As String = Convert.ToString(m_GridList.Rows(i).Item(m_GridList.Cols.Fixed + 2))  '规格型号
          Dim strDrive As String = Convert.ToString(m_GridList.Rows(i).Item(m_GridList.Cols.Fixed + 6))    '驱动方式

          If ((strDrimens.IndexOf(sValue) < 0) And (strMove.IndexOf(sValue) < 0) And (strNorm.IndexOf(sValue) < 0) And (strDrive.IndexOf(sValue) < 0)) Then
            m_GridList.Rows(i).Visible = False
          End If
        Else
          m_GridList.Rows(i).Visible = True
        End If
      Next
    End If

  End Sub
  ''' <summary>
  ''' Typing reruns the filter too, but has no visible effect while the box is unticked.
  ''' </summary>
  Private Sub CkbboxFilter_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CkbboxFilter.CheckedChanged, TextBoxFilter.TextChanged
    '过滤行
    FiltRows(CkbboxFilter.Checked)
  End Sub

  Private Sub btnSetTree_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetTree.Click
    If MessageBox.Show("是否确定将当前清单组按照编号列自动生成树结构?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Information) <> DialogResult.Yes Then Return


    ' The copy grid gets the same row count so indexes match; row 0 is skipped as header, and the
    ' code text goes into column 1, which SetTreeCode(0, 1) reads.
    Dim lCount As Integer = m_GridList.Rows.Count
    m_GridListCopy.Rows.Count = lCount
    For i As Integer = 1 To lCount - 1
      m_GridListCopy.Rows(i)(1) = m_GridList.Item(i, m_GridList.Cols.Fixed + 2)
    Next
    SetTreeCode(0, 1)
    ' Write-back starts at row 2, so row 1 keeps its stored tree code. The rows are taken first:
    ' the grid's view is sorted by the tree code, so each write moves rows.
    Dim rows As DataRow() = Enumerable.Range(0, lCount).Select(Function(r) TryCast(m_GridList.Rows(r).UserData, DataRow)).ToArray()
    For irow As Integer = 2 To m_GridListCopy.Rows.Count - 1
      Dim dr As DataRow = rows(irow)
      ' Takes the code SetTreeCode left in the copy row's UserData; AcceptChanges leaves the
      ' DataRow Unchanged.
      dr.Item(1) = m_GridListCopy.Rows(irow).UserData
      dr.AcceptChanges()
    Next
    XRefresh()
  End Sub

  ''' <summary>
  ''' First pass turns each row's code into a nesting level in ctlCode; second pass turns levels
  ''' into codes stored in each copy row's UserData.
  ''' </summary>
  Private Sub SetTreeCode(ByVal codeBase As Integer, ByVal CodeCol As Integer)
    Dim j As Integer
    Dim ctlCode As Integer() = New Integer(m_GridListCopy.Rows.Count - 1) {}
    Dim strCode As String
    Dim kCode As Integer
    Dim spR As New System.Text.RegularExpressions.Regex(CodeSplic)
    Dim saItemCode As String()
    Dim bBrotherCode As Boolean
    ' Level is the number of CodeSplic segments. A code starting with a separator is one deeper
    ' than the row before, and consecutive such rows share that level. From row 3 on, levels below
    ' row 2's are raised to it, because ctlCode(2) is still 0 while rows 1 and 2 are processed. A
    ' null code leaves level 0.
    For j = 1 To m_GridListCopy.Rows.Count - 1
      m_GridListCopy.Rows(j).UserData = Nothing

      strCode = m_GridListCopy.GetDataDisplay(j, CodeCol)
      If strCode Is Nothing Then Continue For
      saItemCode = spR.Split(strCode.Trim)
      If saItemCode Is Nothing Then
        Continue For
      ElseIf saItemCode.Length > 1 AndAlso (saItemCode(0) Is Nothing OrElse saItemCode(0).Length = 0) Then
        If bBrotherCode Then
          ctlCode(j) = ctlCode(j - 1)
        Else
          ctlCode(j) = ctlCode(j - 1) + 1
          bBrotherCode = True
        End If
      Else
        bBrotherCode = False
        If ctlCode.Length > 2 AndAlso saItemCode.Length < ctlCode(2) Then
          ctlCode(j) = ctlCode(2)
        Else
          ctlCode(j) = saItemCode.Length
        End If
      End If
    Next

    Dim iCodeCount As Integer
    ' Row 1 is "0001", or codeBase padded to four digits; iCodeCount is the next free top-level
    ' number.
    If codeBase > 0 Then
      iCodeCount = codeBase + 1
      m_GridListCopy.Rows(1).UserData = codeBase.ToString("0###")
    Else
      iCodeCount = 2
      m_GridListCopy.Rows(1).UserData = "0001"

    End If

    ' Deeper than the previous row appends "0001", a single segment even if the level jumps by
    ' more. Equal increments the last segment. Shallower increments the nearest earlier row at the
    ' same level, or starts a new top-level code if none is found down to row 1. For example,
    ' levels 1,2,2,1 give 0001, 00010001, 00010002, 0002.
    For i As Integer = 2 To m_GridListCopy.Rows.Count - 1
      strCode = Convert.ToString(m_GridListCopy.Rows(i - 1).UserData)
      If ctlCode(i) > ctlCode(i - 1) Then
        strCode &= "0001"
      ElseIf ctlCode(i) = ctlCode(i - 1) Then
        Dim str As String = strCode.Substring(0, strCode.Length - 4)
        kCode = Integer.Parse(strCode.Substring(strCode.Length - 4, 4)) + 1
        strCode = str & kCode.ToString("0###")
      Else
        For j = i - 1 To 1 Step -1
          If ctlCode(j) = ctlCode(i) Then
            strCode = Convert.ToString(m_GridListCopy.Rows(j).UserData)
            Dim str As String = strCode.Substring(0, strCode.Length - 4)
            kCode = Integer.Parse(strCode.Substring(strCode.Length - 4, 4)) + 1
            strCode = str & kCode.ToString("0###")
            Exit For
          ElseIf j = 1 Then
            strCode = iCodeCount.ToString("0###")
            Exit For
          End If
        Next
      End If
      m_GridListCopy.Rows(i).UserData = strCode
      ' A 4-character code is top level, so the counter moves on past it.
      If strCode.Length = 4 Then
        iCodeCount += 1
      End If
    Next

  End Sub

  Private Sub BtnChangePostion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnChangePostion.Click
    If MessageBox.Show("是否确定将当前清单组的编号列与项目编号列调换位置?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Information) <> DialogResult.Yes Then Return
    If COMBO_LIST.SelectedItem IsNot Nothing Then
      Dim selected As CListSort = COMBO_LIST.SelectedItem
      ' The right-hand sides read pre-update values, so Code and itemcode swap without a temporary
      ' column, for every row with the selected group's SortID.
      Dim sSql As String = String.Format(" update ProjTable set Code=itemcode,itemcode=code    where SortID={0}  ", selected.SortId)
      SqlHelper.ExecuteNonQuery(m_Parent.TheItem.Connection, CommandType.Text, sSql)
      XRefresh()
    End If


  End Sub

  ''' <summary>
  ''' Exposes a list-group DataRow by column position; Convert throws on DBNull there, and ToString
  ''' gives the name for combo display.
  ''' </summary>
  Public Class CListSort
    Private _row As DataRow
    Public Sub New(ByVal row As DataRow)
      _row = row
    End Sub
    Public ReadOnly Property AllowEdit() As Boolean
      Get
        Return Convert.ToBoolean(_row(0))
      End Get
    End Property
    Public ReadOnly Property Row() As DataRow
      Get
        Return _row
      End Get
    End Property
    Public ReadOnly Property Name() As String
      Get
        Return Convert.ToString(_row(4))
      End Get
    End Property
    Public ReadOnly Property SortId() As Integer
      Get
        Return Convert.ToInt32(_row(1))
      End Get
    End Property
    Public ReadOnly Property IsFixture() As Boolean
      Get
        Return Convert.ToBoolean(_row(6))
      End Get
    End Property
    Public ReadOnly Property IsDrive() As Boolean
      Get
        Return Convert.ToBoolean(_row(8))
      End Get
    End Property
    Public ReadOnly Property IsOther() As Boolean
      Get
        Return Convert.ToBoolean(_row(10))
      End Get
    End Property
    Public ReadOnly Property IsTypeName() As Boolean
      Get
        Return Convert.ToBoolean(_row(12))
      End Get
    End Property

    Public Overrides Function ToString() As String
      Return Convert.ToString(_row(4))
    End Function
  End Class

  ''' <summary>
  ''' Pairs a tree code with a display name; ToString yields the name.
  ''' </summary>
  Private Class RationSortItem
    Private _treeCode As String
    Public ReadOnly Property TreeCode() As String
      Get
        Return _treeCode
      End Get
    End Property
    Private _name As String
    Public Sub New(ByVal treeCode As String, ByVal name As String)
      _treeCode = treeCode
      _name = name
    End Sub

    Public Overrides Function ToString() As String
      Return _name
    End Function
  End Class

#End Region

End Class
