Partial Class ReportBatch
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Windows 窗体设计器需要该过程。
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器来修改它。
    '不要使用代码编辑器来修改它。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.m_Flex = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnUp = New System.Windows.Forms.Button
        Me.btnDown = New System.Windows.Forms.Button
        Me.btnBatchCreate = New System.Windows.Forms.Button
        Me.BatchExport = New System.Windows.Forms.Button
        Me.BtnGetPages = New System.Windows.Forms.Button
        Me.Button6 = New System.Windows.Forms.Button
        Me.Button7 = New System.Windows.Forms.Button
        Me.Button8 = New System.Windows.Forms.Button
        Me.Button9 = New System.Windows.Forms.Button
        Me.ckbShowAll = New System.Windows.Forms.CheckBox
        CType(Me.m_Flex, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'm_Flex
        '
        Me.m_Flex.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.m_Flex.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_Flex.Location = New System.Drawing.Point(8, 32)
        Me.m_Flex.Name = "m_Flex"
        Me.m_Flex.Rows.DefaultSize = 18
        Me.m_Flex.Size = New System.Drawing.Size(744, 440)
        Me.m_Flex.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(88, 16)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "所有报表列表"
        '
        'btnUp
        '
        Me.btnUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnUp.Location = New System.Drawing.Point(800, 56)
        Me.btnUp.Name = "btnUp"
        Me.btnUp.TabIndex = 3
        Me.btnUp.Text = "上移"
        '
        'btnDown
        '
        Me.btnDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDown.Location = New System.Drawing.Point(800, 93)
        Me.btnDown.Name = "btnDown"
        Me.btnDown.TabIndex = 3
        Me.btnDown.Text = "下移"
        '
        'btnBatchCreate
        '
        Me.btnBatchCreate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBatchCreate.Location = New System.Drawing.Point(800, 130)
        Me.btnBatchCreate.Name = "btnBatchCreate"
        Me.btnBatchCreate.TabIndex = 3
        Me.btnBatchCreate.Text = "批量生成"
        '
        'BatchExport
        '
        Me.BatchExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BatchExport.Location = New System.Drawing.Point(800, 167)
        Me.BatchExport.Name = "BatchExport"
        Me.BatchExport.TabIndex = 3
        Me.BatchExport.Text = "批量导出"
        '
        'BtnGetPages
        '
        Me.BtnGetPages.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnGetPages.Location = New System.Drawing.Point(800, 204)
        Me.BtnGetPages.Name = "BtnGetPages"
        Me.BtnGetPages.TabIndex = 3
        Me.BtnGetPages.Text = "获取页码"
        '
        'Button6
        '
        Me.Button6.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button6.Location = New System.Drawing.Point(800, 280)
        Me.Button6.Name = "Button6"
        Me.Button6.TabIndex = 3
        Me.Button6.Text = "Button1"
        '
        'Button7
        '
        Me.Button7.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button7.Location = New System.Drawing.Point(800, 320)
        Me.Button7.Name = "Button7"
        Me.Button7.TabIndex = 3
        Me.Button7.Text = "Button1"
        '
        'Button8
        '
        Me.Button8.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button8.Location = New System.Drawing.Point(800, 352)
        Me.Button8.Name = "Button8"
        Me.Button8.TabIndex = 3
        Me.Button8.Text = "Button1"
        '
        'Button9
        '
        Me.Button9.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button9.Location = New System.Drawing.Point(800, 392)
        Me.Button9.Name = "Button9"
        Me.Button9.TabIndex = 3
        Me.Button9.Text = "Button1"
        '
        'ckbShowAll
        '
        Me.ckbShowAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ckbShowAll.Checked = True
        Me.ckbShowAll.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbShowAll.Location = New System.Drawing.Point(784, 432)
        Me.ckbShowAll.Name = "ckbShowAll"
        Me.ckbShowAll.TabIndex = 4
        Me.ckbShowAll.Text = "显示所有报表"
        '
        'ReportBatch
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(920, 526)
        Me.Controls.Add(Me.ckbShowAll)
        Me.Controls.Add(Me.btnUp)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.m_Flex)
        Me.Controls.Add(Me.btnDown)
        Me.Controls.Add(Me.btnBatchCreate)
        Me.Controls.Add(Me.BatchExport)
        Me.Controls.Add(Me.BtnGetPages)
        Me.Controls.Add(Me.Button6)
        Me.Controls.Add(Me.Button7)
        Me.Controls.Add(Me.Button8)
        Me.Controls.Add(Me.Button9)
        Me.Name = "ReportBatch"
        Me.Text = "报表批量处理"
        CType(Me.m_Flex, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

    Friend WithEvents m_Flex As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents btnUp As System.Windows.Forms.Button
    Friend WithEvents btnDown As System.Windows.Forms.Button
    Friend WithEvents btnBatchCreate As System.Windows.Forms.Button
    Friend WithEvents BatchExport As System.Windows.Forms.Button
    Friend WithEvents BtnGetPages As System.Windows.Forms.Button
    Friend WithEvents ckbShowAll As System.Windows.Forms.CheckBox
End Class
