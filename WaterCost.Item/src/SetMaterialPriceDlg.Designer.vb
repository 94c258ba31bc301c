Partial Class SetMaterialPriceDlg
	Inherits WaterCost.Win.InheritsForms

	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	Friend WithEvents ButtonClose As System.Windows.Forms.Button
	Friend WithEvents m_Grid As C1.Win.C1FlexGrid.C1FlexGrid
	Friend WithEvents ButtonOk As System.Windows.Forms.Button
	Private components As System.ComponentModel.IContainer
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.m_Grid = New C1.Win.C1FlexGrid.C1FlexGrid()
		Me.ButtonClose = New System.Windows.Forms.Button()
		Me.ButtonOk = New System.Windows.Forms.Button()
		CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'm_Grid
		'
		Me.m_Grid.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
				Or System.Windows.Forms.AnchorStyles.Left) _
				Or System.Windows.Forms.AnchorStyles.Right)
		Me.m_Grid.ColumnInfo = "10,1,0,0,0,75,Columns:"
		Me.m_Grid.Location = New System.Drawing.Point(10, 10)
		Me.m_Grid.Name = "m_Grid"
		Me.m_Grid.Rows.DefaultSize = 18
		Me.m_Grid.Size = New System.Drawing.Size(387, 177)
		Me.m_Grid.TabIndex = 0
		'
		'ButtonClose
		'
		Me.ButtonClose.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
		Me.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.ButtonClose.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.ButtonClose.Location = New System.Drawing.Point(273, 201)
		Me.ButtonClose.Name = "ButtonClose"
		Me.ButtonClose.Size = New System.Drawing.Size(98, 23)
		Me.ButtonClose.TabIndex = 3
		Me.ButtonClose.Text = "取消"
		'
		'ButtonOk
		'
		Me.ButtonOk.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
		Me.ButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.ButtonOk.Location = New System.Drawing.Point(155, 201)
		Me.ButtonOk.Name = "ButtonOk"
		Me.ButtonOk.Size = New System.Drawing.Size(98, 23)
		Me.ButtonOk.TabIndex = 4
		Me.ButtonOk.Text = "确定"
		'
		'SetMaterialPriceDlg
		'
		Me.AcceptButton = Me.ButtonOk
		Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
		Me.ClientSize = New System.Drawing.Size(407, 238)
		Me.Controls.Add(Me.ButtonOk)
		Me.Controls.Add(Me.ButtonClose)
		Me.Controls.Add(Me.m_Grid)
		Me.DockPadding.All = 10
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.MinimumSize = New System.Drawing.Size(400, 260)
		Me.Name = "SetMaterialPriceDlg"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "设置材料单价"
		CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub

End Class
