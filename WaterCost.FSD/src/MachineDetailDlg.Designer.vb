Partial Class MachineDetailDlg
Inherits WaterCost.Win.InheritsForms

    '窗体重写 Dispose，以清理组件列表。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents SplitterH As System.Windows.Forms.Splitter
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents ButtonSel As System.Windows.Forms.Button
    Friend WithEvents m_SelGrid As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents ButtonUnSel As System.Windows.Forms.Button
    Friend WithEvents MagicTab As Crownwood.Magic.Controls.TabControl
    Friend WithEvents PageMachine As Crownwood.Magic.Controls.TabPage
    Friend WithEvents m_Machine As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents LabelFind As System.Windows.Forms.Label
    Friend WithEvents TextBoxFind As System.Windows.Forms.TextBox
    Friend WithEvents GroupBoxFind As System.Windows.Forms.GroupBox
    Friend WithEvents LabelLine As System.Windows.Forms.Label
    Friend WithEvents CheckBoxBlur As System.Windows.Forms.CheckBox
    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.PanelTop = New System.Windows.Forms.Panel()
        Me.MagicTab = New Crownwood.Magic.Controls.TabControl()
        Me.PageMachine = New Crownwood.Magic.Controls.TabPage()
        Me.m_Machine = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ButtonSel = New System.Windows.Forms.Button()
        Me.GroupBoxFind = New System.Windows.Forms.GroupBox()
        Me.TextBoxFind = New System.Windows.Forms.TextBox()
        Me.CheckBoxBlur = New System.Windows.Forms.CheckBox()
        Me.LabelFind = New System.Windows.Forms.Label()
        Me.SplitterH = New System.Windows.Forms.Splitter()
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.m_SelGrid = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.LabelLine = New System.Windows.Forms.Label()
        Me.ButtonOk = New System.Windows.Forms.Button()
        Me.ButtonUnSel = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.PanelTop.SuspendLayout()
        Me.PageMachine.SuspendLayout()
        CType(Me.m_Machine, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxFind.SuspendLayout()
        Me.PanelBottom.SuspendLayout()
        CType(Me.m_SelGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.Controls.Add(Me.MagicTab)
        Me.PanelTop.Controls.Add(Me.ButtonSel)
        Me.PanelTop.Controls.Add(Me.GroupBoxFind)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelTop.Location = New System.Drawing.Point(4, 4)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(701, 256)
        Me.PanelTop.TabIndex = 0
        '
        'MagicTab
        '
        Me.MagicTab.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.MagicTab.Appearance = Crownwood.Magic.Controls.TabControl.VisualAppearance.MultiDocument
        Me.MagicTab.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways
        Me.MagicTab.IDEPixelBorder = False
        Me.MagicTab.Location = New System.Drawing.Point(0, 0)
        Me.MagicTab.Name = "MagicTab"
        Me.MagicTab.SelectedIndex = 0
        Me.MagicTab.SelectedTab = Me.PageMachine
        Me.MagicTab.ShowArrows = False
        Me.MagicTab.ShowClose = False
        Me.MagicTab.Size = New System.Drawing.Size(593, 254)
        Me.MagicTab.Style = Crownwood.Magic.Common.VisualStyle.Plain
        Me.MagicTab.TabIndex = 10
        Me.MagicTab.TabPages.AddRange(New Crownwood.Magic.Controls.TabPage() {Me.PageMachine})
        '
        'PageMachine
        '
        Me.PageMachine.Controls.Add(Me.m_Machine)
        Me.PageMachine.Location = New System.Drawing.Point(0, 0)
        Me.PageMachine.Name = "PageMachine"
        Me.PageMachine.Size = New System.Drawing.Size(582, 219)
        Me.PageMachine.TabIndex = 2
        Me.PageMachine.Title = "机械列表"
        '
        'm_Machine
        '
        Me.m_Machine.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
        Me.m_Machine.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_Machine.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_Machine.Location = New System.Drawing.Point(0, 0)
        Me.m_Machine.Name = "m_Machine"
        Me.m_Machine.Rows.DefaultSize = 18
        Me.m_Machine.Size = New System.Drawing.Size(582, 219)
        Me.m_Machine.StyleInfo = "Normal{Font:宋体, 12world;}" & vbTab & "Alternate{}" & vbTab & _
            "Fixed{BackColor:Control;ForeColor:ControlText;Border:Flat,1,ControlDark,Both;}" & vbTab & _
            "Highlight{BackColor:Highlight;ForeColor:HighlightText;}" & vbTab & "Focus{}" & vbTab & "Editor{}" & vbTab & _
            "Search{BackColor:Highlight;ForeColor:HighlightText;}" & vbTab & "Frozen{BackColor:Beige;}" & vbTab & "NewRow{}" & vbTab & _
            "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" & vbTab & _
            "GrandTotal{BackColor:Black;ForeColor:White;}" & vbTab & _
            "Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & _
            "Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & _
            "Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & _
            "Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & _
            "Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & _
            "Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab
        Me.m_Machine.TabIndex = 0
        '
        'ButtonSel
        '
        Me.ButtonSel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonSel.Location = New System.Drawing.Point(603, 221)
        Me.ButtonSel.Name = "ButtonSel"
        Me.ButtonSel.Size = New System.Drawing.Size(90, 23)
        Me.ButtonSel.TabIndex = 4
        Me.ButtonSel.Text = "选择(&E)"
        '
        'GroupBoxFind
        '
        Me.GroupBoxFind.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxFind.Controls.Add(Me.TextBoxFind)
        Me.GroupBoxFind.Controls.Add(Me.CheckBoxBlur)
        Me.GroupBoxFind.Controls.Add(Me.LabelFind)
        Me.GroupBoxFind.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxFind.Location = New System.Drawing.Point(602, 24)
        Me.GroupBoxFind.Name = "GroupBoxFind"
        Me.GroupBoxFind.Size = New System.Drawing.Size(98, 100)
        Me.GroupBoxFind.TabIndex = 1
        Me.GroupBoxFind.TabStop = False
        Me.GroupBoxFind.Text = "模糊查询"
        '
        'TextBoxFind
        '
        Me.TextBoxFind.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxFind.Location = New System.Drawing.Point(7, 40)
        Me.TextBoxFind.Name = "TextBoxFind"
        Me.TextBoxFind.Size = New System.Drawing.Size(83, 21)
        Me.TextBoxFind.TabIndex = 6
        Me.TextBoxFind.Text = ""
        '
        'CheckBoxBlur
        '
        Me.CheckBoxBlur.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckBoxBlur.Checked = True
        Me.CheckBoxBlur.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxBlur.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxBlur.Location = New System.Drawing.Point(13, 70)
        Me.CheckBoxBlur.Name = "CheckBoxBlur"
        Me.CheckBoxBlur.Size = New System.Drawing.Size(75, 19)
        Me.CheckBoxBlur.TabIndex = 9
        Me.CheckBoxBlur.Text = "模糊查询"
        '
        'LabelFind
        '
        Me.LabelFind.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelFind.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.LabelFind.Location = New System.Drawing.Point(7, 20)
        Me.LabelFind.Name = "LabelFind"
        Me.LabelFind.Size = New System.Drawing.Size(54, 12)
        Me.LabelFind.TabIndex = 5
        Me.LabelFind.Text = "关键字:"
        Me.LabelFind.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SplitterH
        '
        Me.SplitterH.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SplitterH.Location = New System.Drawing.Point(4, 260)
        Me.SplitterH.MinExtra = 220
        Me.SplitterH.MinSize = 160
        Me.SplitterH.Name = "SplitterH"
        Me.SplitterH.Size = New System.Drawing.Size(701, 3)
        Me.SplitterH.TabIndex = 1
        Me.SplitterH.TabStop = False
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.m_SelGrid)
        Me.PanelBottom.Controls.Add(Me.LabelLine)
        Me.PanelBottom.Controls.Add(Me.ButtonOk)
        Me.PanelBottom.Controls.Add(Me.ButtonUnSel)
        Me.PanelBottom.Controls.Add(Me.ButtonCancel)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(4, 263)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(701, 215)
        Me.PanelBottom.TabIndex = 2
        '
        'm_SelGrid
        '
        Me.m_SelGrid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.m_SelGrid.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_SelGrid.Location = New System.Drawing.Point(0, 5)
        Me.m_SelGrid.Name = "m_SelGrid"
        Me.m_SelGrid.Rows.DefaultSize = 18
        Me.m_SelGrid.Size = New System.Drawing.Size(596, 172)
        Me.m_SelGrid.TabIndex = 0
        '
        'LabelLine
        '
        Me.LabelLine.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelLine.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelLine.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.LabelLine.Location = New System.Drawing.Point(0, 0)
        Me.LabelLine.Name = "LabelLine"
        Me.LabelLine.Size = New System.Drawing.Size(701, 2)
        Me.LabelLine.TabIndex = 8
        '
        'ButtonOk
        '
        Me.ButtonOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonOk.Location = New System.Drawing.Point(478, 188)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(94, 23)
        Me.ButtonOk.TabIndex = 6
        Me.ButtonOk.Text = "确定(&O)"
        '
        'ButtonUnSel
        '
        Me.ButtonUnSel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonUnSel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonUnSel.Location = New System.Drawing.Point(603, 12)
        Me.ButtonUnSel.Name = "ButtonUnSel"
        Me.ButtonUnSel.Size = New System.Drawing.Size(90, 23)
        Me.ButtonUnSel.TabIndex = 5
        Me.ButtonUnSel.Text = "移除(&U)"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonCancel.Location = New System.Drawing.Point(596, 188)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(90, 23)
        Me.ButtonCancel.TabIndex = 7
        Me.ButtonCancel.Text = "取消(&C)"
        '
        'MachineDetailDlg
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(709, 482)
        Me.Controls.Add(Me.PanelTop)
        Me.Controls.Add(Me.SplitterH)
        Me.Controls.Add(Me.PanelBottom)
        Me.DockPadding.All = 4
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(600, 450)
        Me.Name = "MachineDetailDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "添加组成项"
        Me.PanelTop.ResumeLayout(False)
        Me.PageMachine.ResumeLayout(False)
        CType(Me.m_Machine, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxFind.ResumeLayout(False)
        Me.PanelBottom.ResumeLayout(False)
        CType(Me.m_SelGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
