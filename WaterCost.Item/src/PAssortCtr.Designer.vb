Partial Class PAssortCtr
    Inherits System.Windows.Forms.UserControl

    'UserControl 重写 Dispose，以清理组件列表。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    Friend WithEvents PanelMain As System.Windows.Forms.Panel
    Friend WithEvents LabelTitle As System.Windows.Forms.Label
    Friend WithEvents m_GridAssort As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents PanelDetail As System.Windows.Forms.Panel
    Friend WithEvents m_GridDetail As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents LabelDetail As System.Windows.Forms.Label
    Friend WithEvents SplitterH As System.Windows.Forms.Splitter
    Friend WithEvents VEditBoxCode As WaterCost.Win.VEditBox

    Friend WithEvents PanelToolMain As System.Windows.Forms.Panel
    Friend WithEvents PanelToolDetail As System.Windows.Forms.Panel
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton0 As System.Windows.Forms.RadioButton
    'Windows 窗体设计器需要以下过程
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PanelMain = New System.Windows.Forms.Panel
        Me.RadioButton2 = New System.Windows.Forms.RadioButton
        Me.RadioButton1 = New System.Windows.Forms.RadioButton
        Me.RadioButton0 = New System.Windows.Forms.RadioButton
        Me.PanelDetail = New System.Windows.Forms.Panel
        Me.m_GridDetail = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.LabelDetail = New System.Windows.Forms.Label
        Me.PanelToolDetail = New System.Windows.Forms.Panel
        Me.SplitterH = New System.Windows.Forms.Splitter
        Me.m_GridAssort = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.LabelTitle = New System.Windows.Forms.Label
        Me.PanelToolMain = New System.Windows.Forms.Panel
        Me.VEditBoxCode = New WaterCost.Win.VEditBox
        Me.PanelMain.SuspendLayout()
        Me.PanelDetail.SuspendLayout()
        CType(Me.m_GridDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.m_GridAssort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelMain
        '
        Me.PanelMain.Controls.Add(Me.RadioButton2)
        Me.PanelMain.Controls.Add(Me.RadioButton1)
        Me.PanelMain.Controls.Add(Me.RadioButton0)
        Me.PanelMain.Controls.Add(Me.PanelDetail)
        Me.PanelMain.Controls.Add(Me.SplitterH)
        Me.PanelMain.Controls.Add(Me.m_GridAssort)
        Me.PanelMain.Controls.Add(Me.LabelTitle)
        Me.PanelMain.Controls.Add(Me.PanelToolMain)
        Me.PanelMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelMain.Location = New System.Drawing.Point(0, 0)
        Me.PanelMain.Name = "PanelMain"
        Me.PanelMain.Size = New System.Drawing.Size(613, 559)
        Me.PanelMain.TabIndex = 0
        '
        'RadioButton2
        '
        Me.RadioButton2.Location = New System.Drawing.Point(291, 31)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(67, 21)
        Me.RadioButton2.TabIndex = 11
        Me.RadioButton2.Text = "未使用"
        '
        'RadioButton1
        '
        Me.RadioButton1.Location = New System.Drawing.Point(207, 31)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(72, 21)
        Me.RadioButton1.TabIndex = 11
        Me.RadioButton1.Text = "已使用"
        '
        'RadioButton0
        '
        Me.RadioButton0.Checked = True
        Me.RadioButton0.Location = New System.Drawing.Point(139, 31)
        Me.RadioButton0.Name = "RadioButton0"
        Me.RadioButton0.Size = New System.Drawing.Size(125, 21)
        Me.RadioButton0.TabIndex = 11
        Me.RadioButton0.TabStop = True
        Me.RadioButton0.Text = "全部"
        '
        'PanelDetail
        '
        Me.PanelDetail.Controls.Add(Me.m_GridDetail)
        Me.PanelDetail.Controls.Add(Me.LabelDetail)
        Me.PanelDetail.Controls.Add(Me.PanelToolDetail)
        Me.PanelDetail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelDetail.Location = New System.Drawing.Point(0, 379)
        Me.PanelDetail.Name = "PanelDetail"
        Me.PanelDetail.Size = New System.Drawing.Size(613, 180)
        Me.PanelDetail.TabIndex = 3
        '
        'm_GridDetail
        '
        Me.m_GridDetail.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_GridDetail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_GridDetail.Location = New System.Drawing.Point(0, 42)
        Me.m_GridDetail.Name = "m_GridDetail"
        Me.m_GridDetail.Rows.DefaultSize = 18
        Me.m_GridDetail.Size = New System.Drawing.Size(613, 138)
        Me.m_GridDetail.TabIndex = 1
        '
        'LabelDetail
        '
        Me.LabelDetail.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelDetail.Location = New System.Drawing.Point(0, 24)
        Me.LabelDetail.Name = "LabelDetail"
        Me.LabelDetail.Size = New System.Drawing.Size(613, 18)
        Me.LabelDetail.TabIndex = 0
        Me.LabelDetail.Text = " 混凝土及配合比组成:"
        Me.LabelDetail.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'PanelToolDetail
        '
        Me.PanelToolDetail.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelToolDetail.Location = New System.Drawing.Point(0, 0)
        Me.PanelToolDetail.Name = "PanelToolDetail"
        Me.PanelToolDetail.Size = New System.Drawing.Size(613, 24)
        Me.PanelToolDetail.TabIndex = 10
        '
        'SplitterH
        '
        Me.SplitterH.Dock = System.Windows.Forms.DockStyle.Top
        Me.SplitterH.Location = New System.Drawing.Point(0, 376)
        Me.SplitterH.Name = "SplitterH"
        Me.SplitterH.Size = New System.Drawing.Size(613, 3)
        Me.SplitterH.TabIndex = 2
        Me.SplitterH.TabStop = False
        '
        'm_GridAssort
        '
        Me.m_GridAssort.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_GridAssort.Dock = System.Windows.Forms.DockStyle.Top
        Me.m_GridAssort.Location = New System.Drawing.Point(0, 54)
        Me.m_GridAssort.Name = "m_GridAssort"
        Me.m_GridAssort.Rows.DefaultSize = 18
        Me.m_GridAssort.Size = New System.Drawing.Size(613, 322)
        Me.m_GridAssort.TabIndex = 1
        '
        'LabelTitle
        '
        Me.LabelTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelTitle.Location = New System.Drawing.Point(0, 24)
        Me.LabelTitle.Name = "LabelTitle"
        Me.LabelTitle.Size = New System.Drawing.Size(613, 30)
        Me.LabelTitle.TabIndex = 0
        Me.LabelTitle.Text = " 混凝土及配合比单价:"
        Me.LabelTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelToolMain
        '
        Me.PanelToolMain.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelToolMain.Location = New System.Drawing.Point(0, 0)
        Me.PanelToolMain.Name = "PanelToolMain"
        Me.PanelToolMain.Size = New System.Drawing.Size(613, 24)
        Me.PanelToolMain.TabIndex = 10
        '
        'VEditBoxCode
        '
        Me.VEditBoxCode.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.VEditBoxCode.Location = New System.Drawing.Point(256, 272)
        Me.VEditBoxCode.Name = "VEditBoxCode"
        Me.VEditBoxCode.TabIndex = 12
        Me.VEditBoxCode.Text = ""
        Me.VEditBoxCode.Visible = False
        Me.VEditBoxCode.XKey = ""
        Me.VEditBoxCode.XRowIndex = 0
        '
        'PAssortCtr
        '
        Me.Controls.Add(Me.VEditBoxCode)
        Me.Controls.Add(Me.PanelMain)
        Me.Name = "PAssortCtr"
        Me.Size = New System.Drawing.Size(613, 559)
        Me.PanelMain.ResumeLayout(False)
        Me.PanelDetail.ResumeLayout(False)
        CType(Me.m_GridDetail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.m_GridAssort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
