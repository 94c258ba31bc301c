' Lets the user pick and order material formula items and set a price flag, both carried in
' strSetup as "name,name#flag". The caller sets sql and strSetup and then calls loadData. loadData
' fills chkLst with the item names from the database and ticks the ones named before '#'. It also
' sets CheckBox1 from the flag after '#'. The up and down buttons reorder the list. btnConfig
' writes the ticked names, in their shown order, back into strSetup and closes the form.
Imports WaterCost.Module
Imports WaterCost.Win

Public Class frmReportMaterialfomula
    Inherits InheritsForms
    Public sql As SqlClient.SqlConnection
    ''' <summary>
    ''' Holds the setup string both on the way in and on the way out, and must not be Nothing when
    ''' loadData runs.
    ''' </summary>
    Public strSetup As String

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Function loadData()
        Dim sqlstr As String
        Dim bIn As Boolean
        Dim dtss As DataTable
        ' Rows come in ItemID order, so the first row carrying a name decides where that name sits
        ' in the list.
        sqlstr = "    select itemname, ItemID from dbo.PriceMaterialCalFormula order by ItemID"

        dtss = SqlHelper.ExecuteDataset(sql, CommandType.Text, sqlstr).Tables(0)
        Dim dr As DataRow

        Dim items As String()
        ' For example, "A,B#1" gives strItemID {"A","B"} and bPrice "1". Without a '#', bPrice
        ' stays "0".
        items = strSetup.Split("#")
        Dim strItemID() As String
        Dim bPrice As String = "0"
        strItemID = items(0).Split(",")
        If items.Length = 2 Then
            bPrice = items(1)
        End If
        ' Any flag other than "0" ticks the box.
        If bPrice = "0" Then
            Me.CheckBox1.Checked = False
        Else
            Me.CheckBox1.Checked = True
        End If
        With Me.chkLst

            For Each dr In dtss.Rows
                bIn = False
                ' Names are compared trimmed, so a name is skipped if it is already in the list,
                ' whether added by an earlier row or by an earlier call.
                For i As Integer = 0 To .Items.Count - 1
                    If Trim(dr("itemname")) = Trim(.Items(i)) Then
                        bIn = True
                        Exit For
                    End If
                Next
                If Not bIn Then
                    .Items.Add(dr("itemname"))
                    For j As Integer = 0 To strItemID.Length - 1
                        ' This test uses the untrimmed name.
                        If dr("itemname") = strItemID(j) Then
                            .SetItemChecked(.Items.Count - 1, True)
                        End If
                    Next
                End If
            Next
        End With
        ' The result is only the filled list and checkbox.
        Return Nothing

    End Function


    Private Sub btnConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfig.Click
        Dim i As Integer
        With Me.chkLst

            ' The string is rebuilt from scratch, so moving items up or down changes the saved
            ' order.
            strSetup = ""
            For i = 0 To .Items.Count - 1
                If .GetItemChecked(i) Then
                    strSetup = strSetup & "," & .Items(i)

                End If
            Next
            Dim bp As String = "0"
            If Me.CheckBox1.Checked = False Then
                bp = "0"
            Else
                bp = "1"
            End If
            ' For example, ticked A and C with the box ticked give ",A,C#1", which becomes
            ' "A,C#1". With nothing ticked the result is "#0".
            strSetup = strSetup + "#" + bp
            If strSetup.StartsWith(",") Then strSetup = strSetup.Remove(0, 1)
        End With
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' strSetup is left untouched, so the caller still sees the value it passed in.
        Me.Close()
    End Sub

    Private Sub frmReportSubentrySum_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub


    Private Sub chkLst_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLst.SelectedIndexChanged
        With Me.chkLst
            ' With no selection (-1), the else branch enables both buttons, and the click handlers
            ' guard the bounds.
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

        Dim temp As Object
        Dim item2 As Object

        With Me.chkLst

            If .SelectedIndex > 0 Then
                temp = .Items(.SelectedIndex)
                item2 = .Items(.SelectedIndex - 1)
                ' Both marks are read before the swap overwrites the items.
                Dim chkUp As Boolean = .GetItemChecked(.SelectedIndex)
                Dim chkOther As Boolean = .GetItemChecked(.SelectedIndex - 1)
                .Items(.SelectedIndex) = item2
                .Items(.SelectedIndex - 1) = temp
                ' The marks are set after the swap, so each item keeps its own mark whether the list
                ' holds marks by position (.NET) or by item (Mono).
                .SetItemChecked(.SelectedIndex, chkOther)
                .SetItemChecked(.SelectedIndex - 1, chkUp)
                ' The selection follows the moved item, which raises SelectedIndexChanged and
                ' updates the buttons.
                .SelectedIndex = .SelectedIndex - 1
            End If

        End With
    End Sub

    Private Sub ButtonDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDown.Click

        Dim temp As Object
        Dim item2 As Object

        With Me.chkLst

            ' This guard stops a move past the end, even if the Down button was left enabled for a
            ' one-item list.
            If .SelectedIndex >= 0 AndAlso .SelectedIndex < .Items.Count - 1 Then
                temp = .Items(.SelectedIndex)
                item2 = .Items(.SelectedIndex + 1)
                Dim chkDown As Boolean = .GetItemChecked(.SelectedIndex)
                Dim chkOther As Boolean = .GetItemChecked(.SelectedIndex + 1)
                .Items(.SelectedIndex) = item2
                .Items(.SelectedIndex + 1) = temp
                .SetItemChecked(.SelectedIndex, chkOther)
                .SetItemChecked(.SelectedIndex + 1, chkDown)
                .SelectedIndex = .SelectedIndex + 1
            End If
        End With
    End Sub
End Class
