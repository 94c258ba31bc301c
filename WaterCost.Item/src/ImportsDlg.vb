Imports WaterCost.Win

''' <summary>
''' 选择导入的数据: the key rows of another project or of an import file with a check column.
''' GetSelList gives the checked keys as a list for "keyCol IN (...)": quoted text, or numbers for a
''' numeric key. For materials (IsMaterial) the prices are shown too, since those are what an import
''' of materials brings.
''' </summary>
Public Class ImportsDlg
    Inherits WaterCost.Win.InheritsForms

    ''' <summary>
    ''' Column 1 holds the check boxes, column 0 stays a narrow row-header column (width 16), and
    ''' the shown data columns start at GColSelect + 1.
    ''' </summary>
    Private Const GColSelect As Integer = 1
    Private m_Table As DataTable
    Private m_KeyCol As String
    Private m_IsMaterial As Boolean

    ''' <summary>
    ''' Only stores the table and key column name; the grid is built in the Load handler, so
    ''' IsMaterial can still be set after construction as long as it is set before the form is
    ''' shown.
    ''' </summary>
    Public Sub New(ByVal table As DataTable, ByVal keyCol As String)
        MyBase.New()
        InitializeComponent()
        m_Table = table
        m_KeyCol = keyCol
    End Sub

    ''' <summary>
    ''' Read only by the Load handler; changing it after the form has loaded does not change the
    ''' columns already shown.
    ''' </summary>
    Public Property IsMaterial() As Boolean
        Get
            Return m_IsMaterial
        End Get
        Set(ByVal value As Boolean)
            m_IsMaterial = value
        End Set
    End Property

    ''' <summary>
    ''' The key column always comes first, then each name of the chosen set that the table really
    ''' has. Example: key "PriceCode" without IsMaterial gives PriceCode, FeeSort, Name, Unit, so
    ''' the grid gets 1 + 1 + 4 = 6 columns.
    ''' </summary>
    Private Sub ImportsDlg_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim cols As New ArrayList
        cols.Add(m_KeyCol)
        Dim shown() As String = {"PriceCode", "FeeSort", "Name", "Unit"}
        If m_IsMaterial Then shown = New String() {"Name", "Unit", "Price", "LimitPrice"}
        For Each name As String In shown
            ' The Contains test on cols keeps the key column from being shown twice when it is
            ' also one of the shown names.
            If m_Table.Columns.Contains(name) AndAlso Not cols.Contains(name) Then cols.Add(name)
        Next

        WinUtility.SetGridFace(m_Grid, True)
        m_Grid.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        m_Grid.Cols.Count = GColSelect + 1 + cols.Count
        ' Leaves only the header row; one grid row per DataRow is appended below.
        m_Grid.Rows.Count = 1
        m_Grid.Cols(0).Width = 16
        m_Grid(0, GColSelect) = "选择"
        ' The Boolean type makes this column show check boxes; every data column is made read-only
        ' below, so the checks are the only edit.
        m_Grid.Cols(GColSelect).DataType = GetType(Boolean)
        For i As Integer = 0 To cols.Count - 1
            m_Grid(0, GColSelect + 1 + i) = Caption(CStr(cols(i)))
            m_Grid.Cols(GColSelect + 1 + i).AllowEditing = False
        Next
        For Each dr As DataRow In m_Table.Rows
            Dim row As C1.Win.C1FlexGrid.Row = m_Grid.Rows.Add
            row(GColSelect) = False
            For i As Integer = 0 To cols.Count - 1
                row(GColSelect + 1 + i) = dr(CStr(cols(i)))
            Next
            ' The raw key value is kept with its type, so GetSelList can tell a text key from a
            ' numeric one without reading the displayed cell.
            row.UserData = dr(m_KeyCol)
        Next
        m_Grid.AutoSizeCols()
    End Sub

    ''' <summary>
    ''' Each fixed name maps to its own header, so Case Else is reached only for a key column
    ''' outside that set, and that column must exist in m_Table.
    ''' </summary>
    Private Function Caption(ByVal name As String) As String
        Select Case name
            Case "PriceCode" : Return "编号"
            Case "FeeSort" : Return "取费类别"
            Case "Name" : Return "名称"
            Case "Unit" : Return "单位"
            Case "Price" : Return "预算价格"
            Case "LimitPrice" : Return "限价"
            Case Else
                ' The key column: a numeric key is the row number of the source.
                If m_Table.Columns(name).DataType Is GetType(String) Then Return "编号" Else Return "序号"
        End Select
    End Function

    ''' <summary>
    ''' Walks the data rows below the fixed row and skips unchecked ones. Example: checked text keys
    ''' A and O'B give 'A','O''B'; checked numeric keys 3 and 7 give 3,7. The invariant culture
    ''' keeps a decimal point out of the comma list, and nothing checked gives an empty string.
    ''' </summary>
    Public Function GetSelList() As String
        Dim list As New System.Text.StringBuilder
        For i As Integer = m_Grid.Rows.Fixed To m_Grid.Rows.Count - 1
            If Not CBool(m_Grid(i, GColSelect)) Then Continue For
            Dim key As Object = m_Grid.Rows(i).UserData
            If list.Length > 0 Then list.Append(",")
            If TypeOf key Is String Then
                list.Append("'").Append(CStr(key).Replace("'", "''")).Append("'")
            Else
                list.Append(Convert.ToString(key, Globalization.CultureInfo.InvariantCulture))
            End If
        Next
        Return list.ToString
    End Function

    ''' <summary>
    ''' Touches only rows below the fixed header row, so the header text in the check column is
    ''' kept.
    ''' </summary>
    Private Sub SelectAll(ByVal value As Boolean)
        For i As Integer = m_Grid.Rows.Fixed To m_Grid.Rows.Count - 1
            m_Grid(i, GColSelect) = value
        Next
    End Sub

    Private Sub ButtonAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonAll.Click
        SelectAll(True)
    End Sub

    Private Sub ButtonNone_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonNone.Click
        SelectAll(False)
    End Sub

    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOk.Click
        ' An empty list would make "IN ()"; nothing checked is the same as Cancel.
        If GetSelList() = "" Then Me.DialogResult = DialogResult.Cancel Else Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Friend WithEvents m_Grid As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents ButtonAll As System.Windows.Forms.Button
    Friend WithEvents ButtonNone As System.Windows.Forms.Button
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.m_Grid = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.ButtonAll = New System.Windows.Forms.Button
        Me.ButtonNone = New System.Windows.Forms.Button
        Me.ButtonOk = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.m_Grid.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom _
                    Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.m_Grid.Location = New System.Drawing.Point(10, 10)
        Me.m_Grid.Name = "m_Grid"
        Me.m_Grid.Size = New System.Drawing.Size(520, 360)
        Me.m_Grid.TabIndex = 0
        Me.ButtonAll.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left, System.Windows.Forms.AnchorStyles)
        Me.ButtonAll.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonAll.Location = New System.Drawing.Point(10, 380)
        Me.ButtonAll.TabIndex = 1
        Me.ButtonAll.Text = "全选(&A)"
        Me.ButtonNone.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left, System.Windows.Forms.AnchorStyles)
        Me.ButtonNone.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonNone.Location = New System.Drawing.Point(101, 380)
        Me.ButtonNone.TabIndex = 2
        Me.ButtonNone.Text = "全不选(&N)"
        Me.ButtonOk.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonOk.Location = New System.Drawing.Point(364, 380)
        Me.ButtonOk.TabIndex = 3
        Me.ButtonOk.Text = "确定(&O)"
        Me.ButtonCancel.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonCancel.Location = New System.Drawing.Point(455, 380)
        Me.ButtonCancel.TabIndex = 4
        Me.ButtonCancel.Text = "取消(&C)"
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(540, 414)
        Me.Controls.Add(Me.m_Grid)
        Me.Controls.Add(Me.ButtonAll)
        Me.Controls.Add(Me.ButtonNone)
        Me.Controls.Add(Me.ButtonOk)
        Me.Controls.Add(Me.ButtonCancel)
        Me.MinimizeBox = False
        Me.Name = "ImportsDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "选择导入的数据"
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub
End Class
