' Shows a read-only breakdown of a semi-price or ration fee in a grid and exposes the computed
' total through ResultPrice and LimitResultPrice. The constructor stores the ids and connection,
' then SpecialInitial lays out the columns and calls LoadData, which fills _TableFee and _TableGlj
' and computes both totals. When a ProjFee is loaded, each fee row is followed by its matching
' GljSort rows; otherwise only the _TableGlj rows are listed. Refresh reloads the ProjFee before
' repeating LoadData.
Imports WaterCost.Module

Public Class SemiFeeDlg

	Private _PriceId, _RationId, _FeeSortId As Object
	Private _Conn As SqlClient.SqlConnection
	Private _Result, _LimitResult As Decimal
	Private _ProjFee As ProjFee
	Private _Widths() As Integer
	Private _TableFee As DataTable
	Private _TableGlj As DataTable


	Public Sub New(ByVal conn As SqlClient.SqlConnection, ByVal name As String, _
	  ByVal priceId As Object, ByVal rationId As Object, ByVal feeSortId As Object)
		MyBase.New()
		InitializeComponent()

		' A null rationId selects the semi-price caption here and the semi-price branch in
		' LoadData.
		If rationId Is Nothing Then
			Me.Text = name & " — " & Resource.Items("CAPTION_SEMIPRICEFEENAME")
		Else
			Me.Text = name & " — " & Resource.Items("CAPTION_RATIONFEENAME")
		End If
		_PriceId = priceId
		_RationId = rationId
		_FeeSortId = feeSortId
		_Conn = conn
		SpecialInitial()
	End Sub

#Region " 属性 "

	Public ReadOnly Property ResultPrice() As Decimal
		Get
			Return _Result
		End Get
	End Property

	Public ReadOnly Property LimitResultPrice() As Decimal
		Get
			Return _LimitResult
		End Get
	End Property

#End Region

