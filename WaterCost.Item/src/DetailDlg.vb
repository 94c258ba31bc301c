Imports System.Data.SqlClient
Imports C1.Win.C1FlexGrid
Imports WaterCost.Module
Imports WaterCost.Win

''' <summary>
''' Picks resources (人材机) from the project's lists: labour, material, machine, mix ratio and
''' semi-price (only semi-prices with isSemi). To add (isReplace False), the picked rows become new
''' lines of the helper's detail table. To replace, one row is picked: OK stands for the current
''' line, Yes ("全部替换") for all lines with its code; Replace* hold the pick, ReplaceType being its
''' GljSort. The line replaced is the given code, else the current row of the helper's grid or of
''' the given grid (code in column 1). With a transaction the lists are read inside it.
''' </summary>
Public Class DetailDlg
    Inherits WaterCost.Win.InheritsForms

    ''' <summary>
    ''' A kind's index here equals its Kind value in ListSql, so the combo's SelectedIndex serves
    ''' directly as the filter value.
    ''' </summary>
    Private Shared ReadOnly Kinds() As String = {"人工", "材料", "机械", "配合比", "中间单价"}
    ' The GljSort (ItemDataItemFeeType) of each kind.
    Private Shared ReadOnly Sorts() As Integer = {1, 2, 4, 2, 16}
    ''' <summary>
    ''' Column positions 0 Kind, 1 code, 2 name, 3 unit, 4 price, 5 limit price are what m_Pick,
    ''' AddLines and the hidden grid columns use by number; UNION ALL keeps a code found in two
    ''' lists twice.
    ''' </summary>
    Private Const ListSql As String = _
        "SELECT 0 AS Kind, ManualCode AS 代号, Name AS 名称, Unit AS 单位, Price AS 预算单价, LimitPrice FROM dbo.PriceManual UNION ALL " & _
        "SELECT 1, MaterialCode, Name, Unit, Price, LimitPrice FROM dbo.PriceMaterial UNION ALL " & _
        "SELECT 2, MachineCode, Name, Unit, Price, LimitPrice FROM dbo.PriceMachine UNION ALL " & _
        "SELECT 3, AssortCode, Name, Unit, Price, LimitPrice FROM dbo.PriceAssort UNION ALL " & _
        "SELECT 4, PriceCode, Name, Unit, Price, LimitPrice FROM dbo.ProjSemiPrice"

    Private m_Helper As GridDataHelper
    Private m_IsReplace As Boolean
    Private m_IsSemi As Boolean
    Private m_Table As DataTable
    ''' <summary>
    ''' Set only when a replace pick closes the dialog, so the Replace* properties hold only after
    ''' OK or Yes.
    ''' </summary>
    Private m_Pick As DataRow

    Public Sub New(ByVal item As ItemModule, ByVal helper As GridDataHelper, ByVal isReplace As Boolean, ByVal tr As SqlTransaction, _
            ByVal code As String, ByVal isSemi As Boolean, ByVal grid As C1FlexGrid)
        MyBase.New()
        InitializeComponent()
        m_Helper = helper
        m_IsReplace = isReplace
        m_IsSemi = isSemi
        If tr Is Nothing Then
            m_Table = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, ListSql).Tables(0)
        Else
            m_Table = SqlHelper.ExecuteDataset(tr, CommandType.Text, ListSql).Tables(0)
        End If
        m_Table.DefaultView.Sort = "代号"
        WinUtility.SetGridFace(m_Grid, False)
        ' Replacing takes one row; adding may take a range.
        m_Grid.SelectionMode = If(isReplace, SelectionModeEnum.Row, SelectionModeEnum.RowRange)
        m_Grid.DataSource = m_Table.DefaultView
        ' Grid columns past the fixed one follow ListSql, so Fixed is Kind and Fixed + 5 the limit
        ' price.
        m_Grid.Cols(m_Grid.Cols.Fixed).Visible = False
        m_Grid.Cols(m_Grid.Cols.Fixed + 5).Visible = False
        m_Grid.Cols(m_Grid.Cols.Fixed + 2).Width = 240
        m_Grid.Cols(0).Width = 16
        ' 全部替换 is offered only for a replace made without a transaction.
        ButtonAll.Visible = isReplace AndAlso tr Is Nothing
        Text = If(isReplace, "替换人材机", "添加人材机")
        ComboBoxKind.Items.AddRange(If(isSemi, New String() {Kinds(4)}, Kinds))

        If isReplace AndAlso String.IsNullOrEmpty(code) Then code = CurrentCode(helper, grid)
        code = If(code, "")
        ' Quotes are doubled for the Select literal: A'1 becomes 'A''1'.
        Dim found() As DataRow = m_Table.Select("代号 = '" & code.Replace("'", "''") & "'")
        ' Replacing opens on the old code's kind, e.g. 2 (机械) for a code from PriceMachine;
        ' otherwise, and with isSemi's single item, index 0. Changing SelectedIndex from -1 runs
        ' Filter, so the grid is already narrowed before FindRow below.
        ComboBoxKind.SelectedIndex = If(found.Length > 0 AndAlso isReplace AndAlso Not isSemi, CInt(found(0)(0)), 0)
        If Not isReplace Then Return
        LabelOld.Text = "原：" & code & If(found.Length > 0, "  " & found(0)(2).ToString & "  " & found(0)(3).ToString, "")
        ' Looks for a full, case-insensitive match in the code column of the filtered view, so the
        ' old line is preselected only when its kind is the one shown.
        Dim r As Integer = m_Grid.FindRow(code, m_Grid.Rows.Fixed, m_Grid.Cols.Fixed + 1, False, True, False)
        If r >= m_Grid.Rows.Fixed Then m_Grid.Row = r
    End Sub

    Public ReadOnly Property ReplaceCode() As Object
        Get
            Return m_Pick(1)
        End Get
    End Property

    Public ReadOnly Property ReplaceName() As Object
        Get
            Return m_Pick(2)
        End Get
    End Property

    Public ReadOnly Property ReplaceUnit() As Object
        Get
            Return m_Pick(3)
        End Get
    End Property

    Public ReadOnly Property ReplaceType() As Object
        Get
            ' Maps the pick's Kind through Sorts: a mix-ratio pick (Kind 3) gives 2, as a material
            ' does.
            Return Sorts(CInt(m_Pick(0)))
        End Get
    End Property

    ''' <summary>
    ''' The code of the current row of the helper's grid, or of column 1 of the given grid.
    ''' </summary>
    Private Shared Function CurrentCode(ByVal helper As GridDataHelper, ByVal grid As C1FlexGrid) As String
        ' The helper's grid is used when it has a loaded table and a current data row; the given
        ' grid only otherwise.
        If helper IsNot Nothing AndAlso helper.Data IsNot Nothing AndAlso helper.Grid.Row >= helper.Grid.Rows.Fixed Then
            Dim row As DataRow = CType(helper.Grid.Rows(helper.Grid.Row).DataSource, DataRowView).Row
            Return row(CodeColumn(row.Table)).ToString
        ElseIf grid IsNot Nothing AndAlso grid.Row >= grid.Rows.Fixed Then
            Return Convert.ToString(grid(grid.Row, 1))
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Detail tables name their resource code GljCode or DetailCode.
    ''' </summary>
    Private Shared Function CodeColumn(ByVal table As DataTable) As Integer
        If table.Columns.Contains("GljCode") Then Return table.Columns("GljCode").Ordinal
        Return table.Columns("DetailCode").Ordinal
    End Function

    Private Sub Filter(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBoxKind.SelectedIndexChanged, TextBoxFind.TextChanged
        ' With isSemi the combo's single item has index 0, so the kind is forced to 4.
        Dim kind As Integer = If(m_IsSemi, 4, ComboBoxKind.SelectedIndex)
        ' Quotes are doubled and [, ] and * are wrapped in brackets so RowFilter's LIKE reads them
        ' literally: a*b becomes a[*]b.
        Dim text As String = System.Text.RegularExpressions.Regex.Replace(TextBoxFind.Text.Replace("'", "''"), "[\[\]*]", "[$0]")
        ' Codes match as a prefix and names anywhere: 02 gives 代号 LIKE '02%' OR 名称 LIKE '%02%';
        ' empty text shows the whole kind.
        m_Table.DefaultView.RowFilter = "Kind = " & kind & If(text.Length = 0, "", " AND ([代号] LIKE '" & text & "%' OR [名称] LIKE '%" & text & "%')")
    End Sub

    Private Function RowOf(ByVal r As Integer) As DataRow
        Return CType(m_Grid.Rows(r).DataSource, DataRowView).Row
    End Function

    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOk.Click, ButtonAll.Click, m_Grid.DoubleClick
        If m_Grid.Row < m_Grid.Rows.Fixed Then Return
        If m_IsReplace Then
            m_Pick = RowOf(m_Grid.Row)
            ' ButtonAll returns Yes; OK and a double-click return OK.
            DialogResult = If(sender Is ButtonAll, DialogResult.Yes, DialogResult.OK)
        ElseIf sender IsNot m_Grid AndAlso m_Helper IsNot Nothing AndAlso m_Helper.Data IsNot Nothing Then
            AddLines()
            DialogResult = DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Each selected row becomes a new line with its code, name, unit, prices and GljSort, as far as
    ''' the detail table has these columns; the table writes it.
    ''' </summary>
    Private Sub AddLines()
        Dim data As TableBase = m_Helper.Data
        Dim columns As DataColumnCollection = data.MouduleTable.Columns
        ' Math.Max skips fixed rows the selection may cover; lines are added in the shown order.
        For r As Integer = Math.Max(m_Grid.Selection.TopRow, m_Grid.Rows.Fixed) To m_Grid.Selection.BottomRow
            Dim source As DataRow = RowOf(r)
            Dim line As DataRow = data.GetNextEmptyRow
            line(CodeColumn(data.MouduleTable)) = source(1)
            Dim names() As String = {"Name", "Unit", "Price", "LimitPrice", "GljSort", "GljType"}
            Dim values() As Object = {source(2), source(3), source(4), source(5), Sorts(CInt(source(0))), Sorts(CInt(source(0)))}
            For i As Integer = 0 To names.Length - 1
                ' GljSort and GljType both get the kind's sort, and only columns the detail table
                ' has are set.
                If columns.Contains(names(i)) Then line(names(i)) = values(i)
            Next
            data.MouduleTable.Rows.Add(line)
            ' A row with errors after being added goes to ErrorUtility.ParseError, and the loop
            ' goes on with the next selected row.
            If line.HasErrors Then ErrorUtility.ParseError(line, data, DataRowAction.Add, False)
        Next
    End Sub

    Friend WithEvents ComboBoxKind As System.Windows.Forms.ComboBox
    Friend WithEvents TextBoxFind As System.Windows.Forms.TextBox
    Friend WithEvents LabelOld As System.Windows.Forms.Label
    Friend WithEvents m_Grid As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents ButtonAll As System.Windows.Forms.Button
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim labelKind As New System.Windows.Forms.Label
        Dim labelFind As New System.Windows.Forms.Label
        Me.ComboBoxKind = New System.Windows.Forms.ComboBox
        Me.TextBoxFind = New System.Windows.Forms.TextBox
        Me.LabelOld = New System.Windows.Forms.Label
        Me.m_Grid = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.ButtonAll = New System.Windows.Forms.Button
        Me.ButtonOk = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        labelKind.SetBounds(10, 13, 40, 16)
        labelKind.Text = "类别"
        Me.ComboBoxKind.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxKind.SetBounds(52, 10, 100, 21)
        Me.ComboBoxKind.TabIndex = 0
        labelFind.SetBounds(166, 13, 40, 16)
        labelFind.Text = "查找"
        Me.TextBoxFind.SetBounds(208, 10, 160, 21)
        Me.TextBoxFind.TabIndex = 1
        Me.LabelOld.SetBounds(380, 13, 250, 16)
        Me.m_Grid.SetBounds(10, 40, 620, 340)
        Me.m_Grid.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.m_Grid.TabIndex = 2
        Dim buttons() As System.Windows.Forms.Button = {Me.ButtonAll, Me.ButtonOk, Me.ButtonCancel}
        Dim texts() As String = {"全部替换(&A)", "确定(&O)", "取消(&C)"}
        For i As Integer = 0 To 2
            buttons(i).SetBounds(376 + i * 86, 390, 80, 25)
            buttons(i).Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
            buttons(i).TabIndex = i + 3
            buttons(i).Text = texts(i)
        Next
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(640, 424)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {labelKind, Me.ComboBoxKind, labelFind, Me.TextBoxFind, Me.LabelOld, Me.m_Grid, _
            Me.ButtonAll, Me.ButtonOk, Me.ButtonCancel})
        Me.MinimizeBox = False
        Me.Name = "DetailDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub
End Class
