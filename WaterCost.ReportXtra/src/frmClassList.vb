''' <summary>
''' Form that shows the IsShowAllFee flag in chkLimit when it loads, and copies the checkbox state
''' back into the flag when btnConfig is clicked. Callers can set or read the flag through
''' _IsShowAllFee. The button does not close the form.
''' </summary>
Public Class frmClassList
    Inherits WaterCost.Win.InheritsForms
    Private IsShowAllFee As Boolean

    Private Sub frmReportMaterial_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If IsShowAllFee Then
            chkLimit.Checked = True
        Else
            chkLimit.Checked = False
        End If
    End Sub

    Public Property _IsShowAllFee() As Boolean
        Get
            Return IsShowAllFee
        End Get
        Set(ByVal Value As Boolean)
            IsShowAllFee = Value
        End Set
    End Property
    Private Sub btnConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfig.Click
        If chkLimit.Checked Then
            IsShowAllFee = True
        Else
            IsShowAllFee = False
        End If
    End Sub

End Class
