Imports WaterCost.Module

''' <summary>
''' 批量打印: the reports marked for printing (ItemReports.IsPrint), in SmallOrder order, each from
''' the project's data copy the report page saved (TempDataFile). The sheets printed are the
''' report's list of 1-based sheet numbers ("1,3"); an empty list prints the first sheet, as the
''' page count does. Each sheet goes through the Cell print preview (with the page setup saved
''' in the report), from which it is printed.
''' </summary>
Public Class frmBatchPrint
    Inherits WaterCost.Win.InheritsForms

    ''' <summary>
    ''' Grid column indexes; column 0 is the fixed row-header column, set to width 16.
    ''' </summary>
    Private Const GColPrint As Integer = 1
    Private Const GColName As Integer = 2
    Private Const GColSheets As Integer = 3
    Private Const GColState As Integer = 4

    Public Sub New(ByVal p As FormItem)
        MyBase.New()
        InitializeComponent()
        WaterCost.Win.WinUtility.SetGridFace(m_Grid, True)
        m_Grid.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        ' Only the caption row exists at first; each report row is appended after it.
        m_Grid.Cols.Count = 5
        m_Grid.Rows.Count = 1
        m_Grid.Cols(0).Width = 16
        m_Grid(0, GColPrint) = "打印"
        m_Grid.Cols(GColPrint).DataType = GetType(Boolean)
        m_Grid(0, GColName) = "报表名称"
        m_Grid.Cols(GColName).AllowEditing = False
        m_Grid(0, GColSheets) = "打印表页(,分隔)"
        m_Grid.Cols(GColSheets).AllowEditing = False
        m_Grid(0, GColState) = "状态"
        m_Grid.Cols(GColState).AllowEditing = False

        ' The sheet list shown in GColSheets comes from the exportFileName column.
        Dim dt As DataTable = SqlHelper.ExecuteDataset(p.TheItem.Connection, CommandType.Text, _
            "SELECT Name, exportFileName, TempDataFile FROM dbo.ItemReports WHERE IsPrint = 1 ORDER BY SmallOrder").Tables(0)
        For Each dr As DataRow In dt.Rows
            Dim file As String = dr("TempDataFile").ToString
            ' When the file is missing, the row stays unchecked, is marked 未生成 and gets no
            ' UserData. BeforeEdit and ButtonPrint both test UserData being Nothing.
            Dim made As Boolean = file <> "" AndAlso IO.File.Exists(file)
            Dim row As C1.Win.C1FlexGrid.Row = m_Grid.Rows.Add
            row(GColPrint) = made
            row(GColName) = dr("Name")
            row(GColSheets) = dr("exportFileName").ToString
            row(GColState) = IIf(made, "", "未生成")
            If made Then row.UserData = file
        Next
        m_Grid.AutoSizeCols()
    End Sub

    ''' <summary>
    ''' The other columns are not editable, so this only blocks ticking a report that has no data
    ''' copy.
    ''' </summary>
    Private Sub m_Grid_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_Grid.BeforeEdit
        ' A report never generated has no data copy to print.
        If e.Row >= m_Grid.Rows.Fixed AndAlso m_Grid.Rows(e.Row).UserData Is Nothing Then e.Cancel = True
    End Sub

    Private Sub ButtonPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonPrint.Click
        ' Finally re-enables the form even if a preview throws, but Me.Close is reached only when
        ' the loop finishes.
        Me.Enabled = False
        Try
            For i As Integer = m_Grid.Rows.Fixed To m_Grid.Rows.Count - 1
                Dim file As Object = m_Grid.Rows(i).UserData
                If file Is Nothing OrElse Not CBool(m_Grid(i, GColPrint)) Then Continue For
                ' A return other than 1 skips that report without any message.
                If m_Cell.OpenFile(CStr(file), "") <> 1 Then Continue For
                ' GetSheets runs after OpenFile because its range check reads the sheet count of
                ' the file now open.
                For Each sheet As Integer In GetSheets(CStr(m_Grid(i, GColSheets)))
                    m_Cell.PrintPreview(1, sheet)
                Next
                ' Each report's file is closed before the next one is opened.
                m_Cell.closefile()
            Next
        Finally
            Me.Enabled = True
        End Try
        Me.Close()
    End Sub

    ''' <summary>
    ''' Turns the 1-based list into 0-based indexes. For "1, 3,9,x" on a 4-sheet file it returns 0
    ''' and 2, dropping 9 and x. Duplicates are kept, so "1,1" previews sheet 0 twice.
    ''' </summary>
    Private Function GetSheets(ByVal list As String) As ArrayList
        Dim sheets As New ArrayList
        For Each s As String In list.Split(","c)
            Dim n As Integer
            If Integer.TryParse(s.Trim, n) AndAlso n >= 1 AndAlso n <= m_Cell.GetTotalSheets Then sheets.Add(n - 1)
        Next
        If sheets.Count = 0 Then sheets.Add(0)
        Return sheets
    End Function

    Friend WithEvents m_Grid As C1.Win.C1FlexGrid.C1FlexGrid
    ''' <summary>
    ''' Hidden control, used only to open, preview and close the report files.
    ''' </summary>
    Friend WithEvents m_Cell As AxCELL50Lib.AxCell
    Friend WithEvents ButtonPrint As System.Windows.Forms.Button
    Friend WithEvents ButtonClose As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.m_Grid = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.m_Cell = New AxCELL50Lib.AxCell
        Me.ButtonPrint = New System.Windows.Forms.Button
        Me.ButtonClose = New System.Windows.Forms.Button
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.m_Cell, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.m_Grid.Location = New System.Drawing.Point(10, 10)
        Me.m_Grid.Name = "m_Grid"
        Me.m_Grid.Size = New System.Drawing.Size(480, 320)
        Me.m_Grid.TabIndex = 0
        Me.m_Cell.Location = New System.Drawing.Point(10, 340)
        Me.m_Cell.Name = "m_Cell"
        Me.m_Cell.Size = New System.Drawing.Size(20, 20)
        Me.m_Cell.Visible = False
        Me.ButtonPrint.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonPrint.Location = New System.Drawing.Point(324, 340)
        Me.ButtonPrint.TabIndex = 2
        Me.ButtonPrint.Text = "打印(&P)"
        Me.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonClose.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonClose.Location = New System.Drawing.Point(415, 340)
        Me.ButtonClose.TabIndex = 3
        Me.ButtonClose.Text = "关闭(&C)"
        Me.CancelButton = Me.ButtonClose
        Me.ClientSize = New System.Drawing.Size(500, 374)
        Me.Controls.Add(Me.m_Grid)
        Me.Controls.Add(Me.m_Cell)
        Me.Controls.Add(Me.ButtonPrint)
        Me.Controls.Add(Me.ButtonClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBatchPrint"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "报表批量打印"
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.m_Cell, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub
End Class
