' About dialog whose load handler writes the integer read from ADLL.U into LabelUserId, unless
' that value is zero.
Imports System.Windows.Forms


Public Class AboutFoundationDlg
    Inherits WaterCost.Win.InheritsForms

    Private Sub LinkLabelWeb_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Try
        Catch Outer As Exception
        End Try
    End Sub

    Private Sub AboutDlg_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim UserID As Integer = WaterCost.Module.ADLL.U
        ' A zero value returns early, so LabelUserId keeps the text set in the designer and
        ' nothing else on the form changes.
        If UserID = 0 Then
            Return
        End If
        Me.LabelUserId.Text = UserID.ToString

    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Try
        Catch Outer As Exception
        End Try
    End Sub
End Class
