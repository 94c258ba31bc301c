' Wraps a GljAssort row in the shared InsertDlgBase dialog. The constructor stores the row, and
' the overrides give the base its code prefix, its resource description and that same row through
' RowTable.
Imports WaterCost.Win
Partial Public Class GljAssortDlg
    Inherits WaterCost.Win.InsertDlgBase

    ''' <summary>增加定额项目</summary>
    Public Sub New(ByVal assort As WaterCost.Module.GljAssort)
        InitializeComponent()
        '增加定额信息   
        m_GljAssor = assort
    End Sub
    Protected Overrides Sub SpecialInitial()
        '定额编号前缀  
        VEditBoxGljCode.XPrifix = "H"c
    End Sub
    Protected Overrides ReadOnly Property Description() As String
        Get
            Return Resource.Items("DESCRIPTION_GLJASSORT")
        End Get
    End Property
    Protected Overrides ReadOnly Property RowTable() As WaterCost.Module.TableBase
        Get
            Return m_GljAssor
        End Get
    End Property

    ''' <summary>
    ''' This is set only in the constructor, and RowTable returns it unchanged.
    ''' </summary>
    Dim m_GljAssor As WaterCost.Module.GljAssort
End Class
