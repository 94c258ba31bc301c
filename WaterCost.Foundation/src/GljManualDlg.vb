' Edit dialog for GljManual rows: the constructor stores the table, and the base dialog reads it
' through RowTable and its caption text through Description, while SpecialInitial sets the code
' prefix and fills the unit list.
Option Explicit On
Imports WaterCost.Module
Imports WaterCost.Win

Public Class GljManualDlg

    Public Sub New(ByVal table As GljManual)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        m_GljManual = table
    End Sub

    Private m_GljManual As GljManual
    Protected Overrides Sub SpecialInitial()
        VEditBoxGljCode.XPrifix = "A"c
        ' Units come from one resource string split on the pipe character.
        VComboBoxUnit.Items.AddRange(Resource.Items("UNIT_MANUAL", "|"c))
    End Sub

    Protected Overrides ReadOnly Property Description() As String
        Get
            Return Resource.Items("DESCRIPTION_MANUAL")
        End Get
    End Property

    Protected Overrides ReadOnly Property RowTable() As TableBase
        Get
            Return m_GljManual
        End Get
    End Property

End Class
