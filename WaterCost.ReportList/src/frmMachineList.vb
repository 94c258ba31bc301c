''' <summary>
''' Layout of the machine-hour reports, kept in ilx: 1 every detail, 2 manual and material
''' summed, 3 the three cost totals.
''' </summary>
Public Class frmMachineList
    Inherits Win.InheritsForms

    Public ilx As Integer = 1
    ''' <summary>
    ''' Index i stands for ilx value i + 1.
    ''' </summary>
    Private ReadOnly rbs() As RadioButton = {New RadioButton, New RadioButton, New RadioButton}
    Private WithEvents btnOK As New Button

    Public Sub New()
        Dim texts() As String = {"显示全部明细", "人工、材料合计显示", "显示一、二、三类费用合计"}
        For i As Integer = 0 To 2
            rbs(i).Text = texts(i)
            ' Rows sit 32 pixels apart, at 16, 48 and 80.
            rbs(i).SetBounds(32, 16 + i * 32, 240, 24)
            Controls.Add(rbs(i))
        Next
        btnOK.Text = "确定"
        btnOK.SetBounds(232, 112, 75, 23)
        Controls.Add(btnOK)
        ClientSize = New Size(330, 152)
        FormBorderStyle = FormBorderStyle.FixedSingle
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterScreen
        Text = "机械台时费报表设置"
    End Sub

    Public Sub loadfrm()
        ' ilx is clamped to 1 to 3 first, so 0 checks the first button and 7 the third. Nothing
        ' else checks a button, so callers run this before showing the form.
        rbs(Math.Min(Math.Max(ilx, 1), 3) - 1).Checked = True
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        For i As Integer = 0 To 2
            ' With nothing checked, ilx keeps its old value.
            If rbs(i).Checked Then ilx = i + 1
        Next
        Me.Close()
    End Sub
End Class
