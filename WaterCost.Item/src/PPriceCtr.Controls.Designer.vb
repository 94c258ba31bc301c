Partial Public Class PPriceCtr
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(PPriceCtr))
        Me.PanelPrice = New System.Windows.Forms.Panel
        Me.m_GridPrice = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.PnlPriceOrder = New System.Windows.Forms.Panel
        Me.CheckBoxSmallorder = New System.Windows.Forms.CheckBox
        Me.LabelPrice = New System.Windows.Forms.Label
        Me.SplitterLH = New System.Windows.Forms.Splitter
        Me.PanelPrieDetail = New System.Windows.Forms.Panel
        Me.TextBoxConsPlane = New System.Windows.Forms.TextBox
        Me.LabelConstr = New System.Windows.Forms.Label
        Me.ComboBoxFeeType = New System.Windows.Forms.ComboBox
        Me.LabelFeeSort = New System.Windows.Forms.Label
        Me.PanelToolPrice = New System.Windows.Forms.Panel
        Me.SplitterV = New System.Windows.Forms.Splitter
        Me.PanelRation = New System.Windows.Forms.Panel
        Me.C1DropDownMemo = New C1.Win.C1Input.C1DropDownControl
        Me.m_GridRation = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.PanelAddRation = New System.Windows.Forms.Panel
        Me.Label2 = New System.Windows.Forms.Label
        Me.PanelToolRation = New System.Windows.Forms.Panel
        Me.SplitterH = New System.Windows.Forms.Splitter
        Me.PanelDetail = New System.Windows.Forms.Panel
        Me.m_GridDetail = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.LabelDetail = New System.Windows.Forms.Label
        Me.PanelToolDetail = New System.Windows.Forms.Panel
        Me.ImageListIcon = New System.Windows.Forms.ImageList(Me.components)
        Me.PanelList = New System.Windows.Forms.Panel
        Me.BtnChangePostion = New System.Windows.Forms.Button
        Me.m_GridListCopy = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.btnSetTree = New System.Windows.Forms.Button
        Me.TextBoxFilter = New System.Windows.Forms.TextBox
        Me.CkbboxFilter = New System.Windows.Forms.CheckBox
        Me.m_GridItemCode = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.m_GridList = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.LabelList = New System.Windows.Forms.Label
        Me.PanelToolList = New System.Windows.Forms.Panel
        Me.SplitterMain = New System.Windows.Forms.Splitter
        Me.PanelPrice.SuspendLayout()
        CType(Me.m_GridPrice, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PnlPriceOrder.SuspendLayout()
        Me.PanelPrieDetail.SuspendLayout()
        Me.PanelRation.SuspendLayout()
        CType(Me.C1DropDownMemo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.m_GridRation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelAddRation.SuspendLayout()
        Me.PanelDetail.SuspendLayout()
        CType(Me.m_GridDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelList.SuspendLayout()
        CType(Me.m_GridListCopy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.m_GridItemCode, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.m_GridList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelPrice
        '
        Me.PanelPrice.Controls.Add(Me.m_GridPrice)
        Me.PanelPrice.Controls.Add(Me.PnlPriceOrder)
        Me.PanelPrice.Controls.Add(Me.SplitterLH)
        Me.PanelPrice.Controls.Add(Me.PanelPrieDetail)
        Me.PanelPrice.Controls.Add(Me.PanelToolPrice)
        Me.PanelPrice.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelPrice.Location = New System.Drawing.Point(0, 226)
        Me.PanelPrice.Name = "PanelPrice"
        Me.PanelPrice.Size = New System.Drawing.Size(357, 333)
        Me.PanelPrice.TabIndex = 0
        '
        'm_GridPrice
        '
        Me.m_GridPrice.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_GridPrice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_GridPrice.Location = New System.Drawing.Point(0, 48)
        Me.m_GridPrice.Name = "m_GridPrice"
        Me.m_GridPrice.Rows.DefaultSize = 18
        Me.m_GridPrice.Size = New System.Drawing.Size(357, 146)
        Me.m_GridPrice.TabIndex = 8
        '
        'PnlPriceOrder
        '
        Me.PnlPriceOrder.Controls.Add(Me.CheckBoxSmallorder)
        Me.PnlPriceOrder.Controls.Add(Me.LabelPrice)
        Me.PnlPriceOrder.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlPriceOrder.Location = New System.Drawing.Point(0, 24)
        Me.PnlPriceOrder.Name = "PnlPriceOrder"
        Me.PnlPriceOrder.Size = New System.Drawing.Size(357, 24)
        Me.PnlPriceOrder.TabIndex = 12
        '
        'CheckBoxSmallorder
        '
        Me.CheckBoxSmallorder.Dock = System.Windows.Forms.DockStyle.Right
        Me.CheckBoxSmallorder.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxSmallorder.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckBoxSmallorder.Location = New System.Drawing.Point(261, 0)
        Me.CheckBoxSmallorder.Name = "CheckBoxSmallorder"
        Me.CheckBoxSmallorder.Size = New System.Drawing.Size(96, 24)
        Me.CheckBoxSmallorder.TabIndex = 12
        Me.CheckBoxSmallorder.Text = "按清单排序"
        '
        'LabelPrice
        '
        Me.LabelPrice.Dock = System.Windows.Forms.DockStyle.Left
        Me.LabelPrice.Location = New System.Drawing.Point(0, 0)
        Me.LabelPrice.Name = "LabelPrice"
        Me.LabelPrice.Size = New System.Drawing.Size(184, 24)
        Me.LabelPrice.TabIndex = 8
        Me.LabelPrice.Text = " 单价列表:"
        Me.LabelPrice.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'SplitterLH
        '
        Me.SplitterLH.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SplitterLH.Location = New System.Drawing.Point(0, 194)
        Me.SplitterLH.Name = "SplitterLH"
        Me.SplitterLH.Size = New System.Drawing.Size(357, 3)
        Me.SplitterLH.TabIndex = 10
        Me.SplitterLH.TabStop = False
        '
        'PanelPrieDetail
        '
        Me.PanelPrieDetail.Controls.Add(Me.TextBoxConsPlane)
        Me.PanelPrieDetail.Controls.Add(Me.LabelConstr)
        Me.PanelPrieDetail.Controls.Add(Me.ComboBoxFeeType)
        Me.PanelPrieDetail.Controls.Add(Me.LabelFeeSort)
        Me.PanelPrieDetail.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelPrieDetail.Location = New System.Drawing.Point(0, 197)
        Me.PanelPrieDetail.Name = "PanelPrieDetail"
        Me.PanelPrieDetail.Size = New System.Drawing.Size(357, 136)
        Me.PanelPrieDetail.TabIndex = 9
        '
        'TextBoxConsPlane
        '
        Me.TextBoxConsPlane.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxConsPlane.Location = New System.Drawing.Point(9, 76)
        Me.TextBoxConsPlane.Multiline = True
        Me.TextBoxConsPlane.Name = "TextBoxConsPlane"
        Me.TextBoxConsPlane.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxConsPlane.Size = New System.Drawing.Size(336, 52)
        Me.TextBoxConsPlane.TabIndex = 11
        Me.TextBoxConsPlane.Text = ""
        '
        'LabelConstr
        '
        Me.LabelConstr.Location = New System.Drawing.Point(0, 55)
        Me.LabelConstr.Name = "LabelConstr"
        Me.LabelConstr.Size = New System.Drawing.Size(386, 15)
        Me.LabelConstr.TabIndex = 10
        Me.LabelConstr.Text = " 施工方法(工作内容):"
        Me.LabelConstr.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'ComboBoxFeeType
        '
        Me.ComboBoxFeeType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxFeeType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxFeeType.ItemHeight = 12
        Me.ComboBoxFeeType.Location = New System.Drawing.Point(9, 23)
        Me.ComboBoxFeeType.Name = "ComboBoxFeeType"
        Me.ComboBoxFeeType.Size = New System.Drawing.Size(336, 20)
        Me.ComboBoxFeeType.TabIndex = 9
        '
        'LabelFeeSort
        '
        Me.LabelFeeSort.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelFeeSort.Location = New System.Drawing.Point(0, 0)
        Me.LabelFeeSort.Name = "LabelFeeSort"
        Me.LabelFeeSort.Size = New System.Drawing.Size(357, 19)
        Me.LabelFeeSort.TabIndex = 8
        Me.LabelFeeSort.Text = " 取费类别:"
        Me.LabelFeeSort.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'PanelToolPrice
        '
        Me.PanelToolPrice.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelToolPrice.Location = New System.Drawing.Point(0, 0)
        Me.PanelToolPrice.Name = "PanelToolPrice"
        Me.PanelToolPrice.Size = New System.Drawing.Size(357, 24)
        Me.PanelToolPrice.TabIndex = 11
        '
        'SplitterV
        '
        Me.SplitterV.Location = New System.Drawing.Point(357, 226)
        Me.SplitterV.Name = "SplitterV"
        Me.SplitterV.Size = New System.Drawing.Size(3, 333)
        Me.SplitterV.TabIndex = 1
        Me.SplitterV.TabStop = False
        '
        'PanelRation
        '
        Me.PanelRation.Controls.Add(Me.C1DropDownMemo)
        Me.PanelRation.Controls.Add(Me.m_GridRation)
        Me.PanelRation.Controls.Add(Me.PanelAddRation)
        Me.PanelRation.Controls.Add(Me.PanelToolRation)
        Me.PanelRation.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelRation.Location = New System.Drawing.Point(360, 226)
        Me.PanelRation.Name = "PanelRation"
        Me.PanelRation.Size = New System.Drawing.Size(605, 155)
        Me.PanelRation.TabIndex = 2
        '
        'C1DropDownMemo
        '
        Me.C1DropDownMemo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.C1DropDownMemo.DropDownFormClassName = "WaterCost.Win.DropTextEditor"
        Me.C1DropDownMemo.Location = New System.Drawing.Point(111, 62)
        Me.C1DropDownMemo.Name = "C1DropDownMemo"
        Me.C1DropDownMemo.Size = New System.Drawing.Size(120, 16)
        Me.C1DropDownMemo.TabIndex = 9
        Me.C1DropDownMemo.Tag = Nothing
        Me.C1DropDownMemo.Visible = False
        '
        'm_GridRation
        '
        Me.m_GridRation.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_GridRation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_GridRation.Location = New System.Drawing.Point(0, 45)
        Me.m_GridRation.Name = "m_GridRation"
        Me.m_GridRation.Rows.DefaultSize = 18
        Me.m_GridRation.Size = New System.Drawing.Size(605, 110)
        Me.m_GridRation.TabIndex = 9
        '
        'PanelAddRation
        '
        Me.PanelAddRation.Controls.Add(Me.Label2)
        Me.PanelAddRation.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelAddRation.Location = New System.Drawing.Point(0, 24)
        Me.PanelAddRation.Name = "PanelAddRation"
        Me.PanelAddRation.Size = New System.Drawing.Size(605, 21)
        Me.PanelAddRation.TabIndex = 10
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(12, 4)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "定额列表:"
        '
        'PanelToolRation
        '
        Me.PanelToolRation.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelToolRation.Location = New System.Drawing.Point(0, 0)
        Me.PanelToolRation.Name = "PanelToolRation"
        Me.PanelToolRation.Size = New System.Drawing.Size(605, 24)
        Me.PanelToolRation.TabIndex = 12
        '
        'SplitterH
        '
        Me.SplitterH.Dock = System.Windows.Forms.DockStyle.Top
        Me.SplitterH.Location = New System.Drawing.Point(360, 381)
        Me.SplitterH.Name = "SplitterH"
        Me.SplitterH.Size = New System.Drawing.Size(605, 3)
        Me.SplitterH.TabIndex = 3
        Me.SplitterH.TabStop = False
        '
        'PanelDetail
        '
        Me.PanelDetail.Controls.Add(Me.m_GridDetail)
        Me.PanelDetail.Controls.Add(Me.LabelDetail)
        Me.PanelDetail.Controls.Add(Me.PanelToolDetail)
        Me.PanelDetail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelDetail.Location = New System.Drawing.Point(360, 384)
        Me.PanelDetail.Name = "PanelDetail"
        Me.PanelDetail.Size = New System.Drawing.Size(605, 175)
        Me.PanelDetail.TabIndex = 4
        '
        'm_GridDetail
        '
        Me.m_GridDetail.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_GridDetail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_GridDetail.Location = New System.Drawing.Point(0, 42)
        Me.m_GridDetail.Name = "m_GridDetail"
        Me.m_GridDetail.Rows.DefaultSize = 18
        Me.m_GridDetail.Size = New System.Drawing.Size(605, 133)
        Me.m_GridDetail.TabIndex = 11
        '
        'LabelDetail
        '
        Me.LabelDetail.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelDetail.Location = New System.Drawing.Point(0, 24)
        Me.LabelDetail.Name = "LabelDetail"
        Me.LabelDetail.Size = New System.Drawing.Size(605, 18)
        Me.LabelDetail.TabIndex = 12
        Me.LabelDetail.Text = " 定额人材机组成:"
        Me.LabelDetail.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelToolDetail
        '
        Me.PanelToolDetail.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelToolDetail.Location = New System.Drawing.Point(0, 0)
        Me.PanelToolDetail.Name = "PanelToolDetail"
        Me.PanelToolDetail.Size = New System.Drawing.Size(605, 24)
        Me.PanelToolDetail.TabIndex = 13
        '
        'ImageListIcon
        '
        Me.ImageListIcon.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageListIcon.ImageStream = CType(resources.GetObject("ImageListIcon.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListIcon.TransparentColor = System.Drawing.Color.Transparent
        '
        'PanelList
        '
        Me.PanelList.Controls.Add(Me.BtnChangePostion)
        Me.PanelList.Controls.Add(Me.m_GridListCopy)
        Me.PanelList.Controls.Add(Me.btnSetTree)
        Me.PanelList.Controls.Add(Me.TextBoxFilter)
        Me.PanelList.Controls.Add(Me.CkbboxFilter)
        Me.PanelList.Controls.Add(Me.m_GridItemCode)
        Me.PanelList.Controls.Add(Me.m_GridList)
        Me.PanelList.Controls.Add(Me.LabelList)
        Me.PanelList.Controls.Add(Me.PanelToolList)
        Me.PanelList.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelList.Location = New System.Drawing.Point(0, 0)
        Me.PanelList.Name = "PanelList"
        Me.PanelList.Size = New System.Drawing.Size(965, 223)
        Me.PanelList.TabIndex = 12
        '
        'BtnChangePostion
        '
        Me.BtnChangePostion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnChangePostion.Location = New System.Drawing.Point(286, 22)
        Me.BtnChangePostion.Name = "BtnChangePostion"
        Me.BtnChangePostion.Size = New System.Drawing.Size(93, 23)
        Me.BtnChangePostion.TabIndex = 10
        Me.BtnChangePostion.Text = "调整编号位置"
        '
        'm_GridListCopy
        '
        Me.m_GridListCopy.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_GridListCopy.Location = New System.Drawing.Point(416, 135)
        Me.m_GridListCopy.Name = "m_GridListCopy"
        Me.m_GridListCopy.Rows.DefaultSize = 18
        Me.m_GridListCopy.Size = New System.Drawing.Size(357, 130)
        Me.m_GridListCopy.TabIndex = 11
        Me.m_GridListCopy.Visible = False
        '
        'btnSetTree
        '
        Me.btnSetTree.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSetTree.Location = New System.Drawing.Point(384, 22)
        Me.btnSetTree.Name = "btnSetTree"
        Me.btnSetTree.Size = New System.Drawing.Size(70, 23)
        Me.btnSetTree.TabIndex = 10
        Me.btnSetTree.Text = "按编号分级"
        '
        'TextBoxFilter
        '
        Me.TextBoxFilter.Location = New System.Drawing.Point(532, 23)
        Me.TextBoxFilter.Name = "TextBoxFilter"
        Me.TextBoxFilter.Size = New System.Drawing.Size(128, 21)
        Me.TextBoxFilter.TabIndex = 0
        Me.TextBoxFilter.Text = ""
        '
        'CkbboxFilter
        '
        Me.CkbboxFilter.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CkbboxFilter.Location = New System.Drawing.Point(482, 24)
        Me.CkbboxFilter.Name = "CkbboxFilter"
        Me.CkbboxFilter.Size = New System.Drawing.Size(78, 19)
        Me.CkbboxFilter.TabIndex = 1
        Me.CkbboxFilter.Text = "筛选"
        '
        'm_GridItemCode
        '
        Me.m_GridItemCode.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_GridItemCode.Location = New System.Drawing.Point(187, 152)
        Me.m_GridItemCode.Name = "m_GridItemCode"
        Me.m_GridItemCode.Rows.DefaultSize = 18
        Me.m_GridItemCode.Size = New System.Drawing.Size(357, 130)
        Me.m_GridItemCode.TabIndex = 0
        Me.m_GridItemCode.Visible = False
        '
        'm_GridList
        '
        Me.m_GridList.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_GridList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_GridList.Location = New System.Drawing.Point(0, 44)
        Me.m_GridList.Name = "m_GridList"
        Me.m_GridList.Rows.DefaultSize = 18
        Me.m_GridList.Size = New System.Drawing.Size(965, 179)
        Me.m_GridList.TabIndex = 0
        '
        'LabelList
        '
        Me.LabelList.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelList.Location = New System.Drawing.Point(0, 24)
        Me.LabelList.Name = "LabelList"
        Me.LabelList.Size = New System.Drawing.Size(965, 20)
        Me.LabelList.TabIndex = 8
        Me.LabelList.Text = " 清单明细:"
        Me.LabelList.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'PanelToolList
        '
        Me.PanelToolList.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelToolList.Location = New System.Drawing.Point(0, 0)
        Me.PanelToolList.Name = "PanelToolList"
        Me.PanelToolList.Size = New System.Drawing.Size(965, 24)
        Me.PanelToolList.TabIndex = 9
        '
        'SplitterMain
        '
        Me.SplitterMain.Dock = System.Windows.Forms.DockStyle.Top
        Me.SplitterMain.Location = New System.Drawing.Point(0, 223)
        Me.SplitterMain.Name = "SplitterMain"
        Me.SplitterMain.Size = New System.Drawing.Size(965, 3)
        Me.SplitterMain.TabIndex = 13
        Me.SplitterMain.TabStop = False
        '
        'PPriceCtr
        '
        Me.Controls.Add(Me.PanelDetail)
        Me.Controls.Add(Me.SplitterH)
        Me.Controls.Add(Me.PanelRation)
        Me.Controls.Add(Me.SplitterV)
        Me.Controls.Add(Me.PanelPrice)
        Me.Controls.Add(Me.SplitterMain)
        Me.Controls.Add(Me.PanelList)
        Me.Name = "PPriceCtr"
        Me.Size = New System.Drawing.Size(965, 559)
        Me.PanelPrice.ResumeLayout(False)
        CType(Me.m_GridPrice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PnlPriceOrder.ResumeLayout(False)
        Me.PanelPrieDetail.ResumeLayout(False)
        Me.PanelRation.ResumeLayout(False)
        CType(Me.C1DropDownMemo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.m_GridRation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelAddRation.ResumeLayout(False)
        Me.PanelDetail.ResumeLayout(False)
        CType(Me.m_GridDetail, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelList.ResumeLayout(False)
        CType(Me.m_GridListCopy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.m_GridItemCode, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.m_GridList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
