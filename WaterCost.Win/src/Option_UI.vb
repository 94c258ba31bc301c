Namespace WaterCost.Win
    ''' <summary>
    ''' 界面 page of the option dialog: the interface theme, the colour scheme and the grid colours
    ''' of Setting (saved with Setting.Save when the program ends).
    ''' </summary>
    Public Class Option_UI
        Inherits UserControl
        Implements ISubOption

        ''' <summary>
        ''' The form repainted by SaveOption; it may be Nothing, and then nothing is repainted.
        ''' </summary>
        Private m_Owner As Form
        Private ComboBoxTheme, ComboBoxCurrTheme As ComboBox
        Private CheckBoxGridColor As CheckBox

        Public Sub New(ByVal ownerForm As Form)
            m_Owner = ownerForm
            ComboBoxTheme = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(100, 12), .Size = New Size(200, 21)}
            ' The items are the enum names in declaration order, so an item's index equals its
            ' enum value. For example, Office2003 is value 1 and item 1. LoadOption and SaveOption
            ' depend on this to convert between index and setting.
            ComboBoxTheme.Items.AddRange([Enum].GetNames(GetType(UIConfig.UIThemeEnum)))
            ComboBoxCurrTheme = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(100, 42), .Size = New Size(200, 21)}
            ComboBoxCurrTheme.Items.AddRange([Enum].GetNames(GetType(UIConfig.CurrThemeEnum)))
            CheckBoxGridColor = New CheckBox With {.Text = "表格使用默认颜色", .Location = New Point(100, 72), .Size = New Size(200, 20)}
            Controls.Add(New Label With {.Text = "界面风格：", .Location = New Point(12, 15), .Size = New Size(85, 20)})
            Controls.Add(New Label With {.Text = "配色方案：", .Location = New Point(12, 45), .Size = New Size(85, 20)})
            Controls.AddRange(New Control() {ComboBoxTheme, ComboBoxCurrTheme, CheckBoxGridColor})
            Size = New Size(422, 271)
            Visible = False
        End Sub

        Public Sub LoadOption() Implements ISubOption.LoadOption
            ' The stored enum becomes the index through CInt. A value outside the item range makes
            ' the SelectedIndex assignment throw.
            ComboBoxTheme.SelectedIndex = CInt(WinUtility.SettingValue("UITheme"))
            ComboBoxCurrTheme.SelectedIndex = CInt(WinUtility.SettingValue("CurrTheme"))
            CheckBoxGridColor.Checked = CBool(WinUtility.SettingValue("GridColorUseDefault"))
        End Sub

        ''' <summary>
        ''' A page never shown keeps the stored values. The owner is repainted in the new grid colours.
        ''' </summary>
        Public Sub SaveOption() Implements ISubOption.SaveOption
            ' Only the theme box is tested, because LoadOption sets all three controls together.
            ' An index of -1 means LoadOption never ran.
            If ComboBoxTheme.SelectedIndex < 0 Then Return
            ' CType turns the index back into the enum value, the reverse of the mapping built in
            ' the constructor.
            WinUtility.SettingValue("UITheme") = CType(ComboBoxTheme.SelectedIndex, UIConfig.UIThemeEnum)
            WinUtility.SettingValue("CurrTheme") = CType(ComboBoxCurrTheme.SelectedIndex, UIConfig.CurrThemeEnum)
            WinUtility.SettingValue("GridColorUseDefault") = CheckBoxGridColor.Checked
            If m_Owner IsNot Nothing Then m_Owner.Refresh()
        End Sub
    End Class
End Namespace
