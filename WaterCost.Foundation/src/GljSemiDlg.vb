''' <summary>
''' Insert dialog for GljSemi records, driven by the InsertDlgBase base class through the overridden
''' hooks. Unit choices come from the shared GljSemi.Units list, and each new unit added with a
''' record goes into that list and into both combo boxes.
''' </summary>
Public Class GljSemiDlg
    Inherits WaterCost.Win.InsertDlgBase

    Sub New(ByVal semi As WaterCost.Module.GljSemi, ByVal combo As WaterCost.Win.VComboBox)
        MyBase.New()
        InitializeComponent()

        m_Semi = semi
        m_Combo = combo
    End Sub

    ' 初始化特殊信息
    Protected Overrides Sub SpecialInitial()
        VEditBoxGljCode.XPrifix = "Q"c
        Dim unit As String
        For Each unit In WaterCost.Module.GljSemi.Units
            VComboBoxUnit.Items.Add(unit)
        Next
    End Sub

    ' 说明文字
    Protected Overrides ReadOnly Property Description() As String
        Get
            Return Resource.Items("DESCRIPTION_SEMI")
        End Get
    End Property

    Private m_Semi As WaterCost.Module.GljSemi
    Protected Overrides ReadOnly Property RowTable() As WaterCost.Module.TableBase
        Get
            Return m_Semi

        End Get
    End Property

    ' 完成添加记录后进行的操作，调整单位组合框
    Protected Overrides Sub AfterAdd(ByVal row As System.Data.DataRow)
        Dim u As String = DirectCast(row.Item(3), String)
        ' Empty units are skipped, and the Contains check keeps duplicates out of the shared list
        ' and both combos.
        If u.Length > 0 AndAlso Not WaterCost.Module.GljSemi.Units.Contains(u) Then
            WaterCost.Module.GljSemi.Units.Add(u)
            VComboBoxUnit.Items.Add(u)
            m_Combo.Items.Add(u)
        End If
    End Sub

    ' 用于向外提供添加单位的接口,加到gljform中
    Dim m_Combo As WaterCost.Win.VComboBox
End Class
