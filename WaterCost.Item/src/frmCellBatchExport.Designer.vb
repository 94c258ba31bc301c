Partial Class frmCellBatchExport
    Inherits System.Windows.Forms.Form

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

    Friend WithEvents m_Grid As AxCELL50Lib.AxCell
    Friend WithEvents btnOK As System.Windows.Forms.Button

    Friend WithEvents btnPrintPreView As System.Windows.Forms.Button
    Friend WithEvents tempCell As AxCELL50Lib.AxCell
    Friend WithEvents btnCancel As System.Windows.Forms.Button

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmCellBatchExport))
        Me.m_Grid = New AxCELL50Lib.AxCell
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnPrintPreView = New System.Windows.Forms.Button
        Me.tempCell = New AxCELL50Lib.AxCell
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tempCell, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'm_Grid
        '
        Me.m_Grid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_Grid.Enabled = True
        Me.m_Grid.Location = New System.Drawing.Point(8, 8)
        Me.m_Grid.Name = "m_Grid"
        Me.m_Grid.OcxState = CType(resources.GetObject("m_Grid.OcxState"), System.Windows.Forms.AxHost.State)
        Me.m_Grid.Size = New System.Drawing.Size(704, 408)
        Me.m_Grid.TabIndex = 1
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(720, 328)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "导出"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Location = New System.Drawing.Point(720, 368)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "关闭"
        '
        'btnPrintPreView
        '
        Me.btnPrintPreView.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPrintPreView.Location = New System.Drawing.Point(720, 296)
        Me.btnPrintPreView.Name = "btnPrintPreView"
        Me.btnPrintPreView.TabIndex = 2
        Me.btnPrintPreView.Text = "打印预览"
        Me.btnPrintPreView.Visible = False
        '
        'tempCell
        '
        Me.tempCell.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tempCell.Enabled = True
        Me.tempCell.Location = New System.Drawing.Point(720, 56)
        Me.tempCell.Name = "tempCell"
        Me.tempCell.OcxState = CType(resources.GetObject("tempCell.OcxState"), System.Windows.Forms.AxHost.State)
        Me.tempCell.Size = New System.Drawing.Size(72, 240)
        Me.tempCell.TabIndex = 3
        Me.tempCell.Visible = False
        '
        'frmCellBatchExport
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(808, 430)
        Me.Controls.Add(Me.tempCell)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.m_Grid)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnPrintPreView)
        Me.Name = "frmCellBatchExport"
        Me.Text = "报表批量导出"
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tempCell, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
