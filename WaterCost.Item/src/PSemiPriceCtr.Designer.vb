Imports C1.Win.C1FlexGrid
Imports WaterCost.Win
Partial Class PSemiPriceCtr
    Inherits System.Windows.Forms.UserControl

    'UserControl 重写 Dispose，以清理组件列表。
    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents PanelPrice As System.Windows.Forms.Panel
    Friend WithEvents SplitterV As System.Windows.Forms.Splitter
    Friend WithEvents PanelRation As System.Windows.Forms.Panel
    Friend WithEvents SplitterH As System.Windows.Forms.Splitter
    Friend WithEvents PanelDetail As System.Windows.Forms.Panel
    Friend WithEvents m_GridPrice As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents m_GridRation As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents LabelPrice As System.Windows.Forms.Label
    Friend WithEvents LabelRation As System.Windows.Forms.Label
    Friend WithEvents PanelPrieDetail As System.Windows.Forms.Panel
    Friend WithEvents SplitterLH As System.Windows.Forms.Splitter
    Friend WithEvents m_GridDetail As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents LabelDetail As System.Windows.Forms.Label
    Friend WithEvents TextBoxConsPlane As System.Windows.Forms.TextBox
    Friend WithEvents LabelConstr As System.Windows.Forms.Label
    Friend WithEvents ComboBoxFeeType As System.Windows.Forms.ComboBox
    Friend WithEvents LabelFeeSort As System.Windows.Forms.Label
    Friend WithEvents VEditBoxCode As WaterCost.Win.VEditBox
    Friend WithEvents PanelToolPrice As System.Windows.Forms.Panel
    Friend WithEvents PanelToolRation As System.Windows.Forms.Panel
    Friend WithEvents PanelToolDetail As System.Windows.Forms.Panel
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。 
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PanelPrice = New System.Windows.Forms.Panel
        Me.SplitterLH = New System.Windows.Forms.Splitter
        Me.m_GridPrice = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.LabelPrice = New System.Windows.Forms.Label
        Me.PanelPrieDetail = New System.Windows.Forms.Panel
        Me.TextBoxConsPlane = New System.Windows.Forms.TextBox
        Me.LabelConstr = New System.Windows.Forms.Label
        Me.ComboBoxFeeType = New System.Windows.Forms.ComboBox
        Me.LabelFeeSort = New System.Windows.Forms.Label
        Me.PanelToolPrice = New System.Windows.Forms.Panel
        Me.SplitterV = New System.Windows.Forms.Splitter
        Me.PanelRation = New System.Windows.Forms.Panel
        Me.m_GridRation = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.LabelRation = New System.Windows.Forms.Label
        Me.PanelToolRation = New System.Windows.Forms.Panel
        Me.SplitterH = New System.Windows.Forms.Splitter
        Me.PanelDetail = New System.Windows.Forms.Panel
        Me.m_GridDetail = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.LabelDetail = New System.Windows.Forms.Label
        Me.PanelToolDetail = New System.Windows.Forms.Panel
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.PanelPrice.SuspendLayout()
        CType(Me.m_GridPrice, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelPrieDetail.SuspendLayout()
        Me.PanelRation.SuspendLayout()
        CType(Me.m_GridRation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelDetail.SuspendLayout()
        CType(Me.m_GridDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelPrice
        '
        Me.PanelPrice.Controls.Add(Me.SplitterLH)
        Me.PanelPrice.Controls.Add(Me.m_GridPrice)
        Me.PanelPrice.Controls.Add(Me.LabelPrice)
        Me.PanelPrice.Controls.Add(Me.PanelPrieDetail)
        Me.PanelPrice.Controls.Add(Me.PanelToolPrice)
        Me.PanelPrice.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelPrice.Location = New System.Drawing.Point(0, 0)
        Me.PanelPrice.Name = "PanelPrice"
        Me.PanelPrice.Size = New System.Drawing.Size(404, 559)
        Me.PanelPrice.TabIndex = 0
        '
        'SplitterLH
        '
        Me.SplitterLH.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SplitterLH.Location = New System.Drawing.Point(0, 343)
        Me.SplitterLH.Name = "SplitterLH"
        Me.SplitterLH.Size = New System.Drawing.Size(404, 3)
        Me.SplitterLH.TabIndex = 10
        Me.SplitterLH.TabStop = False
        '
        'm_GridPrice
        '
        Me.m_GridPrice.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_GridPrice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_GridPrice.Location = New System.Drawing.Point(0, 42)
        Me.m_GridPrice.Name = "m_GridPrice"
        Me.m_GridPrice.Rows.DefaultSize = 18
        Me.m_GridPrice.Size = New System.Drawing.Size(404, 304)
        Me.m_GridPrice.TabIndex = 8
        '
        'LabelPrice
        '
        Me.LabelPrice.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelPrice.Location = New System.Drawing.Point(0, 24)
        Me.LabelPrice.Name = "LabelPrice"
        Me.LabelPrice.Size = New System.Drawing.Size(404, 18)
        Me.LabelPrice.TabIndex = 7
        Me.LabelPrice.Text = " 中间单价列表:"
        Me.LabelPrice.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'PanelPrieDetail
        '
        Me.PanelPrieDetail.Controls.Add(Me.TextBox1)
        Me.PanelPrieDetail.Controls.Add(Me.TextBoxConsPlane)
        Me.PanelPrieDetail.Controls.Add(Me.LabelConstr)
        Me.PanelPrieDetail.Controls.Add(Me.ComboBoxFeeType)
        Me.PanelPrieDetail.Controls.Add(Me.LabelFeeSort)
        Me.PanelPrieDetail.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelPrieDetail.Location = New System.Drawing.Point(0, 346)
        Me.PanelPrieDetail.Name = "PanelPrieDetail"
        Me.PanelPrieDetail.Size = New System.Drawing.Size(404, 213)
        Me.PanelPrieDetail.TabIndex = 9
        '
        'TextBoxConsPlane
        '
        Me.TextBoxConsPlane.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TextBoxConsPlane.Location = New System.Drawing.Point(12, 77)
        Me.TextBoxConsPlane.Multiline = True
        Me.TextBoxConsPlane.Name = "TextBoxConsPlane"
        Me.TextBoxConsPlane.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxConsPlane.Size = New System.Drawing.Size(382, 74)
        Me.TextBoxConsPlane.TabIndex = 15
        Me.TextBoxConsPlane.Text = ""
        '
        'LabelConstr
        '
        Me.LabelConstr.Location = New System.Drawing.Point(9, 56)
        Me.LabelConstr.Name = "LabelConstr"
        Me.LabelConstr.Size = New System.Drawing.Size(168, 15)
        Me.LabelConstr.TabIndex = 14
        Me.LabelConstr.Text = " 施工方法(工作内容):"
        Me.LabelConstr.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'ComboBoxFeeType
        '
        Me.ComboBoxFeeType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxFeeType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxFeeType.ItemHeight = 12
        Me.ComboBoxFeeType.Location = New System.Drawing.Point(12, 27)
        Me.ComboBoxFeeType.Name = "ComboBoxFeeType"
        Me.ComboBoxFeeType.Size = New System.Drawing.Size(382, 20)
        Me.ComboBoxFeeType.TabIndex = 13
        '
        'LabelFeeSort
        '
        Me.LabelFeeSort.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelFeeSort.Location = New System.Drawing.Point(0, 0)
        Me.LabelFeeSort.Name = "LabelFeeSort"
        Me.LabelFeeSort.Size = New System.Drawing.Size(404, 19)
        Me.LabelFeeSort.TabIndex = 12
        Me.LabelFeeSort.Text = " 取费类别:"
        Me.LabelFeeSort.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'PanelToolPrice
        '
        Me.PanelToolPrice.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelToolPrice.Location = New System.Drawing.Point(0, 0)
        Me.PanelToolPrice.Name = "PanelToolPrice"
        Me.PanelToolPrice.Size = New System.Drawing.Size(404, 24)
        Me.PanelToolPrice.TabIndex = 11
        '
        'SplitterV
        '
        Me.SplitterV.Location = New System.Drawing.Point(404, 0)
        Me.SplitterV.Name = "SplitterV"
        Me.SplitterV.Size = New System.Drawing.Size(3, 559)
        Me.SplitterV.TabIndex = 1
        Me.SplitterV.TabStop = False
        '
        'PanelRation
        '
        Me.PanelRation.Controls.Add(Me.m_GridRation)
        Me.PanelRation.Controls.Add(Me.LabelRation)
        Me.PanelRation.Controls.Add(Me.PanelToolRation)
        Me.PanelRation.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelRation.Location = New System.Drawing.Point(407, 0)
        Me.PanelRation.Name = "PanelRation"
        Me.PanelRation.Size = New System.Drawing.Size(281, 159)
        Me.PanelRation.TabIndex = 2
        '
        'm_GridRation
        '
        Me.m_GridRation.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_GridRation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_GridRation.Location = New System.Drawing.Point(0, 42)
        Me.m_GridRation.Name = "m_GridRation"
        Me.m_GridRation.Rows.DefaultSize = 18
        Me.m_GridRation.Size = New System.Drawing.Size(281, 117)
        Me.m_GridRation.TabIndex = 9
        '
        'LabelRation
        '
        Me.LabelRation.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelRation.Location = New System.Drawing.Point(0, 24)
        Me.LabelRation.Name = "LabelRation"
        Me.LabelRation.Size = New System.Drawing.Size(281, 18)
        Me.LabelRation.TabIndex = 8
        Me.LabelRation.Text = " 中间单价定额组成:"
        Me.LabelRation.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'PanelToolRation
        '
        Me.PanelToolRation.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelToolRation.Location = New System.Drawing.Point(0, 0)
        Me.PanelToolRation.Name = "PanelToolRation"
        Me.PanelToolRation.Size = New System.Drawing.Size(281, 24)
        Me.PanelToolRation.TabIndex = 10
        '
        'SplitterH
        '
        Me.SplitterH.Dock = System.Windows.Forms.DockStyle.Top
        Me.SplitterH.Location = New System.Drawing.Point(407, 159)
        Me.SplitterH.Name = "SplitterH"
        Me.SplitterH.Size = New System.Drawing.Size(281, 3)
        Me.SplitterH.TabIndex = 3
        Me.SplitterH.TabStop = False
        '
        'PanelDetail
        '
        Me.PanelDetail.Controls.Add(Me.m_GridDetail)
        Me.PanelDetail.Controls.Add(Me.LabelDetail)
        Me.PanelDetail.Controls.Add(Me.PanelToolDetail)
        Me.PanelDetail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelDetail.Location = New System.Drawing.Point(407, 162)
        Me.PanelDetail.Name = "PanelDetail"
        Me.PanelDetail.Size = New System.Drawing.Size(281, 397)
        Me.PanelDetail.TabIndex = 4
        '
        'm_GridDetail
        '
        Me.m_GridDetail.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_GridDetail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_GridDetail.Location = New System.Drawing.Point(0, 42)
        Me.m_GridDetail.Name = "m_GridDetail"
        Me.m_GridDetail.Rows.DefaultSize = 18
        Me.m_GridDetail.Size = New System.Drawing.Size(281, 355)
        Me.m_GridDetail.TabIndex = 11
        '
        'LabelDetail
        '
        Me.LabelDetail.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelDetail.Location = New System.Drawing.Point(0, 24)
        Me.LabelDetail.Name = "LabelDetail"
        Me.LabelDetail.Size = New System.Drawing.Size(281, 18)
        Me.LabelDetail.TabIndex = 12
        Me.LabelDetail.Text = " 定额人材机组成:"
        Me.LabelDetail.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'PanelToolDetail
        '
        Me.PanelToolDetail.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelToolDetail.Location = New System.Drawing.Point(0, 0)
        Me.PanelToolDetail.Name = "PanelToolDetail"
        Me.PanelToolDetail.Size = New System.Drawing.Size(281, 24)
        Me.PanelToolDetail.TabIndex = 13
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.SystemColors.HighlightText
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox1.Location = New System.Drawing.Point(15, 165)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(376, 40)
        Me.TextBox1.TabIndex = 16
        Me.TextBox1.Text = "通过中间单价计算材料单价：在中间单价备注栏中填写材料编号，格式：{材料编号} 。例：在备注栏中填写{C000057}，则计算的中间单价将作为编号为""C000057""的""砂砾石""的单价。"
        '
        'PSemiPriceCtr
        '
        Me.Controls.Add(Me.PanelDetail)
        Me.Controls.Add(Me.SplitterH)
        Me.Controls.Add(Me.PanelRation)
        Me.Controls.Add(Me.SplitterV)
        Me.Controls.Add(Me.PanelPrice)
        Me.Name = "PSemiPriceCtr"
        Me.Size = New System.Drawing.Size(688, 559)
        Me.PanelPrice.ResumeLayout(False)
        CType(Me.m_GridPrice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelPrieDetail.ResumeLayout(False)
        Me.PanelRation.ResumeLayout(False)
        CType(Me.m_GridRation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelDetail.ResumeLayout(False)
        CType(Me.m_GridDetail, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
