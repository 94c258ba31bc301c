' Shows the fee rows of one ration under one price, each followed by its matching resource rows,
' and fills in computed amounts and totals. The constructor stores the ids and then calls
' SpecialInitial. SpecialInitial gets a ProjFee for the fee sort, loads the fee and resource
' tables, builds the grid columns from the resource table, then runs LoadDataToGrid and
' ReComputeValues in that order. The refresh button reloads the ProjFee and repeats the load, fill
' and compute steps. ComputePriceFee_Road instead merges the fee and resource tables of every
' ration under the price, scaling each ration's rows by its amount.
Imports WaterCost.Win
Imports WaterCost.Module
Imports C1.Win.C1FlexGrid
Public Class RationFeeDlg
    Inherits Win.InheritsForms

    Private _Parent As FormItem
    Private _ProjFee As ProjFee
    Private _PriceId As Object
    Private _RationId As Object
    Private _FeeSortId As Object
    Private _IsViewPrice As Boolean
    ''' <summary>
    ''' Running sum of each ration's fee value times its amount, built in ComputePriceFee_Road and
    ''' shown in LabelPriceNum.
    ''' </summary>
    Private _PriceFee As Double = 0

    ''' <summary>
    ''' Column indexes are relative to the first non-fixed column, so every grid access adds
    ''' m_Grid.Cols.Fixed to them.
    ''' </summary>
    Public Const ColUserCode As Integer = 0
    Public Const ColName As Integer = 1
    Public Const ColUnit As Integer = 2
    Public Const ColAmount As Integer = 3
    Public Const ColPrice As Integer = 4
    Public Const ColTotal As Integer = 5
    Public Const ColGljSort As Integer = 6
    Public Const ColNameNew As Integer = 7
    Public Const ColNameSort As Integer = 8

    ''' <summary>
    ''' Because the string starts with "|", Split yields an empty first caption for the fixed
    ''' column, so caption i lines up with grid column i.
    ''' </summary>
    Public Const Captions As String = "|" & "编号" & "|" & "名称及规格" & "|" & "单位" & "|" & "数量" & "|" & "单价" & "|" & "合价" & "|GljSort|GljCode|Memo|NameNew|NameSort"

    Sub New(ByVal priceId As Object, ByVal rationId As Object, ByVal priceName As String, ByVal feeSortId As Object _
    , ByVal parent As FormItem, Optional ByVal IsViewPrice As Boolean = False)

        InitializeComponent()
        Me.Text = priceName & " — " & Resource.Items("CAPTION_RATIONFEENAME")
        _PriceId = priceId
        _Parent = parent
        _FeeSortId = feeSortId
        _RationId = rationId
        _IsViewPrice = IsViewPrice
        ' SpecialInitial reads _Parent, _FeeSortId, _PriceId and _RationId, so it must run after
        ' they are assigned.
        SpecialInitial()
    End Sub

    Private Sub SpecialInitial()
        If Setting.UITheme = UIConfig.UIThemeEnum.whidnettEnum Then
            Me.BackColor = Color.WhiteSmoke
        End If

        WinUtility.SetGridFace(m_Grid, True)
        m_Grid.AllowSorting = AllowSortingEnum.None
        m_Grid.AllowEditing = False
        m_Grid.FocusRect = FocusRectEnum.None

        _ProjFee = ProjFee.GetProjFee(_Parent.TheItem.Connection, _FeeSortId)
        ' Both tables are read straight after this call, so LoadRationFee must leave _TableFee and
        ' _TableGlj set.
        _ProjFee.LoadRationFee(_PriceId, _RationId, _TableFee, _TableGlj)

        ' Keeps only the fixed column, then adds one grid column per resource-table column. Fee
        ' rows are added by position into the same columns.
        m_Grid.Cols.Count = 1
        Dim col As Column
        For Each c As DataColumn In _TableGlj.Columns
            col = m_Grid.Cols.Add()
            col.DataType = c.DataType
        Next
        ' Amount shows three decimals; price and total show two.
        m_Grid.Cols(m_Grid.Cols.Fixed + ColAmount).Format = "0." & New String("0"c, 3)
        m_Grid.Cols(m_Grid.Cols.Fixed + ColPrice).Format = "0." & New String("0"c, 2)
        m_Grid.Cols(m_Grid.Cols.Fixed + ColTotal).Format = "0.00"

        Dim _Captions() As String = Captions.Split("|"c)
        ' Indexed by grid column, fixed column included, so the group needs at least Cols.Count
        ' entries. AfterResizeColumn writes user changes back into this array.
        _Widths = Setting.WidthGroup("ITEM_RATION_FEE")

        For _i As Integer = 0 To m_Grid.Cols.Count - 1
            m_Grid.Cols(_i).Width = _Widths(_i)
            m_Grid.Cols(_i).Caption = _Captions(_i)
        Next

        LoadDataToGrid()
        ReComputeValues()
    End Sub

    ''' <summary>
    ''' A row is a percentage fee when its unit is exactly "%" and its GljSort is negative. For
    ''' example, "%" with GljSort -1 gives True, while "%" with GljSort 3 gives False. Row 0 is the
    ''' header and is always rejected.
    ''' </summary>
    Private Function IsFetchFee(ByVal row As Integer) As Boolean
        If row < 1 Then Return False

        If "%".Equals(m_Grid(row, m_Grid.Cols.Fixed + ColUnit)) AndAlso Convert.ToInt32(m_Grid(row, m_Grid.Cols.Fixed + ColGljSort)) < 0 Then
            Return True
        End If

        Return False
    End Function

    Private _TableFee As DataTable
    Private _TableGlj As DataTable

    ''' <summary>
    ''' Rebuilds the grid below the header. Each fee row is added, then directly under it come the
    ''' resource rows whose GljSort is in the list GetFormulaType returns for that fee. For example,
    ''' a result of "1,2" gives the filter "GljSort in (1,2)".
    ''' </summary>
    Private Sub LoadDataToGrid()
        ' Redraw is turned off during the bulk AddItem calls and restored at the end.
        m_Grid.Redraw = False
        m_Grid.Rows.Count = 1
        Dim r As Integer = 1

        Dim _procedure As String
        For Each _row As DataRow In _TableFee.Rows
            m_Grid.AddItem(_row.ItemArray, r, 1)
            r += 1

            _procedure = _ProjFee.GetFormulaType(_row(1))

            If _procedure.Length > 0 Then
                ' The filter stays on the DefaultView after the loop. An empty procedure string
                ' adds no resource rows for that fee.
                _TableGlj.DefaultView.RowFilter = "GljSort in (" & _procedure & ")"
                For _i As Integer = 0 To _TableGlj.DefaultView.Count - 1
                    m_Grid.AddItem(_TableGlj.DefaultView(_i).Row.ItemArray, r, 1)
                    r += 1
                Next
            End If
        Next
        m_Grid.Redraw = True

        ' A grid holding only the header row means no fee rows were loaded. The warning appears
        ' only when NotShowAll is also true.
        If m_Grid.Rows.Count = 1 AndAlso ItemFetchFee.NotShowAll(_Parent.TheItem.Connection, _FeeSortId) Then
            Me.LabelWar.Text = Resource.Items("WAR_FEE_NOSHOWALL")
        End If
    End Sub
    Private Sub ReComputeValues()
        Dim ret As Boolean = False
        If ret Then Return

        ' Values are cleared and constants reset before ComputeFee each time this runs, including
        ' after a refresh. The per-row lookups by fee name come after ComputeFee.
        _ProjFee.ClearAllValues()
        _ProjFee.ResetConstValues()
        Dim p As Decimal = _ProjFee.ComputeFee
        LabelPriceNum.Text = p.ToString("0.00")
        For i As Integer = m_Grid.Rows.Fixed To m_Grid.Rows.Count - 1
            ' Percentage fees get both their base amount and their value from ProjFee. Other rows
            ' with negative GljSort have amount and price blanked and only the total set. Rows
            ' with GljSort of zero or more keep their loaded figures.
            If IsFetchFee(i) Then
                m_Grid(i, m_Grid.Cols.Fixed + ColAmount) = _ProjFee.TheBaseValue(m_Grid(i, m_Grid.Cols.Fixed + ColName))
                m_Grid(i, m_Grid.Cols.Fixed + ColTotal) = _ProjFee.TheValue(m_Grid(i, m_Grid.Cols.Fixed + ColName))
            ElseIf Convert.ToInt32(m_Grid(i, m_Grid.Cols.Fixed + ColGljSort)) < 0 Then
                m_Grid(i, m_Grid.Cols.Fixed + ColAmount) = DBNull.Value
                m_Grid(i, m_Grid.Cols.Fixed + ColPrice) = DBNull.Value

                m_Grid(i, m_Grid.Cols.Fixed + ColTotal) = _ProjFee.TheValue(m_Grid(i, m_Grid.Cols.Fixed + ColName))
            End If
        Next
    End Sub

    Private Sub ButtonCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCopy.Click
        ' Copies from the header row to the last row, and from the first non-fixed column to the
        ' second-to-last column, so the last column is left out.
        Clipboard.SetDataObject(m_Grid.GetCellRange(0, m_Grid.Cols.Fixed, m_Grid.Rows.Count - 1, m_Grid.Cols.Count - 2).Clip)
    End Sub

    Private Sub ButtonRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonRefresh.Click
        ' Repeats the SpecialInitial load sequence without rebuilding the columns or captions.
        _ProjFee.ReLoad()
        _ProjFee.LoadRationFee(_PriceId, _RationId, _TableFee, _TableGlj)
        LoadDataToGrid()
        ReComputeValues()
    End Sub
    Private _Widths() As Integer
    Private Sub m_Grid_AfterResizeColumn(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_Grid.AfterResizeColumn
        ' Keeps the width array in step with the user's resize, using the same column index as the
        ' grid.
        _Widths(e.Col) = m_Grid.Cols(e.Col).Width
    End Sub


    ''' <summary>
    ''' Loads every ration linked to the price, together with its fee sort and amount. The PriceId
    ''' is inserted with String.Format.
    ''' </summary>
    Private Sub ComputePriceFee_Road()
        'Calculate all price fee
        Dim _sql As String = "select A.priceid,A.rationid,B.sort as FeesortId " & _
                                               ",A.amount,B.unit as Deunit ,B.name as Dname,B.rationcode as decode " & _
                                              ",'' as Iname ,0.00 as DAMOUNT ,'' as chapter ,'' as ContractCode" & _
                                              ",0.00 as IAmount,0.00 as Iprice ,'' as Iunit ,'' as Icode  " & _
                                              "from projPriceandration A , ProjRation B " & _
                                              "where A.rationid=B.rationid and Priceid={0} " & _
                                              "order by A.priceid"
        Dim _table As DataTable = SqlHelper.ExecuteDataset(_Parent.TheItem.Connection, CommandType.Text _
                                                           , String.Format(_sql, _PriceId)).Tables(0)
        Dim _sortId As Integer
        Dim _rationId As Integer
        Dim amount As Double = 0.0
        Dim fee As Double = 0.0
        Dim isFirstRow As Boolean = True
        Dim _TableFeeRoad As DataTable
        Dim _TableGljRoad As DataTable
        For i As Integer = 0 To _table.Rows.Count - 1
            _sortId = CInt(_table.Rows(i)("FeesortId"))
            _rationId = CInt(_table.Rows(i)("RationId"))
            amount = CDbl(_table.Rows(i)("amount"))
            ' _ProjFee is replaced for each ration by the one for that ration's fee sort, so
            ' afterwards it holds the last ration's.
            _ProjFee = ProjFee.GetProjFee(_Parent.TheItem.Connection, _sortId)
            Dim value As Double
            ' Returns the ration's fee value and fills the two road tables, which are then scaled
            ' by the ration amount.
            value = Convert.ToDouble(_ProjFee.GetReportPriceFeeRoadRation(_sortId, _rationId, _TableFeeRoad, _TableGljRoad))
            _PriceFee += value * amount
            ' Turns per-unit figures into totals for this ration. For example, a total of 12.5
            ' with amount 4 becomes 50. A null fee amount stays null.
            For Each _r As DataRow In _TableGljRoad.Rows
                _r("total") = CDbl(_r("total")) * amount
                _r("amount") = CDbl(_r("amount")) * amount
            Next
            For Each _r2 As DataRow In _TableFeeRoad.Rows
                _r2("total") = CDbl(_r2("total")) * amount
                If _r2("amount") IsNot DBNull.Value Then
                    _r2("amount") = CDbl(_r2("amount")) * amount
                End If
            Next

            ' The first ration's scaled tables become the base, and later rations are merged into
            ' them.
            If isFirstRow Then
                _TableFee = _TableFeeRoad.Copy
                _TableGlj = _TableGljRoad.Copy
            Else
                '把_TableFeeRoad的数据汇总到_TableFee中
                For Each r As DataRow In _TableFeeRoad.Rows
                    Dim isRepeat As Boolean = False
                    For Each r2 As DataRow In _TableFee.Rows
                        ' Fees are matched by name and their totals are added. Amounts add with
                        ' null counted as 0, for example 2 and 3 give 5. If the sum is 0, the
                        ' existing amount is left unchanged.
                        If CStr(r("name")) = CStr(r2("name")) Then
                            '名称相同的费用
                            r2("total") = CDbl(r2("total")) + CDbl(r("total"))
                            Dim _amount As Double = 0.0
                            If r2("amount") IsNot DBNull.Value Then
                                _amount = CDbl(r2("amount"))
                            End If
                            Dim _amount2 As Double = 0.0
                            If r("amount") IsNot DBNull.Value Then
                                _amount2 = CDbl(r("amount"))
                            End If

                            If _amount + _amount2 <> 0.0 Then
                                r2("amount") = _amount + _amount2
                            End If

                            ' For percentage fees, the rate is kept only when both rows carry the
                            ' same price. For example, 5 and 5 stay 5, while 5 and 3 become 0.
                            If CStr(r("unit")).Trim.Equals("%") Then
                                Dim _price As Double = 0.0
                                If r2("price") IsNot DBNull.Value Then
                                    _price = CDbl(r2("price"))
                                End If
                                Dim _price2 As Double = 0.0
                                If r("price") IsNot DBNull.Value Then
                                    _price2 = CDbl(r("price"))
                                End If
                                If _price = _price2 Then
                                    r2("price") = _price
                                Else
                                    r2("price") = 0
                                End If
                            End If
                            isRepeat = True
                            Exit For
                        End If
                    Next
                    ' An unmatched fee is copied column by column by index, so both fee tables
                    ' must have the same column order.
                    If Not isRepeat Then
                        Dim _newRow As DataRow = Me._TableFee.NewRow
                        For c As Integer = 0 To _TableFee.Columns.Count - 1
                            _newRow(c) = r(c)
                        Next
                        _TableFee.Rows.Add(_newRow)
                    End If
                Next

                '把_TableGljRoad的数据汇总到_TableGlj中
                For Each x As DataRow In _TableGljRoad.Rows
                    Dim yyesNo As Boolean = False
                    For Each y As DataRow In _TableGlj.Rows
                        ' Resources are matched by GljCode, and their total and amount are summed
                        ' directly.
                        If CStr(x("GljCode")) = CStr(y("GljCode")) Then
                            y("total") = CDbl(y("total")) + CDbl(x("total"))
                            y("amount") = CDbl(y("amount")) + CDbl(x("amount"))
                            yyesNo = True
                            Exit For
                        End If
                    Next
                    If Not yyesNo Then
                        Dim _newRow As DataRow = Me._TableGlj.NewRow
                        For c As Integer = 0 To _TableGlj.Columns.Count - 1
                            _newRow(c) = x(c)
                        Next
                        _TableGlj.Rows.Add(_newRow)
                    End If
                Next
            End If
            isFirstRow = False
        Next

        ' Shows the summed price fee of all rations with two decimals.
        Me.LabelPriceNum.Text = _PriceFee.ToString("0.00")
    End Sub
End Class
