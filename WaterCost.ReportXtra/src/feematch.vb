' Windows form whose constructor only runs the designer-generated InitializeComponent.
Partial Public Class feematch
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

    End Sub

End Class
