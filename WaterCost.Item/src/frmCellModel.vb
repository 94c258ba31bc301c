' Hosts an editor for the report templates of the current item. A tree grid on the left lists
' every template returned for the item's Reports folder, grouped under one node per sort name.
' Choosing a leaf opens that template in the Cell control and loads its notes into the memo box.
' The toolbar built at startup saves the open template to its file, backs it up to the
' PROJREPORTBAK table or a folder, loads it back from either place, restores it from a companion
' file and prints. The Cell control's right-click menus are built in MenuStart and dispatched by
' item id in MenuCommand. A modeless parameter dialog writes chosen parameter names into the
' current cell, and m_NowReport holds the open template; the save, backup, load, export, restore
' and parameter commands return at once while it is Nothing.
Imports C1.Win.C1FlexGrid
Imports WaterCost.Report
Imports C1.Win.C1Command
Imports WaterCost.Module.ItemProperty
Imports WaterCost.Win
Imports System.Data.SqlClient
Imports WaterCost.Module
Imports System.Collections.Specialized

#Region "控件事件"
Partial Public Class frmCellModel
    Inherits InheritsForms
#Region "属性变量"
    ''' <summary>
    ''' Owning item form; supplies TheItem for the report list and the command holder that the
    ''' toolbar commands are registered in, so it must be set before SpecialInitial runs.
    ''' </summary>
    Private m_parent As FormItem
    ''' <summary>
    ''' Report whose template is open in m_Grid. Every row change clears it first, so selecting a
    ''' group row or the header leaves it Nothing and the guarded commands do nothing.
    ''' </summary>
    Private m_NowReport As ReportBase
    ''' <summary>
    ''' True only while SpecialInitial fills the tree, so row-change events raised by adding rows or
    ''' resetting the selection do not try to open a template.
    ''' </summary>
    Private m_NowRefresh As Boolean
    ''' <summary>
    ''' One past the highest sheet-tab menu id built in MenuStart section 6; MenuCommand uses it as
    ''' the loop bound when mapping ids from 1050 upward back to sheet indexes.
    ''' </summary>
    Public TotalMenu As Integer
    ''' <summary>
    ''' Parameter dialog from the last FillPar_Click; kept so a row change can reload its list while
    ''' it is still visible.
    ''' </summary>
    Dim dlg As CellPars
#End Region

#Region "初始化"

    ''' <summary>
    ''' The parent is stored before SpecialInitial because that method reads the item and the
    ''' command holder from it.
    ''' </summary>
    Public Sub New(ByVal p As FormItem)
        InitializeComponent()
        m_parent = p
        SpecialInitial()
    End Sub

    ''' <summary>
    ''' Prepares the backup table, the Cell control and the template tree, then adds the toolbar;
    ''' the refresh flag brackets the whole fill so no template is opened as a side effect.
    ''' </summary>
    Private Sub SpecialInitial()
        '检查并创建绑定数据表
        Dim ret As Object = WaterCost.Module.SqlHelper.ExecuteScalar(WaterCost.Module.FoundationConnstr.ConnStr, CommandType.Text, "SELECT OBJECT_ID('PROJREPORTBAK')")
        If ret Is Nothing OrElse ret Is DBNull.Value Then
            WaterCost.Module.SqlHelper.ExecuteNonQuery(WaterCost.Module.FoundationConnstr.ConnStr, CommandType.Text, Resource.Items("PROJREPORTBAK"))
        End If
        m_NowRefresh = True
        m_Grid.Login("LICENSE_USER", "LICENSE_SERIAL", "LICENSE_KEY")
        '撤消
        m_Grid.EnableUndo(1)
        WinUtility.SetGridFace(m_Flex, True)
        ' Column 0 is a narrow gutter of width 20 and column 1 holds the tree text; row 0 is the
        ' only row before the fill and carries the header caption.
        m_Flex.Cols.Count = 2
        m_Flex.Rows.Count = 1
        m_Flex.ShowCursor = False
        m_Flex.AllowSorting = AllowSortingEnum.None

        m_Flex(0, 1) = "报表类型"
        m_Flex.SelectionMode = SelectionModeEnum.Row
        m_Flex.AllowEditing = False
        m_Flex.FocusRect = FocusRectEnum.None
        m_Flex.Cols(0).Width = 20
        ' Each entry is a report template whose ReportSortName decides its group node and whose
        ' ToString gives the leaf caption.
        Dim rp As ReportCollection = ReportUtility.GetReportList(Application.StartupPath & "\Reports", m_parent.TheItem, True)
        Dim allkey As New StringCollection
        m_Flex.Tree.Column = 1

        ' First pass: one level-0 node per distinct sort name, in the order first seen; allkey
        ' stops duplicates. For sorts A, B, A the tree gets group rows A and B only.
        For i As Integer = 0 To rp.Count - 1
            If Not allkey.Contains(rp(i).ReportSortName) Then
                allkey.Add(rp(i).ReportSortName)
                Dim r As C1.Win.C1FlexGrid.Row = m_Flex.Rows.Add
                r.Item(m_Flex.Cols.Fixed) = rp(i).ReportSortName
                r.IsNode = True
                r.Node.Level = 0
            End If
        Next
        ' Second pass appends each report as the last child of its group, so within a group the
        ' list order is kept. Leaves carry the ReportBase in UserData while group rows carry none,
        ' which is how the row-change handler and GetSortIndex tell them apart.
        For i As Integer = 0 To rp.Count - 1
            Dim index As Integer = GetSortIndex(rp(i).ReportSortName)
            Dim cld As Row = m_Flex.Rows(index).Node.AddNode(NodeTypeEnum.LastChild, Nothing).Row
            cld.UserData = rp(i)
            cld.Item(m_Flex.Cols.Fixed) = rp(i).ToString
        Next
        ' Leaves no row selected, so nothing is opened until the user picks a leaf; the refresh
        ' flag is still set, so the event this may raise is ignored.
        m_Flex.Row = -1
        PanelRight.Controls.Add(GetRightToolbar)
        ' From here on selection changes open templates.
        m_NowRefresh = False
    End Sub
