' Lets the user tick and order fee item names for a report. The names come from ItemFetchFee rows
' whose fee sort occurs in projprice. The caller sets sql, and may set strSetup, before calling
' loadData. loadData fills the checked list and ticks names found in strSetup. Up and Down move an
' item together with its tick. OK rewrites strSetup from the ticked items before closing, so the
' caller reads the choice back afterwards. Cancel closes and leaves strSetup as it was.
Imports System.Data.SqlClient
Imports WaterCost.Module
Imports WaterCost.Win.InheritsForms
Imports WaterCost.Module.sqlOperate
Imports WaterCost.Module.modGloble
Public Class frmReportTexFee2
    Inherits WaterCost.Win.InheritsForms
    Public sql As SqlConnection
    Public strSetup As String
    Public intLx As Integer

    Public Function loadData()
        Dim dt As DataTable
        Dim r As DataRow
        Dim mStr As String = " select distinct treecode, name,calbase from ItemFetchFee   " & _
                                " where isShow=1 and feesortid in(select distinct feesortid from projprice ) " & _
                                " order by treecode "
        ' Runs the query on the sql connection, so that connection must be set before loadData is
        ' called.
        dt = SqlHelper.ExecuteDataset(sql, CommandType.Text, mStr).Tables(0)

        Dim blnExist As Boolean
        ' A value set by the caller beforehand decides which items are ticked; the default list
        ' is used only when none was given.
        If String.IsNullOrEmpty(strSetup) Then strSetup = ",企业利润,利润,税金"
        ' Because the string starts with a comma, element 0 is empty. The default splits into an
        ' empty entry and three names, which is why the tick loop starts at 1.
        Dim ArrList() As String = strSetup.Split(",")    '有的选择列。

        Dim m As Integer
        With chkLst
            For Each r In dt.Rows
                blnExist = False
                ' The query is distinct over treecode, name and calbase, so one name can come back
                ' more than once. Names are compared trimmed, and only the first one in treecode
                ' order is kept.
                For m = 0 To .Items.Count - 1 '在已经显示出的列表中搜索 新的一条是否存在，存在 不添加，不存在 添加
                    If Trim(r("name")) = Trim(.Items(m)) Then
                        blnExist = True
                        Exit For
                    End If
                Next
                If blnExist = False Then '不同姓名的添加
                    .Items.Add(r.Item("Name"))
                    For m = 1 To ArrList.Length - 1     '循环所有选择过的项目。   'setup

                        ' Matches the untrimmed name exactly against each saved entry, unlike the
                        ' trimmed duplicate check above.
                        If r.Item("Name") = ArrList(m) Then
                            .SetItemChecked(.Items.Count - 1, True)
                        End If

                    Next
                End If
            Next

        End With
    End Function
    Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Builds ",name,name" in the current list order, the format loadData splits.
    ''' </summary>
    Private Sub btnConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfig.Click
        Dim i As Integer
        With chkLst
            ' Starting from empty drops items that are no longer ticked. If nothing is ticked,
            ' strSetup ends up empty, and the next loadData falls back to the default list.
            strSetup = ""
            For i = 0 To .Items.Count - 1
                If .GetItemChecked(i) Then
                    strSetup = strSetup & "," & .Items(i)
                End If
            Next
        End With
        strSetup = strSetup
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub frmReportSubentrySum_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

#Region "控件的激活关系"
    Private Sub chkLst_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLst.SelectedIndexChanged
        With chkLst
            ' Up is disabled on the first item and Down on the last. With a single item, Down
            ' stays enabled, but its click handler's bounds check blocks the move.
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
            If .SelectedIndex > 0 Then
                Dim o1, o2 As Object
                Dim o3, o4 As Boolean
                o1 = .Items(.SelectedIndex)
                o2 = .Items(.SelectedIndex - 1)
                o3 = .GetItemChecked(.SelectedIndex)
                o4 = .GetItemChecked(.SelectedIndex - 1)
                ' Swaps the two entries, then puts each tick state back on the swapped position so
                ' every tick stays with its name.
                .Items(.SelectedIndex) = o2
                .Items(.SelectedIndex - 1) = o1
                .SetItemChecked(.SelectedIndex - 1, o3)
                .SetItemChecked(.SelectedIndex, o4)
                ' Moving the selection follows the item and raises SelectedIndexChanged, which
                ' updates the button states.
                .SelectedIndex = .SelectedIndex - 1
            End If
        End With
    End Sub

    Private Sub ButtonDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDown.Click
        With chkLst
            If .SelectedIndex >= 0 AndAlso .SelectedIndex < .Items.Count - 1 Then
                Dim o1, o2 As Object
                Dim o3, o4 As Boolean
                o1 = .Items(.SelectedIndex)
                o2 = .Items(.SelectedIndex + 1)
                o3 = .GetItemChecked(.SelectedIndex)
                o4 = .GetItemChecked(.SelectedIndex + 1)
                .Items(.SelectedIndex) = o2
                .Items(.SelectedIndex + 1) = o1
                .SetItemChecked(.SelectedIndex + 1, o3)
                .SetItemChecked(.SelectedIndex, o4)
                .SelectedIndex = .SelectedIndex + 1
            End If
        End With
    End Sub

#End Region

End Class
