' Lists the current user's projects in a grid, lets the user pick one to open, and supports
' importing a project from a backup file and exporting selected projects to backup files. Load
' fills the grid from an ItemsList and hooks an idle handler that enables OK only while a
' selection exists; Closed unhooks it. OK, or a double-click, turns the chosen row back into a
' project name and asks the same ItemsList for its database name and CanDo value. The caller reads
' these through the read-only properties after a DialogResult of OK.
Imports WaterCost.[Module]
Imports System.ComponentModel
Imports System.Resources
Imports C1.Win.C1FlexGrid

Partial Public Class OpenItemDlg
    Inherits WaterCost.Win.InheritsForms

    ''' <summary>
    ''' Owner form that supplies the project directory on import; when it is Nothing, Load disables
    ''' the import button.
    ''' </summary>
    Private m_parent As FormMain

    ''' <summary>
    ''' With IsPrice true every project that passes the GetItemType check is listed; with false the
    ''' project whose database name equals ImportDbName is also left out.
    ''' </summary>
    Public Sub New(ByVal p As FormMain, Optional ByVal IsPrice As Boolean = False)
        MyBase.New()

        'Windows 窗体设计器所必需的
        InitializeComponent()
        _IsPrice = IsPrice
        m_parent = p
    End Sub

#Region "各个成员变量"
    '-----------------------------------------------------------------

    Private _openItem As String   '打开的项目名称
    ''' <summary>
    ''' Value from ItemsList.CanDo, handed to callers unchanged through OpenCanDo.
    ''' </summary>
    Private _openCando As Integer  '打开的项目是否可以计算
    Private _openDBName As String
    ''' <summary>
    ''' Read only by Load and only when IsPrice is false, so it must be set before the form is shown
    ''' to affect the list.
    ''' </summary>
    Private _importDbName As String = ""
    Private _IsPrice As Boolean = False
    ''' <summary>
    ''' Source for both the rows built in Load and the lookups in OK; replaced after a successful
    ''' import so the new project can be looked up.
    ''' </summary>
    Private _itemList As New ItemsList()

    '-----------------------------------------------------------------
#End Region

#Region "属性"
    Public WriteOnly Property ImportDbName() As String
        Set(ByVal Value As String)
            Me._importDbName = Value
        End Set
    End Property

    Public ReadOnly Property OpenItemName() As String  '选择打开的项目名称
        Get
            Return _openItem
        End Get
    End Property

    Public ReadOnly Property OpenDBName() As String    '选择打开的项目对应数据库名
        Get
            Return _openDBName
        End Get
    End Property

    Public ReadOnly Property OpenCanDo() As Integer    '选择打开的项目是否可以计算
        Get
            Return _openCando
        End Get
    End Property
#End Region

#Region "各个事件调用函数"
    '确定按钮事件
    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        ' Row is negative when nothing is selected, in which case the click does nothing.
        If Me.ItemListGrid.Row >= 0 Then

            If ItemListGrid.Row >= ItemListGrid.Rows.Count Then Exit Sub
            Dim _TempString As String = ItemListGrid(ItemListGrid.Row, 1).ToString()
            ' Column 1 holds "N.name", so only the text after the first '.' is kept, e.g.
            ' "3.Reservoir.A" gives "Reservoir.A". Imported rows have no prefix and no type in
            ' column 3, so the whole text is used.
            Dim _dotPos As Integer = If(CInt(ItemListGrid(ItemListGrid.Row, 3)) = 1, _TempString.IndexOf("."c), -1)
            Me._openItem = _TempString.Substring(_dotPos + 1)
            ' Database name and CanDo are looked up by the stripped project name, not by the row's
            ' UserData.
            Me._openDBName = _itemList.DbName(_openItem)
            Me._openCando = _itemList.CanDo(_openItem)
            ' Setting DialogResult before Close is what makes ShowDialog return OK to the caller.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub


    Private Sub OpenItemDlg_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Win.Setting.UITheme = Win.UIConfig.UIThemeEnum.Office2003 Then
            Me.BackColor = Color.WhiteSmoke
        End If

        If Me.m_parent Is Nothing Then
            btnImport.Enabled = False
        End If

        Win.WinUtility.SetGridFace(ItemListGrid, True)
        ' Column 0 is a narrow row header and column 3 is hidden; listed rows store 1 there, which
        ' tells OK and export to strip the numeric prefix.
        ItemListGrid.Cols.Count = 4
        ItemListGrid.Cols(0).Width = 16
        ItemListGrid.Cols(1).DataType = GetType(String)
        ItemListGrid.Cols(1).Caption = "项目名称"
        ItemListGrid.Cols(2).DataType = GetType(String)
        ItemListGrid.Cols(2).Caption = "保存位置"
        ItemListGrid.Cols(3).DataType = GetType(Integer)
        ItemListGrid.Cols(3).Caption = "Itemtype"
        ItemListGrid.Cols(3).Width = 0
        ItemListGrid.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        ItemListGrid.AllowEditing = False
        ItemListGrid.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        ItemListGrid.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
        ' The same value is passed to every GetItemType call below and is not otherwise used here.
        Dim _market As Integer = ADLL.U()

        Dim rowIR As Row
        ' Only the header row is kept, so the first added row is numbered 1.
        Me.ItemListGrid.Rows.Count = 1
        Me._itemList.Open(FoundationConnstr.UserName)
        For i As Integer = 0 To _itemList.ItemNameList.Count - 1
            If _IsPrice Then
                If Me._itemList.GetItemType(Me._itemList.DBNameList(i), _market, False) Then
                    rowIR = Me.ItemListGrid.Rows.Add()
                    ' The prefix comes from the row count after Add, so numbering counts only rows
                    ' that passed the filter: if projects 0 and 2 pass and 1 does not, they show
                    ' as "1.name" and "2.name".
                    rowIR(1) = (Me.ItemListGrid.Rows.Count - 1).ToString() & "." & Me._itemList.ItemNameList(i)
                    rowIR(2) = Me._itemList.DBDirs(i)
                    ' UserData carries the database name; export backs up the database named here.
                    rowIR.UserData = Me._itemList.DBNameList(i)
                    rowIR(3) = 1
                End If
            Else
                If Not Me._importDbName.Equals(Me._itemList.DBNameList(i)) AndAlso Me._itemList.GetItemType(Me._itemList.DBNameList(i), _market, False) Then
                    rowIR = Me.ItemListGrid.Rows.Add()
                    rowIR(1) = (Me.ItemListGrid.Rows.Count - 1).ToString() & "." & Me._itemList.ItemNameList(i)
                    rowIR(2) = Me._itemList.DBDirs(i)
                    rowIR.UserData = Me._itemList.DBNameList(i)
                    rowIR(3) = 1
                End If
            End If
        Next
        ItemListGrid.AutoSizeCols()
        ' AutoSizeCols widens every column, so the type column has to be hidden again afterwards.
        ItemListGrid.Cols(3).Width = 0
        ' Idle fires repeatedly while the application waits, keeping OK in step with the
        ' selection; the handler is removed in Closed.
        AddHandler Application.Idle, AddressOf UpdateState
    End Sub


    Private Sub UpdateState(ByVal sender As Object, ByVal e As EventArgs)
        ButtonOk.Enabled = Me.ItemListGrid.Selection.IsValid
    End Sub


    Private Sub OpenItemDlg_Closed(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles MyBase.Closed
        RemoveHandler Application.Idle, AddressOf UpdateState
    End Sub

    '双击列表中某项，调用确认按钮事件
    Private Sub ListBoxItems_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ButtonOk_Click(Nothing, Nothing)
    End Sub
    Private Sub ItemListGrid_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ItemListGrid.DoubleClick
        ' ButtonOk_Click does not use its arguments, so passing Nothing is enough.
        ButtonOk_Click(Nothing, Nothing)
    End Sub

#Region "导入project"


    Private Sub btnImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImport.Click
        Try
            Dim _openMdb As New Win.OpenSqlFileDialog(False, "")
            If _openMdb.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                Me.Refresh()
                Me.Cursor = Cursors.WaitCursor
                Dim _dbname As String = OpenItemDlg.ImportItem(_openMdb.FileName, Me.m_parent.GetItemDir())
                If Not _dbname Is Nothing AndAlso _dbname.Length > 0 Then
                    Dim _rowI As Row
                    _rowI = Me.ItemListGrid.Rows.Add()
                    ' Imported rows get neither the "N." prefix nor a column 3 value, so OK and
                    ' export take the whole cell text as the name.
                    _rowI(1) = ItemProperty.GetItemName(_dbname)
                    _rowI.UserData = _dbname
                    Win.WinUtility.SetLogSQL(FoundationConnstr.ConnStr, FoundationConnstr.UserName, _rowI(1), _dbname, "导入", -1, "", "", _openMdb.FileName)
                    ' The list is rebuilt so that OK can find the imported project's database name
                    ' and CanDo value.
                    Me._itemList = New ItemsList
                    Me._itemList.Open(FoundationConnstr.UserName)
                End If
            End If
        Catch ex As Exception
            ' Return inside Catch still runs Finally, so the wait cursor is always cleared.
            Resource.ShowMessage("IMPORT_ITEM_FAILED")
            Return
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    'return new dbname
    Public Shared Function ImportItem(ByVal fileName As String, ByVal dir As String) As String
        ' Returned empty when the restore fails; the caller treats Nothing or empty as no import.
        Dim _dbname As String = ""
        If DBUtility.RestoreDataBase(_dbname, fileName, dir) Then
            ' On a name clash the project is first renamed, then the user is asked for a name
            ' until one is entered that is non-empty and not already in use.
            If DBUtility.ExistsItemName(ItemProperty.GetItemName(_dbname), _dbname) Then
                ItemProperty.ReName(_dbname, _dbname)
                Dim _name As String = ""
                ' Blank input or a taken name resets the name to empty, so the loop only ends with
                ' an unused, non-empty name.
                While _name.Length = 0
                    _name = Win.GetInput.GetInputString(Resource.Items("INPUT"), Resource.Items("INPUT_ITEM_NAME"), IO.Path.GetFileNameWithoutExtension(fileName))
                    If _name.Length > 0 AndAlso DBUtility.ExistsItemName(_name, _dbname) Then
                        Resource.ShowMessage("ITEM_NAME_EXIT")
                        _name = ""
                    End If
                End While
                ItemProperty.ReName(_dbname, _name)
            End If
            ' Runs on both the clash and no-clash paths, using the project's final name.
            DBUtility.TalreliaMasterDetailImportSaveAs(_dbname, dir, ItemProperty.GetItemName(_dbname), ADLL.U())
        Else
            Resource.ShowMessage("IMPORT_ITEM_FAILED")
            _dbname = ""
        End If
        Return _dbname
    End Function
#End Region
#Region "导出project"
    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
        ' Counts successful backups; the summary in Finally uses it to report successes and
        ' failures.
        Dim AllCoolWriteNumb As Integer = 0
        Dim _curSelection As CellRange = Me.ItemListGrid.Selection
        Try
            Me.Cursor = Cursors.WaitCursor

            ' The first selected row's name becomes the default file name in the save dialog.
            Dim _projectName As String = Me.ItemListGrid(_curSelection.r1, 1).ToString()
            _projectName = _projectName.Substring(If(CInt(Me.ItemListGrid(_curSelection.r1, 3)) = 1, _projectName.IndexOf("."c), -1) + 1)

            Dim _dlgSave As New Win.OpenSqlFileDialog(True, _projectName)
            If _dlgSave.ShowDialog = Windows.Forms.DialogResult.OK Then
                Me.Cursor = Cursors.WaitCursor

                Dim _dirName As String = _dlgSave._dName & "\"
                For i As Integer = _curSelection.r1 To _curSelection.r2
                    Dim filename As String
                    ' A single row is written under the chosen file name. Several rows go into
                    ' the chosen folder, each named with the current time, written with '-'
                    ' separators since ':' and '/' are not allowed in Windows file names.
                    If _curSelection.r1 = _curSelection.r2 Then
                        filename = _dlgSave.FileName
                    Else
                        _projectName = Me.ItemListGrid(i, 1).ToString()
                        _projectName = _projectName.Substring(If(CInt(Me.ItemListGrid(i, 3)) = 1, _projectName.IndexOf("."c), -1) + 1)
                        filename = _dirName + _projectName & "(" & DateTime.Now.ToString("yyyy-MM-dd HH-mm-ss") & ")"
                    End If
                    Me.Refresh()
                    ' A failed backup is not logged and shows up only as a failure in the summary
                    ' count.
                    If DBUtility.BackupDataBase(Me.ItemListGrid.Rows(i).UserData.ToString(), filename & ".kyn") Then
                        AllCoolWriteNumb += 1
                        Win.WinUtility.SetLogXML(Me.ItemListGrid.Rows(i).UserData.ToString(), Me.ItemListGrid(i, 1).ToString(), filename & ".kyn", "备份")
                        Win.WinUtility.SetLogSQL(FoundationConnstr.ConnStr, FoundationConnstr.UserName, Me.ItemListGrid(i, 1).ToString(), Me.ItemListGrid.Rows(i).UserData.ToString(), "备份", -1, "", "", filename & ".kyn")
                    End If
                Next
                Me.Cursor = Cursors.Default
            End If
        Catch ex As Exception
            Resource.ShowMessage("EMPORT_ITEM_FAILED")
        Finally
            If AllCoolWriteNumb > 0 Then
                ' For selected rows 2 to 5 with three backups written, this reports 4 selected, 3
                ' succeeded, 1 failed; being in Finally, it also appears after an exception
                ' partway through, but only if at least one backup succeeded.
                MessageBox.Show(String.Format("选择项目:{0},导出成功:{1},失败:{2}", _curSelection.r2 - _curSelection.r1 + 1, AllCoolWriteNumb, _curSelection.r2 - _curSelection.r1 + 1 - AllCoolWriteNumb), "项目导出", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        End Try
        ' Clears the wait cursor on every path, including a cancelled save dialog.
        Me.Cursor = Cursors.Default
    End Sub
#End Region
#End Region

End Class