#End Region
    Friend WithEvents COMM_BAK_M As C1.Win.C1Command.C1CommandMenu

    Friend WithEvents COMM_LOAD_M As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents COMM_SAVE As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_BAK As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_LOAD As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_IMPORT As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_EXPORT As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_PAGESETUP As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_PRINTPVIEW As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_RESTOREFILE As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_EXIT As C1.Win.C1Command.C1Command

    ''' <summary>
    ''' Creates every toolbar command, registers the top-level ones in the parent's command holder
    ''' and returns a toolbar docked at the top. The server and file backup/load commands are
    ''' reached only through the links of the two drop-down menus.
    ''' </summary>
    Private Function GetRightToolbar() As C1ToolBar
        Me.COMM_SAVE = New C1Command
        Me.COMM_BAK = New C1Command
        Me.COMM_LOAD = New C1Command
        Me.COMM_PRINTPVIEW = New C1Command
        Me.COMM_PAGESETUP = New C1Command
        Me.COMM_RESTOREFILE = New C1Command
        Me.COMM_EXIT = New C1Command
        Me.COMM_IMPORT = New C1Command
        Me.COMM_EXPORT = New C1Command
        Me.COMM_BAK_M = New C1CommandMenu
        Me.COMM_LOAD_M = New C1CommandMenu
        m_parent.C1HolderItemChild.Commands.Add(COMM_SAVE)
        m_parent.C1HolderItemChild.Commands.Add(COMM_BAK_M)
        m_parent.C1HolderItemChild.Commands.Add(COMM_LOAD_M)
        m_parent.C1HolderItemChild.Commands.Add(COMM_PRINTPVIEW)
        m_parent.C1HolderItemChild.Commands.Add(COMM_PAGESETUP)
        m_parent.C1HolderItemChild.Commands.Add(COMM_RESTOREFILE)
        m_parent.C1HolderItemChild.Commands.Add(COMM_EXIT)
        Me.COMM_BAK_M.Text = "备份"
        Me.COMM_BAK_M.ImageIndex = 26
        Me.COMM_BAK_M.ToolTipText = "备份当前模板"
        Me.COMM_LOAD_M.Text = "加载"
        Me.COMM_LOAD_M.ImageIndex = 35
        Me.COMM_LOAD_M.ToolTipText = "加载已备份的模板"
        Me.COMM_BAK.Text = "备份到服务器"
        Me.COMM_LOAD.Text = "从服务器加载"
        Me.COMM_EXPORT.Text = "备份为文件"
        Me.COMM_IMPORT.Text = "从文件加载"
        Me.COMM_SAVE.Text = "保存"
        Me.COMM_SAVE.ImageIndex = 33
        Me.COMM_SAVE.ToolTipText = "保存报表"
        Me.COMM_PAGESETUP.Text = "页面设置"
        Me.COMM_PAGESETUP.ImageIndex = 38
        Me.COMM_PAGESETUP.ToolTipText = "设置打印页面"
        Me.COMM_PRINTPVIEW.Text = "预览"
        Me.COMM_PRINTPVIEW.ImageIndex = 37
        Me.COMM_PRINTPVIEW.ToolTipText = "打印及打印预览"
        Me.COMM_RESTOREFILE.Text = "全部恢复"
        Me.COMM_RESTOREFILE.ImageIndex = 25
        Me.COMM_EXIT.Text = "退出"
        Me.COMM_EXIT.ImageIndex = 34

        ' The backup menu gets server backup and export to file; the load menu gets server load
        ' and import from file.
        Dim nlk As C1CommandLink = New C1CommandLink(Me.COMM_BAK)
        Me.COMM_BAK_M.CommandLinks.Add(nlk)

        nlk = New C1CommandLink(Me.COMM_LOAD)
        Me.COMM_LOAD_M.CommandLinks.Add(nlk)

        nlk = New C1CommandLink(Me.COMM_EXPORT)
        Me.COMM_BAK_M.CommandLinks.Add(nlk)

        nlk = New C1CommandLink(Me.COMM_IMPORT)
        Me.COMM_LOAD_M.CommandLinks.Add(nlk)

        ' Toolbar order is save, backup, load, page setup, preview, restore all and exit, each
        ' showing image and text.
        Dim tb As New C1ToolBar
        tb.Dock = DockStyle.Top
        tb.Movable = False
        tb.Size = New System.Drawing.Size(174, 24)

        nlk = New C1CommandLink(Me.COMM_SAVE) : nlk.ButtonLook = ButtonLookFlags.Image + ButtonLookFlags.Text
        tb.CommandLinks.Add(nlk)
        nlk = New C1CommandLink(Me.COMM_BAK_M) : nlk.ButtonLook = ButtonLookFlags.Image + ButtonLookFlags.Text
        tb.CommandLinks.Add(nlk)
        nlk = New C1CommandLink(Me.COMM_LOAD_M) : nlk.ButtonLook = ButtonLookFlags.Image + ButtonLookFlags.Text
        tb.CommandLinks.Add(nlk)
        ' The delimiter draws a separator before page setup, splitting the file commands from the
        ' print commands.
        nlk = New C1CommandLink(Me.COMM_PAGESETUP) : nlk.ButtonLook = ButtonLookFlags.Image + ButtonLookFlags.Text : nlk.Delimiter = True
        tb.CommandLinks.Add(nlk)
        nlk = New C1CommandLink(Me.COMM_PRINTPVIEW) : nlk.ButtonLook = ButtonLookFlags.Image + ButtonLookFlags.Text
        tb.CommandLinks.Add(nlk)
        nlk = New C1CommandLink(Me.COMM_RESTOREFILE) : nlk.ButtonLook = ButtonLookFlags.Image + ButtonLookFlags.Text
        tb.CommandLinks.Add(nlk)
        nlk = New C1CommandLink(Me.COMM_EXIT) : nlk.ButtonLook = ButtonLookFlags.Image + ButtonLookFlags.Text
        tb.CommandLinks.Add(nlk)
        Return tb
    End Function

    ''' <summary>
    ''' Opens the template of the selected leaf and loads its notes; group rows, the header and
    ''' out-of-range rows end with m_NowReport left Nothing.
    ''' </summary>
    Private Sub m_Flex_AfterRowColChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles m_Flex.AfterRowColChange
        If m_NowRefresh Then Return
        m_NowReport = Nothing
        If m_Flex.Row >= m_Flex.Rows.Fixed Then
            If m_Flex.Row >= m_Flex.Rows.Count Then Return
            If m_Flex.Rows(m_Flex.Row).UserData Is Nothing Then
                Return
            End If
            Dim sname As String, pname As String
            Dim rp As WaterCost.Report.ReportBase = DirectCast(m_Flex.Rows(m_Flex.Row).UserData, WaterCost.Report.ReportBase)
            ' Loads the template file into the Cell control; COMM_SAVE later writes the control
            ' back to this same path.
            m_Grid.OpenFile(rp.TempletFileFullName, "")
            m_Grid.closefile()
            m_NowReport = rp
            TextBoxMemo.Text = "" '清空文本框
            sname = ""
            pname = ""
            ' Notes come from ParameterFileName inside the Reports folder when set; otherwise from
            ' the template path with its last three characters replaced, so "X.cll" gives "X.txt".
            If m_NowReport.ParameterFileName <> "" Then
                sname = Application.StartupPath + "\Reports\" + m_NowReport.ParameterFileName
            Else
                sname = m_NowReport.TempletFileFullName.Substring(0, m_NowReport.TempletFileFullName.Length - 3) + "txt"
            End If
            ' A missing notes file leaves the memo box empty; each line read is appended with a
            ' newline, so the text ends with one.
            If System.IO.File.Exists(sname) Then
                Dim Fs As System.IO.StreamReader = System.IO.File.OpenText(sname)
                While Fs.Peek >= 0
                    TextBoxMemo.Text = TextBoxMemo.Text + Fs.ReadLine + System.Environment.NewLine
                End While
                Fs.Close()
            End If
            ' Keeps an open parameter dialog in step with the newly selected report.
            If dlg IsNot Nothing AndAlso dlg.Visible Then
                dlg.specialInitial(getdt)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns the parameters for the open report from the CellPar table, matched on the report's
    ''' ReportModelSortName and a report type chosen from the item type; columns are aliased to the
    ''' captions shown in the dialog. Needs m_NowReport set; both callers ensure it.
    ''' </summary>
    Private Function getdt() As DataTable
        Dim dt As New DataTable
        Dim sql As String = "select CellParName as 参数名称,Memo as 描述 from CellPar where CellName=@CellName and ReportType=@ReportType"
        Dim cellName As String
        ' Default type used for item types not listed below, so an unmatched item type searches
        ' the same rows as the construction types.
        Dim reporttype As String = "清单"
        Select Case m_ItemType_ADll
            Case WaterCost.Module.ItemType.HIGHWAY
                reporttype = "公路"
            Case WaterCost.Module.ItemType.CONSTRUCTION_PROJECT, WaterCost.Module.ItemType.CONSTRUCTION_CENEER
                reporttype = "清单"
            Case WaterCost.Module.ItemType.LAND
                reporttype = "土地"
            Case WaterCost.Module.ItemType.WIND
                reporttype = "风电"
        End Select
        cellName = m_NowReport.ReportModelSortName
        ' A missing name becomes an empty string, which matches only rows whose CellName is empty.
        If cellName Is Nothing Then cellName = ""
        Dim paras As SqlParameter() = { _
            New SqlParameter("@CellName", cellName), _
            New SqlParameter("@ReportType", reporttype) _
        }
        ' Values are bound as parameters; the query yields a single table, which is returned as
        ' is.
        Dim DS As DataSet = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.Text, sql, paras)
        dt = DS.Tables(0)
        Return dt
    End Function
    Private Sub frmCellModel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Copies the designer's maximum size into the minimum size.
        Me.MinimumSize = Me.MaximumSize
    End Sub

    ''' <summary>
    ''' Returns the row of the group node for a sort name. Starting from 0, it repeats FindRow in
    ''' column 1 from the row after the last hit, with case-sensitive full-text matching and no
    ''' wrap, until it lands on a row above 0 that has no UserData, which skips leaves whose caption
    ''' equals the sort name. With the header at 0 and groups A at 1 and B at 2, "B" is found at row
    ''' 2. It is called only after the first pass in SpecialInitial has added every group row.
    ''' </summary>
    Private Function GetSortIndex(ByVal sort As String) As Integer
        Dim ret As Integer = 0
        While ret <= 0 OrElse m_Flex.Rows(ret).UserData IsNot Nothing
            ret = m_Flex.FindRow(sort, ret + 1, 1, True, True, False)
        End While
        Return ret
    End Function
#Region "编辑按钮事件-保存、打印设置、预览、恢复、退出"
    ''' <summary>
    ''' Writes the Cell control back over the template file; also run by COMM_LOAD so a loaded
    ''' backup replaces the file at once.
    ''' </summary>
    Private Sub COMM_SAVE_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_SAVE.Click
        If m_NowReport Is Nothing Then Return
        m_Grid.SaveFile(m_NowReport.TempletFileFullName, 0)
        m_Grid.closefile()
    End Sub

    ''' <summary>
    ''' Asks for a memo through frmCellBak and, when it returns 1 (the value of DialogResult.OK),
    ''' stores the control's current contents as a new PROJREPORTBAK row keyed by the template file
    ''' name. A buffer result of zero or less is reported as a failed save, and database errors are
    ''' shown as a message box.
    ''' </summary>
    Private Sub COMM_BAK_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_BAK.Click
        If m_NowReport Is Nothing Then Return
        Dim d As New frmCellBak(m_NowReport.TempletFile)
        Dim blob As Object
        If d.ShowDialog = 1 Then
            If m_Grid.SaveToBuffer(blob) <= 0 Then
                Resource.ShowMessage("WAR_FAILED_SAVECELL")
            Else
                Try
                    ' SaveToBuffer hands back the bytes as an Object; the cast expects a byte
                    ' array, and a failure here lands in the Catch below.
                    Dim sc As Byte() = DirectCast(blob, Byte())
                    Dim paras As SqlParameter() = { _
                        New SqlParameter("@ReportFileName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, _
                         String.Empty, DataRowVersion.Proposed, m_NowReport.TempletFile), _
                        New SqlParameter("@Memo", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, _
                         String.Empty, DataRowVersion.Proposed, d.TextBoxMemo.Text), _
                        New SqlParameter("@FileChars", SqlDbType.Image, sc.Length, ParameterDirection.Input, False, 0, 0, _
                         String.Empty, DataRowVersion.Proposed, sc) _
                    }
                    ' ReportFileName is sent as varchar of at most 50 and the memo as at most 100;
                    ' the byte array goes to the image column with its own length.
                    SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, ("INSERT dbo.PROJREPORTBAK" _
                                    & " (ReportFileName, Memo, FileChars)" _
                                    & " VALUES (@ReportFileName, @Memo, @FileChars)"), paras)
                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lets the user pick a backup of this template in frmCellOpen, reads its bytes by the chosen
    ''' id, loads them into the control and saves them over the template file, so the previous file
    ''' contents are replaced without a further prompt.
    ''' </summary>
    Private Sub COMM_LOAD_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_LOAD.Click
        If m_NowReport Is Nothing Then Return
        Dim d As New frmCellOpen(m_NowReport.TempletFile)
        If d.ShowDialog = 1 Then
            Dim o As Object = SqlHelper.ExecuteScalar(WaterCost.Module.FoundationConnstr.ConnStr, CommandType.Text, "select FileChars from dbo.PROJREPORTBAK WHERE ReportId=" & d.OpenId)
            m_Grid.ReadFromBuffer(o)
            COMM_SAVE_Click(Nothing, Nothing)
        End If
    End Sub
    Private Sub COMM_PAGESETUP_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_PAGESETUP.Click
        ' Opens the Cell control's own page setup dialog for printing.
        m_Grid.PrintPageSetup()
    End Sub

    Private Sub COMM_PRINTPVIEW_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_PRINTPVIEW.Click
        ' The form stays disabled while the preview runs, so no toolbar command can change the
        ' grid until PrintPreview returns.
        Me.Enabled = False
        m_Grid.PrintPreview(1, m_Grid.GetCurSheet)
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' After confirmation, opens the companion file named by the template path plus "b" (so "X.cll"
    ''' reads "X.cllb") and saves it over the template; the control keeps showing the restored
    ''' contents.
    ''' </summary>
    Private Sub COMM_RESTOREFILE_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_RESTOREFILE.Click
        If m_NowReport Is Nothing Then Return
        If Resource.ShowYesNo("SURE_RESTORE_ALL", True) Then
            m_Grid.OpenFile(m_NowReport.TempletFileFullName & "b", "")
            m_Grid.SaveFile(m_NowReport.TempletFileFullName, 0)
        End If
    End Sub

    Private Sub COMM_EXIT_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_EXIT.Click
        Me.Close()
    End Sub

    Private Sub COMM_EXPORT_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_EXPORT.Click
        If m_NowReport Is Nothing Then Return
        ' The copy keeps the template's file name inside the folder chosen here.
        Dim d As New FolderBrowserDialog
        d.Description = Resource.Items("SELECT_FOLDER")
        If d.ShowDialog() = DialogResult.OK Then
            Try
                ' Copies the file on disk, so edits not yet saved are not included. An existing
                ' file of the same name is overwritten, and any failure is shown as a message.
                IO.File.Copy(m_NowReport.TempletFileFullName, d.SelectedPath & "\" & m_NowReport.TempletFile, True)
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End If
    End Sub

    Private Sub COMM_IMPORT_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_IMPORT.Click
        ' Several .cll files may be chosen; each is copied into the Reports folder under its own
        ' name, replacing any file already there.
        Dim d As New OpenFileDialog
        d.Filter = "模板文件(*.cll)|*.cll"
        d.Multiselect = True
        If d.ShowDialog() = DialogResult.OK Then
            ' Guard for an empty result before the loop indexes FileNames.
            If d.FileNames Is Nothing Then Return
            Dim reload As Boolean = False
            For i As Integer = 0 To d.FileNames.Length - 1
                Try
                    Dim fi As New IO.FileInfo(d.FileNames(i))
                    Dim target As String = Application.StartupPath & "\Reports\" & fi.Name
                    IO.File.Copy(d.FileNames(i), target, True)
                    ' Full paths are compared case-insensitively, so a relative or differently
                    ' cased template path still counts as the same file.
                    If m_NowReport IsNot Nothing AndAlso String.Compare(IO.Path.GetFullPath(target), IO.Path.GetFullPath(m_NowReport.TempletFileFullName), True) = 0 Then reload = True
                Catch ex As Exception
                    ' A failed file is reported with its path and the loop moves on to the next
                    ' one.
                    MessageBox.Show(d.FileNames(i) & ": " & ex.Message)
                End Try
            Next
            ' Reloads the selected report when the import overwrote its template, so it is shown
            ' fresh. The tree is built only in SpecialInitial, so new
            ' files are not listed until the form is reopened.
            If reload Then m_Flex_AfterRowColChange(Nothing, Nothing)
        End If
    End Sub
#End Region
#Region "菜单事件-Cell的一些内部事件"
    ''' <summary>
    ''' Builds the right-click menu for the part of the Cell control that was clicked: section 1 the
    ''' cells, 2 a row header, 3 a column header, 5 a sheet tab and 6 the sheet list. Each entry's
    ''' id is the value MenuCommand switches on, so an id changed here must be changed there too.
    ''' </summary>
    Private Sub m_Grid_MenuStart(ByVal sender As Object, ByVal e As AxCELL50Lib._DCell2000Events_MenuStartEvent) Handles m_Grid.MenuStart
        With m_Grid
            If e.section = 1 Then
                '单元格弹出菜单
                .AddPopMenu(9000, "填充参数", 0)
                .AddPopMenu(9001, "", 0)
                .AddPopMenu(1000, "剪切(&T)", 0)
                .AddPopMenu(1001, "复制(&C)", 0)
                .AddPopMenu(1002, "粘贴(&P)", 0)
                .AddPopMenu(10031, "", 0)
                ' Undo and redo use a different id pair in each section (10032/10033, 10162/10163,
                ' 10292/10293); MenuCommand maps all three pairs to the same Undo and Redo calls.
                .AddPopMenu(10032, "撤消", 0)
                .AddPopMenu(10033, "恢复", 0)
                .AddPopMenu(1004, "", 0)
                .AddPopMenu(5001, "合并", 0)
                .AddPopMenu(5002, "撤销合并", 0)
                .AddPopMenu(1004, "", 0)
                .AddPopMenu(1005, "输入公式(&I)", 0)
                .AddPopMenu(1006, "格式刷(&M)", 0)
                .AddPopMenu(1007, "", 0)
                .AddPopMenu(1008, "清除内容(&C) ", 0)
                .AddPopMenu(1009, "清除公式(&L)", 0)

                .AddPopMenu(1010, "清除全部(&A)", 0)
                .AddPopMenu(1011, "", 0)
                .AddPopMenu(1012, "单元格格式(&C)...", 0)

            ElseIf e.section = 2 Then

                '行首弹出菜单
                .AddPopMenu(1014, "剪切(&T)", 0)
                .AddPopMenu(1015, "复制(&C)", 0)
                .AddPopMenu(1016, "粘贴(&P)", 0)

                .AddPopMenu(10161, "", 0)
                .AddPopMenu(10162, "撤消", 0)
                .AddPopMenu(10163, "恢复", 0)

                .AddPopMenu(1018, "", 1)
                .AddPopMenu(1019, "插入表行(&I)", 0)
                .AddPopMenu(1020, "删除表行(&D)", 0)
                .AddPopMenu(1021, "追加表行(&A)", 0)
                .AddPopMenu(1022, "", 0)
                .AddPopMenu(1023, "行高(&H)...", 0)

            ElseIf e.section = 3 Then

                '列首弹出菜单
                .AddPopMenu(1027, "剪切(&T)", 0)
                .AddPopMenu(1028, "复制(&C)", 0)
                .AddPopMenu(1029, "粘贴(&P)", 0)

                .AddPopMenu(10291, "", 0)
                .AddPopMenu(10292, "撤消", 0)
                .AddPopMenu(10293, "恢复", 0)

                .AddPopMenu(1031, "", 1)
                .AddPopMenu(1032, "插入表列(&I)", 0)
                .AddPopMenu(1033, "删除表列(&D)", 0)
                .AddPopMenu(1034, "追加表列(&A)", 0)
                .AddPopMenu(1035, "", 0)
                .AddPopMenu(1036, "列宽(&W)", 0)

            ElseIf e.section = 5 Then
                '标签弹出菜单
                .AddPopMenu(1040, "插入表页(&I)...", 0)
                .AddPopMenu(1041, "删除表页(&D)...", 0)
                .AddPopMenu(1042, "追加表页(&A)...", 0)
                .AddPopMenu(1043, "", 0)
                .AddPopMenu(1045, "表页排序(&S)...", 0)
            Else
                ' Lists one entry per sheet with id 1049 + i for sheet i - 1, flagging the current
                ' sheet differently. When the loop ends i is one past the sheet count, so 3 sheets
                ' give ids 1050 to 1052 and TotalMenu = 1053.
                If e.section = 6 Then
                    Dim i As Short
                    Dim a As Short
                    a = .GetTotalSheets()
                    Dim s As String
                    For i = 1 To a
                        s = .GetSheetLabel(i - 1)
                        If i - 1 = .GetCurSheet Then
                            .AddPopMenu((1049 + i), s, 8)
                        Else
                            .AddPopMenu((1049 + i), s, 0)
                        End If
                    Next
                    TotalMenu = (1049 + i)
                End If
            End If
        End With

    End Sub
    ''' <summary>
    ''' Runs the action for a menu id from MenuStart. Row and column edits read the current
    ''' selection, insert or delete as many rows or columns as it spans, and act on the current
    ''' sheet; afterwards any sheet-list id switches the current sheet.
    ''' </summary>
    Private Sub m_Grid_MenuCommand(ByVal sender As Object, ByVal e As AxCELL50Lib._DCell2000Events_MenuCommandEvent) Handles m_Grid.MenuCommand
        With m_Grid
            Select Case e.itemid
                Case 9000 '参数填充
                    FillPar_Click()
                Case 1000 ' 剪切
                    mnuEditCut_Click()
                Case 1001 ' 复制
                    mnuEditCopy_Click()
                Case 1002 ' 粘贴
                    mnuEditPaste_Click()
                Case 1005 ' 输入公式
                    mnuFormulaInput_Click()
                Case 1006 ' 格式刷
                    m_Grid.FormatPainter()
                Case 1008 ' 清除内容
                    mnuEditClearContent_Click()
                Case 1009 ' 清除公式
                    mnuEditClearFormula_Click()
                Case 1010 ' 清除全部
                    mnuEditClearAll_Click()
                Case 1012 '单元格格式
                    mnuFormatCell_Click()
                Case 1013 ' 超级链接
                    mnuEditHyperlink_Click()
                Case 5001 ' 合并
                    MergeCells()
                Case 5002 ' 撤消合并
                    unMergeCells()

                Case 1014 ' 行首弹出菜单-剪切
                    mnuEditCut_Click()
                Case 1015 '复制
                    mnuEditCopy_Click()

                Case 1016  '粘贴 

                    mnuEditPaste_Click()


                Case 1019 ' 插入行
                    Dim c1 As Integer
                    Dim c2 As Integer
                    Dim r1 As Integer
                    Dim r2 As Integer
                    m_Grid.GetSelectRange(c1, r1, c2, r2)
                    ' Inserts before the first selected row as many rows as are selected; with
                    ' rows 3 to 5 selected, 3 rows are inserted at row 3.
                    .InsertRow(r1, r2 - r1 + 1, m_Grid.GetCurSheet)
                Case 1020 '删除行
                    Dim c1 As Integer
                    Dim c2 As Integer
                    Dim r1 As Integer
                    Dim r2 As Integer
                    m_Grid.GetSelectRange(c1, r1, c2, r2)
                    ' Deletes every selected row, starting at the first one.
                    .DeleteRow(r1, r2 - r1 + 1, m_Grid.GetCurSheet)

                Case 1021  '追加行
                    Dim c1 As Integer
                    Dim c2 As Integer
                    Dim r1 As Integer
                    Dim r2 As Integer
                    m_Grid.GetSelectRange(c1, r1, c2, r2)
                    ' Appends after the last row by inserting at the row count, again as many rows
                    ' as the selection spans.
                    .InsertRow(.GetRows(m_Grid.GetCurSheet), r2 - r1 + 1, m_Grid.GetCurSheet)

                Case 1023 '行高 
                    mnuFormatRowHeight_Click()

                Case 1024 '适应行高 
                    mnuFormatRowBestHeight_Click()

                Case 1025 ' 隐藏

                    mnuFormatRowHidden_Click()


                Case 1026 ' 取消隐藏
                    mnuFormatRowUnhidden_Click()

                Case 1027 ' 剪切
                    mnuEditCut_Click()
                Case 1028  '复制
                    mnuEditCopy_Click()

                Case 1029 ' 粘贴
                    mnuEditPaste_Click()


                Case 1032  '插入列   
                    Dim c1 As Integer
                    Dim c2 As Integer
                    Dim r1 As Integer
                    Dim r2 As Integer
                    m_Grid.GetSelectRange(c1, r1, c2, r2)
                    ' Same as the row insert, but for the selected columns starting at the first
                    ' one.
                    .InsertCol(c1, c2 - c1 + 1, m_Grid.GetCurSheet)

                Case 1033  '删除列   
                    Dim c1 As Integer
                    Dim c2 As Integer
                    Dim r1 As Integer
                    Dim r2 As Integer
                    m_Grid.GetSelectRange(c1, r1, c2, r2)
                    .DeleteCol(c1, c2 - c1 + 1, m_Grid.GetCurSheet)

                Case 1034 '添加列
                    Dim c1 As Integer
                    Dim c2 As Integer
                    Dim r1 As Integer
                    Dim r2 As Integer
                    m_Grid.GetSelectRange(c1, r1, c2, r2)
                    ' Appends at the column count as many columns as are selected.
                    .InsertCol(.GetCols(m_Grid.GetCurSheet), c2 - c1 + 1, m_Grid.GetCurSheet)

                Case 1036 ' 列宽
                    mnuFormatColWidth_Click()
                Case 1037 ' 隐藏
                    mnuFormatColHidden_Click()
                Case 1038  ' 取消隐藏
                    mnuFormatColUnhidden_Click()
                Case 1040  '  插入表页
                    ' Inserts one sheet at the current sheet's index; append below inserts at the
                    ' total, that is after the last sheet.
                    .InsertSheet(m_Grid.GetCurSheet, 1)
                Case 1041  ' 删除表页
                    .DeleteSheet(m_Grid.GetCurSheet, 1)
                Case 1042  ' 追加表页
                    .InsertSheet(.GetTotalSheets(), 1)


                Case 1044  ' 重命名
                    mnuSheetRename_Click()
                Case 1045  ' 表页排序

                    mnuSheetStyleSheetSort_Click()
                Case 1047  ' 表页大小
                    mnuFormatSheetSize_Click()
                Case 1048  ' 存档该表
                    mnuFileSaveSheet_Click()
                Case 10032
                    m_Grid.Undo()
                Case 10033
                    m_Grid.Redo()
                Case 10162
                    m_Grid.Undo()
                Case 10163
                    m_Grid.Redo()
                Case 10292
                    m_Grid.Undo()
                Case 10293
                    m_Grid.Redo()
            End Select
            ' Reverses the numbering from MenuStart section 6: id 1049 + i selects sheet i - 1, so
            ' id 1050 selects sheet 0.
            Dim i As Integer
            For i = 1 To TotalMenu
                If e.itemid = 1049 + i Then
                    .SetCurSheet(i - 1)
                End If
            Next i

        End With
    End Sub

    ''' <summary>
    ''' Prefills the dialog with the current sheet's label and writes back whatever its str holds
    ''' once it closes.
    ''' </summary>
    Private Sub mnuSheetRename_Click()
        Dim f As New frmSetSheetLabel
        With f
            .str = m_Grid.GetSheetLabel(m_Grid.GetCurSheet)
            .ShowDialog()
            m_Grid.SetSheetLabel(m_Grid.GetCurSheet, .str)
        End With
    End Sub
    Private Sub mnuSheetStyleSheetSort_Click()
        m_Grid.SortStyleSheetDlg()
    End Sub

    ''' <summary>
    ''' The compage helpers pass the selected columns or rows, as first and last index, to the
    ''' matching Cell call; the clear-all variant needs no range.
    ''' </summary>
    Private Sub menuAddColCompage_Click()
        Dim c1 As Integer
        Dim c2 As Integer
        Dim r1 As Integer
        Dim r2 As Integer

        m_Grid.GetSelectRange(c1, r1, c2, r2)
        m_Grid.AddColCompages(c1, c2)
    End Sub

    Private Sub menuAddRowCompage_Click()
        Dim c1 As Integer
        Dim c2 As Integer
        Dim r1 As Integer
        Dim r2 As Integer

        m_Grid.GetSelectRange(c1, r1, c2, r2)
        m_Grid.AddRowCompages(r1, r2)
    End Sub

    Private Sub menuDefineVarDlg_Click()
        m_Grid.DefineVariableDlg()
    End Sub

    Private Sub menuDelAllCompage_Click()
        m_Grid.RemoveAllCompages()
    End Sub

    Private Sub menuDelColCompage_Click()
        Dim c1 As Integer
        Dim c2 As Integer
        Dim r1 As Integer
        Dim r2 As Integer

        m_Grid.GetSelectRange(c1, r1, c2, r2)
        m_Grid.DeleteColCompages(c1, c2)
    End Sub

    Private Sub menuDelRowCompage_Click()
        Dim c1 As Integer
        Dim c2 As Integer
        Dim r1 As Integer
        Dim r2 As Integer

        m_Grid.GetSelectRange(c1, r1, c2, r2)
        m_Grid.DeleteRowCompages(r1, r2)
    End Sub

    Private Sub mnuDataBlance_Click()
        m_Grid.BlanceDlg()
    End Sub

    Private Sub mnuDataRange3DEasySum_Click()
        m_Grid.Range3DEasySumDlg()
    End Sub

    Private Sub mnuDataRange3DQuery_Click()
        m_Grid.Range3DQueryDlg()
    End Sub

    Private Sub mnuDataRange3DSum_Click()
        m_Grid.Range3DSumDlg()
    End Sub

    Private Sub mnuDataRange3DView_Click()
        m_Grid.Range3DViewDlg()
    End Sub

    Private Sub mnuDataRangeClassSum_Click()
        m_Grid.RangeClassSumDlg()
    End Sub

    Private Sub mnuDataRangeQuery_Click()
        m_Grid.RangeQueryDlg()
    End Sub

    Private Sub mnuDataRangeSort_Click()
        m_Grid.RangeSortDlg()
    End Sub

    Private Sub mnuDataRotate_Click()
        m_Grid.RangeRotateDlg()
    End Sub

    Private Sub mnuDataSheet3DQuery_Click()
        m_Grid.Sheet3DQueryDlg()
    End Sub

    ''' <summary>
    ''' Each Clear wrapper differs only in the flag value it passes to the control; the menu uses
    ''' the content, formula and clear-all variants.
    ''' </summary>
    Private Sub mnuEditClearAll_Click()
        m_Grid.Clear(32)
    End Sub

    Private Sub mnuEditClearContent_Click()
        m_Grid.Clear(1)
    End Sub

    Private Sub mnuEditClearFormat_Click()
        m_Grid.Clear(8)
    End Sub

    Private Sub mnuEditClearFormula_Click()
        m_Grid.Clear(2)
    End Sub

    Private Sub mnuEditClearGraph_Click()
        m_Grid.Clear(16)
    End Sub

    Private Sub mnuEditClearHyperlink_Click()
        m_Grid.Clear(4)
    End Sub


    ''' <summary>
    ''' Copy and cut both take the whole current selection as their range.
    ''' </summary>
    Private Sub mnuEditCopy_Click()

        Dim c1 As Integer
        Dim c2 As Integer
        Dim r1 As Integer
        Dim r2 As Integer

        m_Grid.GetSelectRange(c1, r1, c2, r2)
        m_Grid.CopyRange(c1, r1, c2, r2)

    End Sub

    Private Sub mnuEditCut_Click()

        Dim c1 As Integer
        Dim c2 As Integer
        Dim r1 As Integer
        Dim r2 As Integer

        m_Grid.GetSelectRange(c1, r1, c2, r2)
        m_Grid.CutRange(c1, r1, c2, r2)

    End Sub

    ''' <summary>
    ''' The Fill wrappers likewise differ only in the flag value passed to the control.
    ''' </summary>
    Private Sub mnuEditFileRepeat_Click()

        m_Grid.Fill(16)

    End Sub

    Private Sub mnuEditFillBetweenSheet_Click()
        m_Grid.FillBetweenSheet()
    End Sub

    Private Sub mnuEditFillDown_Click()
        m_Grid.Fill(1)
    End Sub

    Private Sub mnuEditFillGrowth_Click()
        m_Grid.Fill(64)
    End Sub

    Private Sub mnuEditFillLear_Click()

        m_Grid.Fill(32)

    End Sub

    Private Sub mnuEditFillLeft_Click()
        m_Grid.Fill(8)
    End Sub

    Private Sub mnuEditFillRight_Click()
        m_Grid.Fill(2)
    End Sub

    Private Sub mnuEditFillSerial_Click()
        m_Grid.FillSerialDlg()
    End Sub

    Private Sub mnuEditFillUp_Click()
        m_Grid.Fill(4)
    End Sub

    Private Sub mnuEditFind_Click()
        Dim strTemp As String
        ' The find dialog opens prefilled with the text of the current cell on the current sheet.
        strTemp = m_Grid.GetCellString(m_Grid.GetCurrentCol, m_Grid.GetCurrentRow, m_Grid.GetCurSheet)
        m_Grid.FindDialogEx(0, strTemp)
    End Sub

    Private Sub mnuEditHyperlink_Click()

        m_Grid.HyperlinkDlg()

    End Sub


    Private Sub mnuEditPaste_Click()

        ' Pastes at the current cell of the control.
        m_Grid.Paste(m_Grid.GetCurrentCol(), m_Grid.GetCurrentRow(), 0, 0, 0)

    End Sub

    Private Sub mnuEditRedo_Click()
        Me.GetUndoRedo()
        m_Grid.Redo()

    End Sub

    Private Sub mnuEditReplace_Click()
        Dim strTemp As String
        ' The replace dialog's search text is prefilled from the current cell, with an empty
        ' replacement.
        strTemp = m_Grid.GetCellString(m_Grid.GetCurrentCol, m_Grid.GetCurrentRow, m_Grid.GetCurSheet)
        m_Grid.ReplaceDialog(strTemp, "")

    End Sub

    ''' <summary>
    ''' Toggles select-all: when the whole sheet is already selected the selection is cleared,
    ''' otherwise the full sheet is selected; Invalidate repaints in both cases.
    ''' </summary>
    Private Sub mnuEditSelectAll_Click()
        With m_Grid
            If GetSelectAllState() Then
                .ClearSelection()
                .Invalidate()
            Else
                ' Selects from 1,1 up to column and row count minus one, the same bounds
                ' GetSelectAllState tests, so two calls in a row return to no selection.
                .SelectRange(1, 1, .GetCols(.GetCurSheet) - 1, .GetRows(.GetCurSheet) - 1)
                .Invalidate()
            End If

        End With
    End Sub

    Private Sub mnuEditSpecialChar_Click()

        m_Grid.InsertSpecialCharDlg()

    End Sub

    Private Sub mnuEditUndo_Click()
        Me.GetUndoRedo()
        m_Grid.Undo()
    End Sub

    Public Sub GetUndoRedo()
        Dim blUndo As Boolean
        Dim blRedo As Boolean
        blUndo = m_Grid.GetUndoState()
        blRedo = m_Grid.GetRedoState()

    End Sub


#Region "行"
    ''' <summary>
    ''' Deletes from the first selected row a count taken from the dialog's r1 and r2 after it
    ''' closes; if they stay 2 and 4, three rows go.
    ''' </summary>
    Private Sub mnuFormatRowDelRow_Click()
        Dim c1 As Integer
        Dim c2 As Integer
        Dim f As New frmDelColRow
        Dim row1 As Integer
        Dim row2 As Integer
        m_Grid.GetSelectRange(c1, row1, c2, row2)
        With f
            .flag = "row"
            .r1 = row1
            .r2 = row2

            .ShowDialog()
            m_Grid.DeleteRow(row1, .r2 - .r1 + 1, m_Grid.GetCurSheet)

        End With
    End Sub
    ''' <summary>
    ''' The dialog is prefilled with the current row's height, and the value it returns is applied
    ''' to every selected row of the current sheet.
    ''' </summary>
    Private Sub mnuFormatRowHeight_Click()
        Dim f As New frmCellHeightWidth
        Dim h As Integer
        With f
            .h = m_Grid.GetRowHeight(0, m_Grid.GetCurrentRow, m_Grid.GetCurSheet)
            .flag = "rowheight"
            .ShowDialog()
            h = .h
        End With
        With m_Grid
            Dim c1 As Integer
            Dim c2 As Integer
            Dim r1 As Integer
            Dim r2 As Integer
            m_Grid.GetSelectRange(c1, r1, c2, r2)

            Dim i As Integer
            For i = r1 To r2
                .SetRowHeight(0, h, i, .GetCurSheet)
            Next i
        End With
    End Sub
    Private Sub mnuFormatRowHidden_Click()

        Dim c1 As Integer
        Dim c2 As Integer
        Dim r1 As Integer
        Dim r2 As Integer

        m_Grid.GetSelectRange(c1, r1, c2, r2)
        m_Grid.SetRowHidden(r1, r2)

    End Sub

    ''' <summary>
    ''' Inserts at the current row the count left in the dialog, starting from a default of 1.
    ''' </summary>
    Private Sub mnuFormatRowInsertRow_Click()

        Dim f As New frmInsertColRow
        With f
            .flag = "row"
            .ShowDialog()
        End With
        Dim a As Integer
        With f
            .flag = "row"
            .count = 1
            .ShowDialog()
            a = .count
        End With

        m_Grid.InsertRow(m_Grid.GetCurrentRow, a, m_Grid.GetCurSheet)

    End Sub
    ''' <summary>
    ''' Shows again the rows between the first and last selected row.
    ''' </summary>
    Private Sub mnuFormatRowUnhidden_Click()
        Dim c1 As Integer
        Dim c2 As Integer
        Dim r1 As Integer
        Dim r2 As Integer
        m_Grid.GetSelectRange(c1, r1, c2, r2)
        m_Grid.SetRowUnhidden(r1, r2)

    End Sub
    Private Sub mnuFormatSheetSize_Click()
        Dim f As New frmSetSize
        f.ShowDialog()
    End Sub
    ''' <summary>
    ''' GetSelectRange fills first column, first row, last column, last row, so here r1 and c1 hold
    ''' the column span and r2 and c2 the row span. Each cell in the selection has its merge range
    ''' looked up and that range unmerged.
    ''' </summary>
    Private Sub mnuFormatUnMerge_Click()

        Dim c1 As Integer
        Dim c2 As Integer
        Dim r1 As Integer
        Dim r2 As Integer
        Dim rec1 As Integer
        Dim rec2 As Integer
        Dim rer1 As Integer
        Dim rer2 As Integer

        m_Grid.GetSelectRange(r1, r2, c1, c2)
        Dim ii As Integer
        Dim jj As Integer
        For ii = r1 To c1
            For jj = r2 To c2
                m_Grid.GetMergeRange(ii, jj, rec1, rer1, rec2, rer2) '拆分,还原为原始状态
                m_Grid.UnmergeCells(rec1, rer1, rec2, rer2)
            Next jj
        Next ii

    End Sub
    Private Sub mnuFormulaBatchInput_Click()
        m_Grid.BatchInputFormulaDlg()
    End Sub

    ''' <summary>
    ''' Opens the formula wizard on the current cell.
    ''' </summary>
    Private Sub mnuFormulaInput_Click()
        m_Grid.FormulaWizard(m_Grid.GetCurrentCol(), m_Grid.GetCurrentRow())
    End Sub
    Private Sub mnuFileSaveSheet_Click()


        ' Passes the current sheet and an empty name to the control's sheet save.
        m_Grid.SaveSheet(m_Grid.GetCurSheet, "")

    End Sub
#End Region

#Region "单元格格式"
    Private Sub mnuFormatCell_Click()
        m_Grid.CellPropertyDlg()
    End Sub


#End Region

#Region "列"
    ''' <summary>
    ''' Appends at the column count the number of columns left in the dialog, default 1.
    ''' </summary>
    Private Sub mnuFormatColAppendCol_Click()


        Dim f As New frmInsertColRow
        With f
            .flag = "appcol"
            .ShowDialog()
        End With
        Dim a As Integer
        With f
            .flag = "appcol"
            .count = 1
            .ShowDialog()
            a = .count
        End With

        m_Grid.InsertCol(m_Grid.GetCols(m_Grid.GetCurSheet), a, m_Grid.GetCurSheet)


    End Sub

    Private Sub mnuFormatColHidden_Click()
        Dim c1 As Integer
        Dim c2 As Integer
        Dim r1 As Integer
        Dim r2 As Integer
        m_Grid.GetSelectRange(c1, r1, c2, r2)
        m_Grid.SetColHidden(c1, c2)

    End Sub

    ''' <summary>
    ''' Inserts at the current column the count returned by the dialog, starting from a default of
    ''' 1.
    ''' </summary>
    Private Sub mnuFormatColInsertCol_Click()

        Dim f As New frmInsertColRow
        Dim a As Integer
        With f
            .flag = "col"
            .count = 1
            .ShowDialog()
            a = .count
        End With

        m_Grid.InsertCol(m_Grid.GetCurrentCol, a, m_Grid.GetCurSheet)


    End Sub
    Private Sub mnuFormatColUnhidden_Click()
        Dim c1 As Integer
        Dim c2 As Integer
        Dim r1 As Integer
        Dim r2 As Integer

        m_Grid.GetSelectRange(c1, r1, c2, r2)
        m_Grid.SetColUnhidden(c1, c2)

    End Sub

    ''' <summary>
    ''' Works like the row height command, but reads the current column's width and applies it to
    ''' every selected column.
    ''' </summary>
    Private Sub mnuFormatColWidth_Click()
        Dim f As New frmCellHeightWidth
        Dim h As Integer
        With f
            .h = m_Grid.GetColWidth(0, m_Grid.GetCurrentCol, m_Grid.GetCurSheet)
            .flag = "colwidth"
            .ShowDialog()
            h = .h
        End With
        With m_Grid
            Dim c1 As Integer
            Dim c2 As Integer
            Dim r1 As Integer
            Dim r2 As Integer
            m_Grid.GetSelectRange(c1, r1, c2, r2)

            Dim i As Integer
            For i = c1 To c2
                .SetColWidth(0, h, i, .GetCurSheet)
            Next i
        End With
    End Sub
    ''' <summary>
    ''' Sets each selected row of the current sheet to its best height; a best height of zero counts
    ''' as False in the If, so that row is left unchanged.
    ''' </summary>
    Private Sub mnuFormatRowBestHeight_Click()
        Dim nHeight As Integer
        Dim i As Integer
        Dim nCurSheet As Integer
        Dim c1 As Integer
        Dim c2 As Integer
        Dim r1 As Integer
        Dim r2 As Integer
        With m_Grid
            nCurSheet = .GetCurSheet
            m_Grid.GetSelectRange(c1, r1, c2, r2)
            For i = r1 To r2

                nHeight = .GetRowBestHeight(i)
                If nHeight Then
                    .SetRowHeight(1, nHeight, i, nCurSheet)
                End If

            Next i

            .Invalidate()
        End With
    End Sub

