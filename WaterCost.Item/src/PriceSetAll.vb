''' <summary>
''' Dialog that lets the caller pick a bulk price setting scope and a fee type, which are read from
''' public fields after it closes. The fee list is copied on load from the combo box given to the
''' constructor.
''' </summary>
Public Class PriceSetAll

    Public Sub New(ByVal _cboxAllFee As ComboBox)
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        _cob = _cboxAllFee
        InitializeComponent()

    End Sub

    '设置的类型
    Public type As Integer = 1
    Public FeeSort As Integer = -1
    Public cancelled As Boolean = False
    Private _cob As System.Windows.Forms.ComboBox


    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' A checked scope sets type to 3, 2 or 1. If none is checked, type keeps its value.
        If Me.RbtnFeeAll.Checked = True Then
            type = 3
        End If
        If Me.RbtnGiveALL.Checked = True Then
            type = 2
        End If
        If Me.RbtnGetALL.Checked = True Then
            type = 1
        End If
        Try
            ' An empty selection or a failed cast leaves FeeSort at -1.
            FeeSort = CType(cboxAllFee.SelectedItem, CFeeType).Id
        Catch ex As Exception
        End Try
        Me.Close()
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        cancelled = True
        Me.Close()
    End Sub

    Private Sub PriceSetAll_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        For i = 0 To _cob.Items.Count - 1
            cboxAllFee.Items.Add(_cob.Items(i))
        Next
    End Sub

End Class
