''' <summary>
''' A dialog that shows the hardware code held in Ids and checks a registration code the user types;
''' a correct code sets CodeRight to True and closes the form. The caller must set Ids (and Version
''' if needed) before showing it, then read CodeRight afterwards.
''' </summary>
Public Class ForInValid

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化

    End Sub

    ''' <summary>
    ''' A "|"-separated list, shown whole on load; only its first segment enters the check.
    ''' </summary>
    Public Ids As String = ""
    Public RockeyV As String = ""
    Public Version As String = "2008.01"
    Public CodeRight As Boolean = False

    Private Sub ForInValid_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtHardCode.Text = Ids
    End Sub

    Private Function IsRegRockey() As Boolean
        Dim Code As String = txtGetHardcode.Text.Trim.ToUpper
        If Code.Equals("") Then Return False
        Dim HardCodes() As String = Ids.Split(CChar("|"))
        Dim crypto As CrypNum = New CrypNum()
        ' Dots are removed from Version, so "2008.01" is passed as "200801". A negative result
        ' rejects the code before ADLL.WU is called.
        Dim CodeNumber As Long = CrypNum.getNewID(HardCodes(0), Code, Version.Replace(".", ""), 80070)
        If CodeNumber < 0 Then
            Return False
        End If
        Return ADLL.WU(CInt(CodeNumber))
    End Function

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If IsRegRockey() Then
            MessageBox.Show("版本信息已确认！")
            ' Set before Close so the caller can read the result once the dialog ends.
            CodeRight = True
            Me.Close()
        Else
            MessageBox.Show("注册码不正确！")
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

End Class
