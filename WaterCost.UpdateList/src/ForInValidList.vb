''' <summary>
''' Dialog that checks a typed registration code against the hardware id in Ids: the OK button
''' derives a number from the id's first segment, the code, the dot-free version and 80071, and
''' ADLLList.WU decides whether it is valid. Callers set Ids before showing the form and read
''' CodeRight afterwards.
''' </summary>
Public Class ForInValidList
    Inherits System.Windows.Forms.Form

#Region " Windows 窗体设计器生成的代码 "

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

    End Sub

#End Region
    Public Ids As String = ""
    Public RockeyV As String = ""
    Public Version As String = "2008.01"
    ''' <summary>
    ''' Becomes True only after a successful check, so it stays False on cancel.
    ''' </summary>
    Public CodeRight As Boolean = False
    Private Sub ForInValid_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.txtHardCode.Text = Ids
    End Sub
    Private Function IsRegRockey() As Boolean
        Dim idTxt As String = Me.txtGetHardcode.Text.Trim().ToUpper()
        If idTxt.Equals("") Then
            Return False
        End If
        ' Splits on 'A', space and '|', and only the first piece is used, so "12A34" gives "12".
        Dim _temp As String() = (Ids.Split("A |".ToCharArray()))
        Dim crnl As New CrypNumList
        Dim _gid As Long
        _gid = CrypNumList.getNewID(_temp(0), idTxt, Version.Replace(".", ""), 80071)
        ' A negative number is rejected without calling WU.
        If _gid < 0 Then
            Return False
        Else
            Return WaterCost.UpdateList.ADLLList.WU(CInt(_gid))
        End If
    End Function
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If Me.IsRegRockey() Then
            MessageBox.Show("版本信息已确认！")
            Me.CodeRight = True
            Me.Close()
        Else
            MessageBox.Show("注册码不正确！")
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class
