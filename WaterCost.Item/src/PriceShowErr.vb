''' <summary>
''' Has no controls or logic beyond the designer settings.
''' </summary>
Public Class PriceShowErr

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

    End Sub

End Class
