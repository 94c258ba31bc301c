Namespace WaterCost.Win
    ''' <summary>
    ''' 窗体基类: the base of the suite's forms and dialogs.
    ''' </summary>
    Public Class InheritsForms
        Inherits Form
    End Class
End Namespace
