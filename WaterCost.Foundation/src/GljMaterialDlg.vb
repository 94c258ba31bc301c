' Edit dialog for GljMaterial rows that also grows the shared list of known units. The constructor
' keeps the table and a combo box owned elsewhere; SpecialInitial binds editors to row columns and
' loads units from GljMaterial.Units. After a row is added, AfterAdd pushes any new unit into that
' list and both combo boxes so all three stay in step.
Option Explicit On
Imports WaterCost.Module
Imports WaterCost.Win


Public Class GljMaterialDlg

    Public Sub New(ByVal material As GljMaterial, ByVal combo As WaterCost.Win.VComboBox)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        m_GljMaterial = material
        m_Combo = combo
    End Sub

    Private m_GljMaterial As GljMaterial
    Private m_Combo As WaterCost.Win.VComboBox
    Protected Overrides Sub SpecialInitial()
        VEditBoxGljCode.XPrifix = "C"c
        ' Column 6 holds the unit, the same column AfterAdd reads back.
        VComboBoxUnit.XRowIndex = 6
        VEditBoxGljCode.XRowIndex = 0
        VEditBoxName.XRowIndex = 2
        Dim str As String
        For Each str In GljMaterial.Units
            VComboBoxUnit.Items.Add(str)
        Next
    End Sub

    Protected Overrides ReadOnly Property Description() As String
        Get
            Return Resource.Items("DESCRIPTION_MATERIAL")
        End Get
    End Property

    Protected Overrides ReadOnly Property RowTable() As TableBase
        Get
            Return m_GljMaterial
        End Get
    End Property

    Protected Overrides Sub AfterAdd(ByVal row As DataRow)
        Dim unit As String = DirectCast(row(6), String)
        ' Empty units and ones already listed are skipped, so no duplicates appear.
        If unit.Length > 0 AndAlso Not GljMaterial.Units.Contains(unit) Then
            GljMaterial.Units.Add(unit)
            Me.VComboBoxUnit.Items.Add(unit)
            Me.m_Combo.Items.Add(unit)
        End If
    End Sub

End Class
