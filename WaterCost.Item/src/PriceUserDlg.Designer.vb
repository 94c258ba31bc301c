Option Strict Off
Option Explicit On 
Partial Class PriceUserDlg
    Inherits WaterCost.Win.InheritsForms

    Friend WithEvents m_Grid As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents TextBoxFilter As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TabControlMain As Crownwood.Magic.Controls.TabControl
    Friend WithEvents TabPagePrice As Crownwood.Magic.Controls.TabPage
    Friend WithEvents TabPageList As Crownwood.Magic.Controls.TabPage
    Friend WithEvents m_GridList As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxList As System.Windows.Forms.ComboBox
    Friend WithEvents btnSetALL As System.Windows.Forms.Button
    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer
    'Form1 重写 dispose，以清理组件列表。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    '注意:  以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.m_Grid = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.ButtonOk = New System.Windows.Forms.Button
        Me.TextBoxFilter = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.TabControlMain = New Crownwood.Magic.Controls.TabControl
        Me.TabPagePrice = New Crownwood.Magic.Controls.TabPage
        Me.TabPageList = New Crownwood.Magic.Controls.TabPage
        Me.m_GridList = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.Label2 = New System.Windows.Forms.Label
        Me.ComboBoxList = New System.Windows.Forms.ComboBox
        Me.btnSetALL = New System.Windows.Forms.Button
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPagePrice.SuspendLayout()
        Me.TabPageList.SuspendLayout()
        CType(Me.m_GridList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'm_Grid
        '
        Me.m_Grid.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_Grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_Grid.Location = New System.Drawing.Point(0, 0)
        Me.m_Grid.Name = "m_Grid"
        Me.m_Grid.Rows.DefaultSize = 18
        Me.m_Grid.Size = New System.Drawing.Size(621, 271)
        Me.m_Grid.StyleInfo = "Normal{Font:宋体, 12world;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Alternate{}" & Global.Microsoft.VisualBasic.ChrW(9) & "Fixed{BackColor:Control;ForeColor" & _
            ":ControlText;Border:Flat,1,ControlDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Highlight{BackColor:Highlight;ForeC" & _
            "olor:HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Focus{}" & Global.Microsoft.VisualBasic.ChrW(9) & "Editor{}" & Global.Microsoft.VisualBasic.ChrW(9) & "Sear" & _
            "ch{BackColor:Highlight;ForeColor:HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Frozen{BackColor:Beige;}" & Global.Microsoft.VisualBasic.ChrW(9) & "New" & _
            "Row{}" & Global.Microsoft.VisualBasic.ChrW(9) & "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Gr" & _
            "andTotal{BackColor:Black;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal0{BackColor:ControlDarkDark;ForeC" & _
            "olor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Sub" & _
            "total2{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal3{BackColor:ControlDarkDark;Fo" & _
            "reColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Su" & _
            "btotal5{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.m_Grid.TabIndex = 0
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonCancel.Location = New System.Drawing.Point(520, 323)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(87, 23)
        Me.ButtonCancel.TabIndex = 6
        Me.ButtonCancel.Text = "取消(&C)"
        '
        'ButtonOk
        '
        Me.ButtonOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonOk.Location = New System.Drawing.Point(419, 323)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(87, 23)
        Me.ButtonOk.TabIndex = 5
        Me.ButtonOk.Text = "确定(&O)"
        '
        'TextBoxFilter
        '
        Me.TextBoxFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TextBoxFilter.Location = New System.Drawing.Point(126, 322)
        Me.TextBoxFilter.Name = "TextBoxFilter"
        Me.TextBoxFilter.Size = New System.Drawing.Size(142, 21)
        Me.TextBoxFilter.TabIndex = 7
        Me.TextBoxFilter.Text = ""
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.Location = New System.Drawing.Point(41, 326)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(69, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "按名称筛选"
        '
        'TabControlMain
        '
        Me.TabControlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlMain.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways
        Me.TabControlMain.Location = New System.Drawing.Point(10, 10)
        Me.TabControlMain.Name = "TabControlMain"
        Me.TabControlMain.SelectedIndex = 0
        Me.TabControlMain.SelectedTab = Me.TabPagePrice
        Me.TabControlMain.Size = New System.Drawing.Size(621, 296)
        Me.TabControlMain.TabIndex = 9
        Me.TabControlMain.TabPages.AddRange(New Crownwood.Magic.Controls.TabPage() {Me.TabPagePrice, Me.TabPageList})
        '
        'TabPagePrice
        '
        Me.TabPagePrice.Controls.Add(Me.m_Grid)
        Me.TabPagePrice.Location = New System.Drawing.Point(0, 0)
        Me.TabPagePrice.Name = "TabPagePrice"
        Me.TabPagePrice.Size = New System.Drawing.Size(621, 271)
        Me.TabPagePrice.TabIndex = 0
        Me.TabPagePrice.Title = "单价列表"
        '
        'TabPageList
        '
        Me.TabPageList.Controls.Add(Me.m_GridList)
        Me.TabPageList.Location = New System.Drawing.Point(0, 0)
        Me.TabPageList.Name = "TabPageList"
        Me.TabPageList.Selected = False
        Me.TabPageList.Size = New System.Drawing.Size(621, 271)
        Me.TabPageList.TabIndex = 1
        Me.TabPageList.Title = "清单列表"
        '
        'm_GridList
        '
        Me.m_GridList.ColumnInfo = "10,1,0,0,0,0,Columns:"
        Me.m_GridList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_GridList.Location = New System.Drawing.Point(0, 0)
        Me.m_GridList.Name = "m_GridList"
        Me.m_GridList.Rows.DefaultSize = 18
        Me.m_GridList.Size = New System.Drawing.Size(621, 271)
        Me.m_GridList.StyleInfo = "Normal{Font:宋体, 12world;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Alternate{}" & Global.Microsoft.VisualBasic.ChrW(9) & "Fixed{BackColor:Control;ForeColor" & _
            ":ControlText;Border:Flat,1,ControlDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Highlight{BackColor:Highlight;ForeC" & _
            "olor:HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Focus{}" & Global.Microsoft.VisualBasic.ChrW(9) & "Editor{}" & Global.Microsoft.VisualBasic.ChrW(9) & "Sear" & _
            "ch{BackColor:Highlight;ForeColor:HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Frozen{BackColor:Beige;}" & Global.Microsoft.VisualBasic.ChrW(9) & "New" & _
            "Row{}" & Global.Microsoft.VisualBasic.ChrW(9) & "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Gr" & _
            "andTotal{BackColor:Black;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal0{BackColor:ControlDarkDark;ForeC" & _
            "olor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Sub" & _
            "total2{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal3{BackColor:ControlDarkDark;Fo" & _
            "reColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Su" & _
            "btotal5{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.m_GridList.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.Location = New System.Drawing.Point(42, 326)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(69, 13)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "选择清单"
        '
        'ComboBoxList
        '
        Me.ComboBoxList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxList.Location = New System.Drawing.Point(129, 322)
        Me.ComboBoxList.Name = "ComboBoxList"
        Me.ComboBoxList.Size = New System.Drawing.Size(138, 20)
        Me.ComboBoxList.TabIndex = 11
        '
        'btnSetALL
        '
        Me.btnSetALL.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnSetALL.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSetALL.Location = New System.Drawing.Point(290, 323)
        Me.btnSetALL.Name = "btnSetALL"
        Me.btnSetALL.Size = New System.Drawing.Size(107, 23)
        Me.btnSetALL.TabIndex = 5
        Me.btnSetALL.Text = "统一设置用户"
        '
        'PriceUserDlg
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(641, 356)
        Me.Controls.Add(Me.ComboBoxList)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TabControlMain)
        Me.Controls.Add(Me.TextBoxFilter)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOk)
        Me.Controls.Add(Me.btnSetALL)
        Me.DockPadding.Bottom = 50
        Me.DockPadding.Left = 10
        Me.DockPadding.Right = 10
        Me.DockPadding.Top = 10
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PriceUserDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "单价用户设置"
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPagePrice.ResumeLayout(False)
        Me.TabPageList.ResumeLayout(False)
        CType(Me.m_GridList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
