Option Strict On
Partial Class PriceFeeDlg
    Inherits WaterCost.Win.InheritsForms

    Friend WithEvents m_Grid As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents ButtonRefresh As System.Windows.Forms.Button
    Friend WithEvents ButtonClose As System.Windows.Forms.Button
    Friend WithEvents ButtonUp As System.Windows.Forms.Button
    Friend WithEvents ButtonDown As System.Windows.Forms.Button
    Friend WithEvents ButtonSave As System.Windows.Forms.Button
    Friend WithEvents LablePrice As System.Windows.Forms.Label
    Friend WithEvents LabelPriceNum As System.Windows.Forms.Label
    Friend WithEvents ButtonCopy As System.Windows.Forms.Button
    Friend WithEvents LabelWar As System.Windows.Forms.Label
    Friend WithEvents ButtonSetPrice As System.Windows.Forms.Button
    Friend WithEvents ButtonPrint As System.Windows.Forms.Button

    Private components As System.ComponentModel.IContainer

    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If (components IsNot Nothing) Then
                components.Dispose()
            End If
        End If

        MyBase.Dispose(disposing)
    End Sub


#Region " Windows 窗体设计器生成的代码 "

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.m_Grid = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.ButtonRefresh = New System.Windows.Forms.Button
        Me.ButtonClose = New System.Windows.Forms.Button
        Me.ButtonUp = New System.Windows.Forms.Button
        Me.ButtonDown = New System.Windows.Forms.Button
        Me.ButtonSave = New System.Windows.Forms.Button
        Me.LablePrice = New System.Windows.Forms.Label
        Me.LabelPriceNum = New System.Windows.Forms.Label
        Me.ButtonCopy = New System.Windows.Forms.Button
        Me.LabelWar = New System.Windows.Forms.Label
        Me.ButtonSetPrice = New System.Windows.Forms.Button
        Me.ButtonPrint = New System.Windows.Forms.Button
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'm_Grid
        '
        Me.m_Grid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_Grid.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_Grid.Location = New System.Drawing.Point(10, 10)
        Me.m_Grid.Name = "m_Grid"
        Me.m_Grid.Rows.DefaultSize = 18
        Me.m_Grid.Size = New System.Drawing.Size(556, 364)
        Me.m_Grid.TabIndex = 0
        '
        'ButtonRefresh
        '
        Me.ButtonRefresh.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonRefresh.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonRefresh.Location = New System.Drawing.Point(577, 247)
        Me.ButtonRefresh.Name = "ButtonRefresh"
        Me.ButtonRefresh.Size = New System.Drawing.Size(98, 23)
        Me.ButtonRefresh.TabIndex = 1
        Me.ButtonRefresh.Text = "重新计算(&R)"
        '
        'ButtonClose
        '
        Me.ButtonClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonClose.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonClose.Location = New System.Drawing.Point(577, 327)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.Size = New System.Drawing.Size(98, 23)
        Me.ButtonClose.TabIndex = 2
        Me.ButtonClose.Text = "关闭(&C)"
        '
        'ButtonUp
        '
        Me.ButtonUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonUp.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonUp.Location = New System.Drawing.Point(577, 87)
        Me.ButtonUp.Name = "ButtonUp"
        Me.ButtonUp.Size = New System.Drawing.Size(98, 23)
        Me.ButtonUp.TabIndex = 3
        Me.ButtonUp.Text = "上移(&U)"
        '
        'ButtonDown
        '
        Me.ButtonDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDown.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonDown.Location = New System.Drawing.Point(577, 127)
        Me.ButtonDown.Name = "ButtonDown"
        Me.ButtonDown.Size = New System.Drawing.Size(98, 23)
        Me.ButtonDown.TabIndex = 4
        Me.ButtonDown.Text = "下移(&D)"
        '
        'ButtonSave
        '
        Me.ButtonSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSave.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonSave.Location = New System.Drawing.Point(577, 207)
        Me.ButtonSave.Name = "ButtonSave"
        Me.ButtonSave.Size = New System.Drawing.Size(98, 23)
        Me.ButtonSave.TabIndex = 5
        Me.ButtonSave.Text = "保存(&S)"
        '
        'LablePrice
        '
        Me.LablePrice.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LablePrice.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.LablePrice.Location = New System.Drawing.Point(42, 381)
        Me.LablePrice.Name = "LablePrice"
        Me.LablePrice.Size = New System.Drawing.Size(37, 13)
        Me.LablePrice.TabIndex = 6
        Me.LablePrice.Text = "合计:"
        '
        'LabelPriceNum
        '
        Me.LabelPriceNum.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelPriceNum.Location = New System.Drawing.Point(83, 380)
        Me.LabelPriceNum.Name = "LabelPriceNum"
        Me.LabelPriceNum.Size = New System.Drawing.Size(222, 13)
        Me.LabelPriceNum.TabIndex = 7
        '
        'ButtonCopy
        '
        Me.ButtonCopy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCopy.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonCopy.Location = New System.Drawing.Point(577, 167)
        Me.ButtonCopy.Name = "ButtonCopy"
        Me.ButtonCopy.Size = New System.Drawing.Size(98, 23)
        Me.ButtonCopy.TabIndex = 8
        Me.ButtonCopy.Text = "复制到内存(&A)"
        '
        'LabelWar
        '
        Me.LabelWar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelWar.ForeColor = System.Drawing.Color.Red
        Me.LabelWar.Location = New System.Drawing.Point(332, 381)
        Me.LabelWar.Name = "LabelWar"
        Me.LabelWar.Size = New System.Drawing.Size(232, 18)
        Me.LabelWar.TabIndex = 9
        '
        'ButtonSetPrice
        '
        Me.ButtonSetPrice.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSetPrice.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonSetPrice.Location = New System.Drawing.Point(577, 47)
        Me.ButtonSetPrice.Name = "ButtonSetPrice"
        Me.ButtonSetPrice.Size = New System.Drawing.Size(98, 23)
        Me.ButtonSetPrice.TabIndex = 10
        Me.ButtonSetPrice.Text = "材料单价(&I)"
        '
        'ButtonPrint
        '
        Me.ButtonPrint.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonPrint.Enabled = False
        Me.ButtonPrint.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonPrint.Location = New System.Drawing.Point(577, 287)
        Me.ButtonPrint.Name = "ButtonPrint"
        Me.ButtonPrint.Size = New System.Drawing.Size(98, 23)
        Me.ButtonPrint.TabIndex = 11
        Me.ButtonPrint.Text = "打印(&P)"
        '
        'PriceFeeDlg
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(684, 403)
        Me.Controls.Add(Me.ButtonPrint)
        Me.Controls.Add(Me.ButtonSetPrice)
        Me.Controls.Add(Me.LabelWar)
        Me.Controls.Add(Me.ButtonCopy)
        Me.Controls.Add(Me.LabelPriceNum)
        Me.Controls.Add(Me.LablePrice)
        Me.Controls.Add(Me.ButtonSave)
        Me.Controls.Add(Me.ButtonDown)
        Me.Controls.Add(Me.ButtonUp)
        Me.Controls.Add(Me.ButtonClose)
        Me.Controls.Add(Me.ButtonRefresh)
        Me.Controls.Add(Me.m_Grid)
        Me.DockPadding.All = 10
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(600, 400)
        Me.MinimizeBox = False
        Me.Name = "PriceFeeDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
