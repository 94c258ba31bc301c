' Lets the user pick and order the fee columns for a subentry summary report. loadData fills the
' checked list with fee names read through the connection sql, and ticks those named in strSetup,
' a comma-led list such as ",人工费,材料费". The up and down buttons reorder entries, and each entry
' keeps its tick when it moves. Confirming writes the ticked names back into strSetup in list
' order and closes the form. Cancelling closes it without rebuilding strSetup.
Imports System.Data.SqlClient
Imports WaterCost.[Module]
Public Class frmReportSubentrySum
    Inherits WaterCost.Win.InheritsForms
    Public sql As SqlConnection
    Public strSetup As String
    Public intLx As Integer

    Public Function loadData()
        Dim dsCurrent As DataTable
        Dim strhql As String
        ' Reads only visible fee items whose sort id appears in projprice, in treecode order, so
        ' the list starts in tree order.
        strhql = " select distinct treecode, name,calbase from ItemFetchFee " & _
                "   where isShow=1 and feesortid in(select distinct feesortid from projprice )  order by treecode "
        dsCurrent = SqlHelper.ExecuteDataset(sql, CommandType.Text, strhql).Tables(0)

        Dim i, j As Int32
        Dim b As Boolean
        Dim r As DataRow

        ' With no saved setup, a fixed default column list is used, so the common fee names start
        ' ticked.
        If strSetup Is Nothing OrElse strSetup = "" Then
            If intLx = 1 Then
                strSetup = ",人工费,材料费,机械使用费,一类费,二类费,三类费,其他直接费,现场经费,间接费,企业利润,利润,税金,合计"
            Else
                strSetup = ",人工费,材料费,机械使用费,一类费,二类费,三类费,其他直接费,现场经费,间接费,企业利润,利润,税金,合计"
            End If
        End If

        ' Because strSetup begins with a comma, element 0 of the split is empty, so matching below
        ' starts at index 1.
        Dim ts() As String = strSetup.Split(",")

        With chkLst
            For Each r In dsCurrent.Rows
                b = False
                ' Names are compared after trimming, so rows that differ only by surrounding
                ' spaces appear once.
                For i = 0 To .Items.Count - 1 ''验证重复
                    If (Trim(CType(r("name"), String)) = Trim(.Items(i))) Then b = True : Exit For
                Next
                If Not b Then
                    .Items.Add(r("Name"))
                    For j = 1 To ts.Length - 1 ''选中已使用
                        If r("Name") = ts(j) Then .SetItemChecked(.Items.Count - 1, True)
                    Next
                    ' These sub-items are always ticked, even when strSetup omits them. Once they
                    ' are in the list, a later row with the same name is skipped by the duplicate
                    ' check above.
                    If r("calbase") = "{机械使用费}" Then
                        .Items.Add("一类费")
                        .SetItemChecked(.Items.Count - 1, True)
                        .Items.Add("二类费")
                        .SetItemChecked(.Items.Count - 1, True)
                        .Items.Add("三类费")
                        .SetItemChecked(.Items.Count - 1, True)
                    ElseIf r("calbase") = "{材料费}" Then
                        .Items.Add("主要材料")
                        .SetItemChecked(.Items.Count - 1, True)
                        .Items.Add("甲供材料")
                        .SetItemChecked(.Items.Count - 1, True)
                    End If
                End If
            Next
        End With
    End Function

    Private Sub btnConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfig.Click
        Dim i As Int32
        With chkLst
            ' The string is rebuilt from scratch, so its order follows the current list order. For
            ' example, ticked 材料费 then 人工费 gives ",材料费,人工费".
            strSetup = ""
            For i = 0 To .Items.Count - 1
                If .GetItemChecked(i) Then
                    strSetup = strSetup & "," & .Items(i)
                End If
            Next
        End With
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub frmReportSubentrySum_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub


    Private Sub chkLst_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLst.SelectedIndexChanged
        With chkLst
            ' The buttons are enabled by position: the first item can only move down and the last
            ' only up.
            If .SelectedIndex = 0 Then
                Me.ButtonDown.Enabled = True
                Me.ButtonUp.Enabled = False
            ElseIf .SelectedIndex = .Items.Count - 1 Then
                Me.ButtonDown.Enabled = False
                Me.ButtonUp.Enabled = True
            Else
                Me.ButtonDown.Enabled = True
                Me.ButtonUp.Enabled = True
            End If
        End With
    End Sub

    Private Sub ButtonUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonUp.Click
        Dim tmp1
        Dim tmp2
        Dim blnTmp1 As Boolean, blnTmp2 As Boolean
        With chkLst
            If .SelectedIndex > 0 Then
                tmp1 = .Items(.SelectedIndex)
                tmp2 = .Items(.SelectedIndex - 1)
                ' Both tick states are read before the texts are swapped, then set again, so each
                ' tick moves with its name.
                blnTmp1 = .GetItemChecked(.SelectedIndex)
                blnTmp2 = .GetItemChecked(.SelectedIndex - 1)
                .Items(.SelectedIndex) = tmp2
                .Items(.SelectedIndex - 1) = tmp1
                .SetItemChecked(.SelectedIndex - 1, blnTmp1)
                .SetItemChecked(.SelectedIndex, blnTmp2)
                ' Moving the selection raises SelectedIndexChanged, which refreshes which buttons
                ' are enabled.
                .SelectedIndex = .SelectedIndex - 1
            End If
        End With
    End Sub

    Private Sub ButtonDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDown.Click
        Dim tmp1
        Dim tmp2
        Dim blnTmp1 As Boolean, blnTmp2 As Boolean
        With chkLst
            ' This guard stops the last item from moving down and also covers the case where
            ' nothing is selected.
            If .SelectedIndex >= 0 AndAlso .SelectedIndex < .Items.Count - 1 Then
                tmp1 = .Items(.SelectedIndex)
                tmp2 = .Items(.SelectedIndex + 1)
                blnTmp1 = .GetItemChecked(.SelectedIndex)
                blnTmp2 = .GetItemChecked(.SelectedIndex + 1)
                .Items(.SelectedIndex) = tmp2
                .Items(.SelectedIndex + 1) = tmp1
                .SetItemChecked(.SelectedIndex + 1, blnTmp1)
                .SetItemChecked(.SelectedIndex, blnTmp2)
                .SelectedIndex = .SelectedIndex + 1
            End If
        End With
    End Sub
End Class
