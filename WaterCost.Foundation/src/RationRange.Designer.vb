Imports System.ComponentModel

Partial Class RationRange
    Inherits WaterCost.Win.InheritsForms

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents ButtonBegin As System.Windows.Forms.Button
    Friend WithEvents ButtonEnd As System.Windows.Forms.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents m_GridList As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents m_GridChapter As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents LabelRange As System.Windows.Forms.Label
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents CheckBoxUnSort As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxMachId As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxAll As System.Windows.Forms.CheckBox



    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.m_GridList = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.CheckBoxAll = New System.Windows.Forms.CheckBox
        Me.CheckBoxMachId = New System.Windows.Forms.CheckBox
        Me.CheckBoxUnSort = New System.Windows.Forms.CheckBox
        Me.ButtonEnd = New System.Windows.Forms.Button
        Me.ButtonBegin = New System.Windows.Forms.Button
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.m_GridChapter = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.LabelRange = New System.Windows.Forms.Label
        Me.ButtonOk = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.Panel1.SuspendLayout()
        CType(Me.m_GridList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        CType(Me.m_GridChapter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.m_GridList)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.Splitter1)
        Me.Panel1.Controls.Add(Me.m_GridChapter)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(6, 6)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(650, 360)
        Me.Panel1.TabIndex = 0
        '
        'm_GridList
        '
        Me.m_GridList.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_GridList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_GridList.Location = New System.Drawing.Point(206, 0)
        Me.m_GridList.Name = "m_GridList"
        Me.m_GridList.Rows.DefaultSize = 18
        Me.m_GridList.Size = New System.Drawing.Size(358, 360)
        Me.m_GridList.TabIndex = 3
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.CheckBoxAll)
        Me.Panel2.Controls.Add(Me.CheckBoxMachId)
        Me.Panel2.Controls.Add(Me.CheckBoxUnSort)
        Me.Panel2.Controls.Add(Me.ButtonEnd)
        Me.Panel2.Controls.Add(Me.ButtonBegin)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel2.Location = New System.Drawing.Point(564, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(86, 360)
        Me.Panel2.TabIndex = 2
        '
        'CheckBoxAll
        '
        Me.CheckBoxAll.Checked = True
        Me.CheckBoxAll.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxAll.Location = New System.Drawing.Point(11, 106)
        Me.CheckBoxAll.Name = "CheckBoxAll"
        Me.CheckBoxAll.Size = New System.Drawing.Size(73, 18)
        Me.CheckBoxAll.TabIndex = 7
        Me.CheckBoxAll.Text = "全部"
        '
        'CheckBoxMachId
        '
        Me.CheckBoxMachId.Location = New System.Drawing.Point(11, 162)
        Me.CheckBoxMachId.Name = "CheckBoxMachId"
        Me.CheckBoxMachId.Size = New System.Drawing.Size(73, 18)
        Me.CheckBoxMachId.TabIndex = 6
        Me.CheckBoxMachId.Text = "精确匹配"
        '
        'CheckBoxUnSort
        '
        Me.CheckBoxUnSort.Location = New System.Drawing.Point(11, 134)
        Me.CheckBoxUnSort.Name = "CheckBoxUnSort"
        Me.CheckBoxUnSort.Size = New System.Drawing.Size(73, 18)
        Me.CheckBoxUnSort.TabIndex = 5
        Me.CheckBoxUnSort.Text = "未分类"
        '
        'ButtonEnd
        '
        Me.ButtonEnd.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonEnd.Location = New System.Drawing.Point(8, 49)
        Me.ButtonEnd.Name = "ButtonEnd"
        Me.ButtonEnd.TabIndex = 4
        Me.ButtonEnd.Text = "设为结束"
        '
        'ButtonBegin
        '
        Me.ButtonBegin.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonBegin.Location = New System.Drawing.Point(8, 17)
        Me.ButtonBegin.Name = "ButtonBegin"
        Me.ButtonBegin.TabIndex = 3
        Me.ButtonBegin.Text = "设为开始"
        '
        'Splitter1
        '
        Me.Splitter1.Location = New System.Drawing.Point(203, 0)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(3, 360)
        Me.Splitter1.TabIndex = 1
        Me.Splitter1.TabStop = False
        '
        'm_GridChapter
        '
        Me.m_GridChapter.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_GridChapter.Dock = System.Windows.Forms.DockStyle.Left
        Me.m_GridChapter.Location = New System.Drawing.Point(0, 0)
        Me.m_GridChapter.Name = "m_GridChapter"
        Me.m_GridChapter.Rows.DefaultSize = 18
        Me.m_GridChapter.Size = New System.Drawing.Size(203, 360)
        Me.m_GridChapter.TabIndex = 0
        '
        'LabelRange
        '
        Me.LabelRange.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelRange.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.LabelRange.Location = New System.Drawing.Point(11, 10)
        Me.LabelRange.Name = "LabelRange"
        Me.LabelRange.Size = New System.Drawing.Size(441, 17)
        Me.LabelRange.TabIndex = 1
        Me.LabelRange.Text = "需调整的定额代号范围为: "
        '
        'ButtonOk
        '
        Me.ButtonOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonOk.Location = New System.Drawing.Point(475, 7)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.TabIndex = 2
        Me.ButtonOk.Text = "确定(&O)"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonCancel.Location = New System.Drawing.Point(570, 7)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.TabIndex = 3
        Me.ButtonCancel.Text = "取消(&C)"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.LabelRange)
        Me.Panel3.Controls.Add(Me.ButtonOk)
        Me.Panel3.Controls.Add(Me.ButtonCancel)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(6, 366)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(650, 33)
        Me.Panel3.TabIndex = 4
        '
        'RationRange
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(662, 405)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel3)
        Me.DockPadding.All = 6
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(580, 388)
        Me.Name = "RationRange"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "选择定额范围"
        Me.Panel1.ResumeLayout(False)
        CType(Me.m_GridList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        CType(Me.m_GridChapter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
