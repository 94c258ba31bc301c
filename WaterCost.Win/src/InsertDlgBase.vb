Namespace WaterCost.Win
    ''' <summary>
    ''' Base of the dialogs that add rows to a table class. A subclass puts VEditBox and VComboBox
    ''' controls on PanelMain (its labels go left of it) and gives RowTable. SaveAdd takes a new
    ''' row from RowTable.GetNextEmptyRow, fills column XRowIndex of it from each control, checks
    ''' it and adds it to RowTable.MouduleTable, which writes it. With CheckBoxAdd ticked the
    ''' dialog stays open for the next row; otherwise it closes with OK.
    ''' </summary>
    Public Class InsertDlgBase
        Inherits InheritsForms

        Private LabelDescription As Label
        Protected PanelMain As Panel
        Protected CheckBoxAdd As CheckBox
        Protected WithEvents SaveAdd As Button
        Protected WithEvents Cancel As Button
        Private m_Tip As New ToolTip
        Private m_NewRow As DataRow

        Public Sub New()
            LabelDescription = New Label
            PanelMain = New Panel
            CheckBoxAdd = New CheckBox
            SaveAdd = New Button
            Cancel = New Button
            SuspendLayout()
            LabelDescription.SetBounds(10, 6, 386, 26)
            LabelDescription.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            PanelMain.SetBounds(104, 34, 292, 200)
            PanelMain.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            PanelMain.TabIndex = 0
            CheckBoxAdd.SetBounds(10, 242, 120, 24)
            CheckBoxAdd.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
            CheckBoxAdd.Text = "连续添加"
            CheckBoxAdd.Checked = True
            CheckBoxAdd.TabIndex = 1
            SaveAdd.SetBounds(236, 242, 75, 25)
            SaveAdd.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            SaveAdd.Text = "保存(&S)"
            SaveAdd.TabIndex = 2
            Cancel.SetBounds(321, 242, 75, 25)
            Cancel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            Cancel.Text = "关闭(&C)"
            Cancel.DialogResult = DialogResult.Cancel
            Cancel.TabIndex = 3
            Controls.AddRange(New Control() {LabelDescription, PanelMain, CheckBoxAdd, SaveAdd, Cancel})
            ClientSize = New Size(406, 275)
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterParent
            CancelButton = Cancel
            Text = "新增"
            ResumeLayout(False)
        End Sub

        ''' <summary>
        ''' The table the rows are added to.
        ''' </summary>
        Protected Overridable ReadOnly Property RowTable() As WaterCost.Module.TableBase
            Get
                Return Nothing
            End Get
        End Property

        Protected Overridable ReadOnly Property Description() As String
            Get
                Return ""
            End Get
        End Property

        ''' <summary>
        ''' Runs when the dialog loads, after the subclass's constructor.
        ''' </summary>
        Protected Overridable Sub SpecialInitial()
        End Sub

        ''' <summary>
        ''' False keeps the row from being made (checks on the controls' text).
        ''' </summary>
        Protected Overridable Function BeforeAdd() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' False keeps the filled row from being added (SetTip tells why).
        ''' </summary>
        Protected Overridable Function ValidateRow(ByVal row As DataRow) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' After the row was written.
        ''' </summary>
        Protected Overridable Sub AfterAdd(ByVal row As DataRow)
        End Sub

        ''' <summary>
        ''' The last row added (TheNewRow(0) is its first column).
        ''' </summary>
        Public ReadOnly Property TheNewRow() As DataRow
            Get
                Return m_NewRow
            End Get
        End Property

        ''' <summary>
        ''' Shows msg at the control and puts the focus there.
        ''' </summary>
        Protected Sub SetTip(ByVal ctl As Control, ByVal msg As String)
            ctl.Focus()
            m_Tip.Show(msg, ctl, 0, ctl.Height, 3000)
        End Sub

        ''' <summary>
        ''' The code after the given one: its trailing number plus one, as wide as before
        ''' ("C0012" gives "C0013"); "" stays "".
        ''' </summary>
        Public Shared Function GetNextString(ByVal code As String) As String
            Dim i As Integer = code.Length
            While i > 0 AndAlso Char.IsDigit(code(i - 1))
                i -= 1
            End While
            If i = code.Length Then
                If code.Length = 0 Then Return ""
                Return code & "1"
            End If
            Dim digits As String = code.Substring(i)
            Return code.Substring(0, i) & (Decimal.Parse(digits) + 1).ToString(New String("0"c, digits.Length))
        End Function

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            SpecialInitial()
            LabelDescription.Text = Description
            MyBase.OnLoad(e)
        End Sub

        Private Sub SaveAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveAdd.Click
            If Not BeforeAdd() Then Return
            Dim row As DataRow = RowTable.GetNextEmptyRow()
            For Each ctl As Control In Inputs()
                If Not FillColumn(row, ctl) Then Return
            Next
            If Not ValidateRow(row) Then Return
            RowTable.MouduleTable.Rows.Add(row)
            If row.HasErrors Then
                ErrorUtility.ParseError(row, RowTable, DataRowAction.Add, True)
                Return
            End If
            m_NewRow = row
            AfterAdd(row)
            If Not CheckBoxAdd.Checked Then
                DialogResult = DialogResult.OK
                Return
            End If
            ' Next row: boxes with XRefresh are emptied, a code box (with a prefix) gets the next code.
            Dim first As Control = Nothing
            For Each ctl As Control In Inputs()
                If TypeOf ctl Is VEditBox AndAlso CType(ctl, VEditBox).XRefresh Then
                    If CType(ctl, VEditBox).XPrifix <> Nothing Then ctl.Text = GetNextString(ctl.Text) Else ctl.Text = ""
                ElseIf TypeOf ctl Is VComboBox AndAlso CType(ctl, VComboBox).XRefresh Then
                    ctl.Text = ""
                End If
                If first Is Nothing Then first = ctl
            Next
            If first IsNot Nothing Then first.Focus()
        End Sub

        ''' <summary>
        ''' The VEditBox and VComboBox controls on PanelMain in tab order.
        ''' </summary>
        Private Function Inputs() As Generic.List(Of Control)
            Dim list As New Generic.List(Of Control)
            For Each ctl As Control In PanelMain.Controls
                If TypeOf ctl Is VEditBox OrElse TypeOf ctl Is VComboBox Then list.Add(ctl)
            Next
            list.Sort(Function(a As Control, b As Control) a.TabIndex.CompareTo(b.TabIndex))
            Return list
        End Function

        ''' <summary>
        ''' Puts the control's text into its column; False (with a tip) when it is empty but may
        ''' not be, or is not a number where one is wanted.
        ''' </summary>
        Private Function FillColumn(ByVal row As DataRow, ByVal ctl As Control) As Boolean
            Dim box As VEditBox = TryCast(ctl, VEditBox)
            Dim index As Integer, key As String, canEmpty As Boolean
            If box Is Nothing Then
                Dim combo As VComboBox = CType(ctl, VComboBox)
                index = combo.XRowIndex : key = combo.XKey : canEmpty = combo.XCanEmpty
            Else
                index = box.XRowIndex : key = box.XKey : canEmpty = box.XCanEmpty
            End If
            If index < 0 Then Return True
            Dim text As String = ctl.Text.Trim()
            If text.Length = 0 Then
                If Not canEmpty Then
                    SetTip(ctl, key & "不能为空！")
                    Return False
                End If
                If row.Table.Columns(index).DataType Is GetType(String) Then row(index) = ""
                Return True
            End If
            Dim value As Object = text
            Try
                If box IsNot Nothing AndAlso box.XDataType = VEditBox.DataTypeEnum.Number Then
                    value = Math.Round(Decimal.Parse(text), box.XDecimalDigits)
                ElseIf box IsNot Nothing AndAlso box.XDataType = VEditBox.DataTypeEnum.Digit Then
                    value = Long.Parse(text)
                End If
                row(index) = value
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException OrElse TypeOf ex Is ArgumentException
                SetTip(ctl, key & ": " & Resource.Items.Item("INPUT_NOT_NUMBER"))
                Return False
            End Try
            Return True
        End Function
    End Class
End Namespace