#Region " 私有函数 "

	Private Sub SpecialInitial()
		If Win.Setting.UITheme = Win.UIConfig.UIThemeEnum.Office2003 Then
			Me.BackColor = Color.WhiteSmoke
		End If
		Win.WinUtility.SetGridFace(m_Grid, True)
		m_Grid.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
		m_Grid.AllowEditing = False
		m_Grid.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
		Dim str() As String = Captions.Split("|"c)
		' The width array is indexed by column, so it needs at least as many entries as Captions
		' has parts (10); AfterResizeColumn writes back into this same array.
		_Widths = CType(Win.Setting.WidthGroup.Item("ITEM_RATION_FEE"), Integer())
		' Captions begins with "|", so splitting gives 10 parts with an empty first one for column
		' 0.
		m_Grid.Cols.Count = str.Length
		For i As Integer = 0 To str.Length - 1
			m_Grid.Cols(i).Width = _Widths(i)
			m_Grid.Cols(i).Caption = str(i)
			If i > 0 Then
				' Column 9 is Integer, columns 1 to 3 are String, and columns 4 to 8 are Decimal.
				If i = str.Length - 1 Then
					m_Grid.Cols(i).DataType = GetType(Integer)
				ElseIf i < 4 Then
					m_Grid.Cols(i).DataType = GetType(String)
				Else
					m_Grid.Cols(i).DataType = GetType(Decimal)
				End If
			End If
		Next
		' A null or zero fee sort id converts to 0, which leaves _ProjFee as Nothing and selects
		' the direct loaders.
		If Convert.ToInt32(_FeeSortId) > 0 Then
			_ProjFee = ProjFee.GetProjFee(_Conn, _FeeSortId)
		End If
		' With one fixed column these are columns 4, 5 and 6, the amount, unit price and total,
		' shown with 3, 2 and 2 decimals.
		m_Grid.Cols(m_Grid.Cols.Fixed + 3).Format = "0." & New String("0"c, 3)
		m_Grid.Cols(m_Grid.Cols.Fixed + 4).Format = "0." & New String("0"c, 2)
		m_Grid.Cols(m_Grid.Cols.Fixed + 5).Format = "0." & New String("0"c, 2)
		LoadData()
	End Sub

	Private Sub LoadData()
		m_Grid.Redraw = False
		If _RationId Is Nothing Then
			' 查询半费法
			If _ProjFee Is Nothing Then
				_LimitResult = ProjFee.LoadDirectSemiPriceFee(_Conn, _PriceId, _TableFee, _TableGlj)
				_Result = _LimitResult
			Else
				_LimitResult = _ProjFee.LoadSemiPriceFee(_PriceId, _TableFee, _TableGlj)
				' With a ProjFee, the displayed total adds CV.VDiffFee on top of the limit total.
				_Result = _LimitResult + _ProjFee.CV.VDiffFee
			End If
		Else ' 定额法
			If _ProjFee Is Nothing Then
				_LimitResult = ProjFee.LoadDirectSemiRationFee(_Conn, _PriceId, _RationId, _TableFee, _TableGlj)
				_Result = _LimitResult
			Else
				_LimitResult = _ProjFee.LoadSemiRationFee(_PriceId, _RationId, _TableFee, _TableGlj)
				_Result = _LimitResult + _ProjFee.CV.VDiffFee
			End If
		End If
		' Clears all data rows but keeps the caption row 0.
		m_Grid.Rows.Count = 1
		m_Grid.Redraw = False
		Dim dr As DataRow
		Dim str As String = Nothing
		Dim idx As Integer
		If _ProjFee Is Nothing Then
			For Each dr In _TableGlj.Rows
				' Items are placed from column 1, so ItemArray position n lands in grid column n +
				' 1.
				m_Grid.AddItem(dr.ItemArray, m_Grid.Rows.Count, 1)
			Next
		Else
			Dim index As Integer = 1
			For Each tmpDr As DataRow In _TableFee.Rows
				m_Grid.AddItem(tmpDr.ItemArray, index, 1)
				index += 1

				str = _ProjFee.GetFormulaType(tmpDr(1))
				If str.Length > 0 Then
					' The filter left on DefaultView limits the loop below to GljSort values from
					' this fee row's formula type.
					_TableGlj.DefaultView.RowFilter = "GljSort in (" & str & ")"
					For idx = 0 To _TableGlj.DefaultView.Count - 1
						m_Grid.AddItem(_TableGlj.DefaultView.Item(idx).Row.ItemArray, index, 1)
						index += 1
					Next
				End If
			Next
		End If
		LabelPriceNum.Text = "合计: " & Win.WinUtility.RoundEx(_Result, 2).ToString
		m_Grid.Redraw = True
	End Sub

#End Region

#Region " 事件处理 "

	Private Sub ButtonCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCopy.Click
		' Copies every row, from the first non-fixed column through the second-to-last, leaving
		' out the last (NameSort) column.
		Clipboard.SetDataObject(m_Grid.GetCellRange(0, m_Grid.Cols.Fixed, m_Grid.Rows.Count - 1, m_Grid.Cols.Count - 2).Clip)
	End Sub

	Private Sub m_Grid_AfterResizeColumn(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_Grid.AfterResizeColumn
		_Widths(e.Col) = m_Grid.Cols(e.Col).Width
	End Sub

	Private Sub ButtonRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonRefresh.Click
		If Not _ProjFee Is Nothing Then
			' Reloads the ProjFee first so that LoadData reads current values.
			_ProjFee.ReLoad()
		End If
		Call LoadData()
	End Sub

#End Region

	' 0编号
	' 1名称及规格
	' 2单位
	' 3数量
	' 4单价
	' 5合价
	' 6GljSort
	' 7NameNew
	' 8NameSort
#Region " 公开常量 "
	''' <summary>
	''' These indexes follow the numbering in the list above, with 6 (GljSort) having no constant.
	''' </summary>
	Public Const ColUserCode As Integer = 0
	Public Const ColName As Integer = 1
	Public Const ColUnit As Integer = 2
	Public Const ColAmount As Integer = 3
	Public Const ColPrice As Integer = 4
	Public Const ColTotal As Integer = 5
	Public Const ColNameNew As Integer = 7
	Public Const ColNameSort As Integer = 8
	Public Const Captions As String = "|编号|名称及规格|单位|数量|单价|合价|GljSort|NameNew|NameSort"
#End Region


End Class
