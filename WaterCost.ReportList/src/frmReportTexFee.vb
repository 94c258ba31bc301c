' A dialog for choosing and ordering fee items. loadData reads the distinct visible fee items
' whose fee sort is used in projprice and fills the checked list with them. It ticks each name
' found in strSetup. The caller must set sql, and may set strSetup, before calling loadData.
' Confirm rewrites strSetup from the ticked names in their current list order and closes the
' dialog. Cancel closes it and leaves strSetup as it was. The up and down buttons move the
' selected name while keeping its tick.
Imports WaterCost.Module
Public Class frmReportTexFee

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化

    End Sub

    ''' <summary>
    ''' The connection used by loadData; the caller must assign it before loading.
    ''' </summary>
    Public sql As SqlClient.SqlConnection

    ''' <summary>
    ''' Comma-led list of ticked names, read by loadData and rewritten by Confirm; for example
    ''' ",利润,税金" splits into "", "利润" and "税金".
    ''' </summary>
    Public strSetup As String
    Public intLx As Integer
    Function loadData()

        Dim strSql As String
        Dim dt As New DataTable
        Dim bHas As Boolean

        strSql = " select distinct treecode, name,calbase from ItemFetchFee " & _
                "   where isShow=1 and feesortid in(select distinct feesortid from projprice ) " & _
                " order by treecode "
        dt = WaterCost.Module.SqlHelper.ExecuteDataset(sql, CommandType.Text, strSql).Tables(0)


        ' Names in this list start ticked. The leading comma matches the format btnConfig_Click
        ' writes. The default list is used only when the caller gave none.
        If String.IsNullOrEmpty(strSetup) Then strSetup = ",企业利润,利润,税金" '从现有基础资料里面提取的额外费用项目


        Dim str() As String
        str = strSetup.Split(",")


        With chkLst
            For Each dr As DataRow In dt.Rows

                bHas = False
                ' Names already in the list are skipped, so a second loadData keeps their order
                ' and ticks and only appends new names.
                For i As Integer = 0 To .Items.Count - 1 '修改后可能费用的数量变少了，要判断以前有，现在没有的情况
                    If Trim(dr("name")) = Trim(.Items(i)) Then
                        bHas = True
                        Exit For
                    End If
                Next

                If bHas = False Then
                    .Items.Add(dr("Name"))

                    ' Starts at 1 because element 0 is the empty piece before the leading comma;
                    ' names must match exactly.
                    For i1 As Integer = 1 To str.Length - 1
                        If dr("Name") = str(i1) Then
                            ' The item just added is the last one, so its index is Count - 1.
                            .SetItemChecked(.Items.Count - 1, True)
                        End If
                    Next

                End If

            Next


        End With
    End Function

    Private Sub btnConfig_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnConfig.Click
        Dim i As Integer

        With chkLst
            ' The result follows the list's current order, so any reordering is saved as well;
            ' with nothing ticked it becomes empty, and the next loadData falls back to the
            ' default list.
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

    Private Sub chkLst_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkLst.SelectedIndexChanged
        With chkLst
            ' Up is disabled on the first row and Down on the last; every other row enables both.
            If .SelectedIndex = 0 Then
                ButtonDown.Enabled = True
                ButtonUp.Enabled = False
                Exit Sub
            End If

            If .SelectedIndex = .Items.Count - 1 Then
                ButtonDown.Enabled = False
                ButtonUp.Enabled = True
                Exit Sub
            End If

            ButtonDown.Enabled = True
            ButtonUp.Enabled = True
        End With
    End Sub

    Private Sub ButtonUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonUp.Click
        Dim str, stru As Object
        Dim bl, blu As Boolean

        With chkLst
            If .SelectedIndex > 0 Then
                str = .Items(.SelectedIndex)
                stru = .Items(.SelectedIndex - 1)
                ' Both tick states are read before the swap and then set again on the swapped
                ' rows, so each tick moves with its name.
                bl = .GetItemChecked(.SelectedIndex)
                blu = .GetItemChecked(.SelectedIndex - 1)
                .Items(.SelectedIndex) = stru
                .Items(.SelectedIndex - 1) = str
                .SetItemChecked(.SelectedIndex - 1, bl)
                .SetItemChecked(.SelectedIndex, blu)
                ' Moving the selection along with the item raises SelectedIndexChanged, which
                ' updates the buttons.
                .SelectedIndex = .SelectedIndex - 1
            End If
        End With
    End Sub

    Private Sub ButtonDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDown.Click
        Dim str, stru As Object
        Dim bl, blu As Boolean

        With chkLst
            ' Guards against having no selection and against the last row, which has no row below
            ' it.
            If .SelectedIndex >= 0 AndAlso .SelectedIndex < .Items.Count - 1 Then
                str = .Items(.SelectedIndex)
                stru = .Items(.SelectedIndex + 1)
                bl = .GetItemChecked(.SelectedIndex)
                blu = .GetItemChecked(.SelectedIndex + 1)
                .Items(.SelectedIndex) = stru
                .Items(.SelectedIndex + 1) = str
                .SetItemChecked(.SelectedIndex + 1, bl)
                .SetItemChecked(.SelectedIndex, blu)
                .SelectedIndex = .SelectedIndex + 1
            End If
        End With
    End Sub

End Class
