' A dialog built on InsertDlgBase that adds rows to the FoundationRation table passed to its
' constructor, which it exposes through RowTable. On setup it fills the unit and number-sort combo
' boxes from the GljMaterial.Units and FoundationRation.NumberSorts lists. It rejects a row whose
' columns 5 and 4 disagree. After a row is added, a new number-sort value is appended to the
' shared list and the combo box.
#Region " include "

Imports WaterCost.Win
Imports WaterCost.Module

#End Region

Public Class FoundationRationDlg
    Inherits WaterCost.Win.InsertDlgBase

    Public Sub New(ByVal ration As FoundationRation)
        InitializeComponent()
        m_FoundationRation = ration
    End Sub

    Protected Overrides Sub SpecialInitial()
        For Each str As String In GljMaterial.Units
            VComboBoxUnit.Items.Add(str)
        Next
        For Each str As String In FoundationRation.NumberSorts
            VComboBoxNumSort.Items.Add(str)
        Next
    End Sub


    Protected Overrides Sub AfterAdd(ByVal row As System.Data.DataRow)
        Dim numsort As String = row.Item(4).ToString()
        ' A blank number-sort is ignored, and a value already in the list is not added twice; e.g.
        ' "A" already present leaves both lists unchanged.
        If numsort.Length > 0 AndAlso Not FoundationRation.NumberSorts.Contains(numsort) Then
            ' Adding to FoundationRation.NumberSorts as well as the combo box lets later dialogs
            ' offer the new value from SpecialInitial.
            FoundationRation.NumberSorts.Add(numsort)
            VComboBoxNumSort.Items.Add(numsort)
        End If

    End Sub

    ''' <summary>
    ''' 有效性验证
    ''' </summary>
    ''' <param name="row"></param>
    ''' <returns>如果行数据满足条件返回true</returns>
    Protected Overrides Function ValidateRow(ByVal row As System.Data.DataRow) As Boolean
        ' Columns 5 and 4 must agree: zero in column 5 requires an empty column 4, and a nonzero
        ' value requires a non-empty one. For example, 0 with "A" fails and 2.5 with "" fails.
        ' Both cases use the same message but point the tip at different controls.
        If row(5).Equals(Decimal.Zero) Then
            If row.Item(4).ToString().Length <> 0 Then
                '当数值为0时规格名称不能输入
                SetTip(VEditBoxGG, Resource.Items("ERR_NUMSORT_NUM"))
                Return False
            End If
        Else
            If row.Item(4).ToString().Length = 0 Then
                '不为零时，必须输入规格名称
                SetTip(VComboBoxNumSort, Resource.Items("ERR_NUMSORT_NUM"))
                Return False
            End If
        End If

        Return True
    End Function

    Protected Overrides ReadOnly Property Description() As String
        Get
            Return Resource.Items("DESCRIPTION_FOUNDATIONRATION")
        End Get
    End Property

    Protected Overrides ReadOnly Property RowTable() As WaterCost.Module.TableBase
        Get
            Return m_FoundationRation
        End Get
    End Property

    ''' <summary>
    ''' 定额
    ''' </summary>
    ''' <remarks></remarks>
    Private m_FoundationRation As FoundationRation
End Class
