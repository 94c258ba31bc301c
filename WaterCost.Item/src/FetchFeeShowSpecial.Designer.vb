Partial Class FetchFeeShowSpecial
    Inherits WaterCost.Win.InheritsForms

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents m_Grid As C1.Win.C1FlexGrid.C1FlexGrid
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnOK = New System.Windows.Forms.Button
        Me.m_Grid = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.PnlShow = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.Btn2Excel = New System.Windows.Forms.Button
        Me.BtnSave = New System.Windows.Forms.Button
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PnlShow.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(656, 336)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "确定(&O)"
        '
        'm_Grid
        '
        Me.m_Grid.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_Grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_Grid.Location = New System.Drawing.Point(0, 23)
        Me.m_Grid.Name = "m_Grid"
        Me.m_Grid.Rows.DefaultSize = 18
        Me.m_Grid.Size = New System.Drawing.Size(746, 297)
        Me.m_Grid.TabIndex = 6
        '
        'PnlShow
        '
        Me.PnlShow.Controls.Add(Me.m_Grid)
        Me.PnlShow.Controls.Add(Me.Label1)
        Me.PnlShow.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlShow.Location = New System.Drawing.Point(0, 0)
        Me.PnlShow.Name = "PnlShow"
        Me.PnlShow.Size = New System.Drawing.Size(746, 320)
        Me.PnlShow.TabIndex = 7
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(746, 23)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "取费费率列表"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Btn2Excel
        '
        Me.Btn2Excel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Btn2Excel.Location = New System.Drawing.Point(520, 336)
        Me.Btn2Excel.Name = "Btn2Excel"
        Me.Btn2Excel.Size = New System.Drawing.Size(112, 23)
        Me.Btn2Excel.TabIndex = 8
        Me.Btn2Excel.Text = "复制到内存(&C)"
        '
        'BtnSave
        '
        Me.BtnSave.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnSave.Location = New System.Drawing.Point(272, 336)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.TabIndex = 9
        Me.BtnSave.Text = "保存(&S)"
        '
        'FetchFeeShowSpecial
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(746, 374)
        Me.Controls.Add(Me.BtnSave)
        Me.Controls.Add(Me.Btn2Excel)
        Me.Controls.Add(Me.PnlShow)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FetchFeeShowSpecial"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "取费费率"
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PnlShow.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PnlShow As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Btn2Excel As System.Windows.Forms.Button
    Friend WithEvents BtnSave As System.Windows.Forms.Button
End Class
