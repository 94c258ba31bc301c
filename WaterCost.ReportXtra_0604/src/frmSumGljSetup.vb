''' <summary>
''' Main-material columns of ReportProjPrice_JC_01: one row per column, kept in strSetup as
''' "name|unit|code1*code2…" rows joined by "&".
''' </summary>
Public Class frmSumGljSetup
    Inherits WaterCost.Win.InheritsForms

    Public strSetup As String = ""
    Private WithEvents dgv As New DataGridView
    Private WithEvents btnOK As New Button
    Private btnCancel As New Button

    Public Sub New()
        MyBase.New()
        Me.Text = "主材耗量统计设置"
        Me.ClientSize = New Size(478, 300)
        dgv.SetBounds(8, 8, 462, 250)
        dgv.Columns.Add("name", "名称")
        dgv.Columns.Add("unit", "单位")
        dgv.Columns.Add("codes", "工料机代码(以*分隔)")
        dgv.Columns(2).Width = 220
        btnOK.SetBounds(294, 268, 80, 23)
        btnOK.Text = "确定(&O)"
        btnCancel.SetBounds(382, 268, 80, 23)
        btnCancel.Text = "取消(&C)"
        btnCancel.DialogResult = DialogResult.Cancel
        Me.CancelButton = btnCancel
        Me.Controls.AddRange(New Control() {dgv, btnOK, btnCancel})
    End Sub

    ''' <summary>
    ''' Shows the saved setup; it stays in strSetup unless OK is pressed.
    ''' </summary>
    Public Sub loadSet(ByVal conn As SqlClient.SqlConnection, ByVal setup As String)
        strSetup = setup
        ' Anything after "#%$" is not part of the column list.
        Dim list As String = Split(setup & "", "#%$")(0)
        If list = "" Then Return
        For Each s As String In list.Split("&"c)
            Dim p() As String = s.Split("|"c)
            ReDim Preserve p(2)
            dgv.Rows.Add(p(0), p(1), p(2))
        Next
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Dim rows As New List(Of String)
        For Each r As DataGridViewRow In dgv.Rows
            If Not r.IsNewRow AndAlso Trim(r.Cells(0).Value & "") <> "" Then
                rows.Add(Trim(r.Cells(0).Value & "") & "|" & Trim(r.Cells(1).Value & "") & "|" & Trim(r.Cells(2).Value & ""))
            End If
        Next
        strSetup = String.Join("&", rows.ToArray())
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
