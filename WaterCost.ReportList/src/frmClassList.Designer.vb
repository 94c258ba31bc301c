<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmClassList
    Inherits WaterCost.Win.InheritsForms

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents labletitle As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents NumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents ckbDiffPrint As System.Windows.Forms.CheckBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.labletitle = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.NumericUpDown = New System.Windows.Forms.NumericUpDown()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.ckbDiffPrint = New System.Windows.Forms.CheckBox()
        Me.chkLimit = New System.Windows.Forms.CheckBox()
        CType(Me.NumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'labletitle
        '
        Me.labletitle.Location = New System.Drawing.Point(16, 16)
        Me.labletitle.Name = "labletitle"
        Me.labletitle.Size = New System.Drawing.Size(104, 24)
        Me.labletitle.TabIndex = 1
        Me.labletitle.Text = "输出项目级别为"
        '
        'btnOK
        '
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(320, 40)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "确定(&O)"
        '
        'NumericUpDown
        '
        Me.NumericUpDown.Location = New System.Drawing.Point(56, 40)
        Me.NumericUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown.Name = "NumericUpDown"
        Me.NumericUpDown.Size = New System.Drawing.Size(80, 21)
        Me.NumericUpDown.TabIndex = 0
        Me.NumericUpDown.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'btnCancel
        '
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(320, 72)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "取消(&C)"
        '
        'ckbDiffPrint
        '
        Me.ckbDiffPrint.Location = New System.Drawing.Point(160, 40)
        Me.ckbDiffPrint.Name = "ckbDiffPrint"
        Me.ckbDiffPrint.Size = New System.Drawing.Size(88, 24)
        Me.ckbDiffPrint.TabIndex = 3
        Me.ckbDiffPrint.Text = "分组打印"
        '
        'chkLimit
        '
        Me.chkLimit.Location = New System.Drawing.Point(56, 80)
        Me.chkLimit.Name = "chkLimit"
        Me.chkLimit.Size = New System.Drawing.Size(240, 24)
        Me.chkLimit.TabIndex = 14
        Me.chkLimit.Text = "统计每组清单的合计，并列入本组最后"
        '
        'frmClassList
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(410, 128)
        Me.Controls.Add(Me.chkLimit)
        Me.Controls.Add(Me.ckbDiffPrint)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.NumericUpDown)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.labletitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmClassList"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "分类分项工程项目级别"
        CType(Me.NumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents chkLimit As System.Windows.Forms.CheckBox

End Class
