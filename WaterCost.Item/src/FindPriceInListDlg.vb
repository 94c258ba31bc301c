' Shows the rows of a caller-supplied DataTable in a read-only grid and lets the user pick one by
' double-clicking. The constructor binds the table to the grid. A double-click on a data row
' stores that row and closes the form. The caller then reads SelRow, which stays Nothing if the
' form closes without a pick.
Imports C1.Win.C1FlexGrid
Imports WaterCost.Win

Public Class FindPriceInListDlg
    Inherits WaterCost.Win.InheritsForms

    Public Sub New(ByVal t As DataTable)
        MyBase.New()

        'Windows 窗体设计器所必需的
        InitializeComponent()

        ' _table must be set before SpecialInitial runs, because SpecialInitial binds it to the
        ' grid that InitializeComponent created.
        _table = t
        SpecialInitial()

    End Sub

    Private _table As DataTable
    Private _selRow As DataRow
    Public ReadOnly Property SelRow() As DataRow
        Get
            Return _selRow
        End Get
    End Property

    Private Sub SpecialInitial()
        WinUtility.SetGridFace(m_Grid, False)
        If Setting.UITheme = UIConfig.UIThemeEnum.Gray Then
            Me.BackColor = System.Drawing.Color.WhiteSmoke
        End If
        m_Grid.AllowEditing = False
        m_Grid.DataSource = _table
        m_Grid.Cols.Item(1).Visible = False
        m_Grid.Cols.Item(2).Visible = False

        m_Grid.AutoSizeCols()

        ' This runs after AutoSizeCols so that the auto-sizing does not override the narrow width
        ' of column 0.
        m_Grid.Cols(0).Width = 16
    End Sub

    Private Sub m_Grid_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Grid.DoubleClick
        ' Rows below Rows.Fixed are header rows, so a double-click there neither sets a row nor
        ' closes the form.
        If m_Grid.Row >= m_Grid.Rows.Fixed AndAlso m_Grid.Row < m_Grid.Rows.Count Then
            _selRow = CType(m_Grid.Rows.Item(m_Grid.Row).DataSource, DataRowView).Row
            Me.Close()
        End If
    End Sub
End Class
