<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RationSortDlg
    Inherits WaterCost.Win.InsertDlgBase

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    Friend WithEvents VEditBoxName As WaterCost.Win.VEditBox
    Friend WithEvents VEditBoxMemo As WaterCost.Win.VEditBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.VEditBoxName = New WaterCost.Win.VEditBox
        Me.VEditBoxMemo = New WaterCost.Win.VEditBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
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
        Me.PanelMain.Controls.Add(Me.VEditBoxName)
        Me.PanelMain.Controls.Add(Me.VEditBoxMemo)
        Me.PanelMain.Name = "PanelMain"
        '
        'VEditBoxName
        '
        Me.VEditBoxName.Location = New System.Drawing.Point(6, 24)
        Me.VEditBoxName.MaxLength = 50
        Me.VEditBoxName.Multiline = True
        Me.VEditBoxName.Name = "VEditBoxName"
        Me.VEditBoxName.Size = New System.Drawing.Size(255, 40)
        Me.VEditBoxName.TabIndex = 0
        Me.VEditBoxName.Text = ""
        Me.VEditBoxName.XKey = "定额名称"
        Me.VEditBoxName.XRowIndex = 2
        '
        'VEditBoxMemo
        '
        Me.VEditBoxMemo.Location = New System.Drawing.Point(6, 87)
        Me.VEditBoxMemo.MaxLength = 250
        Me.VEditBoxMemo.Multiline = True
        Me.VEditBoxMemo.Name = "VEditBoxMemo"
        Me.VEditBoxMemo.Size = New System.Drawing.Size(255, 72)
        Me.VEditBoxMemo.TabIndex = 1
        Me.VEditBoxMemo.Text = ""
        Me.VEditBoxMemo.XCanEmpty = True
        Me.VEditBoxMemo.XKey = "备注"
        Me.VEditBoxMemo.XRowIndex = 3
        '
        'Label4
        '
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label4.Location = New System.Drawing.Point(77, 125)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(26, 16)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "备注"
        '
        'Label2
        '
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Location = New System.Drawing.Point(77, 61)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(26, 16)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "名称"
        '
        'RationSortDlg
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(406, 275)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label2)
        Me.DockPadding.Left = 10
        Me.Name = "RationSortDlg"
        Me.Controls.SetChildIndex(Me.PanelMain, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.PanelMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
