<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ManualCtr
    Inherits System.Windows.Forms.UserControl

    'ManualCtr overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents m_Grid As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents VEditBoxCode As WaterCost.Win.VEditBox
    Friend WithEvents PanelMain As System.Windows.Forms.Panel

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.m_Grid = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.VEditBoxCode = New WaterCost.Win.VEditBox
        Me.PanelMain = New System.Windows.Forms.Panel
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'm_Grid
        '
        Me.m_Grid.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_Grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_Grid.Location = New System.Drawing.Point(0, 0)
        Me.m_Grid.Name = "m_Grid"
        Me.m_Grid.Rows.DefaultSize = 18
        Me.m_Grid.Size = New System.Drawing.Size(635, 509)
        Me.m_Grid.TabIndex = 0
        '
        'VEditBoxCode
        '
        Me.VEditBoxCode.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.VEditBoxCode.Location = New System.Drawing.Point(228, 151)
        Me.VEditBoxCode.Name = "VEditBoxCode"
        Me.VEditBoxCode.TabIndex = 1
        Me.VEditBoxCode.Text = ""
        Me.VEditBoxCode.Visible = False
        Me.VEditBoxCode.XKey = "代号"
        Me.VEditBoxCode.XRowIndex = 0
        '
        'PanelMain
        '
        Me.PanelMain.Controls.Add(Me.m_Grid)
        Me.PanelMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelMain.Location = New System.Drawing.Point(0, 0)
        Me.PanelMain.Name = "PanelMain"
        Me.PanelMain.Size = New System.Drawing.Size(635, 509)
        Me.PanelMain.TabIndex = 2
        '
        'ManualCtr
        '
        Me.Controls.Add(Me.PanelMain)
        Me.Controls.Add(Me.VEditBoxCode)
        Me.Name = "ManualCtr"
        Me.Size = New System.Drawing.Size(635, 509)
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
