Partial Class FormFSD
    Inherits WaterCost.Win.InheritsForms

    Friend WithEvents ButtonSDel As System.Windows.Forms.Button
    Friend WithEvents ButtonSAdd As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents GridS As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents GridSDetail As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CheckBoxFManual As System.Windows.Forms.CheckBox
    Friend WithEvents TextBoxFFee As System.Windows.Forms.TextBox
    Friend WithEvents CheckBoxSManual As System.Windows.Forms.CheckBox
    Friend WithEvents TextBoxSFee As System.Windows.Forms.TextBox
    Friend WithEvents BtnDClip As System.Windows.Forms.Button
End Class
