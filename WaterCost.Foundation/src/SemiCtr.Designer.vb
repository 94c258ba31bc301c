Imports WaterCost.Win

Partial Class SemiCtr
    Inherits System.Windows.Forms.UserControl

    'UserControl 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents m_Grid As C1.Win.C1FlexGrid.C1FlexGrid

    Friend WithEvents VEditBoxCode As WaterCost.Win.VEditBox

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
        Me.VComboBoxUnit = New WaterCost.Win.VComboBox
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'm_Grid
        '
        Me.m_Grid.BackColor = System.Drawing.SystemColors.Window
        Me.m_Grid.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_Grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_Grid.Location = New System.Drawing.Point(0, 0)
        Me.m_Grid.Name = "m_Grid"
        Me.m_Grid.Size = New System.Drawing.Size(635, 509)
        Me.m_Grid.Styles = New C1.Win.C1FlexGrid.CellStyleCollection("Normal{Font:宋体, 9pt;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Fixed{BackColo" & _
                "r:Control;ForeColor:ControlText;Border:Flat,1,ControlDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Highligh" & _
                "t{BackColor:Highlight;ForeColor:HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Search{B" & _
                "ackColor:Highlight;ForeColor:HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Frozen{BackColor:Beige;}" & Global.Microsoft.VisualBasic.ChrW(9) & "EmptyAre" & _
                "a{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "GrandT" & _
                "otal{BackColor:Black;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal0{BackColo" & _
                "r:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal1{BackColor:Co" & _
                "ntrolDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal2{BackColor:Contro" & _
                "lDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal3{BackColor:ControlD" & _
                "arkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal4{BackColor:ControlDarkD" & _
                "ark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal5{BackColor:ControlDarkDark;" & _
                "ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "")
        Me.m_Grid.TabIndex = 0
        '
        'VEditBoxCode
        '
        Me.VEditBoxCode.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.VEditBoxCode.Location = New System.Drawing.Point(228, 151)
        Me.VEditBoxCode.Name = "VEditBoxCode"
        Me.VEditBoxCode.TabIndex = 1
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
        'VComboBoxUnit
        '
        Me.VComboBoxUnit.Location = New System.Drawing.Point(268, 244)
        Me.VComboBoxUnit.MaxLength = 15
        Me.VComboBoxUnit.Name = "VComboBoxUnit"
        Me.VComboBoxUnit.Size = New System.Drawing.Size(99, 20)
        Me.VComboBoxUnit.TabIndex = 9
        Me.VComboBoxUnit.Visible = False
        Me.VComboBoxUnit.XKey = "单位"
        Me.VComboBoxUnit.XRowIndex = 5
        '
        'SemiCtr
        '
        Me.Controls.Add(Me.VComboBoxUnit)
        Me.Controls.Add(Me.VEditBoxCode)
        Me.Controls.Add(Me.PanelMain)
        Me.Name = "SemiCtr"
        Me.Size = New System.Drawing.Size(635, 509)
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelMain As System.Windows.Forms.Panel
    Friend WithEvents VComboBoxUnit As WaterCost.Win.VComboBox

End Class
