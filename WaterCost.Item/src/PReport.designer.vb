Partial Class PReport
    Inherits System.Windows.Forms.UserControl

    'UserControl1 重写 Dispose，以清理组件列表。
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
    '可以使用 Windows 窗体设计器修改这个过程。
    '不要使用代码编辑器修改它。
    Friend WithEvents PanelLeft As System.Windows.Forms.Panel
    Friend WithEvents SplitterV As System.Windows.Forms.Splitter
    Friend WithEvents PanelRight As System.Windows.Forms.Panel
    Friend WithEvents m_Grid As AxCELL50Lib.AxCell
    Friend WithEvents m_Flex As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents PanelToolRight As System.Windows.Forms.Panel
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents TextBoxMsg As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ButtonFind As System.Windows.Forms.Button
    Friend WithEvents ButtonReplace As System.Windows.Forms.Button
    Friend WithEvents ckbShowModule As System.Windows.Forms.CheckBox
    Friend WithEvents CkbShowAll As System.Windows.Forms.CheckBox
    Friend WithEvents btnExportbatch As System.Windows.Forms.Button
    Friend WithEvents BtnCreateBatch As System.Windows.Forms.Button
    Friend WithEvents VReportAllPages As WaterCost.Win.VEditBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(PReport))
        Me.PanelLeft = New System.Windows.Forms.Panel
        Me.m_Flex = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.SplitterV = New System.Windows.Forms.Splitter
        Me.PanelRight = New System.Windows.Forms.Panel
        Me.m_Grid = New AxCELL50Lib.AxCell
        Me.PanelBottom = New System.Windows.Forms.Panel
        Me.TextBoxMsg = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.PanelToolRight = New System.Windows.Forms.Panel
        Me.Label2 = New System.Windows.Forms.Label
        Me.VReportAllPages = New WaterCost.Win.VEditBox
        Me.ckbShowModule = New System.Windows.Forms.CheckBox
        Me.ButtonFind = New System.Windows.Forms.Button
        Me.ButtonReplace = New System.Windows.Forms.Button
        Me.btnExportbatch = New System.Windows.Forms.Button
        Me.BtnCreateBatch = New System.Windows.Forms.Button
        Me.CkbShowAll = New System.Windows.Forms.CheckBox
        Me.btnPrint = New System.Windows.Forms.Button
        Me.PanelLeft.SuspendLayout()
        CType(Me.m_Flex, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelRight.SuspendLayout()
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelBottom.SuspendLayout()
        Me.PanelToolRight.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelLeft
        '
        Me.PanelLeft.Controls.Add(Me.m_Flex)
        Me.PanelLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelLeft.Location = New System.Drawing.Point(0, 0)
        Me.PanelLeft.Name = "PanelLeft"
        Me.PanelLeft.Size = New System.Drawing.Size(452, 559)
        Me.PanelLeft.TabIndex = 0
        '
        'm_Flex
        '
        Me.m_Flex.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_Flex.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_Flex.Location = New System.Drawing.Point(0, 0)
        Me.m_Flex.Name = "m_Flex"
        Me.m_Flex.Rows.DefaultSize = 18
        Me.m_Flex.Size = New System.Drawing.Size(452, 559)
        Me.m_Flex.TabIndex = 0
        '
        'SplitterV
        '
        Me.SplitterV.Location = New System.Drawing.Point(452, 0)
        Me.SplitterV.Name = "SplitterV"
        Me.SplitterV.Size = New System.Drawing.Size(3, 559)
        Me.SplitterV.TabIndex = 1
        Me.SplitterV.TabStop = False
        '
        'PanelRight
        '
        Me.PanelRight.Controls.Add(Me.m_Grid)
        Me.PanelRight.Controls.Add(Me.PanelBottom)
        Me.PanelRight.Controls.Add(Me.PanelToolRight)
        Me.PanelRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelRight.Location = New System.Drawing.Point(455, 0)
        Me.PanelRight.Name = "PanelRight"
        Me.PanelRight.Size = New System.Drawing.Size(663, 559)
        Me.PanelRight.TabIndex = 2
        '
        'm_Grid
        '
        Me.m_Grid.ContainingControl = Me
        Me.m_Grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_Grid.Enabled = True
        Me.m_Grid.Location = New System.Drawing.Point(0, 59)
        Me.m_Grid.Name = "m_Grid"
        Me.m_Grid.OcxState = CType(resources.GetObject("m_Grid.OcxState"), System.Windows.Forms.AxHost.State)
        Me.m_Grid.Size = New System.Drawing.Size(663, 414)
        Me.m_Grid.TabIndex = 0
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.TextBoxMsg)
        Me.PanelBottom.Controls.Add(Me.Label1)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 473)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(663, 86)
        Me.PanelBottom.TabIndex = 11
        Me.PanelBottom.Visible = False
        '
        'TextBoxMsg
        '
        Me.TextBoxMsg.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxMsg.Location = New System.Drawing.Point(0, 20)
        Me.TextBoxMsg.Multiline = True
        Me.TextBoxMsg.Name = "TextBoxMsg"
        Me.TextBoxMsg.ReadOnly = True
        Me.TextBoxMsg.Size = New System.Drawing.Size(663, 66)
        Me.TextBoxMsg.TabIndex = 0
        Me.TextBoxMsg.Text = "TextBox1"
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.ForeColor = System.Drawing.Color.Red
        Me.Label1.Image = CType(resources.GetObject("Label1.Image"), System.Drawing.Image)
        Me.Label1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(663, 20)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "    该项报表应该注意以下事项："
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelToolRight
        '
        Me.PanelToolRight.Controls.Add(Me.Label2)
        Me.PanelToolRight.Controls.Add(Me.VReportAllPages)
        Me.PanelToolRight.Controls.Add(Me.ckbShowModule)
        Me.PanelToolRight.Controls.Add(Me.ButtonFind)
        Me.PanelToolRight.Controls.Add(Me.ButtonReplace)
        Me.PanelToolRight.Controls.Add(Me.btnExportbatch)
        Me.PanelToolRight.Controls.Add(Me.BtnCreateBatch)
        Me.PanelToolRight.Controls.Add(Me.CkbShowAll)
        Me.PanelToolRight.Controls.Add(Me.btnPrint)
        Me.PanelToolRight.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelToolRight.Location = New System.Drawing.Point(0, 0)
        Me.PanelToolRight.Name = "PanelToolRight"
        Me.PanelToolRight.Size = New System.Drawing.Size(663, 59)
        Me.PanelToolRight.TabIndex = 10
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(592, 36)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(48, 16)
        Me.Label2.TabIndex = 34
        Me.Label2.Text = "总页数"
        Me.Label2.Visible = False
        '
        'VReportAllPages
        '
        Me.VReportAllPages.Location = New System.Drawing.Point(640, 32)
        Me.VReportAllPages.MaxLength = 50
        Me.VReportAllPages.Name = "VReportAllPages"
        Me.VReportAllPages.Size = New System.Drawing.Size(48, 21)
        Me.VReportAllPages.TabIndex = 33
        Me.VReportAllPages.Text = ""
        Me.VReportAllPages.Visible = False
        Me.VReportAllPages.XDecimalDigits = 0
        Me.VReportAllPages.XKey = ""
        Me.VReportAllPages.XRowIndex = 0
        '
        'ckbShowModule
        '
        Me.ckbShowModule.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ckbShowModule.Location = New System.Drawing.Point(512, 32)
        Me.ckbShowModule.Name = "ckbShowModule"
        Me.ckbShowModule.Size = New System.Drawing.Size(80, 24)
        Me.ckbShowModule.TabIndex = 2
        Me.ckbShowModule.Text = "显示模板"
        '
        'ButtonFind
        '
        Me.ButtonFind.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonFind.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonFind.Location = New System.Drawing.Point(8, 30)
        Me.ButtonFind.Name = "ButtonFind"
        Me.ButtonFind.Size = New System.Drawing.Size(72, 24)
        Me.ButtonFind.TabIndex = 0
        Me.ButtonFind.Text = "查找(&F)"
        '
        'ButtonReplace
        '
        Me.ButtonReplace.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonReplace.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonReplace.Location = New System.Drawing.Point(87, 30)
        Me.ButtonReplace.Name = "ButtonReplace"
        Me.ButtonReplace.Size = New System.Drawing.Size(64, 24)
        Me.ButtonReplace.TabIndex = 0
        Me.ButtonReplace.Text = "替换(&H)"
        '
        'btnExportbatch
        '
        Me.btnExportbatch.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnExportbatch.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnExportbatch.Location = New System.Drawing.Point(320, 30)
        Me.btnExportbatch.Name = "btnExportbatch"
        Me.btnExportbatch.Size = New System.Drawing.Size(72, 24)
        Me.btnExportbatch.TabIndex = 1
        Me.btnExportbatch.Text = "批量导出"
        '
        'BtnCreateBatch
        '
        Me.BtnCreateBatch.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnCreateBatch.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnCreateBatch.Location = New System.Drawing.Point(160, 30)
        Me.BtnCreateBatch.Name = "BtnCreateBatch"
        Me.BtnCreateBatch.Size = New System.Drawing.Size(72, 24)
        Me.BtnCreateBatch.TabIndex = 1
        Me.BtnCreateBatch.Text = "批量生成"
        '
        'CkbShowAll
        '
        Me.CkbShowAll.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CkbShowAll.Location = New System.Drawing.Point(416, 32)
        Me.CkbShowAll.Name = "CkbShowAll"
        Me.CkbShowAll.Size = New System.Drawing.Size(96, 24)
        Me.CkbShowAll.TabIndex = 2
        Me.CkbShowAll.Text = "显示所有报表"
        '
        'btnPrint
        '
        Me.btnPrint.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnPrint.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnPrint.Location = New System.Drawing.Point(240, 30)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(72, 24)
        Me.btnPrint.TabIndex = 1
        Me.btnPrint.Text = "批量打印"
        '
        'PReport
        '
        Me.Controls.Add(Me.PanelRight)
        Me.Controls.Add(Me.SplitterV)
        Me.Controls.Add(Me.PanelLeft)
        Me.Name = "PReport"
        Me.Size = New System.Drawing.Size(1118, 559)
        Me.PanelLeft.ResumeLayout(False)
        CType(Me.m_Flex, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelRight.ResumeLayout(False)
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelBottom.ResumeLayout(False)
        Me.PanelToolRight.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
