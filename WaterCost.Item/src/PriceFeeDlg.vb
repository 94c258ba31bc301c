' Shows one price item's fees in an editable grid, with each fee row followed by the material rows
' its formula refers to, and computes the item's total price. SpecialInitial loads both tables
' through a ProjFee object, builds the grid columns, fills the grid through LoadDataToGrid and
' runs ReComputeValues. Grid edits set the dirty flag and recompute the total. Save writes the
' material order and the checked custom fee amounts in one transaction. Refresh and close offer to
' save while the flag is set. Rows with a negative GljSort value are fee rows and rows with a
' positive one are material rows.
Option Strict On
Imports System.Data.SqlClient

Imports C1.Win.C1FlexGrid

Public Class PriceFeeDlg
    Inherits WaterCost.Win.InheritsForms

    ''' <summary>
    ''' Supplies the connection used for every query and transaction here.
    ''' </summary>
    Private _Parent As FormItem
    ''' <summary>
    ''' Fee engine that holds base values and values keyed by fee name and computes the total.
    ''' </summary>
    Private _ProjFee As [Module].ProjFee
    Private _PriceId As Object
    Private _FeeSortId As Object
    ''' <summary>
    ''' Dirty flag. It is set by AfterEdit and cleared only after a save that does not fail or after
    ''' a refresh.
    ''' </summary>
    Private _HaveEdit As Boolean

    Private _Widths As Integer()

    Private _TableFee As DataTable
    Private _TableGlj As DataTable

    ''' <summary>
    ''' Holds -1 until SpecialInitial computes it. Later it changes only on save or refresh, not on
    ''' each grid edit.
    ''' </summary>
    Private _resultPrice As Decimal = -1

    ''' <summary>
    ''' Column offsets are counted from Cols.Fixed, so grid column = offset + Cols.Fixed.
    ''' </summary>
    Public Const ColId As Integer = 0
    Public Const ColUserCode As Integer = 1
    Public Const ColName As Integer = 2
    Public Const ColUnit As Integer = 3
    Public Const ColAmount As Integer = 4
    Public Const ColPrice As Integer = 5
    Public Const ColTotal As Integer = 6
    Public Const ColCustom As Integer = 7
    Public Const ColGljSort As Integer = 8
    Public Const ColGljCode As Integer = 9
    Public Const ColAPrice As Integer = 10
    Public Const ColLPrice As Integer = 11
    Public Const ColSUnit As Integer = 12
    Public Const ColNameNew As Integer = 13
    Public Const ColNameSort As Integer = 14

    ''' <summary>
    ''' The leading separator gives an empty caption at index 0, so caption i lines up with grid
    ''' column i when there is one fixed column.
    ''' </summary>
    Public Const Captions As String = "|Id|编号|名称及规格|单位|数量|单价|合价|手算|GljSort|Gljcode|Aprice|Lprice|sUnit|NameNew|NameSort"

    Public Sub New(ByVal priceId As Object, ByVal priceName As String, ByVal feeSortId As Object, ByVal parent As FormItem)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.Text = priceName + " — " + Resource.Items("CAPTION_PRICEFEENAME")

        'Add any initialization after the InitializeComponent() call
        _PriceId = priceId
        ' The fields must be set before SpecialInitial, because it uses them to load the data.
        _Parent = parent
        _FeeSortId = feeSortId


        SpecialInitial()
    End Sub

#Region "Property"
    Public ReadOnly Property ResultPrice() As Decimal
        Get
            Return _resultPrice
        End Get
    End Property
#End Region

#Region "init and load data"
    Private Sub SpecialInitial()
        If Win.Setting.UITheme = Win.UIConfig.UIThemeEnum.Office2003 Then
            Me.BackColor = Color.WhiteSmoke
        End If

        WaterCost.Win.WinUtility.SetGridFace(m_Grid, True)
        m_Grid.SelectionMode = SelectionModeEnum.Row
        m_Grid.AllowSorting = AllowSortingEnum.None

        m_Grid.DrawMode = DrawModeEnum.OwnerDraw

        _ProjFee = [Module].ProjFee.GetProjFee(_Parent.TheItem.Connection, _FeeSortId)
        _ProjFee.LoadPriceFee(_PriceId, _TableFee, _TableGlj)

        ' Keeps only the fixed column, then adds one grid column per material-table column, so
        ' data columns follow the table's column order.
        m_Grid.Cols.Count = 1

        For Each column As DataColumn In _TableGlj.Columns
            With m_Grid.Cols.Add()
                .DataType = column.DataType
            End With
        Next

        ' Amount and unit price show two decimals, even though ReComputeValues rounds custom
        ' amounts to three.
        m_Grid.Cols(m_Grid.Cols.Fixed + 4).Format = "0." + New String("0"c, 2)
        m_Grid.Cols(m_Grid.Cols.Fixed + 5).Format = "0." + New String("0"c, 2)
        m_Grid.Cols(m_Grid.Cols.Fixed + 6).Format = "0.00"

        Dim captionArray As String() = Captions.Split("|"c)

        ' Widths come from the saved setting and are indexed by grid column, so the array must
        ' have at least Cols.Count entries.
        _Widths = DirectCast(Win.Setting.WidthGroup("ITEM_PRICE_FEE"), Integer())
        For i As Integer = 0 To m_Grid.Cols.Count - 1
            m_Grid.Cols(i).Width = _Widths(i)
            m_Grid.Cols(i).Caption = captionArray(i)
        Next

        LoadDataToGrid()

        _resultPrice = ReComputeValues()
    End Sub
    ''' <summary>
    ''' Swaps every cell of the two rows and moves the selection to r2. It does nothing if either
    ''' row is a header row or lies beyond the last row.
    ''' </summary>
    Private Sub ExchangeRows(ByVal r1 As Integer, ByVal r2 As Integer)
        If (r1 < m_Grid.Rows.Count) Then
            If (r1 < m_Grid.Rows.Fixed) Then
                Return
            End If

            If (r2 >= m_Grid.Rows.Count) Then
                Return
            End If

            If (r2 < m_Grid.Rows.Fixed) Then
                Return
            End If

            m_Grid.Redraw = False
            Dim contents As Object

            For col As Integer = 0 To m_Grid.Cols.Count - 1
                contents = m_Grid(r1, col)
                m_Grid(r1, col) = m_Grid(r2, col)
                m_Grid(r2, col) = contents
            Next

            m_Grid.Row = r2
            m_Grid.Redraw = True
        End If

    End Sub
    ''' <summary>
    ''' A row can take a custom amount only when it is a fee row and its unit cell holds the string
    ''' "%".
    ''' </summary>
    Private Function CanCustom(ByVal row As Integer) As Boolean
        If row < 1 Then
            Return False
        End If

        If "%".Equals(m_Grid(row, m_Grid.Cols.Fixed + 3)) AndAlso Convert.ToInt32(m_Grid(row, m_Grid.Cols.Fixed + 8)) < 0 Then
            Return True
        End If

        Return False
    End Function
    Private Sub LoadDataToGrid()
        m_Grid.Redraw = False

        ' Clears every row except the header before rebuilding.
        m_Grid.Rows.Count = 1

        Dim strType As String
        Dim counter As Integer = 1
        For Each row As DataRow In _TableFee.Rows
            m_Grid.AddItem(row.ItemArray, counter, 1)
            counter += 1

            ' The formula type is looked up from the fee's name column. A non-empty result is used
            ' as a list inside an IN filter, so matching material rows are placed directly under
            ' their fee row.
            strType = _ProjFee.GetFormulaType(row.Item(2))
            If strType.Length > 0 Then

                _TableGlj.DefaultView.RowFilter = "GljSort in (" + strType + ")"

                For i As Integer = 0 To _TableGlj.DefaultView.Count - 1
                    m_Grid.AddItem(_TableGlj.DefaultView(i).Row.ItemArray, counter, 1)
                    counter += 1
                Next
            End If
        Next
        m_Grid.Redraw = True

        ' An empty grid means no fee was shown. The warning appears only when the fee sort is set
        ' not to show all fees.
        If m_Grid.Rows.Count = 1 AndAlso [Module].ItemFetchFee.NotShowAll(_Parent.TheItem.Connection, _FeeSortId) Then
            Me.LabelWar.Text = Resource.Items("WAR_FEE_NOSHOWALL")
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds all fee values from scratch on every call. Checked grid amounts go in first, then
    ''' hidden fees from the database. A hidden fee with the same name therefore overrides the
    ''' grid's amount.
    ''' </summary>
    Private Function ReComputeValues() As Decimal
        _ProjFee.ClearAllValues()
        _ProjFee.ResetConstValues()

        For r As Integer = m_Grid.Rows.Fixed To m_Grid.Rows.Count - 1
            If m_Grid.GetCellCheck(r, m_Grid.Cols.Fixed + 7) = CheckEnum.Checked Then
                _ProjFee.TheBaseValue(m_Grid(r, m_Grid.Cols.Fixed + 2)) = Convert.ToDecimal(m_Grid(r, m_Grid.Cols.Fixed + 4))
            End If
        Next

        Dim dtNotShow As DataTable = [Module].ProjFee.GetNotShowFee(_Parent.TheItem.Connection, _PriceId)
        For Each nsRow As DataRow In dtNotShow.Rows
            _ProjFee.TheBaseValue(nsRow.Item(0)) = Convert.ToDecimal(nsRow.Item(1))
        Next

        ' The total is rounded to two decimals for the label and the return value.
        Dim result As Decimal = Win.WinUtility.RoundEx(_ProjFee.ComputeFee(), 2)

        Me.LabelPriceNum.Text = result.ToString()

        ' Writes results back to the grid. Custom-capable rows get their base amount rounded to
        ' three places plus their value. Other fee rows have their amount and price cleared.
        ' Material rows are left as they are.
        For r As Integer = m_Grid.Rows.Fixed To m_Grid.Rows.Count - 1
            If CanCustom(r) Then
                m_Grid(r, m_Grid.Cols.Fixed + 4) = Win.WinUtility.RoundEx(_ProjFee.TheBaseValue(m_Grid(r, m_Grid.Cols.Fixed + 2)), 3)
                m_Grid(r, m_Grid.Cols.Fixed + 6) = _ProjFee.TheValue(m_Grid(r, m_Grid.Cols.Fixed + 2))
            Else
                If Convert.ToInt32(m_Grid(r, m_Grid.Cols.Fixed + 8)) < 0 Then
                    m_Grid(r, m_Grid.Cols.Fixed + 4) = DBNull.Value
                    m_Grid(r, m_Grid.Cols.Fixed + 5) = DBNull.Value
                    m_Grid(r, m_Grid.Cols.Fixed + 6) = _ProjFee.TheValue(m_Grid(r, m_Grid.Cols.Fixed + 2))
                End If
            End If
        Next

        Return result
    End Function
