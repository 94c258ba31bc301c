Partial Class PPriceCtr
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents m_GridList As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents LabelConstr As System.Windows.Forms.Label
    Friend WithEvents LabelList As System.Windows.Forms.Label
    Friend WithEvents LabelDetail As System.Windows.Forms.Label
    Friend WithEvents PanelAddRation As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents C1DropDownMemo As C1.Win.C1Input.C1DropDownControl
    Friend WithEvents PanelToolList As System.Windows.Forms.Panel
    Friend WithEvents PanelToolPrice As System.Windows.Forms.Panel
    Friend WithEvents PanelToolRation As System.Windows.Forms.Panel
    Friend WithEvents PanelToolDetail As System.Windows.Forms.Panel
    Friend WithEvents m_GridItemCode As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents PnlPriceOrder As System.Windows.Forms.Panel
    Friend WithEvents LabelPrice As System.Windows.Forms.Label
    Friend WithEvents CheckBoxSmallorder As System.Windows.Forms.CheckBox
    Friend WithEvents TextBoxFilter As System.Windows.Forms.TextBox
    Friend WithEvents CkbboxFilter As System.Windows.Forms.CheckBox
    Friend WithEvents btnSetTree As System.Windows.Forms.Button
    Friend WithEvents m_GridListCopy As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents BtnChangePostion As System.Windows.Forms.Button
End Class
