Partial Class PAppendCtr
	Inherits System.Windows.Forms.UserControl

#Region " Windows 窗体设计器生成的代码 "

	'UserControl 重写 Dispose，以清理组件列表。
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

	'注意: 以下过程是 Windows 窗体设计器所必需的
	'可以使用 Windows 窗体设计器修改它。
	'不要使用代码编辑器修改它。
	Friend WithEvents PanelMain As System.Windows.Forms.Panel
	Friend WithEvents m_GridRation As C1.Win.C1FlexGrid.C1FlexGrid
	Friend WithEvents LabelTitle As System.Windows.Forms.Label
	Friend WithEvents PanelDetail As System.Windows.Forms.Panel
	Friend WithEvents LabelDetail As System.Windows.Forms.Label
	Friend WithEvents PanelToolDetail As System.Windows.Forms.Panel
	Friend WithEvents COMM_ADDFROMSEMI As C1.Win.C1Command.C1Command
	Friend WithEvents m_GridDetail As C1.Win.C1FlexGrid.C1FlexGrid
	Friend WithEvents SplitterH As System.Windows.Forms.Splitter
	Friend WithEvents PanelToolBar As System.Windows.Forms.Panel
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.PanelMain = New System.Windows.Forms.Panel
        Me.PanelDetail = New System.Windows.Forms.Panel
        Me.m_GridDetail = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.LabelDetail = New System.Windows.Forms.Label
        Me.SplitterH = New System.Windows.Forms.Splitter
        Me.m_GridRation = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.LabelTitle = New System.Windows.Forms.Label
        Me.PanelToolBar = New System.Windows.Forms.Panel
        Me.PanelToolDetail = New System.Windows.Forms.Panel
        Me.PanelMain.SuspendLayout()
        Me.PanelDetail.SuspendLayout()
        CType(Me.m_GridDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.m_GridRation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelMain
        '
        Me.PanelMain.Controls.Add(Me.PanelDetail)
        Me.PanelMain.Controls.Add(Me.SplitterH)
        Me.PanelMain.Controls.Add(Me.m_GridRation)
        Me.PanelMain.Controls.Add(Me.LabelTitle)
        Me.PanelMain.Controls.Add(Me.PanelToolBar)
        Me.PanelMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelMain.Location = New System.Drawing.Point(0, 0)
        Me.PanelMain.Name = "PanelMain"
        Me.PanelMain.Size = New System.Drawing.Size(692, 571)
        Me.PanelMain.TabIndex = 1
        '
        'PanelDetail
        '
        Me.PanelDetail.Controls.Add(Me.m_GridDetail)
        Me.PanelDetail.Controls.Add(Me.LabelDetail)
        Me.PanelDetail.Controls.Add(Me.PanelToolDetail)
        Me.PanelDetail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelDetail.Location = New System.Drawing.Point(0, 367)
        Me.PanelDetail.Name = "PanelDetail"
        Me.PanelDetail.Size = New System.Drawing.Size(692, 204)
        Me.PanelDetail.TabIndex = 3
        '
        'm_GridDetail
        '
        Me.m_GridDetail.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_GridDetail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_GridDetail.Location = New System.Drawing.Point(0, 42)
        Me.m_GridDetail.Name = "m_GridDetail"
        Me.m_GridDetail.Rows.DefaultSize = 18
        Me.m_GridDetail.Size = New System.Drawing.Size(692, 162)
        Me.m_GridDetail.TabIndex = 1
        '
        'LabelDetail
        '
        Me.LabelDetail.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelDetail.Location = New System.Drawing.Point(0, 24)
        Me.LabelDetail.Name = "LabelDetail"
        Me.LabelDetail.Size = New System.Drawing.Size(692, 18)
        Me.LabelDetail.TabIndex = 0
        Me.LabelDetail.Text = " 定额人材机组成:"
        Me.LabelDetail.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'SplitterH
        '
        Me.SplitterH.Dock = System.Windows.Forms.DockStyle.Top
        Me.SplitterH.Location = New System.Drawing.Point(0, 364)
        Me.SplitterH.Name = "SplitterH"
        Me.SplitterH.Size = New System.Drawing.Size(692, 3)
        Me.SplitterH.TabIndex = 2
        Me.SplitterH.TabStop = False
        '
        'm_GridRation
        '
        Me.m_GridRation.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_GridRation.Dock = System.Windows.Forms.DockStyle.Top
        Me.m_GridRation.Location = New System.Drawing.Point(0, 42)
        Me.m_GridRation.Name = "m_GridRation"
        Me.m_GridRation.Rows.DefaultSize = 18
        Me.m_GridRation.Size = New System.Drawing.Size(692, 322)
        Me.m_GridRation.TabIndex = 1
        '
        'LabelTitle
        '
        Me.LabelTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelTitle.Location = New System.Drawing.Point(0, 24)
        Me.LabelTitle.Name = "LabelTitle"
        Me.LabelTitle.Size = New System.Drawing.Size(692, 18)
        Me.LabelTitle.TabIndex = 0
        Me.LabelTitle.Text = " 补充定额:"
        Me.LabelTitle.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'PanelToolBar
        '
        Me.PanelToolBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelToolBar.Location = New System.Drawing.Point(0, 0)
        Me.PanelToolBar.Name = "PanelToolBar"
        Me.PanelToolBar.Size = New System.Drawing.Size(692, 24)
        Me.PanelToolBar.TabIndex = 10
        '
        'PanelToolDetail
        '
        Me.PanelToolDetail.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelToolDetail.Location = New System.Drawing.Point(0, 0)
        Me.PanelToolDetail.Name = "PanelToolDetail"
        Me.PanelToolDetail.Size = New System.Drawing.Size(692, 24)
        Me.PanelToolDetail.TabIndex = 10
        '
        'PAppendCtr
        '
        Me.Controls.Add(Me.PanelMain)
        Me.Name = "PAppendCtr"
        Me.Size = New System.Drawing.Size(692, 571)
        Me.PanelMain.ResumeLayout(False)
        Me.PanelDetail.ResumeLayout(False)
        CType(Me.m_GridDetail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.m_GridRation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
