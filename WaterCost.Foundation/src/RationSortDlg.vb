''' <summary>
''' Insert dialog for RationSort records, handed to the InsertDlgBase base class through RowTable
''' and Description. SpecialInitial hides and clears CheckBoxAdd and gives the SaveAdd button the OK
''' caption from the resources.
''' </summary>
Public Class RationSortDlg
    Inherits WaterCost.Win.InsertDlgBase

    Sub New(ByVal ration As WaterCost.Module.RationSort)
        MyBase.New()
        InitializeComponent()

        m_RationSort = ration
    End Sub

    ' 初始化特殊信息
    Protected Overrides Sub SpecialInitial()
        CheckBoxAdd.Visible = False
        CheckBoxAdd.Checked = False
        SaveAdd.Text = Resource.Items("BUTTON_OK")
    End Sub

    ' 说明文字
    Protected Overrides ReadOnly Property Description() As String
        Get
            Return Resource.Items("DESCRIPTION_RATIONSORT")
        End Get
    End Property

    Private m_RationSort As WaterCost.Module.RationSort
    Protected Overrides ReadOnly Property RowTable() As WaterCost.Module.TableBase
        Get
            Return m_RationSort
        End Get
    End Property
End Class
