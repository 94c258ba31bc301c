Imports WaterCost.Win

Partial Public Class ListMange
    Inherits InheritsForms


#Region " Windows Form Designer generated code "

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents PanelRight As System.Windows.Forms.Panel
    Friend WithEvents ButtonNew As System.Windows.Forms.Button
    Friend WithEvents ButtonDelete As System.Windows.Forms.Button
    Friend WithEvents ButtonOpen As System.Windows.Forms.Button
    Friend WithEvents ButtonClose As System.Windows.Forms.Button
    Friend WithEvents LabelDescription As System.Windows.Forms.Label
    Friend WithEvents m_ListBox As System.Windows.Forms.ListBox
    Friend WithEvents m_Grid As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents BtnUP As System.Windows.Forms.Button
    Friend WithEvents BtnDown As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.PanelRight = New System.Windows.Forms.Panel
        Me.BtnUP = New System.Windows.Forms.Button
        Me.BtnDown = New System.Windows.Forms.Button
        Me.ButtonClose = New System.Windows.Forms.Button
        Me.ButtonOpen = New System.Windows.Forms.Button
        Me.ButtonDelete = New System.Windows.Forms.Button
        Me.ButtonNew = New System.Windows.Forms.Button
        Me.LabelDescription = New System.Windows.Forms.Label
        Me.m_ListBox = New System.Windows.Forms.ListBox
        Me.m_Grid = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.PanelRight.SuspendLayout()
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelRight
        '
        Me.PanelRight.Controls.Add(Me.BtnUP)
        Me.PanelRight.Controls.Add(Me.BtnDown)
        Me.PanelRight.Controls.Add(Me.ButtonClose)
        Me.PanelRight.Controls.Add(Me.ButtonOpen)
        Me.PanelRight.Controls.Add(Me.ButtonDelete)
        Me.PanelRight.Controls.Add(Me.ButtonNew)
        Me.PanelRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.PanelRight.Location = New System.Drawing.Point(292, 40)
        Me.PanelRight.Name = "PanelRight"
        Me.PanelRight.Size = New System.Drawing.Size(90, 266)
        Me.PanelRight.TabIndex = 0
        '
        'BtnUP
        '
        Me.BtnUP.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnUP.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnUP.Location = New System.Drawing.Point(8, 97)
        Me.BtnUP.Name = "BtnUP"
        Me.BtnUP.TabIndex = 5
        Me.BtnUP.Text = "上移(&U)"
        '
        'BtnDown
        '
        Me.BtnDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnDown.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnDown.Location = New System.Drawing.Point(8, 136)
        Me.BtnDown.Name = "BtnDown"
        Me.BtnDown.TabIndex = 4
        Me.BtnDown.Text = "下移(&L)"
        '
        'ButtonClose
        '
        Me.ButtonClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonClose.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonClose.Location = New System.Drawing.Point(8, 214)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.TabIndex = 3
        Me.ButtonClose.Text = "关闭(&C)"
        '
        'ButtonOpen
        '
        Me.ButtonOpen.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOpen.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonOpen.Location = New System.Drawing.Point(8, 19)
        Me.ButtonOpen.Name = "ButtonOpen"
        Me.ButtonOpen.TabIndex = 2
        Me.ButtonOpen.Text = "打开(&O)"
        '
        'ButtonDelete
        '
        Me.ButtonDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDelete.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonDelete.Location = New System.Drawing.Point(8, 58)
        Me.ButtonDelete.Name = "ButtonDelete"
        Me.ButtonDelete.TabIndex = 1
        Me.ButtonDelete.Text = "删除(&D)"
        '
        'ButtonNew
        '
        Me.ButtonNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonNew.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonNew.Location = New System.Drawing.Point(8, 175)
        Me.ButtonNew.Name = "ButtonNew"
        Me.ButtonNew.TabIndex = 0
        Me.ButtonNew.Text = "新建(&N)"
        '
        'LabelDescription
        '
        Me.LabelDescription.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelDescription.Location = New System.Drawing.Point(10, 10)
        Me.LabelDescription.Name = "LabelDescription"
        Me.LabelDescription.Size = New System.Drawing.Size(372, 30)
        Me.LabelDescription.TabIndex = 4
        '
        'm_ListBox
        '
        Me.m_ListBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_ListBox.ItemHeight = 12
        Me.m_ListBox.Location = New System.Drawing.Point(10, 10)
        Me.m_ListBox.Name = "m_ListBox"
        Me.m_ListBox.Size = New System.Drawing.Size(372, 292)
        Me.m_ListBox.TabIndex = 5
        '
        'm_Grid
        '
        Me.m_Grid.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_Grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_Grid.Location = New System.Drawing.Point(10, 40)
        Me.m_Grid.Name = "m_Grid"
        Me.m_Grid.Rows.DefaultSize = 18
        Me.m_Grid.Size = New System.Drawing.Size(282, 266)
        Me.m_Grid.TabIndex = 1
        '
        'ListMange
        '
        Me.AcceptButton = Me.ButtonOpen
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.CancelButton = Me.ButtonClose
        Me.ClientSize = New System.Drawing.Size(392, 316)
        Me.Controls.Add(Me.m_Grid)
        Me.Controls.Add(Me.PanelRight)
        Me.Controls.Add(Me.LabelDescription)
        Me.DockPadding.All = 10
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(400, 350)
        Me.Name = "ListMange"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ListMange"
        Me.PanelRight.ResumeLayout(False)
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
