' Lists materials for one price id in an editable grid and, on OK, saves each row's budget unit
' price back under its hidden key.
Imports WaterCost.Module

Public Class SetMaterialPriceDlg

	Private _PriceId As Integer
	Private _conn As SqlClient.SqlConnection


	Public Sub New(ByVal priceId As Integer, ByVal conn As SqlClient.SqlConnection)
		MyBase.New()
		InitializeComponent()

		_PriceId = priceId
		_conn = conn
		SpecialInitial()
	End Sub

#Region " 私有函数 "
	Private Sub SpecialInitial()
		If Win.Setting.UITheme = Win.UIConfig.UIThemeEnum.Office2003 Then
			Me.BackColor = Color.WhiteSmoke
		End If
		Win.WinUtility.SetGridFace(m_Grid, True)
		m_Grid.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
		' Columns 1 to 4 are assumed to be key, name, unit and budget price; only the price column
		' remains editable.
		Dim td As DataTable = ProjPrice.Get0Material(_conn, _PriceId)
		m_Grid.DataSource = td
		m_Grid.Cols(0).Width = 16
		m_Grid.Cols(1).Visible = False
		m_Grid.Cols(2).AllowEditing = False
		m_Grid.Cols(2).Caption = "名称"
		m_Grid.Cols(2).Width = 200
		m_Grid.Cols(3).AllowEditing = False
		m_Grid.Cols(3).Caption = "单位"
		m_Grid.Cols(4).Caption = "预算单价"
	End Sub

#End Region

	Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
		' Row 0 is the header; each data row is saved through its own UpdateOnePirce call, and an
		' empty price cell makes Convert.ToDecimal throw.
		For i As Integer = 1 To m_Grid.Rows.Count - 1
			PriceMaterial.UpdateOnePirce(_conn, Convert.ToDecimal(m_Grid(i, 4)), m_Grid(i, 1).ToString)
		Next
		Me.DialogResult = DialogResult.OK
		Me.Close()
	End Sub

End Class
