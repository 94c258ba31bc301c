Imports WaterCost.Module
Imports WaterCost.Win

''' <summary>
''' A new bill list: code, name, which extra price columns it carries and its sort type. A list of
''' a special type (total investment, contingency, the road formula summary) can exist only once,
''' so types already present are not offered.
''' </summary>
Public Class NewListDlg
    Inherits WaterCost.Win.InheritsForms

    ''' <summary>
    ''' 建安工程 is always first and preselected. Types 1 and 2 are offered only while the list has
    ''' none, and type 10 only when m_ItemType_ADll is 4 and none exists yet.
    ''' </summary>
    Public Sub New(ByVal list As ProjTable)
        MyBase.New()
        InitializeComponent()
        CboxSortType.Items.Add(New CSortType("建安工程", 0))
        If Not list.IShaveSpecialType(1) Then CboxSortType.Items.Add(New CSortType("工程总投资", 1))
        If Not list.IShaveSpecialType(2) Then CboxSortType.Items.Add(New CSortType("预备费", 2))
        If ItemProperty.m_ItemType_ADll = 4 AndAlso Not list.IShaveSpecialType(10) Then CboxSortType.Items.Add(New CSortType("公式汇总", 10))
        CboxSortType.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' A blank or all-space name is refused and the dialog stays open; the code may be empty. The
    ''' trimmed texts are written back into the boxes, so whatever reads them after OK gets trimmed
    ''' values. Enter also runs this, since this button is the AcceptButton.
    ''' </summary>
    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOk.Click
        If TextBoxName.Text.Trim.Length = 0 Then
            MessageBox.Show("请输入清单名称！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            TextBoxName.Focus()
            Return
        End If
        TextBoxName.Text = TextBoxName.Text.Trim
        TextBoxCode.Text = TextBoxCode.Text.Trim
        DialogResult = DialogResult.OK
    End Sub

    Friend WithEvents TextBoxCode As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxName As System.Windows.Forms.TextBox
    Friend WithEvents CboxSortType As System.Windows.Forms.ComboBox
    Friend WithEvents CheckBoxIsFixture As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxDrive As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxOther As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.TextBoxCode = New System.Windows.Forms.TextBox
        Me.TextBoxName = New System.Windows.Forms.TextBox
        Me.CboxSortType = New System.Windows.Forms.ComboBox
        Me.CheckBoxIsFixture = New System.Windows.Forms.CheckBox
        Me.CheckBoxDrive = New System.Windows.Forms.CheckBox
        Me.CheckBoxOther = New System.Windows.Forms.CheckBox
        Me.ButtonOk = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        Dim captions() As String = {"编号", "名称", "类型"}
        Dim boxes() As System.Windows.Forms.Control = {Me.TextBoxCode, Me.TextBoxName, Me.CboxSortType}
        For i As Integer = 0 To 2
            Dim label As New System.Windows.Forms.Label
            label.SetBounds(12, 17 + i * 30, 50, 16)
            label.Text = captions(i)
            boxes(i).SetBounds(66, 14 + i * 30, 240, 21)
            boxes(i).TabIndex = i
            Me.Controls.Add(label)
        Next
        Me.TextBoxCode.MaxLength = 50
        Me.TextBoxName.MaxLength = 120
        Me.CboxSortType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CheckBoxIsFixture.SetBounds(66, 104, 80, 20)
        Me.CheckBoxIsFixture.TabIndex = 3
        Me.CheckBoxIsFixture.Text = "设备费"
        Me.CheckBoxDrive.SetBounds(146, 104, 80, 20)
        Me.CheckBoxDrive.TabIndex = 4
        Me.CheckBoxDrive.Text = "运杂费"
        Me.CheckBoxOther.SetBounds(226, 104, 80, 20)
        Me.CheckBoxOther.TabIndex = 5
        Me.CheckBoxOther.Text = "其他费"
        Me.ButtonOk.SetBounds(150, 138, 75, 25)
        Me.ButtonOk.TabIndex = 6
        Me.ButtonOk.Text = "确定(&O)"
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.SetBounds(231, 138, 75, 25)
        Me.ButtonCancel.TabIndex = 7
        Me.ButtonCancel.Text = "取消(&C)"
        Me.AcceptButton = Me.ButtonOk
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(320, 174)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.TextBoxCode, Me.TextBoxName, Me.CboxSortType, Me.CheckBoxIsFixture, _
            Me.CheckBoxDrive, Me.CheckBoxOther, Me.ButtonOk, Me.ButtonCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NewListDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "新建清单"
        Me.ResumeLayout(False)
    End Sub
End Class
