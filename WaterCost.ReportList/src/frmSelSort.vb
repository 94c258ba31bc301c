' Lets the user pick one projtablesort row whose IsFixture equals isFix. The combo shows each
' sortname, and idSelqd holds the matching sortid at the same index. Confirming copies that id
' into iD. SQLCON and isFix must be set before the form loads.
Imports WaterCost.Win.AgMessageBox
Public Class frmSelSort
    Inherits System.Windows.Forms.Form
    Public iD As Integer
    Public SQLCON As SqlClient.SqlConnection
    Public idSelqd() As Integer
    Public isFix As Integer


    Private Sub btnConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfig.Click
        ' If nothing is selected, for example because no rows were loaded, iD keeps its previous
        ' value.
        If combQD.SelectedIndex >= 0 Then iD = idSelqd(combQD.SelectedIndex)
    End Sub

    Private Sub frmSelSort_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strSQL As String = "Select sortname,sortid from projtablesort where IsFixture={0}  order by smallorder"
        Dim dt As DataTable
        Dim r As Integer
        strSQL = String.Format(strSQL, isFix)
        dt = [Module].SqlHelper.ExecuteDataset(Me.SQLCON, CommandType.Text, strSQL).Tables(0)
        If dt.Rows.Count > 0 Then
            ReDim idSelqd(dt.Rows.Count)
            With combQD
                For r = 0 To dt.Rows.Count - 1
                    .Items.Add(dt.Rows(r).Item(0))
                    ' Slot r of idSelqd pairs with combo item r, which btnConfig relies on.
                    idSelqd(r) = CInt(dt.Rows(r).Item(1))
                Next
                .SelectedIndex = 0
            End With
        End If

    End Sub
End Class
