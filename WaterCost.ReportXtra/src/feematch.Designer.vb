Partial Public Class feematch

    'Form 重写 Dispose，以清理组件列表。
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

    Friend WithEvents MatchFeeGrid As C1.Win.C1FlexGrid.C1FlexGrid
    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.MatchFeeGrid = New C1.Win.C1FlexGrid.C1FlexGrid()
        CType(Me.MatchFeeGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MatchFeeGrid
        '
        Me.MatchFeeGrid.ColumnInfo = "10,1,0,0,0,0,Columns:"
        Me.MatchFeeGrid.Location = New System.Drawing.Point(16, 64)
        Me.MatchFeeGrid.Name = "MatchFeeGrid"
        Me.MatchFeeGrid.Rows.DefaultSize = 18
        Me.MatchFeeGrid.Size = New System.Drawing.Size(416, 216)
        Me.MatchFeeGrid.TabIndex = 1
        '
        'feematch
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(448, 382)
        Me.Controls.Add(Me.MatchFeeGrid)
        Me.Name = "feematch"
        Me.Text = "取费对应表"
        CType(Me.MatchFeeGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
