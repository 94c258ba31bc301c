<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RationSortManage
    Inherits WaterCost.Win.InheritsForms

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents m_Grid As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents ButtonMoveUp As System.Windows.Forms.Button
    Friend WithEvents ButtonMoveDown As System.Windows.Forms.Button
    Friend WithEvents ButtonDelete As System.Windows.Forms.Button
    Friend WithEvents ButtonExit As System.Windows.Forms.Button
    Friend WithEvents C1DropDownMemo As C1.Win.C1Input.C1DropDownControl
    Friend WithEvents ButtonOpen As System.Windows.Forms.Button

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.m_Grid = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.ButtonMoveUp = New System.Windows.Forms.Button
        Me.ButtonMoveDown = New System.Windows.Forms.Button
        Me.ButtonDelete = New System.Windows.Forms.Button
        Me.ButtonExit = New System.Windows.Forms.Button
        Me.C1DropDownMemo = New C1.Win.C1Input.C1DropDownControl
        Me.ButtonOpen = New System.Windows.Forms.Button
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1DropDownMemo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'm_Grid
        '
        Me.m_Grid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.m_Grid.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_Grid.ExtendLastCol = True
        Me.m_Grid.Location = New System.Drawing.Point(5, 5)
        Me.m_Grid.Name = "m_Grid"
        Me.m_Grid.Rows.DefaultSize = 18
        Me.m_Grid.Size = New System.Drawing.Size(471, 376)
        Me.m_Grid.TabIndex = 0
        '
        'ButtonMoveUp
        '
        Me.ButtonMoveUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonMoveUp.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonMoveUp.Location = New System.Drawing.Point(490, 150)
        Me.ButtonMoveUp.Name = "ButtonMoveUp"
        Me.ButtonMoveUp.TabIndex = 1
        Me.ButtonMoveUp.Text = "上移(&U)"
        Me.ButtonMoveUp.Visible = False
        '
        'ButtonMoveDown
        '
        Me.ButtonMoveDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonMoveDown.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonMoveDown.Location = New System.Drawing.Point(490, 198)
        Me.ButtonMoveDown.Name = "ButtonMoveDown"
        Me.ButtonMoveDown.TabIndex = 2
        Me.ButtonMoveDown.Text = "下移(&D)"
        Me.ButtonMoveDown.Visible = False
        '
        'ButtonDelete
        '
        Me.ButtonDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDelete.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonDelete.Location = New System.Drawing.Point(490, 246)
        Me.ButtonDelete.Name = "ButtonDelete"
        Me.ButtonDelete.TabIndex = 3
        Me.ButtonDelete.Text = "删除(&X)"
        Me.ButtonDelete.Visible = False
        '
        'ButtonExit
        '
        Me.ButtonExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonExit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonExit.Location = New System.Drawing.Point(490, 342)
        Me.ButtonExit.Name = "ButtonExit"
        Me.ButtonExit.TabIndex = 4
        Me.ButtonExit.Text = "关闭(&C)"
        '
        'C1DropDownMemo
        '
        Me.C1DropDownMemo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.C1DropDownMemo.DropDownFormClassName = "WaterCost.Win.DropTextEditor"
        Me.C1DropDownMemo.Location = New System.Drawing.Point(112, 27)
        Me.C1DropDownMemo.MaxLength = 250
        Me.C1DropDownMemo.Name = "C1DropDownMemo"
        Me.C1DropDownMemo.TabIndex = 5
        Me.C1DropDownMemo.Tag = Nothing
        Me.C1DropDownMemo.Visible = False
        Me.C1DropDownMemo.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'ButtonOpen
        '
        Me.ButtonOpen.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOpen.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonOpen.Location = New System.Drawing.Point(490, 294)
        Me.ButtonOpen.Name = "ButtonOpen"
        Me.ButtonOpen.TabIndex = 6
        Me.ButtonOpen.Text = "打开(&O)"
        '
        'RationSortManage
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(572, 386)
        Me.Controls.Add(Me.ButtonOpen)
        Me.Controls.Add(Me.C1DropDownMemo)
        Me.Controls.Add(Me.ButtonExit)
        Me.Controls.Add(Me.ButtonDelete)
        Me.Controls.Add(Me.ButtonMoveDown)
        Me.Controls.Add(Me.ButtonMoveUp)
        Me.Controls.Add(Me.m_Grid)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(580, 420)
        Me.Name = "RationSortManage"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "RationSortManage"
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1DropDownMemo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
