Imports C1.Win.C1Command
Imports WaterCost.Module
Imports WaterCost.Win

''' <summary>
''' The main window. Each open project is a FormItem MDI child whose menus merge into this one
''' ("项目(&amp;F)" and "视图(&amp;V)" are matched by text; the project's own Close comes with it)
''' and whose compute links go on C1ToolBarItem.
''' </summary>
Public Class FormMain
    Inherits InheritsForms

    Public Sub New(ByVal autoOpen As Boolean)
        MyBase.New()
        InitializeComponent()
        m_AutoOpen = autoOpen
        m_Recent = CType(ConfigManager.Read("RecentItems"), String())
        ' Read gives Nothing when no list has been saved yet. The empty array lets LoadRecent and
        ' SetRecentItem loop without a null check.
        If m_Recent Is Nothing Then m_Recent = New String() {}
        LoadRecent()
    End Sub

    ''' <summary>
    ''' When this is True, the open dialog appears as soon as the window is first shown.
    ''' </summary>
    Private m_AutoOpen As Boolean
    ''' <summary>
    ''' Recent projects, newest first, each "dbName" Tab "itemName".
    ''' </summary>
    Private m_Recent As String()

    Friend C1HolderMain As C1CommandHolder
    Friend C1MainMenuMain As C1MainMenu
    Friend C1ToolBarItem As C1ToolBar
    Friend GridInfo As ToolStripStatusLabel
    Public m_OpenFileDialog As OpenFileDialog
    Public m_SaveFileDialog As SaveFileDialog
    Friend WithEvents COMM_NEW As C1Command
    Friend WithEvents COMM_OPEN As C1Command
    Friend WithEvents COMM_EXIT As C1Command
    Friend COMM_RECENT As C1CommandMenu

    Private Sub InitializeComponent()
        C1HolderMain = New C1CommandHolder
        C1HolderMain.Owner = Me
        COMM_NEW = New C1Command With {.Text = "新建(&N)...", .Shortcut = Shortcut.CtrlN}
        COMM_OPEN = New C1Command With {.Text = "打开(&O)...", .Shortcut = Shortcut.CtrlO}
        COMM_RECENT = New C1CommandMenu With {.Text = "最近的项目(&R)"}
        COMM_EXIT = New C1Command With {.Text = "退出(&X)"}
        Dim file As New C1CommandMenu With {.Text = "项目(&F)"}
        Dim view As New C1CommandMenu With {.Text = "视图(&V)"}
        For Each c As C1Command In New C1Command() {file, view, COMM_NEW, COMM_OPEN, COMM_RECENT, COMM_EXIT}
            C1HolderMain.Commands.Add(c)
        Next
        file.CommandLinks.AddRange(New C1CommandLink() {New C1CommandLink(COMM_NEW), New C1CommandLink(COMM_OPEN), _
            New C1CommandLink(COMM_RECENT) With {.Delimiter = True}, New C1CommandLink(COMM_EXIT) With {.Delimiter = True}})

        C1MainMenuMain = New C1MainMenu With {.Dock = DockStyle.Top, .CommandHolder = C1HolderMain}
        C1MainMenuMain.CommandLinks.AddRange(New C1CommandLink() {New C1CommandLink(file), New C1CommandLink(view)})
        ' FormItem inserts its refresh and compute links at 2 to 4, after these two.
        C1ToolBarItem = New C1ToolBar With {.Dock = DockStyle.Top, .CommandHolder = C1HolderMain, .Movable = False}
        C1ToolBarItem.CommandLinks.AddRange(New C1CommandLink() { _
            New C1CommandLink(COMM_NEW) With {.ButtonLook = ButtonLookFlags.Text}, _
            New C1CommandLink(COMM_OPEN) With {.ButtonLook = ButtonLookFlags.Text}})
        GridInfo = New ToolStripStatusLabel
        Dim status As New StatusStrip
        status.Items.Add(GridInfo)
        m_OpenFileDialog = New OpenFileDialog
        m_SaveFileDialog = New SaveFileDialog

        Controls.Add(C1ToolBarItem)
        Controls.Add(C1MainMenuMain)
        Controls.Add(status)
        IsMdiContainer = True
        ClientSize = New Size(1000, 700)
        StartPosition = FormStartPosition.CenterScreen
        WindowState = FormWindowState.Maximized
        Text = "工程项目"
    End Sub

    ''' <summary>
    ''' Where new, copied and imported project databases are put: the server's data folder.
    ''' </summary>
    Public Function GetItemDir() As String
        Return DBUtility.GetDataDir()
    End Function

    ''' <summary>
    ''' Puts the project first in the recent list (ten kept) and saves the list.
    ''' </summary>
    Public Sub SetRecentItem(ByVal dbName As String, ByVal itemName As String)
        ' The new list puts this project first, then the older entries in their order, capped at
        ' ten in all. For example, ["A\tX","B\tY"] with SetRecentItem("B","Z") becomes
        ' ["B\tZ","A\tX"].
        Dim list As New ArrayList
        list.Add(dbName & vbTab & itemName)
        For Each s As String In m_Recent
            ' The match uses the database name plus a Tab. This keeps "ITEM1" from dropping
            ' "ITEM10", and an entry whose item was renamed is replaced rather than duplicated.
            If Not s.StartsWith(dbName & vbTab) AndAlso list.Count < 10 Then list.Add(s)
        Next
        m_Recent = CType(list.ToArray(GetType(String)), String())
        ' The list is saved before the menu is rebuilt, so the saved config and the menu agree.
        ConfigManager.Write("RecentItems", m_Recent)
        LoadRecent()
    End Sub

    Private Sub LoadRecent()
        ' The menu is rebuilt from scratch, so commands for entries that were dropped disappear.
        COMM_RECENT.CommandLinks.Clear()
        For i As Integer = 0 To m_Recent.Length - 1
            Dim parts() As String = m_Recent(i).Split(ControlChars.Tab)
            ' An entry without a Tab is skipped, but its index is still used up. If the second
            ' entry is skipped, the menu shows &1 and then &3.
            If parts.Length < 2 Then Continue For
            ' Because this is declared inside the loop, each lambda captures its own database
            ' name.
            Dim dbName As String = parts(0)
            ' The "&" makes the number the access key. The tenth entry becomes "&10", so its key
            ' is 1.
            Dim cmd As New C1Command With {.Text = String.Format("&{0} {1}", i + 1, parts(1))}
            AddHandler cmd.Click, Sub(sender As Object, e As ClickEventArgs) OpenRecent(dbName)
            COMM_RECENT.CommandLinks.Add(New C1CommandLink(cmd))
        Next
        ' The submenu is greyed out when there are no entries.
        COMM_RECENT.Enabled = COMM_RECENT.CommandLinks.Count > 0
    End Sub

    ''' <summary>
    ''' The user's rights come from the project list; a project gone from it (deleted, or the user
    ''' taken off) is not opened.
    ''' </summary>
    Private Sub OpenRecent(ByVal dbName As String)
        ' The project list is read again on every click, so the user's current rights apply rather
        ' than the rights held when the entry was saved.
        Dim list As New ItemsList
        list.Open(FoundationConnstr.UserName)
        Dim i As Integer = list.DBNameList.IndexOf(dbName)
        If i < 0 Then
            MessageBox.Show("该项目已不存在或当前用户无权打开。", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' CanDo is looked up by the item name at the same index as the matched database name.
        OpenItem(dbName, list.CanDo(list.ItemNameList(i)))
    End Sub

    Private Sub OpenItem(ByVal dbName As String, ByVal canDo As Integer)
        ' A project that is already open is activated instead of getting a second window. Projects
        ' are matched by database name.
        For Each f As Form In MdiChildren
            If TypeOf f Is FormItem AndAlso CType(f, FormItem).TheItem.DBName.Equals(dbName) Then
                f.Activate()
                Return
            End If
        Next
        ' The Finally block restores the cursor even if ItemModule throws; the exception still
        ' reaches the caller.
        Me.Cursor = Cursors.WaitCursor
        Try
            ShowItem(New ItemModule(dbName, canDo))
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub ShowItem(ByVal item As ItemModule)
        Dim f As New FormItem(Me, item)
        f.MdiParent = Me
        f.Show()
        ' The recent list is updated only after the window has been created and shown. It uses the
        ' name stored in the project's properties.
        SetRecentItem(item.DBName, item.TheProperty.ItemName)
    End Sub

    Private Sub COMM_OPEN_Click(ByVal sender As Object, ByVal e As ClickEventArgs) Handles COMM_OPEN.Click
        Dim dlg As New OpenItemDlg(Me)
        If dlg.ShowDialog() = DialogResult.OK Then
            OpenItem(dlg.OpenDBName, dlg.OpenCanDo)
        End If
    End Sub

    ''' <summary>
    ''' A new project is built by the dongle library (ADLL.A), which reports its steps to
    ''' StepInDlg; without a dongle it refuses and nothing is created.
    ''' </summary>
    Private Sub COMM_NEW_Click(ByVal sender As Object, ByVal e As ClickEventArgs) Handles COMM_NEW.Click
        ' The user is asked again until the name is unused or empty. An empty name, which is also
        ' the result of cancelling, ends the command.
        Dim name As String = GetInput.GetInputString(Resource.Items("INPUT"), Resource.Items("INPUT_ITEM_NAME"), "")
        While name.Length > 0 AndAlso DBUtility.ExistsItemName(name, "")
            Resource.ShowMessage("ITEM_NAME_EXIT")
            name = GetInput.GetInputString(Resource.Items("INPUT"), Resource.Items("INPUT_ITEM_NAME"), "")
        End While
        If name.Length = 0 Then Return
        ' The library is chosen only after a name has been accepted. Cancelling here also creates
        ' nothing.
        Dim rationSort As Integer = SelectRationSort()
        If rationSort < 0 Then Return

        ' Format "N" gives 32 hex digits with no dashes, so each new project gets a distinct
        ' "ITEM…" database name.
        Dim dbName As String = "ITEM" & Guid.NewGuid.ToString("N")
        Dim dir As String = GetItemDir()
        Dim ret As Integer
        Dim dlg As New StepInDlg
        ' The step dialog is shown without blocking so that the StepIn callback can update it
        ' during the build. The Finally block closes it even if the build throws.
        dlg.Show(Me)
        Me.Cursor = Cursors.WaitCursor
        Try
            ret = ADLL.A(CanDoEnum.AllEnum, FoundationConnstr.UserName, name, dbName, dir, rationSort, New StepInFuc(AddressOf dlg.StepIn))
        Finally
            dlg.Close()
            Me.Cursor = Cursors.Default
        End Try
        ' When ParseDllError returns False, the project is neither registered nor opened.
        If Not ErrorUtility.ParseDllError(ret, True) Then Return

        DBUtility.TalreliaMasterDetailNew(dbName, dir, name, ADLL.U(), FoundationConnstr.UserName, CanDoEnum.AllEnum)
        ' Only library 5 has the 2014 fee rules (FormItem's is2014 needs both).
        Dim is2014 As Boolean = rationSort = 5 AndAlso _
            MessageBox.Show("是否按2014年规定计算？", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
        ' ShowItem also puts the new project at the top of the recent list.
        ShowItem(New ItemModule(dbName, CanDoEnum.AllEnum, rationSort, ADLL.U(), is2014))
    End Sub

    ''' <summary>
    ''' The ration library of a new project; -1 when cancelled.
    ''' </summary>
    Private Function SelectRationSort() As Integer
        Dim box As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Dock = DockStyle.Top}
        Dim dr As SqlClient.SqlDataReader = RationSort.GetRationList()
        Try
            While dr.Read
                ' Each entry shows column 1 as its text and carries column 0 as its ID. The reader
                ' is closed in the Finally block even if reading fails.
                box.Items.Add(New CCombox(Convert.ToString(dr(1)), Convert.ToInt32(dr(0))))
            End While
        Finally
            dr.Close()
        End Try
        ' The first library is preselected. With no libraries, SelectedItem stays Nothing and the
        ' function returns -1.
        If box.Items.Count > 0 Then box.SelectedIndex = 0
        Dim ok As New Button With {.Text = "确定", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
        Dim f As New Form With {.Text = "选择定额库", .FormBorderStyle = FormBorderStyle.FixedDialog, .MaximizeBox = False, _
            .MinimizeBox = False, .StartPosition = FormStartPosition.CenterParent, .ClientSize = New Size(300, 56), .AcceptButton = ok}
        f.Controls.Add(box)
        f.Controls.Add(ok)
        ' Closing the form by its title bar gives Cancel, which is treated like an empty selection
        ' and returns -1.
        If f.ShowDialog(Me) <> DialogResult.OK OrElse box.SelectedItem Is Nothing Then Return -1
        Return CType(box.SelectedItem, CCombox).ID
    End Function

    Private Sub COMM_EXIT_Click(ByVal sender As Object, ByVal e As ClickEventArgs) Handles COMM_EXIT.Click
        Me.Close()
    End Sub

    Private Sub FormMain_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
        ' Shown fires only once, so the open dialog appears automatically only at first display.
        ' The Click handler ignores its arguments, so Nothing is passed for both.
        If m_AutoOpen Then COMM_OPEN_Click(Nothing, Nothing)
    End Sub
End Class
