' Builds and edits a saved report setup text that names which fee items a subentry summary shows,
' in what order, plus a level option. loadData fills the checked list from the database and checks
' items named in strSetup, or in a default picked by intLx. The up and down buttons reorder items
' together with their checks. btnConfig writes the list back into strSetup in the same text form,
' while Cancel closes and leaves strSetup as loadData left it. sql, strSetup and intLx must be set
' before loadData runs.
Imports WaterCost.Win
Imports WaterCost.Module
Public Class frmReportSubentrySum
    Inherits WaterCost.Win.InheritsForms

    ''' <summary>
    ''' Open connection used by the single query in loadData.
    ''' </summary>
    Public sql As SqlClient.SqlConnection
    ''' <summary>
    ''' Setup text shaped like ",nameA,nameB#flag,number". Before '#' is a comma-led list of checked
    ''' names; after '#' is the last-level flag and the spinner value.
    ''' </summary>
    Public strSetup As String
    ''' <summary>
    ''' Report kind: 10 and 100 change the defaults and the extra items; 10 also hides the level
    ''' controls.
    ''' </summary>
    Public intLx As Int32

    Public Function loadData()
        If intLx = 10 Then
            CkbShowLastLevel.Visible = False
            NUpDown.Visible = False
            Label3.Visible = False
            Label2.Visible = False
        End If
        Dim strSql As String
        ' Only fee items that are shown and whose fee sort has a project price, ordered by tree
        ' code, so list order follows the tree.
        strSql = " select distinct treecode, name,calbase from ItemFetchFee " & _
                 "   where isShow=1 and feesortid in(select distinct feesortid from projprice ) " & _
                 " order by treecode "
        Dim Tbl As DataTable

        Tbl = SqlHelper.ExecuteDataset(sql, CommandType.Text, strSql).Tables(0)

        Dim arr(), arr1(), arr2() As String
        Dim ret As Boolean
        Dim row As DataRow
        Dim i, j As Integer
        ' An empty or missing setup falls back to a default name list; kind 1 and any kind other
        ' than 10 or 100 get the same list.
        If strSetup Is Nothing OrElse strSetup = "" Then
            If intLx = 1 Then           '独立费
                strSetup = ",人工费,材料费,机械使用费,一类费,二类费,三类费,其他直接费,现场经费,间接费,企业利润,利润,税金,合计"
            ElseIf intLx = 10 Then          '费差
                strSetup = ",其他直接费,现场经费,间接费,企业利润,利润,税金"
            ElseIf intLx = 100 Then             '模板
                strSetup = ",直接工程费,直接费,人工费,材料费,机械使用费,其他直接费,现场经费,间接费,企业利润,利润,税金"
            Else
                strSetup = ",人工费,材料费,机械使用费,一类费,二类费,三类费,其他直接费,现场经费,间接费,企业利润,利润,税金,合计"
            End If
        End If
        ' For ",A,B#0,3", arr is {",A,B", "0,3"} and arr1 is {"", "A", "B"}, so the empty first
        ' entry is skipped by starting j at 1.
        arr = strSetup.Split("#")
        arr1 = arr(0).Split(",")
        With chkLst
            For Each row In Tbl.Rows
                ret = False

                ' Names are compared after trimming, so a repeated name from the query is added
                ' only once.
                For i = 0 To .Items.Count - 1     '检查是否已添加到列表
                    If Trim(row("name")) = Trim(.Items(i)) Then
                        ret = True
                        Exit For
                    End If
                Next
                If ret = False Then
                    .Items.Add(row("Name"))

                    For j = 1 To arr1.Length - 1
                        If row("Name") = arr1(j) Then
                            .SetItemChecked(.Items.Count - 1, True)
                        End If
                    Next
                    ' A row whose calculation base is the machine-use or material placeholder gets
                    ' fixed sub-items added after it, always checked whatever the setup says.
                    If intLx <> 10 And intLx <> 100 Then
                        If row("calbase") = "{机械使用费}" Then
                            .Items.Add("一类费")
                            .SetItemChecked(.Items.Count - 1, True)
                            .Items.Add("二类费")
                            .SetItemChecked(.Items.Count - 1, True)
                            .Items.Add("三类费")
                            .SetItemChecked(.Items.Count - 1, True)
                        ElseIf row("calbase") = "{材料费}" Then
                            .Items.Add("主要材料")
                            .SetItemChecked(.Items.Count - 1, True)
                            .Items.Add("甲供材料")
                            .SetItemChecked(.Items.Count - 1, True)
                        End If
                    End If
                End If
            Next
        End With
        ' The level part is optional; with "#0,3" the spinner shows 3 and the checkbox stays
        ' unchecked, and only a flag of 1 checks it.
        If arr.Length >= 2 Then
            arr2 = arr(1).Split(",")
            NUpDown.Value = CInt(arr2(1))
            If CInt(arr2(0)) = 1 Then
                CkbShowLastLevel.Checked = True
            End If
        End If
    End Function

    Private Sub btnConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfig.Click
        Dim i As Int32
        With chkLst
            ' Rebuilt in on-screen order, so the order set with the up and down buttons becomes
            ' the saved order.
            strSetup = ""
            For i = 0 To .Items.Count - 1
                If .GetItemChecked(i) Then
                    strSetup = strSetup & "," & .Items(i)
                End If
            Next
        End With
        ' When last level is chosen the spinner value is not kept and 100 is written instead.
        If CkbShowLastLevel.Checked Then
            strSetup += "#1,100"
        Else
            strSetup += "#0," & NUpDown.Value.ToString
        End If
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()

    End Sub

    Private Sub frmReportSubentrySum_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub chkLst_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLst.SelectedIndexChanged
        With chkLst
            ' With no selection (-1) both buttons are enabled; the click handlers check the index
            ' themselves.
            If .SelectedIndex = 0 Then
                ButtonDown.Enabled = True
                ButtonUp.Enabled = False
            ElseIf .SelectedIndex = .Items.Count - 1 Then
                ButtonDown.Enabled = False
                ButtonUp.Enabled = True
            Else
                ButtonDown.Enabled = True
                ButtonUp.Enabled = True
            End If
        End With
    End Sub

    Private Sub ButtonUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonUp.Click
        With chkLst
            ' Both check states are read before the swap so each can be put back on the item at
            ' its new place; moving the selection keeps the moved item selected.
            If .SelectedIndex > 0 Then
                Dim itemValue, itemValueUp As Object
                itemValue = .Items(.SelectedIndex)
                itemValueUp = .Items(.SelectedIndex - 1)
                Dim ck, ckup As Boolean
                ck = .GetItemChecked(.SelectedIndex)
                ckup = .GetItemChecked(.SelectedIndex - 1)
                .Items(.SelectedIndex) = itemValueUp
                .Items(.SelectedIndex - 1) = itemValue
                .SetItemChecked(.SelectedIndex - 1, ck)
                .SetItemChecked(.SelectedIndex, ckup)
                .SelectedIndex = .SelectedIndex - 1
            End If
        End With
    End Sub

    Private Sub ButtonDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDown.Click
        With chkLst
            ' The bounds test makes a click on the last item, or with nothing selected, do
            ' nothing.
            If .SelectedIndex >= 0 AndAlso .SelectedIndex < .Items.Count - 1 Then
                Dim itemValue, itemValueUp As Object
                itemValue = .Items(.SelectedIndex)
                itemValueUp = .Items(.SelectedIndex + 1)
                Dim ck, ckup As Boolean
                ck = .GetItemChecked(.SelectedIndex)
                ckup = .GetItemChecked(.SelectedIndex + 1)
                .Items(.SelectedIndex) = itemValueUp
                .Items(.SelectedIndex + 1) = itemValue
                .SetItemChecked(.SelectedIndex + 1, ck)
                .SetItemChecked(.SelectedIndex, ckup)
                .SelectedIndex = .SelectedIndex + 1
            End If
        End With
    End Sub
End Class
