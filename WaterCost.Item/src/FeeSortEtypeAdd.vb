' A dialog that shows a caller-supplied table in a grid with a tick column and lets the user pick
' one row. Column 1 holds the tick, columns 2 and 3 are zero-width value columns, and column 4
' shows the name. The AfterEdit handler clears the other ticks, and the OK handler copies the
' ticked row's values into the public fields.
Imports C1.Win.C1FlexGrid

Public Class FeeSortEtypeAdd

    Public Sub New(ByVal dt As DataTable)
        MyBase.New()

        _dt = dt

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化
        specialInitial()
    End Sub

    Private _dt As DataTable
    ''' <summary>
    ''' Stays -1 unless OK finds a ticked row, so Cancel or no tick leaves both fields at -1.
    ''' </summary>
    Public EtypeID As Integer = -1
    Public SameID As Integer = -1

    Private Sub specialInitial()
        Me.m_GridSort.DataSource = _dt
        m_GridSort.Cols(0).Width = 16
        m_GridSort.Cols(1).Width = 60
        m_GridSort.Cols(2).Width = 0
        m_GridSort.Cols(3).Width = 0
        m_GridSort.Cols(4).Width = 300

        m_GridSort.Cols(0).Caption = ""
        m_GridSort.Cols(1).Caption = "选择"
        m_GridSort.Cols(2).Caption = "EgType"
        m_GridSort.Cols(3).Caption = "sameType"
        m_GridSort.Cols(4).Caption = "名称"

        ' Locks the value and name columns so the user can change the tick but not the data.
        CType(m_GridSort.Cols(2), Column).AllowEditing = False
        CType(m_GridSort.Cols(3), Column).AllowEditing = False
        CType(m_GridSort.Cols(4), Column).AllowEditing = False

        m_GridSort.AllowSorting = AllowSortingEnum.None
        m_GridSort.SelectionMode = SelectionModeEnum.Row
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim bChoose As Boolean
        For i As Integer = m_GridSort.Rows.Fixed To m_GridSort.Rows.Count - 1
            bChoose = CType(m_GridSort(i, 1), Boolean)
            If bChoose Then
                ' The first ticked row found is used.
                EtypeID = CType(m_GridSort(i, 2), Integer)
                SameID = CType(m_GridSort(i, 3), Integer)
                Exit For
            End If
        Next
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub m_GridSort_AfterEdit(ByVal sender As Object, ByVal e As RowColEventArgs) Handles m_GridSort.AfterEdit
        If e.Col = 1 Then
            Dim bChoose As Boolean = CType(m_GridSort(e.Row, e.Col), Boolean)
            ' Unticking changes nothing else; ticking row 3 sets column 1 of every other data row
            ' to False, so at most one row stays ticked.
            If bChoose Then
                For i As Integer = m_GridSort.Rows.Fixed To m_GridSort.Rows.Count - 1
                    If i <> e.Row Then
                        m_GridSort(i, e.Col) = False
                    End If
                Next
            End If
        End If
    End Sub
End Class