#End Region

    ''' <summary>
    ''' True only when the selection runs exactly from column 1, row 1 to the last column and row,
    ''' the range that mnuEditSelectAll_Click selects.
    ''' </summary>
    Public Function GetSelectAllState() As Boolean
        With m_Grid
            Dim c1 As Integer
            Dim c2 As Integer
            Dim r1 As Integer
            Dim r2 As Integer
            Dim bl As Boolean
            m_Grid.GetSelectRange(c1, r1, c2, r2)
            If (c1 = 1 And r1 = 1 And c2 = .GetCols(.GetCurSheet) - 1 And r2 = .GetRows(.GetCurSheet) - 1) Then
                bl = True
            Else
                bl = False
            End If
            Return bl
        End With
    End Function

    ''' <summary>
    ''' Merges the current selection into a single merged range.
    ''' </summary>
    Private Sub MergeCells()

        With m_Grid
            Dim c1 As Integer
            Dim c2 As Integer
            Dim r1 As Integer
            Dim r2 As Integer

            m_Grid.GetSelectRange(c1, r1, c2, r2)
            .MergeCells(c1, r1, c2, r2)
        End With
    End Sub

    ''' <summary>
    ''' Unmerges using the selection's own corners; mnuFormatUnMerge_Click instead visits every cell
    ''' and looks up its merge range first.
    ''' </summary>
    Private Sub unMergeCells()

        With m_Grid
            Dim c1 As Integer
            Dim c2 As Integer
            Dim r1 As Integer
            Dim r2 As Integer

            m_Grid.GetSelectRange(c1, r1, c2, r2)
            .UnmergeCells(c1, r1, c2, r2)
        End With
    End Sub

    ''' <summary>
    ''' Both menu buttons set DropDown when clicked so their menu links show as a list.
    ''' </summary>
    Private Sub COMM_BAK_M_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_BAK_M.Click
        COMM_BAK_M.DropDown = True
    End Sub

    Private Sub COMM_LOAD_M_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_LOAD_M.Click
        COMM_LOAD_M.DropDown = True
    End Sub
#End Region
#Region "参数填充"
    ''' <summary>
    ''' Builds a new parameter dialog from the open report's parameters and shows it modeless, so
    ''' the grid stays editable while the dialog is open. The handler is removed before being added
    ''' so FindInPrice is attached only once, and the dialog is kept in dlg so row changes can
    ''' reload it.
    ''' </summary>
    Private Sub FillPar_Click()

        If m_NowReport Is Nothing Then Return
        dlg = New CellPars(getdt)
        Try
            RemoveHandler dlg.FindNext, AddressOf FindInPrice
        Catch ex As Exception
        End Try
        AddHandler dlg.FindNext, AddressOf FindInPrice


        dlg.Show()
    End Sub
    ''' <summary>
    ''' Writes the chosen parameter name into the current cell of the current sheet, replacing the
    ''' cell's text.
    ''' </summary>
    Private Sub FindInPrice(ByVal sender As Object, ByVal e As WaterCost.Item.CellPars.CellFindEventArgs)
        m_Grid.SetCellString(m_Grid.GetCurrentCol, m_Grid.GetCurrentRow, m_Grid.GetCurSheet, e.FindKey)
    End Sub
#End Region

End Class
#End Region
