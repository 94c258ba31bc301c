' Dialog for inserting one price-material row, built on the InsertDlgBase hooks. SpecialInitial
' fills the code box with a "C" prefix and the string after the table's highest code, ties editors
' to table columns and loads the shared unit list. BeforeAdd rejects a name and unit pair already
' in the table, and AfterAdd passes any new unit to the shared list and both combo boxes.
Imports System.Collections.Specialized
Imports WaterCost.Module

Public Class PriceMaterialDlg
    Inherits WaterCost.Win.InsertDlgBase

    Public Sub New(ByVal material As PriceMaterial, ByVal combo As Win.VComboBox)
        MyBase.New()

        'Windows 窗体设计器所必需的
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化
        m_PriceMaterial = material
        m_Combo = combo
    End Sub
    Private m_PriceMaterial As PriceMaterial
    ''' <summary>
    ''' Combo box supplied by the caller; AfterAdd adds new units to it so the caller's list matches
    ''' the shared one.
    ''' </summary>
    Private m_Combo As ComboBox

    Protected Overrides Sub SpecialInitial()
        Me.VEditBoxGljCode.XPrifix = "C"c
        Me.VEditBoxGljCode.Text = GetNextString(m_PriceMaterial.GetMaxCode)
        Me.VEditBoxPrice.XRowIndex = m_PriceMaterial.ColPrice
        Me.VEditBoxGljCode.XRowIndex = 2
        Me.VComboBoxUnit.XRowIndex = 7
        ' The name column index depends on the item type: 4 when m_ItemType_ADll is 2, otherwise
        ' 3.
        Select Case ItemProperty.m_ItemType_ADll
            Case 2
                Me.VEditBoxName.XRowIndex = 4
            Case Else
                Me.VEditBoxName.XRowIndex = 3
        End Select
        Dim v As String
        Dim senum As StringEnumerator
        senum = GljMaterial.Units.GetEnumerator
        While senum.MoveNext
            v = senum.Current
            Me.VComboBoxUnit.Items.Add(v)
        End While
    End Sub
    Protected Overrides ReadOnly Property Description() As String
        Get
            Return Resource.Items("DESCRIPTION_PRICEMATERIAL")
        End Get
    End Property
    Protected Overrides ReadOnly Property RowTable() As WaterCost.Module.TableBase
        Get
            Return m_PriceMaterial
        End Get
    End Property
    Protected Overrides Sub AfterAdd(ByVal row As System.Data.DataRow)

        Dim u As String
        u = CStr(row(PriceMaterial.ColUnit))
        ' Empty units are never recorded, and the Contains check keeps the shared list and both
        ' combos free of repeats.
        If u.Length > 0 AndAlso Not GljMaterial.Units.Contains(u) Then
            GljMaterial.Units.Add(u)
            Me.VComboBoxUnit.Items.Add(u)
            Me.m_Combo.Items.Add(u)
        End If
    End Sub
    Protected Overrides Function BeforeAdd() As Boolean
        ' Name and unit together form the lookup key; a match shows WAR_HAVE_NAME with both values
        ' and returns False.
        If Me.m_PriceMaterial.FindReco(Me.VEditBoxName.Text, Me.VComboBoxUnit.Text) Then
            Resource.ShowMessage("WAR_HAVE_NAME", Me.VEditBoxName.Text, Me.VComboBoxUnit.Text)
            Return False
        Else
            Return True
        End If
    End Function
End Class