#End Region

#Region "button event"
    Private Sub ButtonCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCopy.Click
        ' Copies from the header row down, from the code column to the third-from-last column.
        ' This leaves out the Id column and the last two columns.
        Clipboard.SetDataObject(m_Grid.GetCellRange(0, m_Grid.Cols.Fixed + 1, m_Grid.Rows.Count - 1, m_Grid.Cols.Count - 3).Clip)
    End Sub

    ''' <summary>
    ''' Up and Down are enabled only between two material rows (see UpdateSates).
    ''' </summary>
    Private Sub ButtonUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonUp.Click
        ExchangeRows(m_Grid.Row, m_Grid.Row - 1)
    End Sub

    Private Sub ButtonDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDown.Click
        ExchangeRows(m_Grid.Row, m_Grid.Row + 1)
    End Sub

    Private Sub ButtonSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSave.Click
        ' Recomputing first makes the saved custom amounts match what the grid shows.
        _resultPrice = ReComputeValues()

        ' The transaction object is passed to every save call, so clearing and rewriting either
        ' all commit or all roll back.
        Dim command As SqlTransaction = _Parent.TheItem.Connection.BeginTransaction()
        Try
            _ProjFee.ClearCustomFee(command, _PriceId)

            Dim counter As Integer = 1
            ' Material rows get order numbers in grid order from one counter shared by all fee
            ' groups. For example, material rows under two fees become 1, 2, 3 in the order they
            ' appear.
            For r As Integer = m_Grid.Rows.Fixed To m_Grid.Rows.Count - 1
                If Convert.ToInt32(m_Grid(r, m_Grid.Cols.Fixed + 8)) > 0 Then
                    _ProjFee.SavePriceDetailOrder(command, counter, m_Grid(r, m_Grid.Cols.Fixed + 0))
                    counter += 1
                Else
                    If CanCustom(r) AndAlso m_Grid.GetCellCheck(r, m_Grid.Cols.Fixed + 7) = CheckEnum.Checked Then
                        _ProjFee.SavePriceCustomFee(command, _PriceId, m_Grid(r, m_Grid.Cols.Fixed + 0), m_Grid(r, m_Grid.Cols.Fixed + 4))
                    End If
                End If
            Next
            command.Commit()
        Catch ex As Exception
            command.Rollback()
            MessageBox.Show(ex.Message)
            ' Returning here leaves the dirty flag set, so closing the dialog prompts again.
            Return
        End Try

        _HaveEdit = False
    End Sub

    Private Sub ButtonRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRefresh.Click
        If _HaveEdit Then
            If Resource.ShowYesNo("SAVE_EDIT_PRICE", True) Then
                ButtonSave_Click(Nothing, Nothing)
            End If
        End If
        ' Remembers the selected row and restores it only if that row still exists after the
        ' reload.
        Dim curRow As Integer = m_Grid.Row

        _ProjFee.ReLoad()
        _ProjFee.LoadPriceFee(_PriceId, _TableFee, _TableGlj)

        LoadDataToGrid()

        _resultPrice = ReComputeValues()

        If curRow < m_Grid.Rows.Count Then
            m_Grid.Row = curRow
        End If

        ' Clears the flag even if the user chose not to save, so unsaved edits are dropped by the
        ' reload.
        _HaveEdit = False
    End Sub

    Private Sub ButtonSetPrice_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSetPrice.Click
        Using dlg As New SetMaterialPriceDlg(Convert.ToInt32(_PriceId), _Parent.TheItem.Connection)
            If dlg.ShowDialog() = DialogResult.OK Then
                ' Reloads so the new material prices show up. This can prompt to save pending
                ' edits first.
                ButtonRefresh_Click(Nothing, Nothing)
            End If
        End Using
    End Sub
#End Region

#Region "grid event"
    Private Sub m_Grid_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_Grid.BeforeEdit
        ' Only the amount and custom-check cells of custom-capable rows are editable. Every other
        ' cell edit is cancelled.
        If e.Col = ColAmount + m_Grid.Cols.Fixed OrElse e.Col = ColCustom + m_Grid.Cols.Fixed Then
            If CanCustom(e.Row) Then
                e.Cancel = False
                Return
            End If
        End If

        e.Cancel = True
    End Sub

    Private Sub m_Grid_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_Grid.AfterEdit
        _HaveEdit = True

        ' Updates the price label and the grid. The returned total is discarded, so ResultPrice
        ' stays unchanged until a save or refresh.
        ReComputeValues()
    End Sub

    Private Sub m_Grid_ValidateEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.ValidateEditEventArgs) Handles m_Grid.ValidateEdit
        If e.Col = ColAmount + m_Grid.Cols.Fixed Then
            Try
                ' Text that does not parse as a decimal cancels the edit. A changed amount ticks
                ' the custom box so ReComputeValues will use it.
                Dim newValue As Decimal = Decimal.Parse(m_Grid.Editor.Text)
                If Not m_Grid(e.Row, e.Col).Equals(newValue) Then
                    m_Grid.SetCellCheck(e.Row, ColCustom + m_Grid.Cols.Fixed, CheckEnum.Checked)
                End If
            Catch ex As Exception
                e.Cancel = True
            End Try
        End If
    End Sub

    Private Sub m_Grid_OwnerDrawCell(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs) Handles m_Grid.OwnerDrawCell
        If e.Col < 1 Then
            Return
        End If

        If e.Row < 1 Then
            Return
        End If

        ' On rows that cannot be customised, only the background and border are drawn, which hides
        ' the check box in the custom column.
        If e.Col = ColCustom + m_Grid.Cols.Fixed AndAlso (Not CanCustom(e.Row)) Then
            e.DrawCell(DrawCellFlags.Background Or DrawCellFlags.Border)
            e.Handled = True
            Return
        End If

        e.Handled = False
    End Sub

    Private Sub m_Grid_AfterResizeColumn(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_Grid.AfterResizeColumn
        ' Writes the new width back into the settings array used at load time.
        _Widths(e.Col) = m_Grid.Cols(e.Col).Width
    End Sub


#End Region

#Region "form event"
    Private Sub PriceFeeDlg_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The handler is removed again in Closed, since Application.Idle would otherwise keep
        ' calling into this form.
        AddHandler Application.Idle, AddressOf UpdateSates
    End Sub

    ''' <summary>
    ''' Runs on every idle pass. It enables Up or Down only when the selected row and the
    ''' neighbouring row are both material rows, so material rows can never be moved across a fee
    ''' row.
    ''' </summary>
    Private Sub UpdateSates(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim enable As Boolean = (m_Grid.Row >= m_Grid.Rows.Fixed AndAlso m_Grid.Row < m_Grid.Rows.Count)
        If enable Then
            If Convert.ToInt32(m_Grid(m_Grid.Row, ColGljSort + m_Grid.Cols.Fixed)) > 0 Then
                If m_Grid.Row + 1 < m_Grid.Rows.Count AndAlso Convert.ToInt32(m_Grid(m_Grid.Row + 1, m_Grid.Cols.Fixed + ColGljSort)) > 0 Then
                    Me.ButtonDown.Enabled = True
                Else
                    Me.ButtonDown.Enabled = False
                End If

                If m_Grid.Row - 1 >= m_Grid.Rows.Fixed AndAlso Convert.ToInt32(m_Grid(m_Grid.Row - 1, m_Grid.Cols.Fixed + ColGljSort)) > 0 Then
                    Me.ButtonUp.Enabled = True
                Else
                    Me.ButtonUp.Enabled = False
                End If
            Else
                Me.ButtonDown.Enabled = False
                Me.ButtonUp.Enabled = False
            End If
        Else
            Me.ButtonDown.Enabled = False
            Me.ButtonUp.Enabled = False
        End If
    End Sub

    Private Sub PriceFeeDlg_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' Closing with unsaved edits offers one last save. Declining discards the edits.
        If _HaveEdit Then
            If Resource.ShowYesNo("SAVE_EDIT_PRICE", True) Then
                ButtonSave_Click(Nothing, Nothing)
            End If
        End If

        RemoveHandler Application.Idle, AddressOf UpdateSates
    End Sub
#End Region

End Class
