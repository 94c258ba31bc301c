''' <summary>
''' Material list filter of ReportPriceMaterialNew. Lx is its bit set: 2 main materials, 4 supplied
''' by the owner, 16 materials used in details, else all; 8 adds the limit-price column.
''' </summary>
Public Class frmReportMaterial
    Inherits WaterCost.Win.InheritsForms
    Friend WithEvents rdoAll As New RadioButton With {.Text = "全部材料", .Location = New Point(24, 16), .AutoSize = True, .Checked = True}
    Friend WithEvents rdoMain As New RadioButton With {.Text = "主材", .Location = New Point(24, 40), .AutoSize = True}
    Friend WithEvents rdoGive As New RadioButton With {.Text = "甲供材料", .Location = New Point(24, 64), .AutoSize = True}
    Friend WithEvents rdoUsed As New RadioButton With {.Text = "定额中用到的材料", .Location = New Point(24, 88), .AutoSize = True}
    Friend WithEvents chkLimit As New CheckBox With {.Text = "显示限价", .Location = New Point(24, 120), .AutoSize = True}
    Friend WithEvents btnOK As New Button With {.Text = "确定(&O)", .Location = New Point(150, 150), .DialogResult = DialogResult.OK}
    ''' <summary>
    ''' Holds the bit set read back through Lx. The Lx setter and the OK click are the only places
    ''' that write it.
    ''' </summary>
    Private _Lx As Integer

    Public Sub New()
        Me.Text = "材料单价计算表设置"
        Me.ClientSize = New Size(250, 185)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Controls.AddRange(New Control() {rdoAll, rdoMain, rdoGive, rdoUsed, chkLimit, btnOK})
        ' Enter presses btnOK. Its DialogResult of OK closes the dialog after the click handler
        ' has stored the choice.
        Me.AcceptButton = btnOK
    End Sub

    Public Property Lx() As Integer
        Get
            Return _Lx
        End Get
        Set(ByVal Value As Integer)
            _Lx = Value
            ' Main materials win over owner-supplied, and owner-supplied wins over used. For
            ' example, Value 6 (2 Or 4) checks only rdoMain.
            rdoMain.Checked = (Value And 2) = 2
            rdoGive.Checked = Not rdoMain.Checked And (Value And 4) = 4
            rdoUsed.Checked = Not rdoMain.Checked And Not rdoGive.Checked And (Value And 16) = 16
            ' rdoAll is checked only when none of bits 2, 4 or 16 is set.
            rdoAll.Checked = Not (rdoMain.Checked Or rdoGive.Checked Or rdoUsed.Checked)
            chkLimit.Checked = (Value And 8) = 8
        End Set
    End Property

    ' Only OK writes the choice back; closing otherwise keeps the caller's value.
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        ' Joins the chosen radio bit with the limit bit. For example, rdoGive with chkLimit gives
        ' 4 Or 8 = 12, and rdoAll without the limit gives 0.
        _Lx = IIf(rdoMain.Checked, 2, IIf(rdoGive.Checked, 4, IIf(rdoUsed.Checked, 16, 0))) Or IIf(chkLimit.Checked, 8, 0)
    End Sub
End Class
