Imports WaterCost.Win
Imports WaterCost.[Module]
Imports System.Data.SqlClient
Imports WaterCost.Report
Imports C1.Win.C1FlexGrid
Imports WaterCost.FSD
Imports WaterCost.ReportOption
Imports WaterCost.UpdateVer
Imports System.IO

''' <summary>
''' A maintenance page hosted as a user control. It shows a browser pane and link labels, loads a
''' .sql file into a text box, unlocks Panel1 after a password check, and runs one of several fixed
''' or loaded SQL batches on the connection given to the constructor. Most IPageControls members are
''' empty, so the host's generic grid, tree and clipboard actions do nothing on this page.
''' </summary>
Public Class Pkiyun
    Inherits System.Windows.Forms.UserControl
    Implements IPageControls

    ''' <summary>
    ''' Connection supplied by the host. Every batch in ButtonSJ_Click runs on it, and this control
    ''' never opens or closes it.
    ''' </summary>
    Dim _conn As SqlConnection

    ''' <summary>
    ''' Counts every click of ButtonConfig, whether the password is right or wrong. It is never
    ''' reset, so the count lasts as long as this control instance.
    ''' </summary>
    Dim pwCount As Integer '密码输入错误计数

    Public Sub New(ByVal conn As SqlConnection)
        _conn = conn
        InitializeComponent()
        ' Navigation starts during construction, so the page begins loading as soon as the control
        ' is built.
        Me.AxWebBrowser1.Navigate("http://www.costsoft.example/index.aspx")
        Me.AxWebBrowser1.Silent = True '禁止脚本错误
    End Sub

#Region "IPageControls 成员"

    Public Sub XRefresh() Implements IPageControls.XRefresh
    End Sub

    Public Sub XAdd() Implements IPageControls.XAdd
    End Sub

    Public Sub XAfterAction(ByVal type As XActionTypeEnum) Implements IPageControls.XAfterAction
    End Sub

    Property XAllowEdit() As Boolean Implements IPageControls.XAllowEdit
        Get
            ' Always reports editable, and the setter discards its value, so the host cannot lock
            ' this page.
            Return True
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    Public Sub XFinishEditing() Implements IPageControls.XFinishEditing
    End Sub

    ReadOnly Property XHelper() As WaterCost.Win.GridDataHelper Implements IPageControls.XHelper
        Get
            ' No grid helper exists here, so callers reading XHelper must handle Nothing for this
            ' page; the tree and detail helpers below behave the same way.
            Return Nothing
        End Get

    End Property

    ReadOnly Property XPageType() As WaterCost.[Module].CanDoEnum Implements IPageControls.XPageType
        Get
            Return CanDoEnum.AllCanDo
        End Get
    End Property

    ReadOnly Property XTreeHelper() As WaterCost.Win.TreeDataHelper Implements IPageControls.XTreeHelper
        Get
            Return Nothing
        End Get
    End Property

    ReadOnly Property XDetailHelper() As WaterCost.Win.GridDataHelper Implements IPageControls.XDetailHelper
        Get
            Return Nothing
        End Get

    End Property

