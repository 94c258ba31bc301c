' Wraps a GljMachine row in the shared InsertDlgBase dialog. SpecialInitial sets the "J" code
' prefix, the row indices of the controls and the unit choices. The other overrides give the base
' its resource description and the stored row.
Imports WaterCost.Win

Public Partial Class GljMachineDlg
    Inherits WaterCost.Win.InsertDlgBase
    ''' <summary>增加定额项目</summary>
    Public Sub New(ByVal machine As WaterCost.Module.GljMachine)
        InitializeComponent()
        '增加定额信息   
        m_GljMachine = machine
    End Sub
    Protected Overrides Sub SpecialInitial()
        '定额编号前缀  
        VEditBoxGljCode.XPrifix = "J"c
        ' Each control gets its own XRowIndex here: unit 7, code 0, name 2 and memo 9.
        VComboBoxUnit.XRowIndex = 7
        VEditBoxGljCode.XRowIndex = 0
        VEditBoxName.XRowIndex = 2
        VEditBoxMemo.XRowIndex = 9
        ' The UNIT_MACHINE resource is split at each '|' into separate unit choices.
        VComboBoxUnit.Items.AddRange(Resource.Items("UNIT_MACHINE", "|"c))
    End Sub
    Protected Overrides ReadOnly Property Description() As String
        Get
            Return Resource.Items("DESCRIPTION_GLJMACHINE")
        End Get
    End Property
    Protected Overrides ReadOnly Property RowTable() As WaterCost.Module.TableBase
        Get
            Return m_GljMachine
        End Get
    End Property

    Dim m_GljMachine As WaterCost.Module.GljMachine
End Class
