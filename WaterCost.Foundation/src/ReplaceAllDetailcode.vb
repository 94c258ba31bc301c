' Dialog that replaces one detail code with another in FoundationRationDetail rows whose
' RATIONSORT is 83000. The user types the new code and ticks CheckNameUnit, which looks the code
' up in GljMachine and GljMaterial. A match sets isCheckOK and _UpdateGlj and locks the textbox.
' Unticking, or a failed lookup, clears the flag so OK does nothing.
Imports WaterCost.Module.SqlHelper
Imports System.Data.SqlClient
Imports MagicLocalLibrary
Imports System.Data

Public Class ReplaceAllDetailcode
    Inherits System.Windows.Forms.Form

    Private _conn As SqlConnection

    Public Sub New(ByVal SelectGlj As String)
        MyBase.New()

        'Windows 窗体设计器需要此调用。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化
        _SelectGlj = SelectGlj
        Me.TxtNeeded.Text = SelectGlj
    End Sub

    Private _SelectGlj As String
    Private _UpdateGlj As String
    ''' <summary>
    ''' Gate for BtnOK, set True only by a successful lookup in CheckNameUnit_CheckedChanged.
    ''' </summary>
    Private isCheckOK As Boolean = False

    Private Sub BtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        If isCheckOK = False Then
            Exit Sub
        End If
        ' String.Format puts 83000 into {0}; both codes are sent as parameters, and If() sends an
        ' empty string for a code that is Nothing.
        Dim strsql As String = "UPDATE dbo.FoundationRationDetail SET DETAILCODE =@UpdateGlj WHERE RATIONSORT ={0} AND detailcode=@SelectGlj"
        strsql = String.Format(strsql, 83000)
        ExecuteNonQuery([Module].FoundationConnstr.ConnStr, Data.CommandType.Text, strsql, _
            New SqlParameter("@UpdateGlj", If(_UpdateGlj, String.Empty)), _
            New SqlParameter("@SelectGlj", If(_SelectGlj, String.Empty)))
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub CheckNameUnit_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckNameUnit.CheckedChanged
        If Me.CheckNameUnit.Checked Then
            ' Machine rows are filtered by rationsort 83000 but material rows are not; TOP 1
            ' returns a single 'code-->name-->unit' string for the trimmed code.
            Dim sql As String = "select top 1 A.Show from (select GljCode, GljCode + '-->'+name  +'-->' + unit as Show from dbo.GljMachine where rationsort={0}union select GljCode, GljCode + '-->'+name  +'-->' + unit as Show from dbo.GljMaterial  ) A  where A.gljcode=@GljCode"
            sql = String.Format(sql, 83000) 'rationsort为材料

            Dim iresult As Object = ExecuteScalar([Module].FoundationConnstr.ConnStr, Data.CommandType.Text, sql, _
                New SqlParameter("@GljCode", Me.txtReplaced.Text.Trim))
            ' Locking the textbox keeps _UpdateGlj equal to the code previewed in lblShow until
            ' the box is unticked.
            If iresult IsNot Nothing AndAlso iresult IsNot DBNull.Value Then
                Me.lblShow.Text = String.Format("将【{0}】 替换为【{1}】", _SelectGlj, iresult)
                isCheckOK = True
                Me.txtReplaced.ReadOnly = True
                _UpdateGlj = txtReplaced.Text
            Else
                isCheckOK = False
                Me.txtReplaced.ReadOnly = False
            End If
        Else
            isCheckOK = False
            Me.txtReplaced.ReadOnly = False
        End If
    End Sub
End Class
