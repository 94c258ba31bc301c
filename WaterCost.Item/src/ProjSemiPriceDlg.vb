' Dialog for inserting a project semi-price row through the InsertDlgBase hooks. The constructor
' stores the table that RowTable returns, and SpecialInitial fills the code box with an "R" prefix
' and the string after the table's highest code.
Imports WaterCost.Module

Public Class ProjSemiPriceDlg
    Inherits WaterCost.Win.InsertDlgBase

    Public Sub New(ByVal data As ProjSemiPrice)
        MyBase.New()
        'Windows 窗体设计器所必需的
        InitializeComponent()
        '在 InitializeComponent() 调用之后添加任何初始化
        Me.m_ProjSemiPrice = data
    End Sub

    Private m_ProjSemiPrice As ProjSemiPrice

    Protected Overrides Sub SpecialInitial()
        Me.VEditBoxGljCode.XPrifix = "R"c
        Me.VEditBoxGljCode.Text = GetNextString(Me.m_ProjSemiPrice.GetMaxCode)
    End Sub
    Protected Overrides ReadOnly Property Description() As String
        Get
            Return Resource.Items("DESCRIPTION_SEMIPRICE")
        End Get
    End Property
    Protected Overrides ReadOnly Property RowTable() As WaterCost.Module.TableBase
        Get
            Return Me.m_ProjSemiPrice
        End Get
    End Property
End Class
