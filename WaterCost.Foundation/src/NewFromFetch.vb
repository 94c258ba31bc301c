' Shows a dialog that takes a name and an optional source fee sort. On load, the combo box is
' filled from the rows of a FetchFeeSort built on the object given to the constructor: the first
' column becomes the id and the second the shown name. OK stores the chosen id, or -1 when nothing
' is picked, and closes the dialog with an OK result. Callers read FromFeeSortId only after that
' result.
Option Strict On
Option Explicit On 
Imports WaterCost.[Module]
Imports WaterCost.Win


Public Class NewFromFetch
    Inherits InheritsForms
    Private _RationSort As Object

    Public Sub New(ByVal rationSort As Object)
        MyBase.New()
        Me.InitializeComponent()
        _RationSort = rationSort
    End Sub

    ''' <summary>
    ''' Stays 0 until OK succeeds, and -1 means no source was chosen.
    ''' </summary>
    Public ReadOnly Property FromFeeSortId() As Integer
        Get
            Return _fromid
        End Get
    End Property

 
    Private Sub NewFromFetch_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' 设置主题
        If Setting.UITheme = Win.UIConfig.UIThemeEnum.Office2003 Then
            Me.BackColor = Color.WhiteSmoke
        Else
            Me.BackColor = SystemColors.Control
        End If

        ComboBoxFrom.Items.Clear()

        Dim sort As New FetchFeeSort(_RationSort)
        Dim dr As DataRow
        For Each dr In sort.MouduleTable.Rows
            ComboBoxFrom.Items.Add(New CFetchFeeSort(dr(0), Convert.ToString(dr(1))))
        Next
    End Sub

    ''' <summary>
    ''' Each combo box entry shows its name through ToString but keeps the row's id.
    ''' </summary>
    Private Class CFetchFeeSort
        Private _id As Object, _name As String

        Public Sub New(ByVal id As Object, ByVal name As String)
            Me._id = id
            Me._name = name
        End Sub

        Public ReadOnly Property Id() As Object
            Get
                Return Me._id
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Me._name
        End Function
    End Class

    Private Sub ButtonClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonClear.Click
        Me.ComboBoxFrom.SelectedItem = Nothing
    End Sub

    Private Sub TextBoxName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxName.TextChanged
        Me.ButtonOk.Enabled = Me.TextBoxName.Text.Length > 0
    End Sub
    Private _fromid As Integer
    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        ' TextChanged enables OK for any non-empty text, so a name of only spaces gets here and is
        ' ignored without closing.
        If Me.TextBoxName.Text.Trim.Length = 0 Then
            Exit Sub
        End If
        If Me.ComboBoxFrom.SelectedItem Is Nothing Then
            _fromid = -1
        Else
            ' The id must convert to Int32, or Convert.ToInt32 throws.
            _fromid = Convert.ToInt32(CType(Me.ComboBoxFrom.SelectedItem, CFetchFeeSort).Id)
        End If
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

End Class
