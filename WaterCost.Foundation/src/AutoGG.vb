''' <summary>
''' Asks the user for a name, a number and a step, and hands them back through three read-only
''' properties once the user confirms. While the dialog is open, an Application.Idle handler keeps
''' the OK button enabled only when all three boxes hold text. On OK, each number is checked twice:
''' first with Double.Parse, then with Decimal.TryParse. Only if every check passes are the fields
''' set, DialogResult set to OK and the form closed. Callers should read the properties only after
''' an OK result.
''' </summary>
Public Class AutoGG
    Inherits WaterCost.Win.InheritsForms
    '定义私有成员
    Private m_GGName As String
    ''' <summary>
    ''' The fields stay at their defaults (zero or Nothing) until ButtonOk_Click succeeds.
    ''' </summary>
    Private m_GGNumber As Decimal
    Private m_Step As Decimal

    '定义只读属性
    Public ReadOnly Property GGName() As String
        Get
            Return m_GGName
        End Get
    End Property
    Public ReadOnly Property GGNumber() As Decimal
        Get
            Return m_GGNumber
        End Get
    End Property
    Public ReadOnly Property GGStep() As Decimal
        Get
            Return m_Step
        End Get
    End Property
    Private Sub AutoGG_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Set background color for gradient UI theme
        If WaterCost.Win.Setting.UITheme = WaterCost.Win.UIConfig.UIThemeEnum.Office2003 Then
            Me.BackColor = Color.WhiteSmoke
        Else
            Me.BackColor = SystemColors.Control
        End If
        ' Add handler for Update events
        AddHandler Application.Idle, AddressOf UpdateButtons

    End Sub
    Private Sub AutoGG_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' Remove handler for Idle event
        RemoveHandler Application.Idle, AddressOf UpdateButtons
    End Sub
    Private Sub UpdateButtons(ByVal sender As Object, ByVal e As EventArgs)
        ButtonOk.Enabled = (VEditBoxGG.Text.Trim.Length > 0) AndAlso (VEditBoxGGName.Text.Trim.Length > 0) AndAlso (VEditBoxStep.Text.Trim.Length > 0)
    End Sub
    '确定
    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        Dim strGGName As String = Nothing
        Dim blnOk As Boolean
        Dim dblGG As Double = Double.NaN
        Dim dblStep As Double = Double.NaN
        blnOk = True
        Try
            strGGName = VEditBoxGGName.Text.Trim
            If (strGGName.Length > 0) Then
                '尝试规格是否可以转换成数字,因为规格里可能存在多个0开头原因而出错
                dblGG = Double.Parse(VEditBoxGG.Text)
                dblStep = Double.Parse(VEditBoxStep.Text)
            Else
                VEditBoxGGName.Focus()
                Exit Sub
            End If
        Catch ex As Exception
            blnOk = False
            ' Example: GG "12" and Step "abc" give dblGG = 12 and dblStep = NaN, so the step box
            ' gets focus.
            If Double.IsNaN(dblGG) Then
                VEditBoxGG.Focus()
            ElseIf Double.IsNaN(dblStep) Then
                VEditBoxStep.Focus()
            End If
        End Try
        If blnOk Then
            Dim decGG As Decimal
            Dim decStep As Decimal
            ' Decimal.TryParse with its default style rejects some input that Double.Parse
            ' accepts, such as "1e3". In that case the box is focused and nothing is stored.
            If Not Decimal.TryParse(VEditBoxGG.Text, decGG) Then
                VEditBoxGG.Focus()
                Exit Sub
            End If
            If Not Decimal.TryParse(VEditBoxStep.Text, decStep) Then
                VEditBoxStep.Focus()
                Exit Sub
            End If
            m_GGName = strGGName
            Me.m_GGNumber = decGG
            Me.m_Step = decStep
            '设置成功返回值
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

End Class
