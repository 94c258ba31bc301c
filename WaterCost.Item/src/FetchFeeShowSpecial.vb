' Shows a fee table in a grid, lets the user edit fee cells and writes them back to ItemFetchFee
' one cell per UPDATE. The constructor stores the table and connection before SpecialInitial binds
' the grid. Editing and saving both read grid column 1 as the fee sort id and skip rows whose id
' is -100 or -200.
Imports WaterCost.Module.Module1
Imports WaterCost.Module
Imports WaterCost.Win

Imports C1.Win.C1FlexGrid

Public Class FetchFeeShowSpecial

    Inherits WaterCost.Win.InheritsForms
    Private _dt As DataTable
    Private _conn As SqlClient.SqlConnection
    Public Sub New(ByVal dt As DataTable, ByVal conn As SqlClient.SqlConnection)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        _dt = dt
        _conn = conn
        SpecialInitial()
        'Add any initialization after the InitializeComponent() call

    End Sub
    ''' <summary>
    ''' Grid column 0 is the fixed row-header column, so grid column n shows DataTable column n-1.
    ''' </summary>
    Private Sub SpecialInitial()
        WinUtility.SetGridFace(m_Grid, True)
        m_Grid.DataSource = _dt
        m_Grid.Cols(0).Width = 16
        m_Grid.Cols(1).Width = 0
        m_Grid.Cols(2).Width = 40
        m_Grid.Cols(3).Width = 280
        m_Grid.Cols(4).Width = 0
        m_Grid.Cols(2).Caption = "编号"
        m_Grid.Cols(3).Caption = "取费名称"
        m_Grid.AllowSorting = AllowSortingEnum.None
    End Sub
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        Me.Close()

    End Sub

    Private Sub m_Grid_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_Grid.AfterEdit

    End Sub

    Private Sub m_Grid_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_Grid.BeforeEdit
        ' Data rows lock the number and name columns, and lock the whole row when its sort id is
        ' -100 or -200.
        If e.Row < m_Grid.Rows.Fixed Then Exit Sub
        If e.Col = 2 Or e.Col = 3 Then
            e.Cancel = True
        End If
        If CInt(m_Grid(e.Row, 1)) = -100 Or CInt(m_Grid(e.Row, 1)) = -200 Then
            e.Cancel = True
        End If
    End Sub

    Private Sub BtnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnSave.Click
        For i As Integer = 1 To m_Grid.Rows.Count - 1
            If CInt(m_Grid(i, 1)) = -100 Or CInt(m_Grid(i, 1)) = -200 Then Continue For
            ' Grid column j+1 holds DataTable column j: for j=3 the fee comes from grid column 4
            ' and NAME is the header of table column 3.
            For j As Integer = 3 To m_Grid.Cols.Count - 2
                Dim SQLStr As String = "UPDATE ItemFetchFee SET FEE=@FEE WHERE FEESORTID=@FEESORTID AND NAME=@NAME"
                Dim pars() As SqlClient.SqlParameter = { _
                    New SqlClient.SqlParameter("@FEE", m_Grid(i, j + 1)), _
                    New SqlClient.SqlParameter("@FEESORTID", m_Grid(i, 1)), _
                    New SqlClient.SqlParameter("@NAME", CObj(_dt.Columns(j).ColumnName))}
                Try
                    SqlHelper.ExecuteNonQuery(_conn, CommandType.Text, SQLStr, pars)
                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                    ' The first failing update ends the save; earlier updates are not undone here.
                    Exit Sub
                End Try

            Next
        Next
        ShowMessage("SAVEOK")
    End Sub

    Private Sub Btn2Excel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Btn2Excel.Click
        ' Copies the header row and all data rows, from the column after the fixed ones to the
        ' last, as tab-delimited text.
        Clipboard.SetDataObject(m_Grid.GetCellRange(0, m_Grid.Cols.Fixed + 1, m_Grid.Rows.Count - 1, m_Grid.Cols.Count - 1).Clip)

    End Sub


End Class