#End Region

    Public Sub XCopy(ByVal isMaster As Boolean) Implements IPageControls.XCopy

    End Sub

    Public Sub XPaste(ByVal isMaster As Boolean) Implements IPageControls.XPaste

    End Sub

    Public Sub XReplace(ByVal code As Object, ByVal unit As Object, ByVal type As Object, ByVal reAll As Boolean, ByVal Name As Object) Implements IPageControls.XReplace

    End Sub

    Public Sub XSetTitleVisual(ByVal b As Boolean) Implements IPageControls.XSetTitleVisual

    End Sub

    Public Sub XSetEditableColumnCorlor(ByVal setting As ItemSetting) Implements IPageControls.XSetEditableColumnCorlor

    End Sub


    ''' <summary>
    ''' One handler serves five link labels. Each label's visible text is passed to Process.Start,
    ''' so that text must be something the shell can open. Failures are swallowed, so a bad link
    ''' simply does nothing.
    ''' </summary>
    Private Sub LinkLabel8_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel8.LinkClicked, LinkLabel4.LinkClicked, LinkLabel1.LinkClicked, LinkLabel2.LinkClicked, LinkLabel3.LinkClicked
        Dim link As LinkLabel = CType(sender, LinkLabel)
        Cursor.Current = Cursors.WaitCursor
        Try
            Diagnostics.Process.Start(link.Text)
        Catch ex As Exception

        End Try
        ' Placed after the Try block so the cursor is restored even when the launch fails.
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub ButtonOpenFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOpenFile.Click
        Dim strpath As String
        Dim SR As StreamReader

        Dim str As String
        Try
            With OpenFileDialog1
                ' Only .sql files are offered. The file is read with the system default code page
                ' unless it starts with a byte-order mark, so a UTF-8 file without a BOM may show
                ' garbled non-ASCII text.
                .Filter = "脚本文件(*.sql)|*.sql"
                If .ShowDialog = DialogResult.OK Then
                    strpath = .FileName
                    SR = New StreamReader(strpath, System.Text.Encoding.Default)
                    str = ""
                    str = SR.ReadToEnd()

                    SR.Close()
                    ' Loading a script does not select rb6. ButtonSJ_Click runs this text only
                    ' when rb6 is checked.
                    Me.RichBox_SQL.Text = str
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("打开选定文件失败！" + ex.Message, "打开", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

    End Sub

    Private Sub ButtonConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonConfig.Click
        ' The counter rises before the check. Clicks 1 to 3 compare the password, and click 4
        ' onward always disables the panel, even with the right password. For example, wrong,
        ' wrong, right enables the panel on click 3, and a fourth click disables it again.
        pwCount += 1
        If pwCount >= 4 Then
            Panel1.Enabled = False
        Else
            ' The comparison is exact and case-sensitive. A later click re-evaluates it, so a
            ' wrong entry after a right one disables the panel again.
            If TextBoxPW.Text = "<ADMIN_PASSWORD>" Then
                Panel1.Enabled = True
            Else
                Panel1.Enabled = False
            End If
        End If

    End Sub

    Private Sub RichBox_SQL_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RichBox_SQL.TextChanged

    End Sub


    Public Sub XBeforeAction(ByVal type As XActionTypeEnum) Implements IPageControls.XBeforeAction

    End Sub

    ''' <summary>
    ''' Builds one SQL batch from the checked radio button, testing rb1 to rb6 in that order, and
    ''' runs it with a single ExecuteNonQuery. If none is checked, it warns and exits without
    ''' touching the database.
    ''' </summary>
    Private Sub ButtonSJ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSJ.Click
        Dim Sqlstr As String
        Dim strtemp As String

        If rb1.Checked = True Then
            ' Each UPDATE fills an empty or NULL namenew or ggname from name. Rows that already
            ' hold a value are left alone, so rerunning changes nothing further.
            Sqlstr = " update PriceMaterial  set namenew=name where isnull(namenew,'')=''     update dbo.PriceMachine set ggname=name where isnull(ggname,'')=''  "
        ElseIf rb2.Checked = True Then
            ' CheckBox1 picks the direction: checked turns a leading letter l into the digit 1,
            ' unchecked does the reverse. replace changes every occurrence in the unit, not only
            ' the first character, so 'l1l' becomes '111'.
            If CheckBox1.Checked = True Then
                Sqlstr = " update dbo.ProjPrice set unit=replace(unit,'l','1') where left(unit,1)='l' "
            Else
                Sqlstr = " update dbo.ProjPrice set unit=replace(unit,'1','l') where left(unit,1)='1' "
            End If

        ElseIf rb3.Checked = True Then
            ' With CheckBox2 unchecked, unused materials are backed up and then deleted; with it
            ' checked, they are restored from the backup.
            If CheckBox2.Checked = False Then
                Try
                    ' Dropping the table first lets SELECT INTO recreate Material_Bak. The error
                    ' raised when the table does not exist yet is ignored.
                    SqlHelper.ExecuteNonQuery(_conn, CommandType.Text, "drop table Material_Bak")
                Catch ex As Exception

                End Try
                ' A material counts as used if its code appears in any listed detail table, or in
                ' the foundation database's ration details with gljtype=2 for a RationSort present
                ' in ItemSetup.
                strtemp = " where MaterialCode not in(select distinct DetailCode   " & _
                                                                  "from dbo.PriceAssortDetail  " & _
                                                                  "union  " & _
                                                                  "select distinct DetailCode   " & _
                                                                  "from dbo.PriceMachineDetail   " & _
                                                                  "union  " & _
                                                                  "select distinct gljcode   " & _
                                                                  "from  dbo.ProjSemiRationDetail  " & _
                                                                  "union  " & _
                                                                  "select distinct gljcode   " & _
                                                                  "from  dbo.ProjRationDetail  " & _
                                                                  "union  " & _
                                                                  "select distinct DetailCode   " & _
                                                                  "from dbo.AppendRationDetail   " & _
                                                                  "union  " & _
                                                                  "select distinct detailcode from WaterCostFoundation..FoundationRationDetail where gljtype=2 and RationSort in (select RationSort from dbo.ItemSetup))"

                ' The copy and the delete share the same filter, so the rows removed are the ones
                ' just copied into Material_Bak.
                Sqlstr = "   select * into  Material_Bak  from  PriceMaterial " & strtemp & "  delete PriceMaterial " & strtemp
            Else
                ' Only backup rows whose code is missing are inserted, so a second restore adds no
                ' duplicates. SELECT * relies on Material_Bak having PriceMaterial's column order,
                ' which SELECT INTO gave it.
                Sqlstr = "    insert into PriceMaterial  select * from Material_Bak where MaterialCode not in(select MaterialCode from PriceMaterial)"
            End If
        ElseIf rb4.Checked = True Then
            ' SQL Server evaluates every right-hand side from the row's old values, so this swaps
            ' Code and itemcode. Running it again swaps them back.
            Sqlstr = " update ProjTable set Code=itemcode,itemcode=code   "
        ElseIf rb5.Checked = True Then
            ' An empty selection aborts. The 'm3、m2' entry builds one set of statements, and any
            ' other text falls through to the Else branch.
            If ComUnitSelect.Text = "" Then
                MessageBox.Show("请选择需要正确的单位!", "信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            ElseIf ComUnitSelect.Text = "m3、m2" Then
                '更新 表ProjTable、ProjRationDetail、ProjTable、ProjRation、ProjPrice、ProjPrice、
                Sqlstr = "           " & "update ProjTable set unit=replace(unit,'" & "" & "','m3')   " & "update ProjTable set unit=replace(unit,'" & "" & "','m2')"
                Sqlstr = Sqlstr & "  update  ProjRationDetail  set unit=replace(unit,'" & "" & "','m3')   " & "update ProjRationDetail set unit=replace(unit,'" & "" & "','m2')"
                Sqlstr = Sqlstr & "  update  ProjRation  set unit=replace(unit,'" & "" & "','m3')   " & "update ProjRation set unit=replace(unit,'" & "" & "','m2')"
                Sqlstr = Sqlstr & "  update  ProjPrice  set unit=replace(unit,'" & "" & "','m3')   " & "update ProjPrice set unit=replace(unit,'" & "" & "','m2')"

            Else
                '更新表 ProjTable、ProjRationDetail、ProjTable、ProjRation、ProjPrice、ProjPrice、
                Sqlstr = "            " & "update ProjTable set unit=replace(unit,'m3','" & "" & "')   " & "update ProjTable set unit=replace(unit,'m2','" & "" & "')"
                Sqlstr = Sqlstr & "   update  ProjRationDetail  set unit=replace(unit,'m3','" & "" & "')   " & "update ProjRationDetail set unit=replace(unit,'m2','" & "" & "')"
                Sqlstr = Sqlstr & "   update   ProjRation  set unit=replace(unit,'m3','" & "" & "')   " & "update ProjRation set unit=replace(unit,'m2','" & "" & "')"
                Sqlstr = Sqlstr & "   update  ProjPrice  set unit=replace(unit,'m3','" & "" & "')   " & "update ProjPrice set unit=replace(unit,'m2','" & "" & "')"

            End If
        ElseIf rb6.Checked = True Then
            ' The trimmed text must be non-empty. The whole box is sent as one batch, so
            ' client-only separators such as GO are not understood by the server.
            If Me.RichBox_SQL.Text.Trim = "" Then
                MessageBox.Show("请打开脚本文件！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                Exit Sub
            Else
                Sqlstr = Me.RichBox_SQL.Text.Trim
            End If

        Else
            MessageBox.Show("请选择需要修改的类别!", "信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub

        End If

        Cursor.Current = Cursors.WaitCursor
        Try
            ' Every branch that reaches this point has set Sqlstr. A database error is caught and
            ' shown with its message rather than propagated.
            SqlHelper.ExecuteNonQuery(_conn, CommandType.Text, Sqlstr)
            MessageBox.Show(" 修改成功! ", "信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch ex As Exception
            MessageBox.Show("修改出现错误,请校对后再重新执行!  错误信息内容:" + ex.Message, "信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        Cursor.Current = Cursors.Default

    End Sub


    Private Sub tab_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tab.SelectionChanged
    End Sub


    Private Sub rb6_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb6.CheckedChanged
        ' The SQL box is usable only while rb6 is chosen, matching the only branch that reads it.
        Me.RichBox_SQL.Enabled = rb6.Checked
    End Sub

    Private Sub rb5_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb5.CheckedChanged
        ' Likewise, the unit combo is enabled only while rb5, the branch that reads it, is
        ' checked.
        Me.ComUnitSelect.Enabled = rb5.Checked
    End Sub

End Class
