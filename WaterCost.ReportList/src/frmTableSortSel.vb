' Lets the user pick one filter mode for a report list and an optional item for that mode, then
' hands the choice back through public fields. Each radio button's handler enables only the
' matching selector and disables the rest; three of them fill a combo box from the database
' through SQLCON, keeping the row ids in a parallel array so a combo index maps to an id. SQLCON
' must be set before one of those buttons is checked. Pressing the confirm button encodes the
' choice into lX and iD and hides the form, so the caller reads those fields afterwards.
Option Strict Off
Option Explicit On 
Imports WaterCost.[Module]
Partial Public Class frmTableSortSel

    Public strWhere As String
	Public SQLCON As SqlClient.SqlConnection
    ''' <summary>
    ''' Mode code set by btnConfig_Click: 0 for btnSel1, 1 for btnSel2, 2 for btnSel3, 3 for
    ''' btnSel4, 4 for rbtnType.
    ''' </summary>
    Public lX As Integer
    ''' <summary>
    ''' Id picked for the mode in lX; for mode 0 it keeps whatever value it held before.
    ''' </summary>
    Public iD As Integer
    ''' <summary>
    ''' Each array holds the id for the combo item at the same index; ReDim to Count gives Count+1
    ''' slots, so the last one stays 0.
    ''' </summary>
    Public idSelqd() As Integer
    Public idSelqf() As Integer
    Public idSeldj() As Integer

	Public Sub New()
		MyBase.New()

		InitializeComponent()

	End Sub

    Private Sub btnSel2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSel2.CheckedChanged
        Me.combQD.Enabled = btnSel2.Checked
        Me.combFY.Enabled = Not btnSel2.Checked
        Me.combDJ.Enabled = Not btnSel2.Checked
        Me.ckbTYpe.Enabled = Not btnSel2.Checked
        Dim basedata As DataTable
        Dim strSql As String
        ' The list loads only the first time; after that, checking the button just toggles the
        ' controls.
        If combQD.Items.Count > 0 Then Exit Sub
        strSql = "Select sortname,sortid from projtablesort order by smallorder"
        With combQD
            basedata = SqlHelper.ExecuteDataset(SQLCON, CommandType.Text, strSql).Tables(0)
            ' With no rows the combo stays empty, so btnConfig_Click sees SelectedIndex -1 and
            ' leaves the form open.
            If basedata.Rows.Count > 0 Then
                ReDim idSelqd(basedata.Rows.Count)
                Dim i As Integer
                For i = 0 To basedata.Rows.Count - 1
                    .Items.Add(basedata.Rows(i)(0))
                    idSelqd(i) = basedata.Rows(i)(1)
                Next
                .SelectedIndex = 0
            End If
        End With
    End Sub

    Private Sub btnSel1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSel1.CheckedChanged
        Me.combQD.Enabled = Not btnSel1.Checked
        Me.combFY.Enabled = Not btnSel1.Checked
        Me.combDJ.Enabled = Not btnSel1.Checked
        Me.ckbTYpe.Enabled = Not btnSel1.Checked
    End Sub

    Private Sub btnSel3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSel3.CheckedChanged
        Me.combQD.Enabled = Not btnSel3.Checked
        Me.combFY.Enabled = btnSel3.Checked
        Me.combDJ.Enabled = Not btnSel3.Checked
        Me.ckbTYpe.Enabled = Not btnSel3.Checked
        Dim basedata As DataTable
        Dim strSql As String
        ' Loads once, like combQD.
        If combFY.Items.Count > 0 Then Exit Sub
        strSql = "select feesort ,FeeSortID from dbo.ItemFetchFeeSort order by feesort"
        With combFY
            basedata = SqlHelper.ExecuteDataset(SQLCON, CommandType.Text, strSql).Tables(0)
            If basedata.Rows.Count > 0 Then
                ReDim idSelqf(basedata.Rows.Count)
                Dim i As Integer
                For i = 0 To basedata.Rows.Count - 1
                    .Items.Add(basedata.Rows(i)(0))
                    idSelqf(i) = basedata.Rows(i)(1)
                Next
                .SelectedIndex = 0
            End If
        End With
    End Sub

    Private Sub btnSel4_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSel4.CheckedChanged
        Me.combQD.Enabled = Not btnSel4.Checked
        Me.combFY.Enabled = Not btnSel4.Checked
        Me.combDJ.Enabled = btnSel4.Checked
        Me.ckbTYpe.Enabled = Not btnSel4.Checked
        Dim basedata As DataTable
        Dim strSql As String
        strSql = "select PriceCode+ Name as name,PriceID from ProjPrice order by PriceCode"
        With combDJ
            basedata = SqlHelper.ExecuteDataset(SQLCON, CommandType.Text, strSql).Tables(0)
            ' Unlike the other two lists, this one is cleared and queried again on every check or
            ' uncheck, so idSeldj is rebuilt to match.
            .Items.Clear()
            If basedata.Rows.Count > 0 Then
                ReDim idSeldj(basedata.Rows.Count)
                Dim i As Integer
                For i = 0 To basedata.Rows.Count - 1
                    .Items.Add(basedata.Rows(i)(0))
                    idSeldj(i) = basedata.Rows(i)(1)
                Next
                .SelectedIndex = 0
            End If
        End With
    End Sub

    Private Sub rbtnType_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnType.CheckedChanged
        Me.combQD.Enabled = Not rbtnType.Checked
        Me.combFY.Enabled = Not rbtnType.Checked
        Me.combDJ.Enabled = Not rbtnType.Checked
        Me.ckbTYpe.Enabled = rbtnType.Checked
    End Sub

    ''' <summary>
    ''' Each mode except mode 0 needs a selection in its control; without one the method exits
    ''' before Hide, so the form stays up for a retry.
    ''' </summary>
    Private Sub btnConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfig.Click
        If btnSel1.Checked = True Then
            lX = 0
        ElseIf btnSel2.Checked = True Then
            If combQD.SelectedIndex >= 0 Then
                lX = 1
                iD = idSelqd(combQD.SelectedIndex)
            Else
                Exit Sub
            End If
        ElseIf btnSel3.Checked = True Then
            If combFY.SelectedIndex >= 0 Then
                lX = 2
                iD = idSelqf(combFY.SelectedIndex)
            Else
                Exit Sub
            End If
        ElseIf btnSel4.Checked = True Then
            If combDJ.SelectedIndex >= 0 Then
                lX = 3
                iD = idSeldj(combDJ.SelectedIndex)
            Else
                Exit Sub
            End If
        ElseIf rbtnType.Checked Then
            If ckbTYpe.SelectedIndex >= 0 Then
                lX = 4
                ' The first entry maps to iD 1 and any other entry maps to iD 2; for example,
                ' SelectedIndex 3 still gives 2.
                If ckbTYpe.SelectedIndex = 0 Then
                    iD = 1
                Else
                    iD = 2
                End If
            Else
                Exit Sub
            End If
        End If
        ' Hide keeps the instance alive, so the caller can still read lX and iD; if no radio
        ' button is checked, both fields keep their earlier values.
        Me.Hide()

    End Sub

    Private Sub frmTableSortSel_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub GroupBox2_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupBox2.Enter

    End Sub
End Class
