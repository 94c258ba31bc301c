''' <summary>
''' Shows report-preparation progress that the caller advances step by step, and lets the user
''' cancel. The caller calls setPB first to set the range, then calls PBAdd once per step. PBAdd
''' pumps pending messages so the cancel button added on load can be clicked, and it returns True
''' once cancelling has been confirmed.
''' </summary>
Public Class frmReportPB
    Inherits WaterCost.Win.InheritsForms
    Dim _Pause As Boolean = False
    Private WithEvents btnCancel As Button

    Private Sub frmReportPB_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        btnCancel = New Button
        btnCancel.Text = "取消"
        btnCancel.Dock = DockStyle.Bottom
        ' The form grows by the button's height so the bottom-docked button does not cover the
        ' existing controls.
        Me.Height = Me.Height + btnCancel.Height
        Me.Controls.Add(btnCancel)
    End Sub
    Public Function setPB(ByVal max As Integer, ByVal min As Integer, ByVal ReportName As String) As Boolean
        With ReportPB
            .Maximum = max
            .Minimum = min
            .Value = min
        End With
        Me.lblTitle.Text = "系统正在准备数据,请稍候..."
    End Function
    Public Function PBAdd(Optional ByVal i As Integer = 1) As Boolean
        With ReportPB
            Application.DoEvents()
            ' Any positive i advances the bar by exactly one step, and zero or a negative i leaves
            ' it unchanged; the Maximum check keeps Value inside the range.
            If .Value < .Maximum And i > 0 Then
                .Value = .Value + 1
            End If
        End With
        Return _Pause
    End Function

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        If MessageBox.Show("是否中止报表？", "信息", MessageBoxButtons.YesNo, _
        MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            _Pause = True
            Me.Close()

        Else
            _Pause = False
        End If
    End Sub
End Class
