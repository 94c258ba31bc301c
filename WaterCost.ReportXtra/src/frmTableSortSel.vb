' Dialog for choosing a report scope: one of five radio buttons, plus a combo box or list for the
' item within that scope. Checking a button enables only its own selector. The group, fee-category
' and price handlers fill their combo from the database through SQLCON, keeping each row's ID in
' an array at the same index as the combo item. btnConfig_Click turns the choice into a kind code
' (lX, 0–4) and an ID (iD) and hides the form, so the caller reads ProjectID and PriceType
' afterwards.
Imports WaterCost.Module.SqlHelper
Imports WaterCost.Win
Imports System.Windows.Forms

Public Class frmTableSortSel
    Inherits InheritsForms
    ''' <summary>
    ''' SQLCON must be set before btnSel2, btnSel3 or btnSel4 is checked, since their handlers query
    ''' through it.
    ''' </summary>
    Public strWhere As String '查询条件字符串
    Public SQLCON As SqlClient.SqlConnection '数据库链接
    '下面是当选择清单组,费用,等时候的查询ID
    Public lX As Integer
    Public iD As Integer
    ' ReportProjPrice02 reads the choice as ProjectID (lX) and PriceType (iD).
    Public ReadOnly Property ProjectID() As Integer
        Get
            Return lX
        End Get
    End Property
    Public ReadOnly Property PriceType() As Integer
        Get
            Return iD
        End Get
    End Property
    ''' <summary>
    ''' Each array maps its combo's SelectedIndex to that row's database ID. ReDim to Rows.Count
    ''' gives one spare slot past the last item.
    ''' </summary>
    Public idSelqd() As Integer
    Public idSelqf() As Integer
    Public idSeldj() As Integer

    Private Sub btnSel2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSel2.CheckedChanged
        combQD.Enabled = btnSel2.Checked
        combFY.Enabled = Not btnSel2.Checked
        combDJ.Enabled = Not btnSel2.Checked
        ckbTYpe.Enabled = Not btnSel2.Checked
        ' Once filled by an earlier check, the combo is not queried again for this form instance.
        If combQD.Items.Count > 0 Then Return
        With combQD
            Dim s As String = "Select sortname,sortid from projtablesort order by smallorder"
            Dim dt As DataTable = ExecuteDataset(SQLCON, CommandType.Text, s).Tables(0)
            If dt.Rows.Count > 0 Then
                ReDim idSelqd(dt.Rows.Count)
                For i As Integer = 0 To dt.Rows.Count - 1
                    .Items.Add(dt.Rows(i).Item(0))
                    idSelqd(i) = dt.Rows(i).Item(1)
                Next
                .SelectedIndex = 0
            End If
        End With
    End Sub

    Private Sub btnSel1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSel1.CheckedChanged
        combQD.Enabled = Not btnSel1.Checked
        combFY.Enabled = Not btnSel1.Checked
        combDJ.Enabled = Not btnSel1.Checked
        ckbTYpe.Enabled = Not btnSel1.Checked
    End Sub

    Private Sub btnSel3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSel3.CheckedChanged
        combQD.Enabled = Not btnSel3.Checked
        combFY.Enabled = btnSel3.Checked
        combDJ.Enabled = Not btnSel3.Checked
        ckbTYpe.Enabled = Not btnSel3.Checked
        ' Like combQD, this combo is loaded only on the first check.
        If combFY.Items.Count > 0 Then Return
        With combFY
            Dim s As String = "select feesort ,FeeSortID from dbo.ItemFetchFeeSort order by feesort"
            Dim dt As DataTable = ExecuteDataset(SQLCON, CommandType.Text, s).Tables(0)
            If dt.Rows.Count > 0 Then
                ReDim idSelqf(dt.Rows.Count)
                For i As Integer = 0 To dt.Rows.Count - 1
                    .Items.Add(dt.Rows(i).Item(0))
                    idSelqf(i) = dt.Rows(i).Item(1)
                Next
                .SelectedIndex = 0
            End If
        End With
    End Sub

    Private Sub btnSel4_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSel4.CheckedChanged
        combQD.Enabled = Not btnSel4.Checked
        combFY.Enabled = Not btnSel4.Checked
        combDJ.Enabled = btnSel4.Checked
        ckbTYpe.Enabled = Not btnSel4.Checked
        '总是重新查询,并把combDJ清空(可能是不同的队伍)
        With combDJ
            Dim s As String = "select PriceCode+ Name as name,PriceID from ProjPrice order by PriceCode"
            Dim dt As DataTable = ExecuteDataset(SQLCON, CommandType.Text, s).Tables(0)
            .Items.Clear()
            ' With no rows, the combo stays empty and idSeldj keeps whatever an earlier load
            ' stored.
            If dt.Rows.Count > 0 Then
                ReDim idSeldj(dt.Rows.Count)
                For i As Integer = 0 To dt.Rows.Count - 1
                    .Items.Add(dt.Rows(i).Item(0))
                    idSeldj(i) = dt.Rows(i).Item(1)
                Next
                .SelectedIndex = 0
            End If
        End With
    End Sub

    Private Sub rbtnType_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnType.CheckedChanged
        combQD.Enabled = Not rbtnType.Checked
        combFY.Enabled = Not rbtnType.Checked
        combDJ.Enabled = Not rbtnType.Checked
        ckbTYpe.Enabled = rbtnType.Checked
    End Sub

    Private Sub btnConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfig.Click
        If btnSel1.Checked Then
            ' iD is not reset here, so it keeps the value from any earlier confirm.
            lX = 0
        ElseIf btnSel2.Checked Then
            ' With nothing selected, the handler returns without hiding, so the dialog stays open
            ' and lX and iD keep their previous values.
            If combQD.SelectedIndex < 0 Then Return
            lX = 1
            iD = idSelqd(combQD.SelectedIndex)
        ElseIf btnSel3.Checked Then
            If combFY.SelectedIndex < 0 Then Return
            lX = 2
            iD = idSelqf(combFY.SelectedIndex)
        ElseIf btnSel4.Checked Then
            If combDJ.SelectedIndex < 0 Then Return
            lX = 3
            iD = idSeldj(combDJ.SelectedIndex)
        ElseIf rbtnType.Checked Then
            If ckbTYpe.SelectedIndex < 0 Then Return
            lX = 4
            ' The first ckbTYpe entry maps to 1, and any other index maps to 2.
            If ckbTYpe.SelectedIndex = 0 Then
                iD = 1
            Else
                iD = 2
            End If
        End If
        ' Hide rather than Close keeps the instance alive so the caller can still read lX and iD.
        Me.Hide()
    End Sub

    Private Sub frmTableSortSel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub GroupBox2_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox2.Enter

    End Sub
End Class
