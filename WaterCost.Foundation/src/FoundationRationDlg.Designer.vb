Imports WaterCost.Win
Imports WaterCost.Module

Partial Class FoundationRationDlg
    Inherits WaterCost.Win.InsertDlgBase

#Region " Windows Form Designer generated code "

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

    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents VComboBoxUnit As WaterCost.Win.VComboBox
    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.VComboBoxUnit = New WaterCost.Win.VComboBox
        Me.VEditBoxName = New WaterCost.Win.VEditBox
        Me.VEditBoxGljCode = New WaterCost.Win.VEditBox
        Me.VEditBoxGG = New WaterCost.Win.VEditBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.VComboBoxNumSort = New WaterCost.Win.VComboBox
        Me.PanelMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'Cancel
        '
        Me.Cancel.Name = "Cancel"
        '
        'SaveAdd
        '
        Me.SaveAdd.Name = "SaveAdd"
        '
        'CheckBoxAdd
        '
        Me.CheckBoxAdd.Name = "CheckBoxAdd"
        '
        'PanelMain
        '
        Me.PanelMain.Controls.Add(Me.VEditBoxGljCode)
        Me.PanelMain.Controls.Add(Me.VEditBoxName)
        Me.PanelMain.Controls.Add(Me.VComboBoxUnit)
        Me.PanelMain.Controls.Add(Me.VComboBoxNumSort)
        Me.PanelMain.Controls.Add(Me.VEditBoxGG)
        Me.PanelMain.Name = "PanelMain"
        '
        'Label3
        '
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Location = New System.Drawing.Point(78, 129)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(24, 11)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "单位"
        '
        'Label2
        '
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Location = New System.Drawing.Point(52, 81)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(50, 11)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "定额名称"
        '
        'Label1
        '
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Location = New System.Drawing.Point(52, 49)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(50, 11)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "定额编号"
        '
        'VComboBoxUnit
        '
        Me.VComboBoxUnit.Location = New System.Drawing.Point(7, 91)
        Me.VComboBoxUnit.MaxLength = 20
        Me.VComboBoxUnit.Name = "VComboBoxUnit"
        Me.VComboBoxUnit.Size = New System.Drawing.Size(99, 20)
        Me.VComboBoxUnit.TabIndex = 2
        Me.VComboBoxUnit.XKey = "单位"
        Me.VComboBoxUnit.XRefresh = False
        Me.VComboBoxUnit.XRowIndex = 3
        '
        'VEditBoxName
        '
        Me.VEditBoxName.Location = New System.Drawing.Point(7, 42)
        Me.VEditBoxName.MaxLength = 100
        Me.VEditBoxName.Multiline = True
        Me.VEditBoxName.Name = "VEditBoxName"
        Me.VEditBoxName.Size = New System.Drawing.Size(231, 40)
        Me.VEditBoxName.TabIndex = 1
        Me.VEditBoxName.Text = ""
        Me.VEditBoxName.XKey = "名称"
        Me.VEditBoxName.XRefresh = False
        Me.VEditBoxName.XRowIndex = 2
        '
        'VEditBoxGljCode
        '
        Me.VEditBoxGljCode.Location = New System.Drawing.Point(7, 11)
        Me.VEditBoxGljCode.MaxLength = 20
        Me.VEditBoxGljCode.Name = "VEditBoxGljCode"
        Me.VEditBoxGljCode.Size = New System.Drawing.Size(99, 21)
        Me.VEditBoxGljCode.TabIndex = 0
        Me.VEditBoxGljCode.Text = ""
        Me.VEditBoxGljCode.XKey = "定额编号"
        Me.VEditBoxGljCode.XRowIndex = 1
        '
        'VEditBoxGG
        '
        Me.VEditBoxGG.Location = New System.Drawing.Point(7, 152)
        Me.VEditBoxGG.MaxLength = 50
        Me.VEditBoxGG.Name = "VEditBoxGG"
        Me.VEditBoxGG.Size = New System.Drawing.Size(99, 21)
        Me.VEditBoxGG.TabIndex = 4
        Me.VEditBoxGG.Text = ""
        Me.VEditBoxGG.XCanEmpty = True
        Me.VEditBoxGG.XDataType = WaterCost.Win.VEditBox.DataTypeEnum.DTString
        Me.VEditBoxGG.XDecimalDigits = 3
        Me.VEditBoxGG.XKey = "规格"
        Me.VEditBoxGG.XRowIndex = 5
        '
        'Label5
        '
        Me.Label5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label5.Location = New System.Drawing.Point(54, 161)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(48, 11)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "规格名称"
        '
        'Label6
        '
        Me.Label6.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label6.Location = New System.Drawing.Point(78, 191)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(24, 11)
        Me.Label6.TabIndex = 3
        Me.Label6.Text = "规格"
        '
        'VComboBoxNumSort
        '
        Me.VComboBoxNumSort.Location = New System.Drawing.Point(7, 123)
        Me.VComboBoxNumSort.MaxLength = 10
        Me.VComboBoxNumSort.Name = "VComboBoxNumSort"
        Me.VComboBoxNumSort.Size = New System.Drawing.Size(231, 20)
        Me.VComboBoxNumSort.TabIndex = 3
        Me.VComboBoxNumSort.XCanEmpty = True
        Me.VComboBoxNumSort.XKey = "规格名称"
        Me.VComboBoxNumSort.XRefresh = False
        Me.VComboBoxNumSort.XRowIndex = 4
        '
        'FoundationRationDlg
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(406, 275)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.DockPadding.Left = 10
        Me.Name = "FoundationRationDlg"
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.PanelMain, 0)
        Me.Controls.SetChildIndex(Me.Label5, 0)
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.PanelMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents VEditBoxGljCode As WaterCost.Win.VEditBox
    Friend WithEvents VComboBoxNumSort As WaterCost.Win.VComboBox
    Friend WithEvents VEditBoxGG As WaterCost.Win.VEditBox
    Friend WithEvents VEditBoxName As WaterCost.Win.VEditBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
End Class
