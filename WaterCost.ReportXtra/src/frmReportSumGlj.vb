' Selection dialog whose caller must assign SQLCON before btnSel2 is checked. Checking btnSel2
' loads names from projtablesort into combQD and their sortid values into idSelqd. btnConfig then
' writes lX, and iD when btnSel2 is chosen, and closes the form.
Imports System.Data.SqlClient
Imports WaterCost.Module
Public Class frmReportSumGlj
    Inherits WaterCost.Win.InheritsForms
    Public strWhere As String
    Public SQLCON As SqlConnection
    ''' <summary>
    ''' 0 when btnSel1 is chosen, 1 when btnSel2 is chosen.
    ''' </summary>
    Public lX As Integer
    Public iD As Integer
    Public idSelqd() As Integer
    Public idSelqf() As Integer
    Public idSeldj() As Integer

    Private Sub btnSel2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSel2.CheckedChanged
        If btnSel2.Checked = True Then
            combQD.Enabled = True
        Else
            combQD.Enabled = False
        End If

        ' This also runs on unchecking, so the list reloads on every toggle.
        Dim trs As DataTable
        Dim strsql As String = "Select sortname,sortid from projtablesort order by smallorder"
        With Me.combQD
            trs = SqlHelper.ExecuteDataset(SQLCON, CommandType.Text, strsql).Tables(0)
            ' With one row or none, the combo and idSelqd keep their earlier contents.
            If trs.Rows.Count > 1 Then
                ' ReDim with Count makes Count+1 slots, so 3 rows give indexes 0 to 3 and the last
                ' slot stays unused.
                ReDim Me.idSelqd(trs.Rows.Count)
                .Items.Clear()
                Dim i As Integer
                For i = 0 To trs.Rows.Count - 1
                    .Items.Add(trs.Rows(i).Item(0))
                    Me.idSelqd(i) = trs.Rows(i).Item(1)
                Next
                .SelectedIndex = 0
            End If
        End With

    End Sub

    Private Sub btnSel1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSel1.CheckedChanged
        If btnSel1.Checked = True Then
            combQD.Enabled = False
        Else
            combQD.Enabled = True
        End If

    End Sub

    Private Sub btnConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfig.Click
        If btnSel1.Checked Then
            Me.lX = 0
        ElseIf btnSel2.Checked Then
            ' Returns without closing, so the user can still make a choice.
            If Me.combQD.SelectedIndex < 0 Then Exit Sub
            Me.lX = 1
            Me.iD = Me.idSelqd(Me.combQD.SelectedIndex)
        End If
        ' Closes even when neither option is checked, leaving lX and iD unchanged.
        Me.Close()
    End Sub

    Private Sub frmTableSortSel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub GroupBox2_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox2.Enter

    End Sub
End Class
