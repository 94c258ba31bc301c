Imports WaterCost.Module
Imports WaterCost.Win

''' <summary>
''' Adds supplementary rations (code, name, unit) to the given AppendRation; the code box starts at
''' the code after the highest one present.
''' </summary>
Public Class AppendRationDlg
    Inherits InsertDlgBase

    Private m_Ration As AppendRation

    Public Sub New(ByVal ration As AppendRation)
        MyBase.New()
        InitializeComponent()
        m_Ration = ration
    End Sub

    Protected Overrides Sub SpecialInitial()
        ' Sorting on AppendRationCode DESC with an empty filter puts the highest code in sort
        ' order at index 0.
        Dim last As DataRow() = m_Ration.MouduleTable.Select("", "AppendRationCode DESC")
        ' With an empty table the code box keeps its designer text; otherwise it starts at the
        ' string GetNextString derives from that top code.
        If last.Length > 0 Then VEditBoxCode.Text = InsertDlgBase.GetNextString(last(0)(AppendRation.ColAppendRationCode).ToString)
    End Sub

    Protected Overrides ReadOnly Property Description() As String
        Get
            Return "输入补充定额的定额号、名称和单位，定额号不能重复。"
        End Get
    End Property

    Protected Overrides ReadOnly Property RowTable() As WaterCost.Module.TableBase
        Get
            Return m_Ration
        End Get
    End Property

    ''' <summary>
    ''' In InitializeComponent each box's XRowIndex names its AppendRation column, and the code,
    ''' name and unit boxes cap input at 20, 200 and 40 characters.
    ''' </summary>
    Friend WithEvents VEditBoxCode As WaterCost.Win.VEditBox
    Friend WithEvents VEditBoxName As WaterCost.Win.VEditBox
    Friend WithEvents VComboBoxUnit As WaterCost.Win.VComboBox

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.VEditBoxCode = New WaterCost.Win.VEditBox
        Me.VEditBoxName = New WaterCost.Win.VEditBox
        Me.VComboBoxUnit = New WaterCost.Win.VComboBox
        Me.PanelMain.SuspendLayout()
        Me.SuspendLayout()
        Dim captions() As String = {"定额号", "名称", "单位"}
        For i As Integer = 0 To 2
            Dim label As New System.Windows.Forms.Label
            label.SetBounds(50, 52 + i * 50, 50, 16)
            label.Text = captions(i)
            Me.Controls.Add(label)
        Next
        Me.VEditBoxCode.Name = "VEditBoxCode"
        Me.VEditBoxCode.SetBounds(6, 15, 120, 21)
        Me.VEditBoxCode.MaxLength = 20
        Me.VEditBoxCode.TabIndex = 0
        Me.VEditBoxCode.XKey = "定额号"
        Me.VEditBoxCode.XPrifix = "B"c
        Me.VEditBoxCode.XRowIndex = AppendRation.ColAppendRationCode
        Me.VEditBoxName.Name = "VEditBoxName"
        Me.VEditBoxName.SetBounds(6, 65, 260, 21)
        Me.VEditBoxName.MaxLength = 200
        Me.VEditBoxName.TabIndex = 1
        Me.VEditBoxName.XKey = "名称"
        Me.VEditBoxName.XRowIndex = AppendRation.ColName
        Me.VComboBoxUnit.Name = "VComboBoxUnit"
        Me.VComboBoxUnit.SetBounds(6, 115, 120, 20)
        Me.VComboBoxUnit.MaxLength = 40
        Me.VComboBoxUnit.TabIndex = 2
        Me.VComboBoxUnit.XKey = "单位"
        Me.VComboBoxUnit.XRefresh = False
        Me.VComboBoxUnit.XRowIndex = AppendRation.ColUnit
        Me.PanelMain.Controls.AddRange(New System.Windows.Forms.Control() {Me.VEditBoxCode, Me.VEditBoxName, Me.VComboBoxUnit})
        Me.Name = "AppendRationDlg"
        Me.Text = "新增补充定额"
        Me.PanelMain.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub
End Class
