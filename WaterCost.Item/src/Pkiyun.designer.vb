Partial Class Pkiyun
    Inherits System.Windows.Forms.UserControl

    'UserControl 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        Catch ex As Exception

        End Try
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel8 As System.Windows.Forms.LinkLabel
    Friend WithEvents AxWebBrowser1 As AxSHDocVw.AxWebBrowser
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel2 As System.Windows.Forms.LinkLabel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel3 As System.Windows.Forms.LinkLabel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel4 As System.Windows.Forms.LinkLabel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TextBoxPW As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents RichBox_SQL As System.Windows.Forms.RichTextBox
    Friend WithEvents ButtonConfig As System.Windows.Forms.Button
    Friend WithEvents ButtonSJ As System.Windows.Forms.Button
    Friend WithEvents ButtonOpenFile As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents pnlNet As System.Windows.Forms.Panel
    Friend WithEvents tab As Crownwood.Magic.Controls.TabControl
    Friend WithEvents PageAbout As Crownwood.Magic.Controls.TabPage
    Friend WithEvents PageOther As Crownwood.Magic.Controls.TabPage
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents rb2 As System.Windows.Forms.RadioButton
    Friend WithEvents rb1 As System.Windows.Forms.RadioButton
    Friend WithEvents rb3 As System.Windows.Forms.RadioButton
    Friend WithEvents rb4 As System.Windows.Forms.RadioButton
    Friend WithEvents rb5 As System.Windows.Forms.RadioButton
    Friend WithEvents ComUnitSelect As System.Windows.Forms.ComboBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents rb6 As System.Windows.Forms.RadioButton

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Pkiyun))
        Me.AxWebBrowser1 = New AxSHDocVw.AxWebBrowser
        Me.pnlNet = New System.Windows.Forms.Panel
        Me.LinkLabel8 = New System.Windows.Forms.LinkLabel
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
        Me.LinkLabel4 = New System.Windows.Forms.LinkLabel
        Me.LinkLabel2 = New System.Windows.Forms.LinkLabel
        Me.LinkLabel3 = New System.Windows.Forms.LinkLabel
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.TextBoxPW = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.RichBox_SQL = New System.Windows.Forms.RichTextBox
        Me.ButtonSJ = New System.Windows.Forms.Button
        Me.ButtonOpenFile = New System.Windows.Forms.Button
        Me.Label6 = New System.Windows.Forms.Label
        Me.ButtonConfig = New System.Windows.Forms.Button
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.tab = New Crownwood.Magic.Controls.TabControl
        Me.PageOther = New Crownwood.Magic.Controls.TabPage
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.CheckBox2 = New System.Windows.Forms.CheckBox
        Me.ComUnitSelect = New System.Windows.Forms.ComboBox
        Me.rb4 = New System.Windows.Forms.RadioButton
        Me.rb3 = New System.Windows.Forms.RadioButton
        Me.rb1 = New System.Windows.Forms.RadioButton
        Me.rb2 = New System.Windows.Forms.RadioButton
        Me.rb5 = New System.Windows.Forms.RadioButton
        Me.rb6 = New System.Windows.Forms.RadioButton
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.PageAbout = New Crownwood.Magic.Controls.TabPage
        CType(Me.AxWebBrowser1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlNet.SuspendLayout()
        Me.PageOther.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.PageAbout.SuspendLayout()
        Me.SuspendLayout()
        '
        'AxWebBrowser1
        '
        Me.AxWebBrowser1.ContainingControl = Me
        Me.AxWebBrowser1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AxWebBrowser1.Enabled = True
        Me.AxWebBrowser1.Location = New System.Drawing.Point(0, 80)
        Me.AxWebBrowser1.OcxState = CType(resources.GetObject("AxWebBrowser1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxWebBrowser1.Size = New System.Drawing.Size(888, 447)
        Me.AxWebBrowser1.TabIndex = 10
        '
        'pnlNet
        '
        Me.pnlNet.Controls.Add(Me.LinkLabel8)
        Me.pnlNet.Controls.Add(Me.LinkLabel1)
        Me.pnlNet.Controls.Add(Me.LinkLabel4)
        Me.pnlNet.Controls.Add(Me.LinkLabel2)
        Me.pnlNet.Controls.Add(Me.LinkLabel3)
        Me.pnlNet.Controls.Add(Me.Label8)
        Me.pnlNet.Controls.Add(Me.Label1)
        Me.pnlNet.Controls.Add(Me.Label2)
        Me.pnlNet.Controls.Add(Me.Label3)
        Me.pnlNet.Controls.Add(Me.Label4)
        Me.pnlNet.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlNet.Location = New System.Drawing.Point(0, 0)
        Me.pnlNet.Name = "pnlNet"
        Me.pnlNet.Size = New System.Drawing.Size(888, 80)
        Me.pnlNet.TabIndex = 9
        '
        'LinkLabel8
        '
        Me.LinkLabel8.BackColor = System.Drawing.SystemColors.Control
        Me.LinkLabel8.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.LinkLabel8.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.LinkLabel8.LinkColor = System.Drawing.Color.FromArgb(0, 0, 255)
        Me.LinkLabel8.LinkVisited = True
        Me.LinkLabel8.Location = New System.Drawing.Point(96, 12)
        Me.LinkLabel8.Name = "LinkLabel8"
        Me.LinkLabel8.Size = New System.Drawing.Size(336, 16)
        Me.LinkLabel8.TabIndex = 4
        Me.LinkLabel8.TabStop = True
        Me.LinkLabel8.Text = "http://www.costsoft.example/index.aspx"
        Me.LinkLabel8.VisitedLinkColor = System.Drawing.Color.Red
        '
        'LinkLabel1
        '
        Me.LinkLabel1.BackColor = System.Drawing.SystemColors.Control
        Me.LinkLabel1.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.LinkLabel1.LinkColor = System.Drawing.Color.FromArgb(0, 0, 255)
        Me.LinkLabel1.LinkVisited = True
        Me.LinkLabel1.Location = New System.Drawing.Point(96, 56)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(336, 20)
        Me.LinkLabel1.TabIndex = 4
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "http://www.costsoft.example/admin/Files/cost.doc"
        Me.LinkLabel1.VisitedLinkColor = System.Drawing.Color.Red
        '
        'LinkLabel4
        '
        Me.LinkLabel4.BackColor = System.Drawing.SystemColors.Control
        Me.LinkLabel4.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.LinkLabel4.LinkColor = System.Drawing.Color.FromArgb(0, 0, 255)
        Me.LinkLabel4.LinkVisited = True
        Me.LinkLabel4.Location = New System.Drawing.Point(96, 32)
        Me.LinkLabel4.Name = "LinkLabel4"
        Me.LinkLabel4.Size = New System.Drawing.Size(336, 20)
        Me.LinkLabel4.TabIndex = 4
        Me.LinkLabel4.TabStop = True
        Me.LinkLabel4.Text = "http://www.costsoft.example/zjrj_jg.aspx"
        Me.LinkLabel4.VisitedLinkColor = System.Drawing.Color.Red
        '
        'LinkLabel2
        '
        Me.LinkLabel2.BackColor = System.Drawing.SystemColors.Control
        Me.LinkLabel2.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.LinkLabel2.LinkColor = System.Drawing.Color.FromArgb(0, 0, 255)
        Me.LinkLabel2.LinkVisited = True
        Me.LinkLabel2.Location = New System.Drawing.Point(528, 16)
        Me.LinkLabel2.Name = "LinkLabel2"
        Me.LinkLabel2.Size = New System.Drawing.Size(328, 20)
        Me.LinkLabel2.TabIndex = 4
        Me.LinkLabel2.TabStop = True
        Me.LinkLabel2.Text = "http://www.costsoft.example/Downhangyedinge_list.aspx"
        Me.LinkLabel2.VisitedLinkColor = System.Drawing.Color.Red
        '
        'LinkLabel3
        '
        Me.LinkLabel3.BackColor = System.Drawing.SystemColors.Control
        Me.LinkLabel3.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.LinkLabel3.LinkColor = System.Drawing.Color.FromArgb(0, 0, 255)
        Me.LinkLabel3.LinkVisited = True
        Me.LinkLabel3.Location = New System.Drawing.Point(528, 40)
        Me.LinkLabel3.Name = "LinkLabel3"
        Me.LinkLabel3.Size = New System.Drawing.Size(328, 20)
        Me.LinkLabel3.TabIndex = 4
        Me.LinkLabel3.TabStop = True
        Me.LinkLabel3.Text = "http://www.costsoft.example/down_zjrjsj.aspx"
        Me.LinkLabel3.VisitedLinkColor = System.Drawing.Color.Red
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(8, 10)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(96, 20)
        Me.Label8.TabIndex = 7
        Me.Label8.Text = "1、造价分站："
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 56)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(96, 20)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "3、订单下载："
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(440, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(96, 20)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "4、定额下载："
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(440, 40)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(96, 20)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "5、软件下载："
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(8, 33)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(96, 20)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "2、产品报价："
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBoxPW
        '
        Me.TextBoxPW.Location = New System.Drawing.Point(82, 40)
        Me.TextBoxPW.Name = "TextBoxPW"
        Me.TextBoxPW.PasswordChar = "*"c
        Me.TextBoxPW.Size = New System.Drawing.Size(152, 23)
        Me.TextBoxPW.TabIndex = 2
        Me.TextBoxPW.Text = ""
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.SystemColors.Control
        Me.Label5.ForeColor = System.Drawing.Color.Red
        Me.Label5.Location = New System.Drawing.Point(16, 8)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(384, 24)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "注意：管理员功能请在凯云客服指导下进行,同时要求输入相应密码。"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'RichBox_SQL
        '
        Me.RichBox_SQL.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RichBox_SQL.Enabled = False
        Me.RichBox_SQL.Location = New System.Drawing.Point(8, 168)
        Me.RichBox_SQL.Name = "RichBox_SQL"
        Me.RichBox_SQL.Size = New System.Drawing.Size(856, 232)
        Me.RichBox_SQL.TabIndex = 0
        Me.RichBox_SQL.Text = ""
        '
        'ButtonSJ
        '
        Me.ButtonSJ.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonSJ.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonSJ.Location = New System.Drawing.Point(24, 410)
        Me.ButtonSJ.Name = "ButtonSJ"
        Me.ButtonSJ.Size = New System.Drawing.Size(125, 32)
        Me.ButtonSJ.TabIndex = 1
        Me.ButtonSJ.Text = "执行(&A)"
        '
        'ButtonOpenFile
        '
        Me.ButtonOpenFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOpenFile.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonOpenFile.Location = New System.Drawing.Point(712, 136)
        Me.ButtonOpenFile.Name = "ButtonOpenFile"
        Me.ButtonOpenFile.Size = New System.Drawing.Size(144, 24)
        Me.ButtonOpenFile.TabIndex = 1
        Me.ButtonOpenFile.Text = "打开脚本文件(&O)"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(18, 40)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(64, 24)
        Me.Label6.TabIndex = 1
        Me.Label6.Text = "操作密码:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ButtonConfig
        '
        Me.ButtonConfig.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonConfig.Location = New System.Drawing.Point(242, 40)
        Me.ButtonConfig.Name = "ButtonConfig"
        Me.ButtonConfig.Size = New System.Drawing.Size(104, 24)
        Me.ButtonConfig.TabIndex = 1
        Me.ButtonConfig.Text = "验证密码"
        '
        'tab
        '
        Me.tab.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tab.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways
        Me.tab.Location = New System.Drawing.Point(0, 0)
        Me.tab.Name = "tab"
        Me.tab.PositionTop = True
        Me.tab.SelectedIndex = 1
        Me.tab.SelectedTab = Me.PageOther
        Me.tab.Size = New System.Drawing.Size(888, 552)
        Me.tab.TabIndex = 2
        Me.tab.TabPages.AddRange(New Crownwood.Magic.Controls.TabPage() {Me.PageAbout, Me.PageOther})
        '
        'PageOther
        '
        Me.PageOther.Controls.Add(Me.ButtonConfig)
        Me.PageOther.Controls.Add(Me.TextBoxPW)
        Me.PageOther.Controls.Add(Me.Label5)
        Me.PageOther.Controls.Add(Me.Label6)
        Me.PageOther.Controls.Add(Me.Panel1)
        Me.PageOther.Location = New System.Drawing.Point(0, 0)
        Me.PageOther.Name = "PageOther"
        Me.PageOther.Size = New System.Drawing.Size(888, 527)
        Me.PageOther.TabIndex = 1
        Me.PageOther.Title = "  管理员功能  "
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.CheckBox2)
        Me.Panel1.Controls.Add(Me.ComUnitSelect)
        Me.Panel1.Controls.Add(Me.rb4)
        Me.Panel1.Controls.Add(Me.ButtonSJ)
        Me.Panel1.Controls.Add(Me.rb3)
        Me.Panel1.Controls.Add(Me.rb1)
        Me.Panel1.Controls.Add(Me.rb2)
        Me.Panel1.Controls.Add(Me.rb5)
        Me.Panel1.Controls.Add(Me.ButtonOpenFile)
        Me.Panel1.Controls.Add(Me.rb6)
        Me.Panel1.Controls.Add(Me.CheckBox1)
        Me.Panel1.Controls.Add(Me.RichBox_SQL)
        Me.Panel1.Enabled = False
        Me.Panel1.Location = New System.Drawing.Point(8, 72)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(872, 448)
        Me.Panel1.TabIndex = 24
        '
        'CheckBox2
        '
        Me.CheckBox2.Location = New System.Drawing.Point(416, 60)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(96, 28)
        Me.CheckBox2.TabIndex = 22
        Me.CheckBox2.Text = "撤销"
        '
        'ComUnitSelect
        '
        Me.ComUnitSelect.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComUnitSelect.Items.AddRange(New Object() {"" & "、" & "", "m3、m2"})
        Me.ComUnitSelect.Location = New System.Drawing.Point(224, 120)
        Me.ComUnitSelect.Name = "ComUnitSelect"
        Me.ComUnitSelect.Size = New System.Drawing.Size(72, 25)
        Me.ComUnitSelect.TabIndex = 23
        '
        'rb4
        '
        Me.rb4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rb4.Location = New System.Drawing.Point(8, 89)
        Me.rb4.Name = "rb4"
        Me.rb4.Size = New System.Drawing.Size(256, 24)
        Me.rb4.TabIndex = 20
        Me.rb4.Text = "调整工程量清单中编号与项目编号的位置"
        '
        'rb3
        '
        Me.rb3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rb3.Location = New System.Drawing.Point(8, 62)
        Me.rb3.Name = "rb3"
        Me.rb3.Size = New System.Drawing.Size(424, 24)
        Me.rb3.TabIndex = 20
        Me.rb3.Text = "删除材料库中未使用的材料(如果后期还需要使用则可以通过同步来实现)"
        '
        'rb1
        '
        Me.rb1.Location = New System.Drawing.Point(8, 8)
        Me.rb1.Name = "rb1"
        Me.rb1.Size = New System.Drawing.Size(528, 24)
        Me.rb1.TabIndex = 19
        Me.rb1.Text = "材料单价或者机械单价列表中名称显示不完整"
        '
        'rb2
        '
        Me.rb2.Location = New System.Drawing.Point(8, 35)
        Me.rb2.Name = "rb2"
        Me.rb2.Size = New System.Drawing.Size(400, 24)
        Me.rb2.TabIndex = 18
        Me.rb2.Text = "工程单价单位系数统一修改：如100m3改为l00m3 ,10m改为l0m"
        '
        'rb5
        '
        Me.rb5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rb5.Location = New System.Drawing.Point(8, 116)
        Me.rb5.Name = "rb5"
        Me.rb5.Size = New System.Drawing.Size(208, 24)
        Me.rb5.TabIndex = 20
        Me.rb5.Text = "工程量清单与单价分析表单位选择 "
        '
        'rb6
        '
        Me.rb6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rb6.Location = New System.Drawing.Point(8, 143)
        Me.rb6.Name = "rb6"
        Me.rb6.Size = New System.Drawing.Size(208, 24)
        Me.rb6.TabIndex = 20
        Me.rb6.Text = "通过SQL语句进行修改"
        '
        'CheckBox1
        '
        Me.CheckBox1.Location = New System.Drawing.Point(416, 34)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(96, 24)
        Me.CheckBox1.TabIndex = 21
        Me.CheckBox1.Text = "撤销"
        '
        'PageAbout
        '
        Me.PageAbout.Controls.Add(Me.AxWebBrowser1)
        Me.PageAbout.Controls.Add(Me.pnlNet)
        Me.PageAbout.Location = New System.Drawing.Point(0, 0)
        Me.PageAbout.Name = "PageAbout"
        Me.PageAbout.Selected = False
        Me.PageAbout.Size = New System.Drawing.Size(888, 527)
        Me.PageAbout.TabIndex = 0
        Me.PageAbout.Title = "  关于凯云     "
        '
        'Pkiyun
        '
        Me.Controls.Add(Me.tab)
        Me.Name = "Pkiyun"
        Me.Size = New System.Drawing.Size(888, 552)
        CType(Me.AxWebBrowser1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlNet.ResumeLayout(False)
        Me.PageOther.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.PageAbout.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
