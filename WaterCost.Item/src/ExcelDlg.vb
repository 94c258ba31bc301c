Imports System.Data.SqlClient
Imports System.Xml
Imports WaterCost.Module
Imports WaterCost.Win

''' <summary>
''' Imports a bill list from a sheet of an Excel XML workbook (XML Spreadsheet 2003, as the grids
''' export). The row above the first data row holds the column titles (ProjTableSort.ExcelCols
''' names: 编号, 名称, 单位, 数量, 单价, 合计…). The rows become top-level items of a new list, or
''' of the selected one; the workbook and the rows used are kept with the list and shown again
''' next time. _selID is the list imported into, Nothing when nothing was imported.
''' </summary>
Public Class ExcelDlg
    Inherits WaterCost.Win.InheritsForms

    ''' <summary>
    ''' The XML Spreadsheet 2003 namespace; every element and attribute lookup uses it, so a
    ''' workbook in another namespace yields no sheets and OpenBook throws.
    ''' </summary>
    Private Const SS As String = "urn:schemas-microsoft-com:office:spreadsheet"

    Public _selID As Object

    ''' <summary>
    ''' Nothing means there is no list to append to, so the import creates one.
    ''' </summary>
    Private m_Sel As PPriceCtr.CListSort
    Private m_Sorts As ProjTableSort
    Private m_List As ProjTable
    Private m_Book() As Byte
    ''' <summary>
    ''' One entry per worksheet in combo order; each row is an array of cell texts, empty for a
    ''' skipped row.
    ''' </summary>
    Private m_Sheets As New Generic.List(Of Generic.List(Of String()))
    Private m_Cols As ProjTableSort.ExcelCols

    Public Sub New(ByVal sel As PPriceCtr.CListSort, ByVal sorts As ProjTableSort, ByVal list As ProjTable)
        MyBase.New()
        InitializeComponent()
        m_Sel = sel
        m_Sorts = sorts
        m_List = list
        WinUtility.SetGridFace(m_Grid, False)
        m_Grid.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        CheckBoxNew.Enabled = sel IsNot Nothing
        ' Without a selection the box stays checked but disabled, and no kept workbook is loaded.
        If sel Is Nothing Then Return
        CheckBoxNew.Text = "新建清单（不选则追加到""" & sel.Name & """）"
        Dim stored As ProjTableSort.ExcelCols
        Dim book() As Byte = sorts.GetExcel(sel.SortId, stored)
        If book Is Nothing Then Return
        OpenBook(book, sel.Name)
        ' Stored rows are applied only within the current sheet's range, keeping Value inside its
        ' bounds; begin is set first because end is checked against it. Stored 5 to 40 on a 30-row
        ' sheet gives 5 to 30.
        If stored.RowBegin > 0 AndAlso stored.RowBegin <= NumEnd.Maximum Then NumBegin.Value = stored.RowBegin
        If stored.RowEnd >= NumBegin.Value AndAlso stored.RowEnd <= NumEnd.Maximum Then NumEnd.Value = stored.RowEnd
    End Sub

    Private Sub ButtonOpen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOpen.Click
        Dim dlg As New OpenFileDialog
        dlg.Filter = "Excel XML 表格 (*.xml)|*.xml|所有文件 (*.*)|*.*"
        If dlg.ShowDialog(Me) <> DialogResult.OK Then Return
        Try
            OpenBook(IO.File.ReadAllBytes(dlg.FileName), IO.Path.GetFileNameWithoutExtension(dlg.FileName))
        Catch ex As Exception When TypeOf ex Is XmlException OrElse TypeOf ex Is IO.IOException
            MessageBox.Show(ex.Message, Resource.Items("KEY_CAPTION_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reads every worksheet into rows of cell texts, honouring ss:Index and ss:MergeAcross.
    ''' </summary>
    Private Sub OpenBook(ByVal book() As Byte, ByVal name As String)
        Dim doc As New XmlDocument
        ' Loading comes before clearing, so a file that is not XML fails with the previous
        ' workbook still shown.
        doc.Load(New IO.MemoryStream(book))
        m_Sheets.Clear()
        ComboBoxSheet.Items.Clear()
        For Each sheet As XmlElement In doc.GetElementsByTagName("Worksheet", SS)
            Dim rows As New Generic.List(Of String())
            For Each rowElement As XmlElement In sheet.GetElementsByTagName("Row", SS)
                Dim index As Integer
                ' ss:Index is the 1-based row number; skipped rows are filled with empty arrays so
                ' position + 1 stays the sheet row: after rows 1 and 2, Index 5 adds two empty
                ' rows and lands at position 4.
                If Integer.TryParse(rowElement.GetAttribute("Index", SS), index) Then
                    While rows.Count < index - 1
                        rows.Add(New String() {})
                    End While
                End If
                Dim cells As New Generic.List(Of String)
                For Each cell As XmlElement In rowElement.GetElementsByTagName("Cell", SS)
                    ' Cells are padded the same way, so a cell's position is its 0-based column.
                    If Integer.TryParse(cell.GetAttribute("Index", SS), index) Then
                        While cells.Count < index - 1
                            cells.Add("")
                        End While
                    End If
                    Dim data As XmlNodeList = cell.GetElementsByTagName("Data", SS)
                    cells.Add(If(data.Count > 0, data(0).InnerText, ""))
                    ' MergeAcross n adds n empty cells so the next cell keeps its column: a cell
                    ' in B merged across 2 fills C and D.
                    If Integer.TryParse(cell.GetAttribute("MergeAcross", SS), index) Then cells.AddRange(System.Linq.Enumerable.Repeat("", index))
                Next
                rows.Add(cells.ToArray)
            Next
            m_Sheets.Add(rows)
            ComboBoxSheet.Items.Add(sheet.GetAttribute("Name", SS))
        Next
        If m_Sheets.Count = 0 Then Throw New XmlException("文件中没有工作表。")
        ' Kept only once the workbook has parsed and has a sheet.
        m_Book = book
        TextBoxName.Text = name
        ComboBoxSheet.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Shows the sheet (rows numbered from 1, columns A, B…) and takes the first row with a 名称
    ''' title as the title row.
    ''' </summary>
    Private Sub ComboBoxSheet_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBoxSheet.SelectedIndexChanged
        Dim rows As Generic.List(Of String()) = m_Sheets(ComboBoxSheet.SelectedIndex)
        Dim width As Integer = 0
        For Each cells As String() In rows
            width = Math.Max(width, cells.Length)
        Next
        m_Grid.Redraw = False
        ' One extra row for the column letters and one extra column for row numbers, so grid row r
        ' + 1 shows sheet row r + 1.
        m_Grid.Rows.Count = rows.Count + 1
        m_Grid.Cols.Count = width + 1
        Dim title As Integer = 0
        For r As Integer = 0 To rows.Count - 1
            m_Grid(r + 1, 0) = r + 1
            For c As Integer = 0 To rows(r).Length - 1
                m_Grid(r + 1, c + 1) = rows(r)(c)
                ' title is the 1-based sheet row of the first cell reading 名称, 0 when there is
                ' none.
                If title = 0 AndAlso rows(r)(c).Trim = "名称" Then title = r + 1
            Next
        Next
        For c As Integer = 1 To width
            ' Past column 26 two letters are used: for column 28, 27 \ 26 = 1 gives A and 27 Mod
            ' 26 = 1 gives B, so AB.
            m_Grid(0, c) = If(c > 26, ChrW(64 + (c - 1) \ 26), "") & ChrW(65 + (c - 1) Mod 26)
        Next
        m_Grid.AutoSizeCols()
        m_Grid.Redraw = True
        ' At least 1 so an empty sheet stays within the controls' Minimum of 1; the maxima are set
        ' before the values so these fit.
        NumBegin.Maximum = Math.Max(1, rows.Count)
        NumEnd.Maximum = NumBegin.Maximum
        ' Data starts below the title row: a title on row 3 gives 4; with no title row it gives 1,
        ' which ReadTitles rejects.
        NumBegin.Value = Math.Min(title + 1, NumBegin.Maximum)
        NumEnd.Value = NumEnd.Maximum
    End Sub

    ''' <summary>
    ''' The columns named in the title row (the row above the first data row); False when there is
    ''' no 名称 column.
    ''' </summary>
    Private Function ReadTitles(ByVal rows As Generic.List(Of String())) As Boolean
        m_Cols.Reset()
        ' The three extra totals are set to -1 (no column) here, so without their titles Total
        ' computes price × amount.
        m_Cols.ColFixtureTotal = -1
        m_Cols.ColDriveTotal = -1
        m_Cols.ColOtherTotal = -1
        m_Cols.RowBegin = CInt(NumBegin.Value)
        m_Cols.RowEnd = CInt(NumEnd.Value)
        If m_Cols.RowBegin < 2 Then Return False
        ' RowBegin is 1-based, so the row above it is at position RowBegin - 2: begin 4 reads
        ' position 2, sheet row 3.
        Dim titles() As String = rows(m_Cols.RowBegin - 2)
        For c As Integer = 0 To titles.Length - 1
            m_Cols.SetColIndex(titles(c).Trim, c)
        Next
        Return m_Cols.ColName >= 0
    End Function

    Private Shared Function CellText(ByVal cells() As String, ByVal col As Integer) As String
        ' An index of -1 (title not found) or past a short row reads as empty, so missing columns
        ' import as empty text or 0.
        If col < 0 OrElse col >= cells.Length Then Return ""
        Return cells(col).Trim
    End Function

    Private Shared Function Number(ByVal cells() As String, ByVal col As Integer) As Decimal
        Dim value As Decimal
        ' Text that does not parse as a decimal in the current culture gives 0.
        Decimal.TryParse(CellText(cells, col), value)
        Return value
    End Function

    ''' <summary>
    ''' The sheet's total, else price × amount.
    ''' </summary>
    Private Shared Function Total(ByVal cells() As String, ByVal col As Integer, ByVal price As Object, ByVal amount As Object) As Decimal
        If CellText(cells, col).Length > 0 Then Return Number(cells, col)
        ' A blank or missing total is price × amount rounded to 2 places, e.g. 3.333 × 3 gives
        ' 10.00; a non-numeric total cell gives 0, not the product.
        Return Math.Round(CDec(price) * CDec(amount), 2)
    End Function

    Private Sub ButtonImport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonImport.Click
        If m_Book Is Nothing Then Return
        Dim rows As Generic.List(Of String()) = m_Sheets(ComboBoxSheet.SelectedIndex)
        If NumEnd.Value < NumBegin.Value OrElse Not ReadTitles(rows) Then
            MessageBox.Show("起始行的上一行应为标题行，且其中有""名称""列。", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Dim isNew As Boolean = m_Sel Is Nothing OrElse CheckBoxNew.Checked
        If isNew AndAlso TextBoxName.Text.Trim.Length = 0 Then
            MessageBox.Show("请输入清单名称！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Dim sortId As Integer = 0, treeCode As Integer = 1, count As Integer = 0
        If Not isNew Then
            sortId = m_Sel.SortId
            ' Appended lines are numbered from the value GetMaxOneLevel returns for the list, at
            ' least 1.
            treeCode = Math.Max(1, ProjTable.GetMaxOneLevel(m_Sorts.Connection, sortId))
        End If

        Cursor = Cursors.WaitCursor
        ' The new list, all lines and the kept workbook share one transaction, so a failure leaves
        ' none of them.
        Dim tr As SqlTransaction = m_Sorts.Connection.BeginTransaction
        Try
            If isNew Then
                Dim sort As DataRow = m_Sorts.GetNextEmptyRow
                sort(ProjTableSort.ColSortName) = TextBoxName.Text.Trim
                sort(ProjTableSort.ColIsFixture) = m_Cols.ColFixturePrice >= 0
                sort(ProjTableSort.ColIsDrive) = m_Cols.ColDrivePrice >= 0
                sort(ProjTableSort.ColIsOther) = m_Cols.ColOtherPrice >= 0
                sort(ProjTableSort.ColIsTypeName) = m_Cols.ColTypeName >= 0
                If Not m_Sorts.TInsertRow(sort, tr) Then Throw New DataException("清单组未能建立。")
                ' The new list's id is read back from the row after TInsertRow and used for every
                ' line.
                sortId = CInt(sort(ProjTableSort.ColSortID))
            End If
            For r As Integer = m_Cols.RowBegin - 1 To m_Cols.RowEnd - 1
                Dim cells() As String = rows(r)
                ' Rows with neither name nor code are skipped and not counted, so tree codes stay
                ' consecutive.
                If CellText(cells, m_Cols.ColName).Length = 0 AndAlso CellText(cells, m_Cols.ColCode).Length = 0 Then Continue For
                Dim line As DataRow = m_List.GetNextEmptyRow
                ' Four-digit tree codes: starting at 1, the twelfth imported line gets 0012.
                line(ProjTable.ColTreeCode) = (treeCode + count).ToString("0000")
                line(ProjTable.ColCode) = CellText(cells, m_Cols.ColCode)
                line(ProjTable.ColItemCode) = CellText(cells, m_Cols.ColItemCode)
                line(ProjTable.ColName) = CellText(cells, m_Cols.ColName)
                line(ProjTable.ColUnit) = CellText(cells, m_Cols.ColUnit)
                line(ProjTable.ColTypeName) = CellText(cells, m_Cols.ColTypeName)
                line(ProjTable.ColMemo) = CellText(cells, m_Cols.ColMemo)
                line(ProjTable.ColMainTechCode) = CellText(cells, m_Cols.ColMainTechCode)
                line(ProjTable.ColAmount) = Number(cells, m_Cols.ColAmount)
                line(ProjTable.ColPrice) = Number(cells, m_Cols.ColPrice)
                line(ProjTable.ColFixturePrice) = Number(cells, m_Cols.ColFixturePrice)
                line(ProjTable.ColDrivePrice) = Number(cells, m_Cols.ColDrivePrice)
                line(ProjTable.ColOtherPrice) = Number(cells, m_Cols.ColOtherPrice)
                line(ProjTable.ColTotal) = Total(cells, m_Cols.ColSum, line(ProjTable.ColPrice), line(ProjTable.ColAmount))
                line(ProjTable.ColFixtureTotal) = Total(cells, m_Cols.ColFixtureTotal, line(ProjTable.ColFixturePrice), line(ProjTable.ColAmount))
                line(ProjTable.ColDriveTotal) = Total(cells, m_Cols.ColDriveTotal, line(ProjTable.ColDrivePrice), line(ProjTable.ColAmount))
                line(ProjTable.ColOtherTotal) = Total(cells, m_Cols.ColOtherTotal, line(ProjTable.ColOtherPrice), line(ProjTable.ColAmount))
                If Not ProjTable.TInsertRow(sortId, line, tr) Then Throw New DataException("第" & (r + 1) & "行未能导入。")
                count += 1
            Next
            ' Keeps the workbook and column settings with the list; the constructor reads them
            ' back through GetExcel.
            ProjTableSort.SetExcel(tr, sortId, m_Cols, m_Book)
            tr.Commit()
        Catch ex As Exception
            ' On any error nothing is kept and the dialog stays open.
            tr.Rollback()
            Cursor = Cursors.Default
            MessageBox.Show(ex.Message, Resource.Items("KEY_CAPTION_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try
        Cursor = Cursors.Default
        _selID = sortId
        MessageBox.Show("已导入" & count & "条清单。", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        DialogResult = DialogResult.OK
    End Sub

    Friend WithEvents ButtonOpen As System.Windows.Forms.Button
    Friend WithEvents ComboBoxSheet As System.Windows.Forms.ComboBox
    Friend WithEvents m_Grid As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents NumBegin As System.Windows.Forms.NumericUpDown
    Friend WithEvents NumEnd As System.Windows.Forms.NumericUpDown
    Friend WithEvents TextBoxName As System.Windows.Forms.TextBox
    Friend WithEvents CheckBoxNew As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonImport As System.Windows.Forms.Button
    Friend WithEvents ButtonClose As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ButtonOpen = New System.Windows.Forms.Button
        Me.ComboBoxSheet = New System.Windows.Forms.ComboBox
        Me.m_Grid = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.NumBegin = New System.Windows.Forms.NumericUpDown
        Me.NumEnd = New System.Windows.Forms.NumericUpDown
        Me.TextBoxName = New System.Windows.Forms.TextBox
        Me.CheckBoxNew = New System.Windows.Forms.CheckBox
        Me.ButtonImport = New System.Windows.Forms.Button
        Me.ButtonClose = New System.Windows.Forms.Button
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Dim bottom As System.Windows.Forms.AnchorStyles = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        Dim labels() As String = {"工作表", "起始行", "结束行", "清单名称"}
        Dim places() As Integer = {96, 10, 130, 250}
        For i As Integer = 0 To 3
            Dim label As New System.Windows.Forms.Label
            label.SetBounds(places(i), If(i = 0, 14, 413), 56, 16)
            If i > 0 Then label.Anchor = bottom
            label.Text = labels(i)
            Me.Controls.Add(label)
        Next
        Me.ButtonOpen.SetBounds(10, 9, 80, 25)
        Me.ButtonOpen.TabIndex = 0
        Me.ButtonOpen.Text = "打开(&F)..."
        Me.ComboBoxSheet.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxSheet.SetBounds(154, 11, 200, 21)
        Me.ComboBoxSheet.TabIndex = 1
        Me.m_Grid.SetBounds(10, 42, 700, 360)
        Me.m_Grid.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.m_Grid.TabIndex = 2
        Me.NumBegin.SetBounds(66, 410, 60, 21)
        Me.NumBegin.Anchor = bottom
        Me.NumBegin.Minimum = 1
        Me.NumBegin.TabIndex = 3
        Me.NumEnd.SetBounds(186, 410, 60, 21)
        Me.NumEnd.Anchor = bottom
        Me.NumEnd.Minimum = 1
        Me.NumEnd.TabIndex = 4
        Me.TextBoxName.SetBounds(308, 410, 200, 21)
        Me.TextBoxName.Anchor = bottom
        Me.TextBoxName.MaxLength = 120
        Me.TextBoxName.TabIndex = 5
        Me.CheckBoxNew.SetBounds(10, 440, 500, 20)
        Me.CheckBoxNew.Anchor = bottom
        Me.CheckBoxNew.Checked = True
        Me.CheckBoxNew.TabIndex = 6
        Me.CheckBoxNew.Text = "新建清单"
        Me.ButtonImport.SetBounds(544, 436, 80, 25)
        Me.ButtonImport.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.ButtonImport.TabIndex = 7
        Me.ButtonImport.Text = "导入(&I)"
        Me.ButtonClose.SetBounds(630, 436, 80, 25)
        Me.ButtonClose.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonClose.TabIndex = 8
        Me.ButtonClose.Text = "关闭(&C)"
        Me.CancelButton = Me.ButtonClose
        Me.ClientSize = New System.Drawing.Size(720, 470)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.ButtonOpen, Me.ComboBoxSheet, Me.m_Grid, Me.NumBegin, Me.NumEnd, _
            Me.TextBoxName, Me.CheckBoxNew, Me.ButtonImport, Me.ButtonClose})
        Me.Name = "ExcelDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "从Excel导入清单"
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub
End Class
