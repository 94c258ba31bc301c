Namespace WaterCost.Win
    ''' <summary>
    ''' 界面设置: the interface settings Setting keeps through ConfigManager (XML-serialized).
    ''' </summary>
    Public Class UIConfig
        Public Enum CurrThemeEnum
            [Default]
            BlackBlue
        End Enum

        ''' <summary>
        ''' Numbers follow the order here: some forms compare the theme with 1 (Office2003).
        ''' </summary>
        Public Enum UIThemeEnum
            Office2007
            Office2003
            XP
            VistaBlue
            VisualStudio2005
            OfficeXP_Luna
            OfficeXP
            Gray
            View2003
            OfficeXPBlue
            XPBlue
            whidnettEnum
            Whidbey
        End Enum

        Public Class GridColorGroup
            Public UseDefault As Boolean = True
        End Class

        Public CurrTheme As CurrThemeEnum
        Public GridColor As New GridColorGroup
        Public MenuTheme As UIThemeEnum
    End Class
End Namespace
