Partial Class SemiFeeDlg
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
	Friend WithEvents m_Grid As C1.Win.C1FlexGrid.C1FlexGrid
	Friend WithEvents ButtonRefresh As System.Windows.Forms.Button
	Friend WithEvents ButtonClose As System.Windows.Forms.Button
	Friend WithEvents LabelPriceNum As System.Windows.Forms.Label
	Friend WithEvents ButtonCopy As System.Windows.Forms.Button
	Private components As System.ComponentModel.IContainer
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.m_Grid = New C1.Win.C1FlexGrid.C1FlexGrid()
		Me.ButtonRefresh = New System.Windows.Forms.Button()
		Me.ButtonClose = New System.Windows.Forms.Button()
		Me.LabelPriceNum = New System.Windows.Forms.Label()
		Me.ButtonCopy = New System.Windows.Forms.Button()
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
		Me.m_Grid.Size = New System.Drawing.Size(556, 364)
		Me.m_Grid.TabIndex = 0
		'
		'ButtonRefresh
		'
		Me.ButtonRefresh.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
		Me.ButtonRefresh.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.ButtonRefresh.Location = New System.Drawing.Point(576, 277)
		Me.ButtonRefresh.Name = "ButtonRefresh"
		Me.ButtonRefresh.Size = New System.Drawing.Size(98, 23)
		Me.ButtonRefresh.TabIndex = 1
		Me.ButtonRefresh.Text = "重新计算(&R)"
		'
		'ButtonClose
		'
		Me.ButtonClose.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
		Me.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.ButtonClose.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.ButtonClose.Location = New System.Drawing.Point(576, 329)
		Me.ButtonClose.Name = "ButtonClose"
		Me.ButtonClose.Size = New System.Drawing.Size(98, 23)
		Me.ButtonClose.TabIndex = 2
		Me.ButtonClose.Text = "关闭(&C)"
		'
		'LabelPriceNum
		'
		Me.LabelPriceNum.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
		Me.LabelPriceNum.Location = New System.Drawing.Point(40, 380)
		Me.LabelPriceNum.Name = "LabelPriceNum"
		Me.LabelPriceNum.Size = New System.Drawing.Size(265, 13)
		Me.LabelPriceNum.TabIndex = 7
		'
		'ButtonCopy
		'
		Me.ButtonCopy.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
		Me.ButtonCopy.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.ButtonCopy.Location = New System.Drawing.Point(576, 225)
		Me.ButtonCopy.Name = "ButtonCopy"
		Me.ButtonCopy.Size = New System.Drawing.Size(98, 23)
		Me.ButtonCopy.TabIndex = 10
		Me.ButtonCopy.Text = "复制到内存(&A)"
		'
		'SemiFeeDlg
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
		Me.ClientSize = New System.Drawing.Size(684, 403)
		Me.Controls.Add(Me.ButtonCopy)
		Me.Controls.Add(Me.LabelPriceNum)
		Me.Controls.Add(Me.ButtonClose)
		Me.Controls.Add(Me.ButtonRefresh)
		Me.Controls.Add(Me.m_Grid)
		Me.DockPadding.All = 10
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.MinimumSize = New System.Drawing.Size(600, 400)
		Me.Name = "SemiFeeDlg"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub

End Class
