' Specializes the insert dialog for a PriceAssort table. The constructor stores the table,
' RowTable hands it to the base dialog, and SpecialInitial prefills the code box with prefix H and
' places fields.
Imports WaterCost.Module

Imports WaterCost.Win

Public Class PriceAssortDlg
    Inherits InsertDlgBase

    Public Sub New(ByVal assort As PriceAssort)
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化

        m_PriceAssor = assort
    End Sub

    Private m_PriceAssor As PriceAssort

    Protected Overrides Sub SpecialInitial()
        Me.VEditBoxGljCode.XPrifix = "H"c
        ' GetNextString derives the proposed code from the table's current maximum code, so the
        ' constructor must already have set the table.
        Me.VEditBoxGljCode.Text = InsertDlgBase.GetNextString(Me.m_PriceAssor.GetMaxCode())
        Me.VEditBoxGljCode.XRowIndex = 0
        Me.VComboBoxUnit.XRowIndex = 9
    End Sub

    Protected Overrides ReadOnly Property Description() As String
        Get
            Return Resource.Items("DESCRIPTION_PRICEASSORT")
        End Get
    End Property

    Protected Overrides ReadOnly Property RowTable() As WaterCost.Module.TableBase
        Get
            Return Me.m_PriceAssor
        End Get
    End Property
End Class
