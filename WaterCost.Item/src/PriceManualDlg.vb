''' <summary>
''' Insert dialog for rows of a PriceManual table: the constructor keeps the table, which RowTable
''' returns to the base dialog, and binds each editor to a row index, while SpecialInitial fills the
''' unit choices and proposes the next code.
''' </summary>
Public Class PriceManualDlg
    Inherits WaterCost.Win.InsertDlgBase

    Public Sub New(ByVal table As WaterCost.Module.PriceManual)
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化
        special()
        m_PriceManual = table
    End Sub

    Private m_PriceManual As WaterCost.Module.PriceManual
    Protected Overrides Sub SpecialInitial()
        ' Design-time rendering stops here, so the table is not queried in the designer.
        If Me.DesignMode = True Then
            Exit Sub
        End If

        Me.VEditBoxGljCode.XPrifix = "A"c

        ' The unit choices come from one resource entry, split on '|'.
        Me.VComboBoxUnit.Items.AddRange(Resource.Items("UNIT_MANUAL", "|"c))

        ' The proposed code follows the table's current highest code.
        Me.VEditBoxGljCode.Text = GetNextString(m_PriceManual.GetMaxCode())
    End Sub
    Protected Overrides ReadOnly Property Description() As String
        Get
            Return Resource.Items("DESCRIPTION_MANUAL")
        End Get
    End Property

    Protected Overrides ReadOnly Property RowTable() As WaterCost.Module.TableBase
        Get
            Return m_PriceManual
        End Get
    End Property

    Private Sub special()
        ' Each editor is tied to its own row index.
        Me.VEditBoxGljCode.XRowIndex = 1
        Me.VComboBoxUnit.XRowIndex = 7
        Me.VEditBoxMemo.XRowIndex = 10
        Me.VEditBoxName.XRowIndex = 2
        Me.VEditBoxPrice.XRowIndex = 8

    End Sub
End Class
