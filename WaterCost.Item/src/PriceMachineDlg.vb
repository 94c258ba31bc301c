' Specializes the insert dialog for a PriceMachine table. The constructor stores the table and
' RowTable returns it. SpecialInitial prefills the code with prefix J, sets field row indexes and
' loads unit choices. BeforeAdd warns about a name and unit pair that is already present.
Imports WaterCost.Module

Imports WaterCost.Win

Public Class PriceMachineDlg
    Inherits InsertDlgBase

    Public Sub New(ByVal machine As PriceMachine)
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化

        Me.m_PriceMachine = machine
    End Sub

    Private m_PriceMachine As PriceMachine

    Protected Overrides Sub SpecialInitial()
        Me.VEditBoxGljCode.XPrifix = "J"c

        Me.VEditBoxGljCode.Text = InsertDlgBase.GetNextString(Me.m_PriceMachine.GetMaxCode())
        ' The name box's row index depends on the shared item type setting: 4 when it is 2,
        ' otherwise 3.
        Select Case ItemProperty.m_ItemType_ADll
            Case 2
                Me.VEditBoxName.XRowIndex = 4
            Case Else
                Me.VEditBoxName.XRowIndex = 3
        End Select
        Me.VEditBoxGljCode.XRowIndex = 2
        Me.VComboBoxUnit.XRowIndex = 8
        Me.VEditBoxMemo.XRowIndex = 21
        ' Unit choices come from one resource string split on the '|' character.
        Me.VComboBoxUnit.Items.AddRange(Resource.Items("UNIT_MACHINE", "|"c))
    End Sub

    Protected Overrides ReadOnly Property Description() As String
        Get
            Return Resource.Items("DESCRIPTION_PRICEMACHINE")
        End Get
    End Property

    Protected Overrides ReadOnly Property RowTable() As WaterCost.Module.TableBase
        Get
            Return Me.m_PriceMachine
        End Get
    End Property

    ''' <summary>
    ''' Returns False after a warning when FindReco matches the entered name and unit, otherwise
    ''' True.
    ''' </summary>
    Protected Overrides Function BeforeAdd() As Boolean
        If Me.m_PriceMachine.FindReco(Me.VEditBoxName.Text, Me.VComboBoxUnit.Text) Then
            Resource.ShowMessage("WAR_HAVE_NAME", Me.VEditBoxName.Text, Me.VComboBoxUnit.Text)
            Return False
        End If
        Return True
    End Function
End Class
