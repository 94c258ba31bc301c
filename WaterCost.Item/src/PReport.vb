''' <summary>
''' Report page of a project window: the grid m_Flex lists the project's reports and the spreadsheet
''' control m_Grid shows and generates the selected report. The constructor calls SpecialInitial,
''' which builds the list columns, toolbars and context menu, then reads ItemSetup to pick a flat
''' list (SpecialInitialNoTree, sorted by order) or a tree grouped by sort name
''' (SpecialInitialWithTree). Double-clicking a row calls LoadReport, which either opens the
''' report's template or regenerates the report into a per-database data file and saves it through
''' COMM_SAVE_Click, making the report current in m_NowReport. Edits to list rows, up/down moves and
''' batch generation write back to the ItemReports table. m_AllowEdit gates nearly every handler,
''' and m_NowRefresh mutes row-change handling while rows are being swapped.
''' </summary>
Public Class PReport
    Inherits System.Windows.Forms.UserControl
    Implements IPageControls
    ''' <summary>
    ''' Owning form; supplies the project (connection, database name), the command holder the
    ''' commands register with, and the base toolbar.
    ''' </summary>
    Private m_Parent As FormItem
    ''' <summary>
    ''' Edit permission set through XAllowEdit; when False the list handlers exit early and
    ''' XAfterAction disables the commands.
    ''' </summary>
    Private m_AllowEdit As Boolean
    ''' <summary>
    ''' Report currently shown in m_Grid; set by MouseUp, DoubleClick, LoadReport and the batch
    ''' loop, and read by the create, save, export and option commands.
    ''' </summary>
    Private m_NowReport As WaterCost.Report.ReportBase
    ''' <summary>
    ''' True only while COMM_UP_Click or COMM_DOWN_Click swaps two rows, so the row change they
    ''' cause does not run the selection, click and double-click handlers.
    ''' </summary>
    Private m_NowRefresh As Boolean
    ''' <summary>
    ''' Highest sheet-switch menu id built by m_Grid_MenuStart; m_Grid_MenuCommand scans ids up to
    ''' this bound to find which sheet was picked.
    ''' </summary>
    Public TotalMenu As Integer
    ''' <summary>
    ''' Path of the current report's data file, built in LoadReport from the template path and the
    ''' database name, and used as the save target when the template view is off.
    ''' </summary>
    Private TempDataFile As String
    Private TempDataFile_Module As String


    ''' <summary>
    ''' Stores the owner before SpecialInitial runs, because that setup calls m_Parent for the
    ''' toolbar, the command holder and the database connection.
    ''' </summary>
    Sub New(ByVal p As FormItem)
        MyBase.New()
        '
        ' Windows 窗体设计器支持所必需的
        '
        InitializeComponent()
        m_Parent = p

        SpecialInitial()


    End Sub

    ''' <summary>
    ''' One-time setup: prepares m_Grid and the column layout of m_Flex, builds the left toolbar and
    ''' the list's context menu, builds the list in the stored view mode, and adds the right-hand
    ''' report toolbar.
    ''' </summary>
    Private Sub SpecialInitial()
        ' The spreadsheet control is logged in before undo is enabled and before any file is
        ' opened in it.
        m_Grid.Login("ReportUser", "<SERIAL>", "<LICENSE_KEY>")
        m_Grid.EnableUndo(1)
        WaterCost.Win.WinUtility.SetGridFace(m_Flex, True)
        ' Eight columns: 0 is the narrow row header, 1 report name, 2 print flag, 3 page count, 4
        ' blank pages before the report, 5 the order value (zero width, so hidden), 6 sheets to
        ' print as a comma list, 7 zero width. Setting Rows.Count to 1 leaves only the header row.
        m_Flex.Cols.Count = 8
        m_Flex.Rows.Count = 1
        m_Flex.ShowCursor = False
        m_Flex(0, 1) = "报表类型"
        m_Flex(0, 2) = "打印"
        m_Flex(0, 3) = "页数"
        m_Flex(0, 4) = "表前空页数"
        m_Flex(0, 5) = "order"
        m_Flex(0, 6) = "打印表页(,分隔)"
        m_Flex.Cols(1).Width = 250
        m_Flex.Cols(2).Width = 40
        m_Flex.Cols(3).Width = 40
        m_Flex.Cols(4).Width = 40
        ' The order column stays hidden yet carries data: the flat view sorts on it and the
        ' up/down moves keep it tied to row positions.
        m_Flex.Cols(5).Width = 0
        m_Flex.Cols(6).Width = 60
        m_Flex.Cols(7).Width = 0
        ' Typed columns give a checkbox for the print flag, integer editing for the page columns
        ' and free text for the sheet list.
        m_Flex.Cols(2).DataType = GetType(Boolean)
        m_Flex.Cols(3).DataType = GetType(Integer)
        m_Flex.Cols(4).DataType = GetType(Integer)
        m_Flex.Cols(5).DataType = GetType(Integer)
        m_Flex.Cols(6).DataType = GetType(String)
        ' Report names are read-only; the other columns can be edited and are saved in
        ' m_Flex_AfterEdit.
        m_Flex.Cols(1).AllowEditing = False
        m_Flex.Cols(0).Width = 20

        '报表右键菜单
        Dim cMenuReport As New C1.Win.C1Command.C1ContextMenu
        cMenuReport = New C1.Win.C1Command.C1ContextMenu
        ' The toolbar comes from the owning form; its last six links are removed before the report
        ' commands are appended.
        Dim tb As C1.Win.C1Command.C1ToolBar = m_Parent.CreateToolbar
        tb.CommandLinks.RemoveAt(tb.CommandLinks.Count - 1)
        tb.CommandLinks.RemoveAt(tb.CommandLinks.Count - 1)
        tb.CommandLinks.RemoveAt(tb.CommandLinks.Count - 1)
        tb.CommandLinks.RemoveAt(tb.CommandLinks.Count - 1)
        tb.CommandLinks.RemoveAt(tb.CommandLinks.Count - 1)
        tb.CommandLinks.RemoveAt(tb.CommandLinks.Count - 1)
        ' Commands are added to the parent's command holder before links are made for them; being
        ' WithEvents fields, their Click events reach the handlers below.
        COMM_UP = New C1.Win.C1Command.C1Command
        COMM_DOWN = New C1.Win.C1Command.C1Command
        m_Parent.C1HolderItemChild.Commands.Add(COMM_UP)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_DOWN)
        COMM_UP.Text = "上移"
        COMM_UP.ImageIndex = 19
        COMM_DOWN.Text = "下移"
        COMM_DOWN.ImageIndex = 20


        ' Each link wraps one command and shows both its image and its text.
        Dim clkUP, clkDOWN As C1.Win.C1Command.C1CommandLink
        clkUP = New C1.Win.C1Command.C1CommandLink(COMM_UP)
        clkUP.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Image Or C1.Win.C1Command.ButtonLookFlags.Text
        clkDOWN = New C1.Win.C1Command.C1CommandLink(COMM_DOWN)
        clkDOWN.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Image Or C1.Win.C1Command.ButtonLookFlags.Text

        COMM_GetPage = New C1.Win.C1Command.C1Command
        COMM_SetReportPars = New C1.Win.C1Command.C1Command
        m_Parent.C1HolderItemChild.Commands.Add(COMM_GetPage)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_SetReportPars)
        COMM_GetPage.Text = "计算页码"
        COMM_GetPage.ImageIndex = 29
        COMM_SetReportPars.Text = "设置参数"
        COMM_SetReportPars.ImageIndex = 39
        Dim clkGetPage As C1.Win.C1Command.C1CommandLink
        clkGetPage = New C1.Win.C1Command.C1CommandLink(COMM_GetPage)
        clkGetPage.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Image Or C1.Win.C1Command.ButtonLookFlags.Text
        Dim clkSetReportPars As C1.Win.C1Command.C1CommandLink
        clkSetReportPars = New C1.Win.C1Command.C1CommandLink(COMM_SetReportPars)
        clkSetReportPars.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Image Or C1.Win.C1Command.ButtonLookFlags.Text
        ' Delimiter draws a separator before the link; the page-count command is hidden yet its
        ' link is still added to the toolbar and to the context menu.
        clkGetPage.Delimiter = True
        COMM_GetPage.Visible = False
        tb.CommandLinks.Add(clkGetPage)
        tb.CommandLinks.Add(clkSetReportPars)

        COMM_ListManage = New C1.Win.C1Command.C1Command
        m_Parent.C1HolderItemChild.Commands.Add(COMM_ListManage)
        COMM_ListManage.Text = "引用同类项目报表列表"
        COMM_ListManage.ImageIndex = 9
        Dim clkListManage As C1.Win.C1Command.C1CommandLink
        clkListManage = New C1.Win.C1Command.C1CommandLink(COMM_ListManage)
        clkListManage.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Image Or C1.Win.C1Command.ButtonLookFlags.Text
        clkListManage.Delimiter = True
        tb.CommandLinks.Add(clkListManage)
        ' The same link objects serve both the toolbar and the right-click menu of m_Flex, so the
        ' menu offers move up, move down, page count, parameters and list import.
        cMenuReport.CommandLinks.Add(clkUP)
        cMenuReport.CommandLinks.Add(clkDOWN)
        cMenuReport.CommandLinks.Add(clkGetPage)
        cMenuReport.CommandLinks.Add(clkSetReportPars)
        cMenuReport.CommandLinks.Add(clkListManage)
        m_Parent.C1HolderItemChild.SetC1ContextMenu(m_Flex, cMenuReport)
        Dim tbSituation As Boolean
        ' ItemSetup supplies the view mode and the total page count from its first row; an empty
        ' table makes Rows(0) throw here.
        Dim dtIsShowAll As System.Data.DataTable = WaterCost.Module.SqlHelper.ExecuteDataset(m_Parent.TheItem.Connection, CommandType.Text, "select isShowAllReport, PageCounts  from itemsetup").Tables(0)

        tbSituation = CBool(dtIsShowAll.Rows(0).Item("isShowAllReport"))
        ' When the checkbox differs from the stored flag, setting Checked raises
        ' CkbShowAll_CheckedChanged, which builds the list and writes the same flag back; when
        ' they already match no event fires, so the list is built directly. Example: stored 1 with
        ' the box unchecked sets it to True, and the handler runs SpecialInitialWithTree.
        If Not CkbShowAll.Checked = tbSituation Then
            CkbShowAll.Checked = tbSituation
        ElseIf tbSituation Then
            SpecialInitialWithTree()
        Else
            SpecialInitialNoTree()
        End If

        Dim PageCounts As Integer
        PageCounts = CInt(dtIsShowAll.Rows(0).Item("PageCounts"))
        ' Shows the stored total page count; VReportAllPages_Leave writes user changes back.
        VReportAllPages.Text = PageCounts.ToString
        PanelToolRight.Controls.Add(GetRightToolbar())
        ' Row -1 leaves nothing selected, so no report is current until the user clicks or
        ' double-clicks one.
        m_Flex.Row = -1
    End Sub

    ''' <summary>
    ''' Rebuilds the flat list: one row per report, filled from ItemReports and sorted by the order
    ''' column. Resetting Rows.Count to 1 drops earlier rows so the view can be rebuilt on toggle.
    ''' </summary>
    Private Sub SpecialInitialNoTree()
        m_Flex.Rows.Count = 1

        ' Passes False to GetReportList where the tree view passes True.
        Dim allNames As WaterCost.Report.ReportCollection = WaterCost.Report.ReportUtility.GetReportList(System.Windows.Forms.Application.StartupPath & "\Reports", m_Parent.TheItem, False)
        Dim sortNames As New System.Collections.Specialized.StringCollection

        For i As Integer = 0 To allNames.Count - 1
            Dim colName As C1.Win.C1FlexGrid.Row = m_Flex.Rows.Add

            ' UserData holds the report object; handlers treat a row with UserData as a report row
            ' and skip rows without it.
            colName.UserData = allNames.Item(i)
            ' Column index Cols.Fixed, the first column after the fixed ones, holds the report
            ' name shown to the user.
            colName.Item(m_Flex.Cols.Fixed) = allNames.Item(i).ToString
            ' Single quotes in the name are doubled so the name stays one SQL literal: a name A'B
            ' becomes 'A''B'.
            Dim strAllReadySQL As String = String.Format("select   Name, SmallOrder, IsPrint, PageSum, PageBeginID ,exportFileName from dbo.ItemReports  where Name='{0}'", Replace(allNames.Item(i).ToString, "'", "''"))
            Dim dt As DataTable = WaterCost.Module.SqlHelper.ExecuteDataset(m_Parent.TheItem.Connection, CommandType.Text, strAllReadySQL).Tables(0)

            ' Each listed report needs a matching ItemReports row; without one, Rows(0) throws and
            ' the list build stops.
            colName.Item(2) = dt.Rows(0).Item("IsPrint")
            colName.Item(3) = dt.Rows(0).Item("PageSum")
            colName.Item(4) = dt.Rows(0).Item("PageBeginID")
            colName.Item(5) = dt.Rows(0).Item("SmallOrder")
            colName.Item(6) = dt.Rows(0).Item("exportFileName")
        Next
        ' Rows are ordered by ascending SmallOrder in column 5; the tree view switches sorting off
        ' instead.
        m_Flex.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.SingleColumn
        m_Flex.Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, 5)

    End Sub


    ''' <summary>
    ''' Rebuilds the list as a tree: a first pass adds one level-0 group row per distinct
    ''' ReportSortName in first-seen order, and a second pass appends each report as the last child
    ''' of its group, so reports keep list order within a group.
    ''' </summary>
    Private Sub SpecialInitialWithTree()
        m_Flex.Rows.Count = 1
        Dim allNames As WaterCost.Report.ReportCollection = WaterCost.Report.ReportUtility.GetReportList(System.Windows.Forms.Application.StartupPath & "\Reports", m_Parent.TheItem, True)
        Dim sortNames As New System.Collections.Specialized.StringCollection
        ' Sorting is switched off, so rows stay in the order the nodes are added.
        m_Flex.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        m_Flex.Tree.Column = 1

        For i As Integer = 0 To allNames.Count - 1
            ' The StringCollection tracks group names already added, so each sort name gets
            ' exactly one group row; group rows get no UserData.
            If Not sortNames.Contains(allNames.Item(i).ReportSortName) Then
                sortNames.Add(allNames.Item(i).ReportSortName)
                Dim colName As C1.Win.C1FlexGrid.Row = m_Flex.Rows.Add
                colName.Item(m_Flex.Cols.Fixed) = allNames.Item(i).ReportSortName
                colName.IsNode = True
                colName.Node.Level = 0
            End If
        Next
        For i As Integer = 0 To allNames.Count - 1
            ' GetSortIndex returns the group row for this report's sort name, skipping report rows
            ' that happen to carry the same text.
            Dim indexRowNameParent As Integer = GetSortIndex(allNames.Item(i).ReportSortName)
            Dim colName As C1.Win.C1FlexGrid.Row
            ' AddNode with LastChild appends below the group's existing children and returns the
            ' new node, whose Row is then filled like a flat-view row.
            colName = m_Flex.Rows(indexRowNameParent).Node.AddNode(C1.Win.C1FlexGrid.NodeTypeEnum.LastChild, Nothing).Row
            colName.UserData = allNames.Item(i)
            colName.Item(m_Flex.Cols.Fixed) = allNames.Item(i).ToString

            Dim strAllReadySQL As String = String.Format("select   Name, SmallOrder, IsPrint, PageSum, PageBeginID ,exportFileName from dbo.ItemReports  where Name='{0}'", Replace(allNames.Item(i).ToString, "'", "''"))
            Dim dt As DataTable = WaterCost.Module.SqlHelper.ExecuteDataset(m_Parent.TheItem.Connection, CommandType.Text, strAllReadySQL).Tables(0)

            colName.Item(2) = dt.Rows(0).Item("IsPrint")
            colName.Item(3) = dt.Rows(0).Item("PageSum")
            colName.Item(4) = dt.Rows(0).Item("PageBeginID")
            colName.Item(5) = dt.Rows(0).Item("SmallOrder")
            colName.Item(6) = dt.Rows(0).Item("exportFileName")
        Next

    End Sub

    Friend WithEvents COMM_OPTION As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_CREATE As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_SAVE As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_SAVEAS As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_PAGESETUP As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_EDIT As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_PRINTPVIEW As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_UP As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_DOWN As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_ListManage As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_GetPage As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_SetReportPars As C1.Win.C1Command.C1Command


    ''' <summary>
    ''' Builds the right-hand toolbar of report commands (options, regenerate, save, export, page
    ''' setup, preview, template management); each command is registered with the parent holder and
    ''' linked with image and text.
    ''' </summary>
    Private Function GetRightToolbar() As C1.Win.C1Command.C1ToolBar
        COMM_OPTION = New C1.Win.C1Command.C1Command
        COMM_CREATE = New C1.Win.C1Command.C1Command
        COMM_SAVE = New C1.Win.C1Command.C1Command
        COMM_SAVEAS = New C1.Win.C1Command.C1Command
        COMM_PAGESETUP = New C1.Win.C1Command.C1Command
        COMM_PRINTPVIEW = New C1.Win.C1Command.C1Command
        COMM_EDIT = New C1.Win.C1Command.C1Command

        m_Parent.C1HolderItemChild.Commands.Add(COMM_OPTION)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_CREATE)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_SAVE)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_SAVEAS)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_PAGESETUP)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_PRINTPVIEW)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_EDIT)
        COMM_OPTION.Text = "报表选项"
        COMM_OPTION.ToolTipText = "设置当前报表的选项"
        COMM_OPTION.ImageIndex = 39

        COMM_CREATE.Text = "重新生成"
        COMM_CREATE.ImageIndex = 23

        COMM_SAVE.Text = "保存"
        COMM_SAVE.ImageIndex = 33
        COMM_SAVE.ToolTipText = "保存报表"

        COMM_SAVEAS.Text = "导出"
        COMM_SAVEAS.ImageIndex = 27
        COMM_SAVEAS.ToolTipText = "导出为Excel文件"

        COMM_PAGESETUP.Text = "页面设置"
        COMM_PAGESETUP.ImageIndex = 38
        COMM_PAGESETUP.ToolTipText = "设置打印页面"

        COMM_PRINTPVIEW.Text = "预览"
        COMM_PRINTPVIEW.ImageIndex = 37
        COMM_PRINTPVIEW.ToolTipText = "打印及打印预览"

        COMM_EDIT.Text = "模板管理"
        COMM_EDIT.ImageIndex = 36
        COMM_EDIT.ToolTipText = "修改报表模板"

        Dim Clk As C1.Win.C1Command.C1CommandLink
        Dim tb As New C1.Win.C1Command.C1ToolBar
        tb.AutoSize = True
        tb.Movable = False
        ' Starting size only; AutoSize lets the bar grow to fit its links.
        tb.Size = New System.Drawing.Size(174, 24)

        Clk = New C1.Win.C1Command.C1CommandLink(COMM_OPTION)
        Clk.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Image Or C1.Win.C1Command.ButtonLookFlags.Text
        ' Delimiters put separators before the options link and before page setup, dividing the
        ' bar into three groups.
        Clk.Delimiter = True
        tb.CommandLinks.Add(Clk)

        Clk = New C1.Win.C1Command.C1CommandLink(COMM_CREATE)
        Clk.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Image Or C1.Win.C1Command.ButtonLookFlags.Text
        tb.CommandLinks.Add(Clk)

        Clk = New C1.Win.C1Command.C1CommandLink(COMM_SAVE)
        Clk.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Image Or C1.Win.C1Command.ButtonLookFlags.Text
        tb.CommandLinks.Add(Clk)

        Clk = New C1.Win.C1Command.C1CommandLink(COMM_SAVEAS)
        Clk.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Image Or C1.Win.C1Command.ButtonLookFlags.Text
        tb.CommandLinks.Add(Clk)

        Clk = New C1.Win.C1Command.C1CommandLink(COMM_PAGESETUP)
        Clk.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Image Or C1.Win.C1Command.ButtonLookFlags.Text
        Clk.Delimiter = True
        tb.CommandLinks.Add(Clk)

        Clk = New C1.Win.C1Command.C1CommandLink(COMM_PRINTPVIEW)
        Clk.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Image Or C1.Win.C1Command.ButtonLookFlags.Text
        tb.CommandLinks.Add(Clk)

        Clk = New C1.Win.C1Command.C1CommandLink(COMM_EDIT)
        Clk.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Image Or C1.Win.C1Command.ButtonLookFlags.Text
        tb.CommandLinks.Add(Clk)

        Return tb
    End Function


    ''' <summary>
    ''' Shows or regenerates report r in m_Grid. In template view it only opens the report's
    ''' template. Otherwise it derives the data file path, reuses that file unless mustRecreate is
    ''' True or the file cannot be opened, and otherwise fills the template's sheets through
    ''' r.WriteWorkSheet and saves the result. isBatch skips writing the page count into the
    ''' selected list row.
    ''' </summary>
    Private Function LoadReport(ByVal r As WaterCost.Report.ReportBase, ByVal mustRecreate As Boolean, Optional ByVal isBatch As Boolean = False) As Boolean
        ' Template view: exceptions are swallowed and True is returned in every path, so callers
        ' show no failure message; a -1 from OpenFile shows REPORT_NO_MODEL instead.
        If Me.ckbShowModule.Checked Then
            Try
                If m_Grid.OpenFile(r.TempletFileFullName, "") = -1 Then
                    Resource.ShowMessage("REPORT_NO_MODEL")
                    Return True
                Else
                    m_Grid.closefile()
                End If
            Catch ex As Exception

            End Try

            Return True
        Else
            ' Data file path: the template path plus "_data", with the database name and an
            ' underscore put in front of the file name. Example: D:\Rep\Cost.cll in database P1
            ' gives D:\Rep\P1_Cost.cll_data. The template path must contain a backslash, or
            ' Substring gets a negative length.
            TempDataFile_Module = r.TempletFileFullName
            TempDataFile = r.TempletFileFullName & "_data"
            Dim FilePath As String = TempDataFile.Substring(0, TempDataFile.LastIndexOf("\"c))
            Dim OldFileName As String = TempDataFile.Substring(TempDataFile.LastIndexOf("\"c) + 1, TempDataFile.Length - TempDataFile.LastIndexOf("\"c) - 1)
            TempDataFile = FilePath & "\" & m_Parent.TheItem.DBName & "_" & OldFileName
            ' Stores the derived path in the report's ItemReports row, quotes doubled in both
            ' values.
            WaterCost.Module.SqlHelper.ExecuteNonQuery(m_Parent.TheItem.Connection, CommandType.Text, String.Format("update  dbo.ItemReports set TempDataFile='{0}' where Name='{1}'  ", Replace(TempDataFile, "'", "''"), Replace(r.ToString(), "'", "''")))

            ' When not forced, an OpenFile result of 1 on the existing data file means it can be
            ' shown as is; any other result sets mustRecreate. An exception here leaves
            ' mustRecreate False.
            If mustRecreate = False Then
                Try
                    mustRecreate = Not (m_Grid.OpenFile(TempDataFile, "") = 1)
                Catch ex As Exception
                End Try
            End If


            ' SetReportInformation fills TextBoxMsg, and its result decides whether the bottom
            ' panel shows.
            Me.PanelBottom.Visible = r.SetReportInformation(Me.TextBoxMsg)

            ' Reuse path: the opened data file stays in the grid and the report becomes current
            ' without regeneration.
            If mustRecreate = False Then
                m_NowReport = r
                Return True
            End If

            ' Regeneration covers sheets startSheet to endSheet of the template; with 3 sheets
            ' that is 0 to 2.
            Dim startSheet As Integer = 0
            Dim endSheet As Integer = -1
            Dim ok As Boolean
            Try
                ' The control is disabled and the wait cursor shown during generation; Finally
                ' restores both even when generation throws.
                Me.Enabled = False
                Me.Cursor = Cursors.WaitCursor
                ok = (m_Grid.OpenFile(r.TempletFileFullName, "") >= 0)
                If ok Then
                    endSheet = m_Grid.GetTotalSheets - 1
                    ok = r.WriteWorkSheet(m_Grid, startSheet, endSheet)

                    ' In batch mode the page count is skipped here because BtnCreateBatch writes
                    ' it to the row it is iterating, which need not be the selected row.
                    If Not isBatch Then
                        m_Flex.Rows(m_Flex.Row)(3) = UpdateSumPage(r.ToString)
                    End If

                End If
                ' After generation the grid returns to the first sheet and top row.
                m_Grid.closefile()
                m_Grid.SetCurSheet(0)
                m_Grid.SetTopRow(0)
            Catch eAll As Exception
                ok = False
            Finally
                Me.Enabled = True
                Me.Cursor = Cursors.Default
            End Try

            ' The report becomes current even when generation failed. Success saves through
            ' COMM_SAVE_Click, which writes to TempDataFile because this branch runs only with the
            ' template view off; failure clears the grid with ResetContent.
            m_NowReport = r
            If ok Then
                COMM_SAVE_Click(Nothing, Nothing)
            Else
                m_Grid.ResetContent()
            End If

            ' The batch flag is cleared after every regeneration, so a later single regeneration
            ' runs as non-batch; BtnCreateBatch sets it before each call.
            r.ReportIsBatchCreate = False

            Return ok
        End If


    End Function

    ''' <summary>
    ''' Finds the group row whose name column exactly matches sort (case-sensitive, no wrap). The
    ''' loop keeps searching past matches that carry UserData, so a report row with the same text as
    ''' its group is skipped. Starting at 0 makes the first search begin at row 1. Example: if row 4
    ''' is a report named X and row 6 is group X, the search hits 4, continues from 5 and returns 6.
    ''' </summary>
    Private Function GetSortIndex(ByVal sort As String) As Integer
        Dim result As Integer = 0

        While result <= 0 OrElse m_Flex.Rows(result).UserData IsNot Nothing
            result = m_Flex.FindRow(sort, result + 1, 1, True, True, False)
        End While

        Return result
    End Function

    ''' <summary>
    ''' Totals the printed pages of the report in m_Grid, saves the total to PageSum and returns it.
    ''' The sheet list from column exportFileName holds 1-based sheet numbers separated by commas;
    ''' an empty list counts only the first sheet.
    ''' </summary>
    Private Function UpdateSumPage(ByVal Name As String) As Integer
        Dim res As Integer = 0
        Dim sqlStr As String
        Dim strAllReadySQL As String = String.Format("select exportFilename from  dbo.ItemReports  where Name='{0}' ", Replace(Name, "'", "''"))
        ' When no row matches, ExecuteScalar yields Nothing, and appending "" turns it into an
        ' empty string, so only sheet 0 is counted.
        Dim pages As String = CStr(WaterCost.Module.SqlHelper.ExecuteScalar(m_Parent.TheItem.Connection, CommandType.Text, strAllReadySQL)) & ""
        Dim ss() As String = pages.Split(","c)
        If pages = "" Then
            res = res + m_Grid.PrintGetPages(0)
        Else

            For i As Integer = 0 To m_Grid.GetTotalSheets - 1
                ' Entries must equal the sheet number text exactly, so " 3" with a space does not
                ' select sheet 3. Example: list "1,3" on a four-sheet report sums PrintGetPages(0)
                ' and PrintGetPages(2).
                If Array.IndexOf(ss, (i + 1).ToString) >= 0 Then
                    res = res + m_Grid.PrintGetPages(i)
                End If
            Next
        End If
        sqlStr = String.Format("update  dbo.ItemReports set  PageSum ={0} where Name='{1}' ", res, Replace(Name, "'", "''"))
        WaterCost.Module.SqlHelper.ExecuteNonQuery(m_Parent.TheItem.Connection, CommandType.Text, sqlStr)
        Return res
    End Function

    ''' <summary>
    ''' 选中项目改变时
    ''' </summary>
    Private Sub m_Flex_AfterRowColChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles m_Flex.AfterRowColChange
        ' Returns early while rows are swapped, without edit permission, with no valid selection,
        ' or on a group row that has no report.
        If m_NowRefresh = True Then Exit Sub
        If Not m_AllowEdit Then Exit Sub
        If Not m_Flex.Selection.IsValid Then Exit Sub
        If m_Flex.Rows(m_Flex.Row).UserData Is Nothing Then Exit Sub

        Dim r As WaterCost.Report.ReportBase = CType(m_Flex.Rows(m_Flex.Row).UserData, WaterCost.Report.ReportBase)
        ' The parameters command is usable only when the selected report needs format settings.
        Me.COMM_SetReportPars.Enabled = r.NeedSetFormat

    End Sub

    ''' <summary>
    ''' A non-right click in the name column makes that row's report current without loading it, so
    ''' commands such as options act on it; right clicks are left to the context menu.
    ''' </summary>
    Private Sub m_Flex_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_Flex.MouseUp
        If e.Button = MouseButtons.Right Then Exit Sub
        If m_Flex.Col <> 1 Then Exit Sub

        If m_NowRefresh = True Then Exit Sub
        If Not m_AllowEdit Then Exit Sub
        If Not m_Flex.Selection.IsValid Then Exit Sub
        If m_Flex.Rows(m_Flex.Row).UserData Is Nothing Then Exit Sub

        Dim r As WaterCost.Report.ReportBase = CType(m_Flex.Rows(m_Flex.Row).UserData, WaterCost.Report.ReportBase)
        m_NowReport = r

    End Sub
    ''' <summary>
    ''' 双击报表条目切换报表
    ''' </summary>
    Private Sub m_Flex_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Flex.DoubleClick
        If m_NowRefresh = True Then Exit Sub
        If Not m_AllowEdit Then Exit Sub
        If Not m_Flex.Selection.IsValid Then Exit Sub
        If m_Flex.Rows(m_Flex.Row).UserData Is Nothing Then Exit Sub

        Dim r As WaterCost.Report.ReportBase = CType(m_Flex.Rows(m_Flex.Row).UserData, WaterCost.Report.ReportBase)
        m_NowReport = r
        If LoadReport(r, True) = False Then
            Resource.ShowMessage("REPORT_FAILED")
        End If


    End Sub

    ''' <summary>
    ''' Moves the selected report one row up by swapping it with the row above. The two reports
    ''' exchange SmallOrder values in the database inside one transaction, then the rows swap name,
    ''' print flag, pages, blank pages, sheet list and UserData. Column 5 is not swapped, so each
    ''' row position keeps its order value. Example: X at row 3 with order 30 and Y at row 2 with
    ''' order 20 end with X at row 2 holding 20 and Y at row 3 holding 30.
    ''' </summary>
    Private Sub COMM_UP_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_UP.Click
        Dim index As Integer = m_Flex.Row
        Dim isPrint As Boolean, pages As Integer, pageid As Integer, sort As Integer, SPages As String

        ' The first row below the header cannot move up.
        If index = m_Flex.Rows.Fixed Then Exit Sub


        If Not m_AllowEdit Then Exit Sub
        If Not m_Flex.Selection.IsValid Then Exit Sub

        Dim rowChoice As C1.Win.C1FlexGrid.Row = m_Flex.Rows(index)
        Dim rowAfter As C1.Win.C1FlexGrid.Row = m_Flex.Rows(index - 1)

        If rowChoice Is Nothing Or rowAfter Is Nothing Then Exit Sub

        Dim rChoice As WaterCost.Report.ReportBase = CType(rowChoice.UserData, WaterCost.Report.ReportBase)
        Dim rAfter As WaterCost.Report.ReportBase = CType(rowAfter.UserData, WaterCost.Report.ReportBase)

        ' The transaction opens before the values are read and is passed to SetSmallOrder so both
        ' order updates commit or roll back together. A neighbour without a report, such as a tree
        ' group row, makes the second SetSmallOrder throw, and the rollback runs before any grid
        ' cell has changed.
        Dim t As System.Data.SqlClient.SqlTransaction = m_Parent.TheItem.Connection.BeginTransaction
        isPrint = CBool(rowChoice.Item(2))
        pages = CInt(rowChoice.Item(3))
        pageid = CInt(rowChoice.Item(4))
        sort = CInt(rowChoice.Item(5))
        SPages = CStr(rowChoice.Item(6))

        Dim isPrintA As Boolean = CBool(rowAfter.Item(2))
        Dim pagesA As Integer = CInt(rowAfter.Item(3))
        Dim pageidA As Integer = CInt(rowAfter.Item(4))
        Dim sortA As Integer = CInt(rowAfter.Item(5))
        Dim SpagesA As String = CStr(rowAfter.Item(6))

        Dim tmp As Integer

        Try
            ' Muting row-change handling keeps the Row change below from running the selection
            ' handler.
            m_NowRefresh = True
            tmp = sort
            rChoice.SetSmallOrder(t, sortA)
            rAfter.SetSmallOrder(t, tmp)

            rowChoice.Item(m_Flex.Cols.Fixed) = rAfter.ToString
            rowChoice.Item(2) = isPrintA
            rowChoice.Item(3) = pagesA
            rowChoice.Item(4) = pageidA
            rowChoice.Item(6) = SpagesA
            rowAfter.Item(m_Flex.Cols.Fixed) = rChoice.ToString
            rowAfter.Item(2) = isPrint
            rowAfter.Item(3) = pages
            rowAfter.Item(4) = pageid
            rowAfter.Item(6) = SPages
            rowChoice.UserData = rAfter
            rowAfter.UserData = rChoice

            ' The selection follows the moved report to its new row before the commit.
            m_Flex.Row = index - 1
            t.Commit()
        Catch eAll As Exception
            t.Rollback()
        Finally
            m_NowRefresh = False
        End Try

    End Sub


    ''' <summary>
    ''' Moves the selected report one row down with the same swap as COMM_UP_Click: order values are
    ''' exchanged in one transaction, the displayed values and UserData are swapped, and column 5
    ''' stays with its row position.
    ''' </summary>
    Private Sub COMM_DOWN_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_DOWN.Click
        Dim index As Integer = m_Flex.Row
        Dim isPrint As Boolean, pages As Integer, pageid As Integer, sort As Integer, SPages As String
        ' The last row cannot move down.
        If index = m_Flex.Rows.Count - 1 Then Exit Sub
        If Not m_AllowEdit Then Exit Sub
        If Not m_Flex.Selection.IsValid Then Exit Sub

        Dim rowChoice As C1.Win.C1FlexGrid.Row = m_Flex.Rows(index)
        Dim rowAfter As C1.Win.C1FlexGrid.Row = m_Flex.Rows(index + 1)

        If rowChoice Is Nothing Or rowAfter Is Nothing Then Exit Sub

        Dim rChoice As WaterCost.Report.ReportBase = CType(rowChoice.UserData, WaterCost.Report.ReportBase)
        Dim rAfter As WaterCost.Report.ReportBase = CType(rowAfter.UserData, WaterCost.Report.ReportBase)

        Dim t As System.Data.SqlClient.SqlTransaction = m_Parent.TheItem.Connection.BeginTransaction
        isPrint = CBool(rowChoice.Item(2))
        pages = CInt(rowChoice.Item(3))
        pageid = CInt(rowChoice.Item(4))
        sort = CInt(rowChoice.Item(5))
        SPages = CStr(rowChoice.Item(6))

        Dim isPrintA As Boolean = CBool(rowAfter.Item(2))
        Dim pagesA As Integer = CInt(rowAfter.Item(3))
        Dim pageidA As Integer = CInt(rowAfter.Item(4))
        Dim sortA As Integer = CInt(rowAfter.Item(5))
        Dim SpagesA As String = CStr(rowAfter.Item(6))

        Dim tmp As Integer

        Try
            m_NowRefresh = True
            tmp = sort
            rChoice.SetSmallOrder(t, sortA)
            rAfter.SetSmallOrder(t, tmp)

            rowChoice.Item(m_Flex.Cols.Fixed) = rAfter.ToString
            rowAfter.Item(m_Flex.Cols.Fixed) = rChoice.ToString
            rowChoice.Item(2) = isPrintA
            rowChoice.Item(3) = pagesA
            rowChoice.Item(4) = pageidA
            rowChoice.Item(6) = SpagesA
            rowAfter.Item(2) = isPrint
            rowAfter.Item(3) = pages
            rowAfter.Item(4) = pageid
            rowAfter.Item(6) = SPages
            rowChoice.UserData = rAfter
            rowAfter.UserData = rChoice

            m_Flex.Row = index + 1
            t.Commit()
        Catch eAll As Exception
            t.Rollback()
        Finally
            m_NowRefresh = False
        End Try
    End Sub

    ''' <summary>
    ''' Opens the selected report's format settings when it needs them; unlike
    ''' COMM_SetReportPars_Click, exceptions from SetReportFormat are not caught here.
    ''' </summary>
    Private Sub COMM_GetPage_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_GetPage.Click
        Dim index As Integer = m_Flex.Row

        If index < m_Flex.Rows.Fixed Then Exit Sub
        If Not m_AllowEdit Then Exit Sub
        If Not m_Flex.Selection.IsValid Then Exit Sub

        Dim row As C1.Win.C1FlexGrid.Row = m_Flex.Rows(index)

        If row Is Nothing Then Exit Sub

        Dim r As WaterCost.Report.ReportBase = CType(row.UserData, WaterCost.Report.ReportBase)
        If r.NeedSetFormat Then r.SetReportFormat()
    End Sub

    ''' <summary>
    ''' Opens the selected report's format settings when it needs them, swallowing any exception
    ''' from the dialog; the report is not regenerated here.
    ''' </summary>
    Private Sub COMM_SetReportPars_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_SetReportPars.Click
        Dim index As Integer = m_Flex.Row

        If index < m_Flex.Rows.Fixed Then Exit Sub
        If Not m_AllowEdit Then Exit Sub
        If Not m_Flex.Selection.IsValid Then Exit Sub

        Dim row As C1.Win.C1FlexGrid.Row = m_Flex.Rows(index)

        If row Is Nothing Then Exit Sub

        Dim r As WaterCost.Report.ReportBase = CType(row.UserData, WaterCost.Report.ReportBase)
        Try
            If r.NeedSetFormat Then r.SetReportFormat()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Imports list settings from another project database chosen in the dialog: SmallOrder is
    ''' copied for every report with the same name, and IsPrint only where it is 0 locally. The list
    ''' is then rebuilt flat.
    ''' </summary>
    Private Sub COMM_ListManage_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_ListManage.Click
        Dim dlg As New dlgListReportManage(m_Parent)
        dlg.ShowDialog()
        If dlg.DialogResult = DialogResult.OK Then
            Dim dbName As String = dlg.dbName
            ' The chosen database name goes in as the prefix of a three-part table name.
            Dim sqlAllreadFixReports As String = " UPDATE A set A.SmallOrder=B.SmallOrder from  dbo.ItemReports A , {0} .dbo.ItemReports B where A.Name=B.Name "
            ' Because only rows with A.IsPrint=0 are updated, the import can switch printing on
            ' but never off.
            Dim sqlAllreadFixIsPrint As String = " UPDATE A set A.IsPrint=B.IsPrint  from  dbo.ItemReports A , {0}.dbo.ItemReports B where A.Name=B.Name and A.IsPrint=0 "
            WaterCost.Module.SqlHelper.ExecuteNonQuery(m_Parent.TheItem.Connection, CommandType.Text, String.Format(sqlAllreadFixReports, dbName))
            WaterCost.Module.SqlHelper.ExecuteNonQuery(m_Parent.TheItem.Connection, CommandType.Text, String.Format(sqlAllreadFixIsPrint, dbName))
            ' Setting Checked False raises CheckedChanged only if the box was checked, so the
            ' explicit call makes sure the flat list is rebuilt and the flag stored; when the box
            ' was checked, the handler runs twice.
            CkbShowAll.Checked = False
            CkbShowAll_CheckedChanged(Nothing, Nothing)
        End If
    End Sub


    ''' <summary>
    ''' Regenerates the current report; XAfterAction keeps the command disabled while m_NowReport is
    ''' Nothing.
    ''' </summary>
    Private Sub COMM_CREATE_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_CREATE.Click
        If LoadReport(m_NowReport, True) = False Then
            Resource.ShowMessage("REPORT_FAILED")
        End If
    End Sub

    ''' <summary>
    ''' Saves whatever m_Grid holds, then closes the file in the control. LoadReport calls this with
    ''' Nothing arguments after a successful generation.
    ''' </summary>
    Private Sub COMM_SAVE_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_SAVE.Click
        Me.Cursor = Cursors.WaitCursor
        Try
            ' The save target follows ckbShowModule: the template file when it is checked,
            ' otherwise the project's data file. An exception is shown to the user, and the
            ' cursor is always restored.
            If Me.ckbShowModule.Checked Then
                m_Grid.SaveFile(m_NowReport.TempletFileFullName, 0)
            Else
                m_Grid.SaveFile(TempDataFile, 0)
            End If
            m_Grid.closefile()

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        Me.Cursor = Cursors.Default


    End Sub
    ''' <summary>
    ''' Exports the grid contents to a file chosen by the user; the dialog suggests the current
    ''' report's name as the file name.
    ''' </summary>
    Private Sub COMM_SAVEAS_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_SAVEAS.Click
        Dim dlg As New System.Windows.Forms.SaveFileDialog
        dlg.DefaultExt = "cll"
        dlg.Filter = "Excel文件|*.xls"
        If m_NowReport IsNot Nothing Then dlg.FileName = m_NowReport.ToString
        If dlg.ShowDialog = DialogResult.OK Then
            m_Grid.ExportExcelFile(dlg.FileName)
            m_Grid.closefile()

        End If
    End Sub

    Private Sub COMM_PAGESETUP_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_PAGESETUP.Click
        m_Grid.PrintPageSetup()
    End Sub
    ''' <summary>
    ''' The control is disabled while the preview of the current sheet is open and re-enabled
    ''' afterwards.
    ''' </summary>
    Private Sub COMM_PRINTPVIEW_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_PRINTPVIEW.Click
        Me.Enabled = False
        m_Grid.PrintPreview(1, m_Grid.GetCurSheet)
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Short-circuit order: the format dialog opens only if the report needs one, and the
    ''' regenerate question appears only if SetReportFormat returned True; a Yes regenerates the
    ''' report. Any exception in the chain also triggers regeneration.
    ''' </summary>
    Private Sub COMM_OPTION_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_OPTION.Click
        Try
            If Not m_NowReport Is Nothing Then
                If m_NowReport.NeedSetFormat AndAlso m_NowReport.SetReportFormat AndAlso Resource.ShowYesNo("RE_CRATE_REPORT", True) Then
                    LoadReport(m_NowReport, True)
                End If
            End If
        Catch ex As Exception
            LoadReport(m_NowReport, True)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the template management form without blocking this page.
    ''' </summary>
    Private Sub COMM_EDIT_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_EDIT.Click
        Dim frm As New frmCellModel(Me.m_Parent)
        frm.Show()
    End Sub


    ''' <summary>
    ''' Only UpdateState is handled. With edit permission, the create, option, page setup, preview,
    ''' save and export commands follow whether a report is current, options also needing
    ''' NeedSetFormat. Without permission, every report command and the list buttons are disabled.
    ''' </summary>
    Public Sub XAfterAction(ByVal type As WaterCost.Item.XActionTypeEnum) Implements WaterCost.Item.IPageControls.XAfterAction

        Select Case type
            Case WaterCost.Item.XActionTypeEnum.UpdateState
                If m_AllowEdit Then
                    COMM_EDIT.Enabled = True
                    Dim s As C1.Win.C1FlexGrid.CellRange = Me.m_Flex.Selection
                    If s.IsValid Then COMM_CREATE.Enabled = True Else COMM_CREATE.Enabled = False
                    If m_NowReport Is Nothing Then
                        COMM_CREATE.Enabled = False
                        COMM_OPTION.Enabled = False
                        COMM_PAGESETUP.Enabled = False
                        COMM_PRINTPVIEW.Enabled = False
                        COMM_SAVE.Enabled = False
                        COMM_SAVEAS.Enabled = False
                    Else
                        COMM_CREATE.Enabled = True
                        COMM_OPTION.Enabled = m_NowReport.NeedSetFormat
                        COMM_PAGESETUP.Enabled = True
                        COMM_PRINTPVIEW.Enabled = True
                        COMM_SAVE.Enabled = True
                        COMM_SAVEAS.Enabled = True
                    End If
                Else
                    COMM_CREATE.Enabled = False
                    COMM_DOWN.Enabled = False
                    COMM_UP.Enabled = False
                    COMM_EDIT.Enabled = False
                    COMM_OPTION.Enabled = False
                    COMM_PAGESETUP.Enabled = False
                    COMM_PRINTPVIEW.Enabled = False
                    COMM_SAVE.Enabled = False
                    COMM_SAVEAS.Enabled = False
                    COMM_GetPage.Enabled = False
                    COMM_SetReportPars.Enabled = False

                    CkbShowAll.Enabled = False
                    ButtonFind.Enabled = False
                    ButtonReplace.Enabled = False
                    BtnCreateBatch.Enabled = False
                    btnExportbatch.Enabled = False

                End If
        End Select
    End Sub

    Public Sub XRefresh() Implements WaterCost.Item.IPageControls.XRefresh

    End Sub

    Public Sub XAdd() Implements WaterCost.Item.IPageControls.XAdd

    End Sub

    ''' <summary>
    ''' Gate read by every list handler and by XAfterAction; changing it does not by itself refresh
    ''' command states.
    ''' </summary>
    Public Property XAllowEdit() As Boolean Implements WaterCost.Item.IPageControls.XAllowEdit
        Get
            Return m_AllowEdit
        End Get
        Set(ByVal Value As Boolean)
            m_AllowEdit = Value
        End Set
    End Property

    Public Sub XCopy(ByVal isMaster As Boolean) Implements WaterCost.Item.IPageControls.XCopy

    End Sub

    Public ReadOnly Property XDetailHelper() As WaterCost.Win.GridDataHelper Implements WaterCost.Item.IPageControls.XDetailHelper
        Get

        End Get
    End Property

    Public Sub XFinishEditing() Implements WaterCost.Item.IPageControls.XFinishEditing

    End Sub

    Public ReadOnly Property XHelper() As WaterCost.Win.GridDataHelper Implements WaterCost.Item.IPageControls.XHelper
        Get

        End Get
    End Property

    ''' <summary>
    ''' Identifies this page to the host as the report page.
    ''' </summary>
    Public ReadOnly Property XPageType() As WaterCost.Module.CanDoEnum Implements WaterCost.Item.IPageControls.XPageType
        Get
            Return WaterCost.Module.CanDoEnum.Report
        End Get
    End Property

    Public Sub XPaste(ByVal isMaster As Boolean) Implements WaterCost.Item.IPageControls.XPaste

    End Sub

    Public Sub XReplace(ByVal code As Object, ByVal unit As Object, ByVal type As Object, ByVal reAll As Boolean, ByVal Name As Object) Implements WaterCost.Item.IPageControls.XReplace

    End Sub

    Public ReadOnly Property XTreeHelper() As WaterCost.Win.TreeDataHelper Implements WaterCost.Item.IPageControls.XTreeHelper
        Get

        End Get
    End Property

    Public Sub XSetTitleVisual(ByVal b As Boolean) Implements WaterCost.Item.IPageControls.XSetTitleVisual

    End Sub

    Public Sub XSetEditableColumnCorlor(ByVal setting As ItemSetting) Implements WaterCost.Item.IPageControls.XSetEditableColumnCorlor

    End Sub

    ''' <summary>
    ''' Fills the spreadsheet's popup menu for the area that was right-clicked; e.section picks the
    ''' set, and the item texts show cells, row headers, column headers and sheets. Items with empty
    ''' text are separators. Every id used here is dispatched in m_Grid_MenuCommand.
    ''' </summary>
    Private Sub m_Grid_MenuStart(ByVal sender As Object, ByVal e As AxCELL50Lib._DCell2000Events_MenuStartEvent) Handles m_Grid.MenuStart
        Dim i As Short
        With m_Grid
            If e.section = 1 Then
                .AddPopMenu(1000, "剪切(&T)", 0)
                .AddPopMenu(1001, "复制(&C)", 0)
                .AddPopMenu(1002, "粘贴(&P)", 0)
                .AddPopMenu(10031, "", 0)  '分隔条
                .AddPopMenu(10032, "撤消", 0)
                .AddPopMenu(10033, "恢复", 0)
                .AddPopMenu(1004, "", 0)  '分隔条

                .AddPopMenu(5001, "合并", 0)
                .AddPopMenu(5002, "撤销合并", 0)
                .AddPopMenu(1004, "", 0)  '分隔条

                .AddPopMenu(1005, "输入公式(&I)", 0)
                .AddPopMenu(1006, "格式刷(&M)", 0)
                .AddPopMenu(1007, "", 0)  '分隔条
                .AddPopMenu(1008, "清除内容(&C) ", 0)
                .AddPopMenu(1009, "清除公式(&L)", 0)
                .AddPopMenu(1010, "清除全部(&A)", 0)
                .AddPopMenu(1011, "", 0)  '分隔条
                .AddPopMenu(1012, "单元格格式(&C)...", 0)

            ElseIf e.section = 2 Then
                '在行头上右击
                .AddPopMenu(1014, "剪切(&T)", 0)
                .AddPopMenu(1015, "复制(&C)", 0)
                .AddPopMenu(1016, "粘贴(&P)", 0)
                .AddPopMenu(10161, "", 0)  '分隔条
                .AddPopMenu(10162, "撤消", 0)
                .AddPopMenu(10163, "恢复", 0)
                .AddPopMenu(1018, "", 1)  '分隔条
                .AddPopMenu(1019, "插入表行(&I)", 0)
                .AddPopMenu(1020, "删除表行(&D)", 0)
                .AddPopMenu(1021, "追加表行(&A)", 0)
                .AddPopMenu(1022, "", 0)  '分隔条
                .AddPopMenu(1023, "行高(&H)...", 0)

                .AddPopMenu(9000, "", 0)
                .AddPopMenu(9001, "设置固定行", 0)
                .AddPopMenu(9003, "取消固定行", 0)


            ElseIf e.section = 3 Then
                .AddPopMenu(1027, "剪切(&T)", 0)
                .AddPopMenu(1028, "复制(&C)", 0)
                .AddPopMenu(1029, "粘贴(&P)", 0)
                .AddPopMenu(10291, "", 0)  '分隔条
                .AddPopMenu(10292, "撤消", 0)
                .AddPopMenu(10293, "恢复", 0)
                .AddPopMenu(1031, "", 1)  '分隔条
                .AddPopMenu(1032, "插入表列(&I)", 0)
                .AddPopMenu(1033, "删除表列(&D)", 0)
                .AddPopMenu(1034, "追加表列(&A)", 0)
                .AddPopMenu(1035, "", 0)  '分隔条

                .AddPopMenu(1036, "列宽(&W)", 0)
                .AddPopMenu(9000, "", 0)
                .AddPopMenu(9002, "设置固定列", 0)
                .AddPopMenu(9004, "取消固定列", 0)

            ElseIf e.section = 5 Then
                .AddPopMenu(1040, "插入表页(&I)...", 0)
                .AddPopMenu(1041, "删除表页(&D)...", 0)
                .AddPopMenu(1042, "追加表页(&A)...", 0)
                .AddPopMenu(1043, "", 0)   '分隔条
                '排序表页
                .AddPopMenu(1045, "表页排序(&S)...", 0)
            ElseIf e.section = 6 Then
                Dim j As Integer
                j = .GetTotalSheets
                For i = 1 To j
                    If i - 1 = .GetCurSheet Then
                        .AddPopMenu(1049 + i, .GetSheetLabel(i - 1), 8)
                    Else
                        .AddPopMenu(1049 + i, .GetSheetLabel(i - 1), 0)
                    End If
                Next
                TotalMenu = 1049 + i
            End If
        End With

    End Sub
    ''' <summary>
    ''' Runs the action for the chosen popup item id. The ids must match those added in
    ''' m_Grid_MenuStart; ids above 1049 up to TotalMenu switch sheets.
    ''' </summary>
    Private Sub m_Grid_MenuCommand(ByVal sender As Object, ByVal e As AxCELL50Lib._DCell2000Events_MenuCommandEvent) Handles m_Grid.MenuCommand
        With m_Grid
            Dim j As Integer
            Select Case e.itemid
                Case 1000 '剪切
                    mnuEditCut_Click()
                Case 1001 '复制
                    mnuEditCopy_Click()
                Case 1002 '粘贴
                    mnuEditPaste_Click()
                Case 1005  '输入公式
                    mnuFormulaInput_Click()
                Case 1006  ' 格式刷
                    m_Grid.FormatPainter()
                Case 1008    '清除内容
                    mnuEditClearContent_Click()
                Case 1009    '清除公式
                    mnuEditClearFormula_Click()
                Case 1010    '清除全部
                    mnuEditClearAll_Click()
                Case 1012
                    mnuFormatCell_Click()  '格式单元格/ 新的界面
                Case 1013
                    mnuEditHyperlink_Click()
                Case 5001
                    MergeCells()
                Case 5002
                    unMergeCells()
                Case 1014
                    mnuEditCut_Click()
                Case 1015
                    mnuEditCopy_Click()
                Case 1016
                    mnuEditPaste_Click()
                Case 9001
                    ' GetSelectRange fills its arguments in the order used elsewhere in this file
                    ' (first column, first row, last column, last row), so r3 and c3 hold columns
                    ' and r4 and c4 hold rows here despite their names. Fixed rows are set from
                    ' the first to the last selected row.
                    Dim r3, r4, c3, c4 As Integer
                    r3 = 0
                    r4 = 0
                    c3 = 0
                    c4 = 0
                    .GetSelectRange(r3, r4, c3, c4)
                    .SetFixedRow(r4, c4)
                Case 9002
                    Dim r3, r4, c3, c4 As Integer
                    r3 = 0
                    r4 = 0
                    c3 = 0
                    c4 = 0
                    .GetSelectRange(r3, r4, c3, c4)
                    ' Fixed columns are set from the first to the last selected column.
                    .SetFixedCol(r3, c3)
                Case 9003
                    ' Cancels fixed rows, as the menu text says; 9004 does the same for columns.
                    .SetFixedRow(1, -1)
                Case 9004
                    .SetFixedCol(1, -1)
                Case 1019
                    Dim r3, r4, c3, c4 As Integer
                    r3 = 0
                    r4 = 0
                    c3 = 0
                    c4 = 0
                    .GetSelectRange(r3, r4, c3, c4)
                    ' Inserts as many rows as are selected, at the first selected row: rows 5 to 7
                    ' selected insert 3 rows at row 5.
                    .InsertRow(r4, c4 - r4 + 1, .GetCurSheet)
                Case 1020
                    Dim r3, r4, c3, c4 As Integer
                    r3 = 0
                    r4 = 0
                    c3 = 0
                    c4 = 0
                    .GetSelectRange(r3, r4, c3, c4)
                    ' Deletes the selected rows, counted the same way as the insert.
                    .DeleteRow(r4, c4 - r4 + 1, .GetCurSheet)
                Case 1021  '追加表行
                    Dim r3, r4, c3, c4 As Integer
                    r3 = 0
                    r4 = 0
                    c3 = 0
                    c4 = 0
                    .GetSelectRange(r3, r4, c3, c4)
                    ' Appends as many rows as are selected at the end of the current sheet,
                    ' GetRows being the first index past the last row.
                    .InsertRow(.GetRows(.GetCurSheet), c4 - r4 + 1, .GetCurSheet)
                Case 1023
                    mnuFormatRowHeight_Click()
                Case 1024
                    mnuFormatRowBestHeight_Click()
                Case 1025
                    mnuFormatRowHidden_Click()
                Case 1026
                    mnuFormatRowUnhidden_Click()

                Case 1027
                    mnuEditCut_Click()
                Case 1028
                    mnuEditCopy_Click()
                Case 1029
                    mnuEditPaste_Click()
                Case 1032
                    Dim r3, r4, c3, c4 As Integer
                    r3 = 0
                    r4 = 0
                    c3 = 0
                    c4 = 0
                    .GetSelectRange(r3, r4, c3, c4)
                    ' Inserts as many columns as are selected, at the first selected column.
                    .InsertCol(r3, c3 - r3 + 1, .GetCurSheet)
                Case 1033
                    Dim r3, r4, c3, c4 As Integer
                    r3 = 0
                    r4 = 0
                    c3 = 0
                    c4 = 0
                    .GetSelectRange(r3, r4, c3, c4)
                    .DeleteCol(r3, c3 - r3 + 1, .GetCurSheet)
                Case 1034  '追加表列
                    Dim r3, r4, c3, c4 As Integer
                    r3 = 0
                    r4 = 0
                    c3 = 0
                    c4 = 0
                    .GetSelectRange(r3, r4, c3, c4)
                    ' Appends as many columns as are selected after the last column of the current
                    ' sheet.
                    .InsertCol(.GetCols(.GetCurSheet), c3 - r3 + 1, .GetCurSheet)
                Case 1036
                    mnuFormatColWidth_Click()
                Case 1037
                    mnuFormatColHidden_Click()
                Case 1038
                    mnuFormatColUnhidden_Click()
                Case 1040
                    ' Inserts one sheet at the current position; 1041 deletes the current sheet
                    ' and 1042 appends one after the last.
                    .InsertSheet(.GetCurSheet, 1)
                Case 1041
                    .DeleteSheet(.GetCurSheet, 1)
                Case 1042
                    '                     追加表页
                    .InsertSheet(.GetTotalSheets, 1)
                Case 1044 '重命名表页
                    mnuSheetRename_Click()
                Case 1045 '排序表页
                    mnuSheetStyleSheetSort_Click()
                Case 1047 '表页属性
                    mnuFormatSheetSize_Click()
                Case 1048 '保存表页
                    mnuFileSaveSheet_Click()
                ' Each section's undo and redo items share one Undo or Redo call.
                Case 10032, 10162, 10292
                    m_Grid.Undo()

                Case 10033, 10163, 10293
                    m_Grid.Redo()
            End Select

            ' Maps a sheet item back to its sheet: id 1049 + j selects sheet j - 1, so id 1050
            ' opens sheet 0. Ids outside that range match nothing.
            For j = 1 To TotalMenu
                If e.itemid = 1049 + j Then
                    .SetCurSheet(j - 1)
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' The sheet label dialog starts with the current label, and whatever .str holds after it
    ''' closes becomes the new label.
    ''' </summary>
    Private Sub mnuSheetRename_Click()
        Dim Frm As New frmSetSheetLabel
        With Frm
            .str = m_Grid.GetSheetLabel(m_Grid.GetCurSheet)
            .ShowDialog()

            m_Grid.SetSheetLabel(m_Grid.GetCurSheet, .str)
        End With
    End Sub
    Private Sub mnuSheetStyleSheetSort_Click()
        m_Grid.SortStyleSheetDlg()
    End Sub
    Private Sub menuAddColCompage_Click()
        Dim r1 As Integer, r2 As Integer, c1 As Integer, c2 As Integer
        m_Grid.GetSelectRange(c1, r1, c2, r2)
        m_Grid.AddColCompages(c1, c2)
    End Sub

    Private Sub menuAddRowCompage_Click()
        Dim r1 As Integer, r2 As Integer, c1 As Integer, c2 As Integer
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
        Dim r1 As Integer, r2 As Integer, c1 As Integer, c2 As Integer
        m_Grid.GetSelectRange(c1, r1, c2, r2)
        m_Grid.DeleteColCompages(c1, c2)
    End Sub

    Private Sub menuDelRowCompage_Click()
        Dim r1 As Integer, r2 As Integer, c1 As Integer, c2 As Integer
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

    Private Sub mnuEditCopy_Click()

        Dim r1 As Integer, r2 As Integer, c1 As Integer, c2 As Integer
        m_Grid.GetSelectRange(c1, r1, c2, r2)
        m_Grid.CopyRange(c1, r1, c2, r2)
    End Sub

    Private Sub mnuEditCut_Click()
        Dim r1 As Integer, r2 As Integer, c1 As Integer, c2 As Integer
        m_Grid.GetSelectRange(c1, r1, c2, r2)
        m_Grid.CutRange(c1, r1, c2, r2)
    End Sub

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
        Dim findstr As String
        findstr = m_Grid.GetCellString(m_Grid.GetCurrentCol, m_Grid.GetCurrentRow, m_Grid.GetCurSheet)
        m_Grid.FindDialogEx(0, findstr)
    End Sub

    Private Sub mnuEditHyperlink_Click()
        m_Grid.HyperlinkDlg()
    End Sub

    Private Sub mnuEditPaste_Click()
        m_Grid.Paste(m_Grid.GetCurrentCol, m_Grid.GetCurrentRow, 0, 0, 0)
    End Sub

    Private Sub mnuEditRedo_Click()
        Call GetUndoRedo()
        m_Grid.Redo()
    End Sub
    Private Sub mnuEditReplace_Click()
        Dim findstr As String
        findstr = m_Grid.GetCellString(m_Grid.GetCurrentCol, m_Grid.GetCurrentRow, m_Grid.GetCurSheet)
        m_Grid.ReplaceDialog(findstr, "")
    End Sub

    ''' <summary>
    ''' Toggles select-all: when the selection already spans columns and rows 1 to the last index it
    ''' is cleared, otherwise that span is selected; both paths repaint.
    ''' </summary>
    Private Sub mnuEditSelectAll_Click()
        With m_Grid
            If GetSelectAllState() = True Then
                .ClearSelection()
                .Invalidate()
            Else
                .SelectRange(1, 1, .GetCols(.GetCurSheet) - 1, .GetRows(.GetCurSheet) - 1)
                .Invalidate()
            End If
        End With
    End Sub
    Private Sub mnuEditSpecialChar_Click()
        m_Grid.InsertSpecialCharDlg()
    End Sub
    Private Sub mnuEditUndo_Click()
        Call GetUndoRedo()
        m_Grid.Undo()
    End Sub

    Sub GetUndoRedo()
        m_Grid.GetUndoState()
        m_Grid.GetRedoState()
    End Sub
    ''' <summary>
    ''' The dialog receives the selected first and last rows; after it closes, rows are deleted from
    ''' Row1 with a count of r2 - r1 + 1 as left in the dialog.
    ''' </summary>
    Private Sub mnuFormatRowDelRow_Click()
        Dim Frm As New frmDelColRow
        With Frm
            Dim Row1 As Integer, Row2 As Integer, Col1 As Integer, Col2 As Integer
            m_Grid.GetSelectRange(Col1, Row1, Col2, Row2)
            .flag = "row"
            .r1 = Row1
            .r2 = Row2
            .ShowDialog()
            m_Grid.DeleteRow(Row1, .r2 - .r1 + 1, m_Grid.GetCurSheet)
        End With
    End Sub
    '行高 宽度
    Private Sub mnuFormatRowHeight_Click()
        Dim frm As New frmCellHeightWidth
        Dim NewRowHeight As Integer
        With frm

            .h = m_Grid.GetRowHeight(0, m_Grid.GetCurrentRow, m_Grid.GetCurSheet)
            .flag = "rowheight"
            .ShowDialog()
            NewRowHeight = .h
        End With
        Dim curCell As AxCELL50Lib.AxCell
        curCell = m_Grid

        Dim row1 As Integer, row2 As Integer, col1 As Integer, col2 As Integer, i As Integer
        m_Grid.GetSelectRange(col1, row1, col2, row2)
        For i = row1 To row2
            curCell.SetRowHeight(0, NewRowHeight, i, curCell.GetCurSheet)
        Next
    End Sub
    Private Sub mnuFormatRowHidden_Click()
        Dim r1 As Integer, r2 As Integer, c1 As Integer, c2 As Integer
        m_Grid.GetSelectRange(c1, r1, c2, r2)
        m_Grid.SetRowHidden(r1, r2)
    End Sub


    Private Sub mnuFormatRowInsertRow_Click()
        Dim Frm As New frmInsertColRow
        Frm.flag = "row"
        Frm.ShowDialog()
        With Frm
            .flag = "row"
            .count = 1
            .ShowDialog()
            m_Grid.InsertRow(m_Grid.GetCurrentRow, .count, m_Grid.GetCurSheet)
        End With
    End Sub

    Private Sub mnuFormatRowUnhidden_Click()
        Dim r1 As Integer, r2 As Integer, c1 As Integer, c2 As Integer
        m_Grid.GetSelectRange(c1, r1, c2, r2)
        m_Grid.SetRowUnhidden(r1, r2)
    End Sub
    Private Sub mnuFormatSheetSize_Click()
        Dim Frm As New frmSetSize
        Frm.ShowDialog()
    End Sub

    Private Sub mnuFormatUnMerge_Click()
        Dim r1 As Integer, r2 As Integer, c1 As Integer, c2 As Integer, i As Integer, j As Integer, rowStart As Integer, colStart As Integer

        m_Grid.GetSelectRange(rowStart, colStart, r2, c2)
        Dim v1 As Integer
        For i = rowStart To r2
            For j = colStart To c2
                m_Grid.GetMergeRange(i, j, v1, c1, r1, r2)
                m_Grid.UnmergeCells(v1, c1, r1, r2)
            Next
        Next

    End Sub
    Private Sub mnuFormulaBatchInput_Click()
        m_Grid.BatchInputFormulaDlg()
    End Sub
    Private Sub mnuFormulaInput_Click()
        With m_Grid
            .FormulaWizard(.GetCurrentCol, .GetCurrentRow)
        End With
    End Sub
    Private Sub mnuFileSaveSheet_Click()
        m_Grid.SaveSheet(m_Grid.GetCurSheet, "")
    End Sub
    Private Sub mnuFormatCell_Click()
        m_Grid.CellPropertyDlg()
    End Sub

    Private Sub mnuFormatColAppendCol_Click()
        Dim Frm As New frmInsertColRow
        Frm.flag = "appcol"
        Frm.ShowDialog()
        With Frm
            .flag = "appcol"
            .count = 1
            .ShowDialog()
            m_Grid.InsertCol(m_Grid.GetCols(m_Grid.GetCurSheet), .count, m_Grid.GetCurSheet)
        End With
    End Sub

    Private Sub mnuFormatColHidden_Click()
        Dim r1 As Integer, r2 As Integer, c1 As Integer, c2 As Integer
        m_Grid.GetSelectRange(c1, r1, c2, r2)
        m_Grid.SetColHidden(c1, c2)
    End Sub
    Private Sub mnuFormatColInsertCol_Click()
        Dim Frm As New frmInsertColRow

        With Frm
            .flag = "col"
            .count = 1
            .ShowDialog()
            m_Grid.InsertCol(m_Grid.GetCurrentCol, .count, m_Grid.GetCurSheet)
        End With
    End Sub

    Private Sub mnuFormatColUnhidden_Click()
        Dim r1 As Integer, r2 As Integer, c1 As Integer, c2 As Integer
        m_Grid.GetSelectRange(c1, r1, c2, r2)
        m_Grid.SetColUnhidden(c1, c2)
    End Sub

    ''' <summary>
    ''' The dialog starts with the current column's width, and the entered width is then applied to
    ''' every selected column of the current sheet.
    ''' </summary>
    Private Sub mnuFormatColWidth_Click()
        Dim frm As New frmCellHeightWidth
        Dim ColWidth As Integer
        With frm

            .h = m_Grid.GetColWidth(0, m_Grid.GetCurrentCol, m_Grid.GetCurSheet)
            .flag = "colwidth"
            .ShowDialog()
            ColWidth = .h
        End With
        Dim curCell As AxCELL50Lib.AxCell
        curCell = m_Grid

        Dim row1 As Integer, row2 As Integer, col1 As Integer, col2 As Integer, i As Integer
        m_Grid.GetSelectRange(col1, row1, col2, row2)
        For i = col1 To col2
            curCell.SetColWidth(0, ColWidth, i, curCell.GetCurSheet)
        Next
    End Sub

    ''' <summary>
    ''' Each selected row gets its best height unless GetRowBestHeight returns 0, in which case the
    ''' row is left as is; the grid repaints once at the end.
    ''' </summary>
    Private Sub mnuFormatRowBestHeight_Click()
        Dim i, SheetID As Integer
        Dim r1 As Integer, r2 As Integer, c1 As Integer, c2 As Integer

        With m_Grid
            SheetID = .GetCurSheet
            .GetSelectRange(c1, r1, c2, r2)
            For i = r1 To r2
                Dim ht As Integer = .GetRowBestHeight(i)
                If ht <> 0 Then .SetRowHeight(1, ht, i, SheetID)
            Next
            .Invalidate()
        End With

    End Sub

    ''' <summary>
    ''' True when the selection runs from column 1 and row 1 to the last column and row index of the
    ''' current sheet; mnuEditSelectAll_Click uses this to toggle.
    ''' </summary>
    Function GetSelectAllState() As Boolean
        Dim r1 As Integer, r2 As Integer, c1 As Integer, c2 As Integer
        With m_Grid
            .GetSelectRange(c1, r1, c2, r2)
            If c1 = 1 And r1 = 1 And c2 = .GetCols(.GetCurSheet) - 1 And r2 = .GetRows(.GetCurSheet) - 1 Then
                GetSelectAllState = True
            Else
                GetSelectAllState = False
            End If
        End With

    End Function
    ''' <summary>
    ''' Merges the selected block, the selection coordinates being passed through unchanged;
    ''' unMergeCells undoes a merge over the same block.
    ''' </summary>
    Private Sub MergeCells()
        Dim r1 As Integer, r2 As Integer, c1 As Integer, c2 As Integer
        With m_Grid
            .GetSelectRange(c1, r1, c2, r2)
            .MergeCells(c1, r1, c2, r2)
        End With

    End Sub
    Private Sub unMergeCells()
        Dim r1 As Integer, r2 As Integer, c1 As Integer, c2 As Integer
        With m_Grid
            .GetSelectRange(c1, r1, c2, r2)
            .UnmergeCells(c1, r1, c2, r2)
        End With
    End Sub


    Public Sub XBeforeAction(ByVal type As WaterCost.Item.XActionTypeEnum) Implements WaterCost.Item.IPageControls.XBeforeAction

    End Sub

    ''' <summary>
    ''' Opens the find dialog seeded with the text of the current cell.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonFind.Click
        Dim findstr As String
        findstr = m_Grid.GetCellString(m_Grid.GetCurrentCol, m_Grid.GetCurrentRow, m_Grid.GetCurSheet)
        m_Grid.FindDialogEx(0, findstr)
    End Sub

    ''' <summary>
    ''' Opens the replace dialog seeded with the current cell's text and an empty replacement.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonReplace.Click
        Dim findstr As String
        findstr = m_Grid.GetCellString(m_Grid.GetCurrentCol, m_Grid.GetCurrentRow, m_Grid.GetCurSheet)
        m_Grid.ReplaceDialog(findstr, "")
    End Sub

    Private Sub SetPage(ByVal pageCount As Integer, ByVal pageid As Integer)
        Try
            With m_Grid
                Dim i, j, index As Integer
                Dim text, textSource As String
                index = .GetCurSheet
                For i = 0 To .GetRows(index)
                    For j = 1 To .GetCols(index) - 1
                        text = .GetCellString(j, i, index) & ""
                        textSource = text
                        If InStr(text, "*P*") > 0 Then text = text.Replace("*P*", pageid.ToString)
                        If InStr(text, "*S*") > 0 Then text = text.Replace("*S*", pageCount.ToString)
                        If Not (textSource = text) Then
                            .SetCellString(j, i, index, text)
                            pageid = pageid + 1
                        End If
                    Next
                Next
            End With
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Opens the batch export form modally for the owning project.
    ''' </summary>
    Private Sub btnExportbatch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportbatch.Click
        Dim frm As New frmCellBatchExport(m_Parent)
        frm.ShowDialog()
    End Sub

    ''' <summary>
    ''' Rebuilds the list in the chosen view, then stores 1 for tree or 0 for flat in
    ''' isShowAllReport; the update has no WHERE, so every ItemSetup row gets it.
    ''' </summary>
    Private Sub CkbShowAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CkbShowAll.CheckedChanged
        Dim tbSituation As Integer = 0
        If Me.CkbShowAll.Checked Then
            tbSituation = 1
            SpecialInitialWithTree()
        Else
            SpecialInitialNoTree()
        End If
        Dim sqlIsShowAll As String = String.Format("update ItemSetup set isShowAllReport ={0}", tbSituation)
        WaterCost.Module.SqlHelper.ExecuteNonQuery(m_Parent.TheItem.Connection, CommandType.Text, sqlIsShowAll)

    End Sub


    ''' <summary>
    ''' Saves the edited row: the print flag, page count, blank pages and sheet list go to the row's
    ''' report through SetReportInform on the project connection. BeforeEdit ensures the row carries
    ''' a report.
    ''' </summary>
    Private Sub m_Flex_AfterEdit(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_Flex.AfterEdit
        If Not m_AllowEdit Then Exit Sub
        If Not m_Flex.Selection.IsValid Then Exit Sub
        Dim row As Integer
        row = m_Flex.Row
        Dim r As C1.Win.C1FlexGrid.Row
        r = m_Flex.Rows(row)
        Dim printReport As Boolean, pages As Integer, pageid As Integer, sort As Integer, SPages As String
        printReport = CBool(r.Item(2))
        pages = CInt(r.Item(3))
        pageid = CInt(r.Item(4))
        sort = CInt(r.Item(5))
        SPages = CStr(r.Item(6))
        Dim report As WaterCost.Report.ReportBase
        report = CType(r.UserData, WaterCost.Report.ReportBase)
        report.SetReportInform(m_Parent.TheItem.Connection, SPages, pages, pageid, printReport)

    End Sub

    ''' <summary>
    ''' Editing starts cancelled and is allowed only with edit permission, a valid selection and a
    ''' report row, so group rows and read-only pages cannot be edited.
    ''' </summary>
    Private Sub m_Flex_BeforeEdit(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_Flex.BeforeEdit
        e.Cancel = True
        If Not m_AllowEdit Then Exit Sub
        If Not m_Flex.Selection.IsValid Then Exit Sub
        If m_Flex.Rows(m_Flex.Row).UserData Is Nothing Then Exit Sub
        e.Cancel = False
    End Sub

    ''' <summary>
    ''' Regenerates every row whose print flag is checked, in grid order, as a batch, then writes
    ''' each report's page total into its own row. Group rows hold no flag value, and CBool of
    ''' Nothing is False, so they are skipped. The last report generated stays current.
    ''' </summary>
    Private Sub BtnCreateBatch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCreateBatch.Click
        Dim row As C1.Win.C1FlexGrid.Row
        Dim drawReport As Boolean
        Dim Report As WaterCost.Report.ReportBase
        For i As Integer = m_Flex.Rows.Fixed To m_Flex.Rows.Count - 1
            row = m_Flex.Rows(i)
            drawReport = CBool(row(2))
            If drawReport Then
                Report = CType(row.UserData, WaterCost.Report.ReportBase)
                Report.ReportIsBatchCreate = True
                LoadReport(Report, True, True)
                ' The total is counted from what m_Grid holds after that report's generation and
                ' is also stored in PageSum.
                row(3) = UpdateSumPage(Report.ToString)

            End If
        Next
    End Sub

    ''' <summary>
    ''' Text that does not parse as an integer leaves the stored page count unchanged; a valid
    ''' number is written to PageCounts in ItemSetup.
    ''' </summary>
    Private Sub VReportAllPages_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VReportAllPages.Leave
        Dim pageCounts As Integer
        If Not Integer.TryParse(VReportAllPages.Text, pageCounts) Then Exit Sub
        Dim sqlPageCounts As String = String.Format("update ItemSetup set PageCounts   ={0}", pageCounts)
        WaterCost.Module.SqlHelper.ExecuteNonQuery(m_Parent.TheItem.Connection, CommandType.Text, sqlPageCounts)
    End Sub

    ''' <summary>
    ''' Switching between template and data view reloads the selected report through the
    ''' double-click handler, so the grid shows the other file.
    ''' </summary>
    Private Sub ckbShowModule_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbShowModule.CheckedChanged
        m_Flex_DoubleClick(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Opens the batch print form modally for the owning project.
    ''' </summary>
    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        Dim frm As New frmBatchPrint(m_Parent)
        frm.ShowDialog()
    End Sub
End Class
