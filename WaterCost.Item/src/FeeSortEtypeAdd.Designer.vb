Partial Class FeeSortEtypeAdd
    Inherits System.Windows.Forms.Form

#Region " Windows 窗体设计器生成的代码 "

    '窗体重写 Dispose 以清理组件列表。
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

    Friend WithEvents m_GridSort As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents LabelSort As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.m_GridSort = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.LabelSort = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        CType(Me.m_GridSort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'm_GridSort
        '
        Me.m_GridSort.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_GridSort.Location = New System.Drawing.Point(8, 32)
        Me.m_GridSort.Name = "m_GridSort"
        Me.m_GridSort.Rows.DefaultSize = 18
        Me.m_GridSort.Size = New System.Drawing.Size(424, 168)
        Me.m_GridSort.TabIndex = 7
        '
        'LabelSort
        '
        Me.LabelSort.Location = New System.Drawing.Point(8, 0)
        Me.LabelSort.Name = "LabelSort"
        Me.LabelSort.Size = New System.Drawing.Size(480, 23)
        Me.LabelSort.TabIndex = 6
        Me.LabelSort.Text = " 取费列表"
        Me.LabelSort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnOK
        '
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(256, 216)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.TabIndex = 8
        Me.btnOK.Text = "确定"
        '
        'btnCancel
        '
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(344, 216)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabIndex = 9
        Me.btnCancel.Text = "取消"
        '
        'FeeSortEtypeAdd
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(442, 256)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.m_GridSort)
        Me.Controls.Add(Me.LabelSort)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FeeSortEtypeAdd"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "选择项目工程类别取费"
        CType(Me.m_GridSort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
