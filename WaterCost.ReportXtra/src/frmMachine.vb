Public Class frmMachine

#Region " Windows Form 设计器生成的代码 "

    Public Sub New()
        MyBase.New()

        '该调用是 Windows Form 设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化

    End Sub

#End Region
    ''' <summary>
    ''' The chosen print mode: 1, 2 or 3 for RadioButton1 to RadioButton3. It stays 0 until OK is
    ''' first pressed.
    ''' </summary>
    Public ilx As Integer
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()

    End Sub

    Private Sub btnConfig_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfig.Click
        If RadioButton1.Checked = True Then
            ilx = 1
        ElseIf RadioButton2.Checked = True Then
            ilx = 2
        ElseIf RadioButton3.Checked = True Then
            ilx = 3
        End If
        ' Hidden rather than closed so the caller can still read ilx.
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Restores the saved choice before showing again. Any value other than 1 to 3 leaves the
    ''' current selection.
    ''' </summary>
    Public Sub loadfrm()
        If ilx = 1 Then
            RadioButton1.Checked = True
        ElseIf ilx = 2 Then
            RadioButton2.Checked = True
        ElseIf ilx = 3 Then
            RadioButton3.Checked = True
        End If
    End Sub

    Private Sub frmMachine_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
