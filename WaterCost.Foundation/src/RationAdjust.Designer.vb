<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RationAdjust
    Inherits WaterCost.Win.InheritsForms

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    Friend WithEvents PanelLeft As System.Windows.Forms.Panel
    Friend WithEvents PanelRight As System.Windows.Forms.Panel
    Friend WithEvents PanelMain As System.Windows.Forms.Panel
    Friend WithEvents PanelRightTop As System.Windows.Forms.Panel
    Friend WithEvents PanelRightButtom As System.Windows.Forms.Panel
    Friend WithEvents PanelRightMid As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents ButtonAdjustSortAdd As System.Windows.Forms.Button
    Friend WithEvents ButtonAdjustSortDel As System.Windows.Forms.Button
    Friend WithEvents ButtonAdjustMethodNew As System.Windows.Forms.Button
    Friend WithEvents ButtonAdjustMethodDel As System.Windows.Forms.Button
    Friend WithEvents ButtonAdjustNumberNew As System.Windows.Forms.Button
    Friend WithEvents ButtonAdjustNumberDel As System.Windows.Forms.Button
    Friend WithEvents ButtonAdjustRangeNew As System.Windows.Forms.Button
    Friend WithEvents ButtonAdjustRangeDel As System.Windows.Forms.Button
    Friend WithEvents ButtonClose As System.Windows.Forms.Button
    Friend WithEvents m_GridAdjustSort As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents m_GridAdjustMethod As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents m_GridAdjustNumber As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents SplitterV As System.Windows.Forms.Splitter
    Friend WithEvents m_GridAdjustRange As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents SplitterRightTop As System.Windows.Forms.Splitter
    Friend WithEvents SplitterRightButtom As System.Windows.Forms.Splitter
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents LabelRange As System.Windows.Forms.Label
    Friend WithEvents LabelParam As System.Windows.Forms.Label
    Friend WithEvents LabelMethod As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PanelLeft = New System.Windows.Forms.Panel
        Me.m_GridAdjustSort = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.ButtonAdjustSortAdd = New System.Windows.Forms.Button
        Me.ButtonAdjustSortDel = New System.Windows.Forms.Button
        Me.PanelRight = New System.Windows.Forms.Panel
        Me.PanelMain = New System.Windows.Forms.Panel
        Me.PanelRightMid = New System.Windows.Forms.Panel
        Me.m_GridAdjustNumber = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.LabelParam = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.ButtonAdjustNumberDel = New System.Windows.Forms.Button
        Me.ButtonAdjustNumberNew = New System.Windows.Forms.Button
        Me.SplitterRightButtom = New System.Windows.Forms.Splitter
        Me.PanelRightButtom = New System.Windows.Forms.Panel
        Me.m_GridAdjustRange = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.LabelRange = New System.Windows.Forms.Label
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.ButtonClose = New System.Windows.Forms.Button
        Me.ButtonAdjustRangeDel = New System.Windows.Forms.Button
        Me.ButtonAdjustRangeNew = New System.Windows.Forms.Button
        Me.SplitterRightTop = New System.Windows.Forms.Splitter
        Me.PanelRightTop = New System.Windows.Forms.Panel
        Me.m_GridAdjustMethod = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.LabelMethod = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.ButtonAdjustMethodDel = New System.Windows.Forms.Button
        Me.ButtonAdjustMethodNew = New System.Windows.Forms.Button
        Me.SplitterV = New System.Windows.Forms.Splitter
        Me.PanelLeft.SuspendLayout()
        CType(Me.m_GridAdjustSort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel4.SuspendLayout()
        Me.PanelRight.SuspendLayout()
        Me.PanelMain.SuspendLayout()
        Me.PanelRightMid.SuspendLayout()
        CType(Me.m_GridAdjustNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.PanelRightButtom.SuspendLayout()
        CType(Me.m_GridAdjustRange, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        Me.PanelRightTop.SuspendLayout()
        CType(Me.m_GridAdjustMethod, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelLeft
        '
        Me.PanelLeft.Controls.Add(Me.m_GridAdjustSort)
        Me.PanelLeft.Controls.Add(Me.Panel4)
        Me.PanelLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelLeft.Location = New System.Drawing.Point(8, 8)
        Me.PanelLeft.Name = "PanelLeft"
        Me.PanelLeft.Size = New System.Drawing.Size(249, 477)
        Me.PanelLeft.TabIndex = 0
        '
        'm_GridAdjustSort
        '
        Me.m_GridAdjustSort.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_GridAdjustSort.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_GridAdjustSort.Location = New System.Drawing.Point(0, 0)
        Me.m_GridAdjustSort.Name = "m_GridAdjustSort"
        Me.m_GridAdjustSort.Rows.DefaultSize = 18
        Me.m_GridAdjustSort.Size = New System.Drawing.Size(249, 437)
        Me.m_GridAdjustSort.TabIndex = 0
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.ButtonAdjustSortAdd)
        Me.Panel4.Controls.Add(Me.ButtonAdjustSortDel)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel4.Location = New System.Drawing.Point(0, 437)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(249, 40)
        Me.Panel4.TabIndex = 3
        '
        'ButtonAdjustSortAdd
        '
        Me.ButtonAdjustSortAdd.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonAdjustSortAdd.Location = New System.Drawing.Point(47, 10)
        Me.ButtonAdjustSortAdd.Name = "ButtonAdjustSortAdd"
        Me.ButtonAdjustSortAdd.Size = New System.Drawing.Size(57, 23)
        Me.ButtonAdjustSortAdd.TabIndex = 1
        Me.ButtonAdjustSortAdd.Text = "添加"
        '
        'ButtonAdjustSortDel
        '
        Me.ButtonAdjustSortDel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonAdjustSortDel.Location = New System.Drawing.Point(130, 10)
        Me.ButtonAdjustSortDel.Name = "ButtonAdjustSortDel"
        Me.ButtonAdjustSortDel.Size = New System.Drawing.Size(57, 23)
        Me.ButtonAdjustSortDel.TabIndex = 2
        Me.ButtonAdjustSortDel.Text = "删除"
        '
        'PanelRight
        '
        Me.PanelRight.Controls.Add(Me.PanelMain)
        Me.PanelRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelRight.Location = New System.Drawing.Point(257, 8)
        Me.PanelRight.Name = "PanelRight"
        Me.PanelRight.Size = New System.Drawing.Size(457, 477)
        Me.PanelRight.TabIndex = 1
        '
        'PanelMain
        '
        Me.PanelMain.Controls.Add(Me.PanelRightMid)
        Me.PanelMain.Controls.Add(Me.SplitterRightButtom)
        Me.PanelMain.Controls.Add(Me.PanelRightButtom)
        Me.PanelMain.Controls.Add(Me.SplitterRightTop)
        Me.PanelMain.Controls.Add(Me.PanelRightTop)
        Me.PanelMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelMain.Location = New System.Drawing.Point(0, 0)
        Me.PanelMain.Name = "PanelMain"
        Me.PanelMain.Size = New System.Drawing.Size(457, 477)
        Me.PanelMain.TabIndex = 0
        '
        'PanelRightMid
        '
        Me.PanelRightMid.Controls.Add(Me.m_GridAdjustNumber)
        Me.PanelRightMid.Controls.Add(Me.LabelParam)
        Me.PanelRightMid.Controls.Add(Me.Panel2)
        Me.PanelRightMid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelRightMid.Location = New System.Drawing.Point(0, 146)
        Me.PanelRightMid.Name = "PanelRightMid"
        Me.PanelRightMid.Size = New System.Drawing.Size(457, 197)
        Me.PanelRightMid.TabIndex = 4
        '
        'm_GridAdjustNumber
        '
        Me.m_GridAdjustNumber.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_GridAdjustNumber.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_GridAdjustNumber.Location = New System.Drawing.Point(0, 23)
        Me.m_GridAdjustNumber.Name = "m_GridAdjustNumber"
        Me.m_GridAdjustNumber.Rows.DefaultSize = 18
        Me.m_GridAdjustNumber.Size = New System.Drawing.Size(387, 174)
        Me.m_GridAdjustNumber.TabIndex = 2
        '
        'LabelParam
        '
        Me.LabelParam.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelParam.Location = New System.Drawing.Point(0, 0)
        Me.LabelParam.Name = "LabelParam"
        Me.LabelParam.Size = New System.Drawing.Size(387, 23)
        Me.LabelParam.TabIndex = 4
        Me.LabelParam.Text = "调整系数"
        Me.LabelParam.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.ButtonAdjustNumberDel)
        Me.Panel2.Controls.Add(Me.ButtonAdjustNumberNew)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel2.Location = New System.Drawing.Point(387, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(70, 197)
        Me.Panel2.TabIndex = 1
        '
        'ButtonAdjustNumberDel
        '
        Me.ButtonAdjustNumberDel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonAdjustNumberDel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonAdjustNumberDel.Location = New System.Drawing.Point(11, 159)
        Me.ButtonAdjustNumberDel.Name = "ButtonAdjustNumberDel"
        Me.ButtonAdjustNumberDel.Size = New System.Drawing.Size(57, 23)
        Me.ButtonAdjustNumberDel.TabIndex = 4
        Me.ButtonAdjustNumberDel.Text = "删除"
        '
        'ButtonAdjustNumberNew
        '
        Me.ButtonAdjustNumberNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonAdjustNumberNew.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonAdjustNumberNew.Location = New System.Drawing.Point(11, 125)
        Me.ButtonAdjustNumberNew.Name = "ButtonAdjustNumberNew"
        Me.ButtonAdjustNumberNew.Size = New System.Drawing.Size(57, 23)
        Me.ButtonAdjustNumberNew.TabIndex = 3
        Me.ButtonAdjustNumberNew.Text = "添加"
        '
        'SplitterRightButtom
        '
        Me.SplitterRightButtom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SplitterRightButtom.Location = New System.Drawing.Point(0, 343)
        Me.SplitterRightButtom.Name = "SplitterRightButtom"
        Me.SplitterRightButtom.Size = New System.Drawing.Size(457, 3)
        Me.SplitterRightButtom.TabIndex = 3
        Me.SplitterRightButtom.TabStop = False
        '
        'PanelRightButtom
        '
        Me.PanelRightButtom.Controls.Add(Me.m_GridAdjustRange)
        Me.PanelRightButtom.Controls.Add(Me.LabelRange)
        Me.PanelRightButtom.Controls.Add(Me.Panel3)
        Me.PanelRightButtom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelRightButtom.Location = New System.Drawing.Point(0, 346)
        Me.PanelRightButtom.Name = "PanelRightButtom"
        Me.PanelRightButtom.Size = New System.Drawing.Size(457, 131)
        Me.PanelRightButtom.TabIndex = 2
        '
        'm_GridAdjustRange
        '
        Me.m_GridAdjustRange.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_GridAdjustRange.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_GridAdjustRange.Location = New System.Drawing.Point(0, 23)
        Me.m_GridAdjustRange.Name = "m_GridAdjustRange"
        Me.m_GridAdjustRange.Rows.DefaultSize = 18
        Me.m_GridAdjustRange.Size = New System.Drawing.Size(387, 108)
        Me.m_GridAdjustRange.TabIndex = 2
        '
        'LabelRange
        '
        Me.LabelRange.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelRange.Location = New System.Drawing.Point(0, 0)
        Me.LabelRange.Name = "LabelRange"
        Me.LabelRange.Size = New System.Drawing.Size(387, 23)
        Me.LabelRange.TabIndex = 3
        Me.LabelRange.Text = "调整范围"
        Me.LabelRange.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.ButtonClose)
        Me.Panel3.Controls.Add(Me.ButtonAdjustRangeDel)
        Me.Panel3.Controls.Add(Me.ButtonAdjustRangeNew)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel3.Location = New System.Drawing.Point(387, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(70, 131)
        Me.Panel3.TabIndex = 1
        '
        'ButtonClose
        '
        Me.ButtonClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonClose.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonClose.Location = New System.Drawing.Point(13, 97)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.Size = New System.Drawing.Size(57, 23)
        Me.ButtonClose.TabIndex = 5
        Me.ButtonClose.Text = "关闭"
        '
        'ButtonAdjustRangeDel
        '
        Me.ButtonAdjustRangeDel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonAdjustRangeDel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonAdjustRangeDel.Location = New System.Drawing.Point(13, 46)
        Me.ButtonAdjustRangeDel.Name = "ButtonAdjustRangeDel"
        Me.ButtonAdjustRangeDel.Size = New System.Drawing.Size(57, 23)
        Me.ButtonAdjustRangeDel.TabIndex = 4
        Me.ButtonAdjustRangeDel.Text = "删除"
        '
        'ButtonAdjustRangeNew
        '
        Me.ButtonAdjustRangeNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonAdjustRangeNew.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonAdjustRangeNew.Location = New System.Drawing.Point(13, 19)
        Me.ButtonAdjustRangeNew.Name = "ButtonAdjustRangeNew"
        Me.ButtonAdjustRangeNew.Size = New System.Drawing.Size(57, 23)
        Me.ButtonAdjustRangeNew.TabIndex = 3
        Me.ButtonAdjustRangeNew.Text = "添加"
        '
        'SplitterRightTop
        '
        Me.SplitterRightTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SplitterRightTop.Location = New System.Drawing.Point(0, 143)
        Me.SplitterRightTop.Name = "SplitterRightTop"
        Me.SplitterRightTop.Size = New System.Drawing.Size(457, 3)
        Me.SplitterRightTop.TabIndex = 1
        Me.SplitterRightTop.TabStop = False
        '
        'PanelRightTop
        '
        Me.PanelRightTop.Controls.Add(Me.m_GridAdjustMethod)
        Me.PanelRightTop.Controls.Add(Me.LabelMethod)
        Me.PanelRightTop.Controls.Add(Me.Panel1)
        Me.PanelRightTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelRightTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelRightTop.Name = "PanelRightTop"
        Me.PanelRightTop.Size = New System.Drawing.Size(457, 143)
        Me.PanelRightTop.TabIndex = 0
        '
        'm_GridAdjustMethod
        '
        Me.m_GridAdjustMethod.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_GridAdjustMethod.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_GridAdjustMethod.Location = New System.Drawing.Point(0, 23)
        Me.m_GridAdjustMethod.Name = "m_GridAdjustMethod"
        Me.m_GridAdjustMethod.Rows.DefaultSize = 18
        Me.m_GridAdjustMethod.Size = New System.Drawing.Size(387, 120)
        Me.m_GridAdjustMethod.TabIndex = 1
        '
        'LabelMethod
        '
        Me.LabelMethod.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelMethod.Location = New System.Drawing.Point(0, 0)
        Me.LabelMethod.Name = "LabelMethod"
        Me.LabelMethod.Size = New System.Drawing.Size(387, 23)
        Me.LabelMethod.TabIndex = 4
        Me.LabelMethod.Text = "调整方法"
        Me.LabelMethod.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ButtonAdjustMethodDel)
        Me.Panel1.Controls.Add(Me.ButtonAdjustMethodNew)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel1.Location = New System.Drawing.Point(387, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(70, 143)
        Me.Panel1.TabIndex = 0
        '
        'ButtonAdjustMethodDel
        '
        Me.ButtonAdjustMethodDel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonAdjustMethodDel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonAdjustMethodDel.Location = New System.Drawing.Point(13, 106)
        Me.ButtonAdjustMethodDel.Name = "ButtonAdjustMethodDel"
        Me.ButtonAdjustMethodDel.Size = New System.Drawing.Size(57, 23)
        Me.ButtonAdjustMethodDel.TabIndex = 3
        Me.ButtonAdjustMethodDel.Text = "删除"
        '
        'ButtonAdjustMethodNew
        '
        Me.ButtonAdjustMethodNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonAdjustMethodNew.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonAdjustMethodNew.Location = New System.Drawing.Point(13, 78)
        Me.ButtonAdjustMethodNew.Name = "ButtonAdjustMethodNew"
        Me.ButtonAdjustMethodNew.Size = New System.Drawing.Size(57, 23)
        Me.ButtonAdjustMethodNew.TabIndex = 2
        Me.ButtonAdjustMethodNew.Text = "添加"
        '
        'SplitterV
        '
        Me.SplitterV.Location = New System.Drawing.Point(257, 8)
        Me.SplitterV.Name = "SplitterV"
        Me.SplitterV.Size = New System.Drawing.Size(3, 477)
        Me.SplitterV.TabIndex = 2
        Me.SplitterV.TabStop = False
        '
        'RationAdjust
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(722, 493)
        Me.Controls.Add(Me.SplitterV)
        Me.Controls.Add(Me.PanelRight)
        Me.Controls.Add(Me.PanelLeft)
        Me.DockPadding.All = 8
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(640, 480)
        Me.Name = "RationAdjust"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "定额调整"
        Me.PanelLeft.ResumeLayout(False)
        CType(Me.m_GridAdjustSort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel4.ResumeLayout(False)
        Me.PanelRight.ResumeLayout(False)
        Me.PanelMain.ResumeLayout(False)
        Me.PanelRightMid.ResumeLayout(False)
        CType(Me.m_GridAdjustNumber, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.PanelRightButtom.ResumeLayout(False)
        CType(Me.m_GridAdjustRange, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.PanelRightTop.ResumeLayout(False)
        CType(Me.m_GridAdjustMethod, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
