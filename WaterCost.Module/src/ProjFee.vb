Imports System.Data.SqlClient
Imports CustomFormula
''' <summary>
''' Computes fee totals for prices, semi-finished prices and rations by evaluating one fee sort's
''' named formula items against cost totals read from stored procedures. ReLoad builds a table of
''' ComputeItems from the fee sort's item rows and a parser for its price formula. A loader fills
''' ConstValues from output parameters and queries. ResetConstValues copies those into fixed-name
''' items, and ComputeFee or a Quick* method resolves formula items recursively, then feeds the
''' named values into the price formula. Instances are shared per fee sort id through a static cache
''' that every ReLoad overwrites, and the shared batch methods walk result rows and write computed
''' prices back to the database.
''' </summary>
Public Class ProjFee
    ''' <summary>
    ''' Shared by all callers: fee sort id to ProjFee. ReLoad stores each instance here, so building
    ''' a new ProjFee for an id replaces the cached one.
    ''' </summary>
    Private Shared _FeeSortCach As New Hashtable()
    Private _Conn As SqlConnection
    ''' <summary>
    ''' Untyped fee sort id. It is the cache key and the argument to the formula and item queries in
    ''' ReLoad, and LoadRationFee and the semi loaders also read it.
    ''' </summary>
    Private _feeSortId
    ''' <summary>
    ''' Remains Nothing until one of the loaders (LoadPriceFee, LoadRationFee, ComputeRationFee,
    ''' ComputeRationFeeRoad or a semi loader) runs. ResetConstValues reads it, so that call must
    ''' come after a loader.
    ''' </summary>
    Private _ConstV As ConstValues
    ''' <summary>
    ''' Exposes the totals from the most recent loader call. Each loader replaces the object with a
    ''' new one.
    ''' </summary>
    Public ReadOnly Property CV() As ConstValues
        Get
            Return _ConstV
        End Get
    End Property
    ''' <summary>
    ''' Parser for the fee sort's overall price formula. GetResult takes values in the order of
    ''' _PriceParaNames.
    ''' </summary>
    Private _PricePhaser As FormulaParser
    ''' <summary>
    ''' Parameter names that SetFormula returns. Position i of the array passed to GetResult must
    ''' hold the value of the item named here at i, and a name with no item gets 0.
    ''' </summary>
    Private _PriceParaNames() As String
    ''' <summary>
    ''' Item name (key column of the fee rows, or one of the eight brace-wrapped constant names)
    ''' mapped to its ComputeItem.
    ''' </summary>
    Private _ComputeItems As Hashtable
    ''' <summary>
    ''' Counts the nested ComputeItemPrice calls made since the last top-level call. At more than
    ''' 1000, evaluation stops.
    ''' </summary>
    Private _ComputeCount As Integer
    Private _FirstItem As String

    ''' <summary>
    ''' Private, so instances come only from GetProjFee or the shared methods below. ReLoad runs at
    ''' once, so a new instance already holds its items and parser and sits in the cache.
    ''' </summary>
    Private Sub New(ByVal conn As SqlConnection, ByVal feeSortId As Object)
        _Conn = conn
        _feeSortId = feeSortId
        ReLoad()
    End Sub

    ''' <summary>
    ''' Returns the cached instance for the id with every item reset, or builds a new one. A cached
    ''' instance keeps the connection it was built with and ignores conn.
    ''' </summary>
    Public Shared Function GetProjFee(ByVal conn As SqlConnection, ByVal FeeSortId As Object) As ProjFee
        If _FeeSortCach.Contains(FeeSortId) Then
            Dim pf As ProjFee = CType(_FeeSortCach(FeeSortId), ProjFee)
            pf.ClearAllValues()
            Return pf
        Else
            Return New ProjFee(conn, FeeSortId)
        End If
    End Function

    ''' <summary>
    ''' Reads an item's BaseValue, or 0 for a name with no item. Writing to a name with no item does
    ''' nothing, so values for unknown names from the database are dropped silently.
    ''' </summary>
    Default Public Property TheBaseValue(ByVal key) As Decimal
        Get
            If (_ComputeItems.Contains(key)) Then
                Return CType(_ComputeItems(key), ComputeItem).BaseValue
            End If
            Return 0
        End Get
        Set(ByVal Value As Decimal)
            If (_ComputeItems.Contains(key)) Then
                CType(_ComputeItems(key), ComputeItem).SetBaseValue(Value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reads the item's Value, which ComputeFee and ComputeItemPrice feed into formulas. Returns 0
    ''' for an unknown name.
    ''' </summary>
    Public ReadOnly Property TheValue(ByVal key) As Decimal
        Get
            If (_ComputeItems.Contains(key)) Then
                Return CType(_ComputeItems(key), ComputeItem).Value
            End If
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Maps an item whose formula is exactly one of the constant names to a fee-type code string.
    ''' The query runs on every call, even for an unknown key. An unknown key or any other formula
    ''' gives an empty string.
    ''' </summary>
    Public Function GetFormulaType(ByVal key) As String
        Dim sql As String = "Select IsSemi" & vbTab & "FROM DBO.ItemSetup "
        ' Takes the IsSemi flag from the first row that ItemSetup returns. The flag matters only
        ' for the machine branch below.
        Dim flagStye As Boolean = CBool(SqlHelper.ExecuteScalar(_Conn, CommandType.Text, sql))
        If (_ComputeItems.Contains(key)) Then
            Dim formula As String = CType(_ComputeItems(key), ComputeItem).Formula
            If (formula.Equals("{人工费}")) Then
                Return CInt(ItemDataItemFeeType.人工).ToString()
            ElseIf (formula.Equals("{材料费}")) Then
                Return CInt(ItemDataItemFeeType.材料).ToString()
            ElseIf (formula.Equals("{机械使用费}")) Then
                ' When the flag is true, the result lists two codes joined by ", ". Otherwise a
                ' third code is appended, so callers must split the string rather than parse one
                ' number.
                If flagStye Then
                    Return (CInt(ItemDataItemFeeType.机械)).ToString() + ", " + (CInt(ItemDataItemFeeType.机械费)).ToString()
                Else
                    Return (CInt(ItemDataItemFeeType.机械)).ToString() + ", " + (CInt(ItemDataItemFeeType.机械费)).ToString() + ", " + (CInt(ItemDataItemFeeType.大型机械)).ToString()
                End If
            ElseIf (formula.Equals("{中间单价}")) Then
                Return CInt(ItemDataItemFeeType.定额).ToString()
            ElseIf (formula.Equals("{未计价装置性材料费}")) Then
                Return CInt(ItemDataItemFeeType.装置性).ToString()
            ElseIf (formula.Equals("{其它费用}")) Then
                Return CInt(ItemDataItemFeeType.其他).ToString()
            ElseIf (formula.Equals("{甲供材料原价}")) Then
                Return CInt(ItemDataItemFeeType.甲供).ToString()
            ElseIf (formula.Equals("{价差}")) Then
                ' Returns a fixed marker rather than an enum code for the difference item.
                Return "-100"
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Rebuilds this instance from the database. Existing items are cleared, the price formula is
    ''' parsed again and the item rows are read again. Values set earlier are lost.
    ''' </summary>
    Public Sub ReLoad()
        If (_ComputeItems Is Nothing) Then
            _ComputeItems = New Hashtable()
        Else
            _ComputeItems.Clear()
        End If
        _PricePhaser = New FormulaParser()
        ' SetFormula both prepares the parser and returns the parameter names that ComputeFee must
        ' supply, in order.
        _PriceParaNames = _PricePhaser.SetFormula(ItemFetchFeeSort.GetFormula(_Conn, _feeSortId))
        Dim r As SqlDataReader = ItemFetchFee.GetReader(_Conn, _feeSortId)
        Try
            While (r.Read())
                ' Column 3 is the item name, column 5 its formula and column 6 its decimal value.
                ' A later row with the same name overwrites an earlier one.
                _ComputeItems(r.GetString(3)) = New ComputeItem(r.GetString(5), r.GetDecimal(6))
            End While
        Finally
            ' Closing in Finally releases the reader even if a row fails to convert, so the shared
            ' connection is free for the next command.
            r.Close()
        End Try
        ' Registers this instance last, so the cache never holds a half-loaded instance from this
        ' method.
        _FeeSortCach(_feeSortId) = Me
    End Sub

    ''' <summary>
    ''' Resets every item so the next ComputeFee evaluates formula items again. It works on the
    ''' existing objects, so the keys in the table stay the same.
    ''' </summary>
    Public Sub ClearAllValues()
        Dim key
        For Each key In _ComputeItems.Keys
            CType(_ComputeItems(key), ComputeItem).Reset()
        Next
    End Sub

    ''' <summary>
    ''' Replaces the eight constant-name items with new ComputeItems built from _ConstV. Any formula
    ''' item of the same name loaded by ReLoad is overwritten. Throws if no loader has set _ConstV.
    ''' </summary>
    Public Sub ResetConstValues()
        _ComputeItems("{人工费}") = New ComputeItem(_ConstV.VManuleFee)
        _ComputeItems("{机械使用费}") = New ComputeItem(_ConstV.VMachineFee)
        _ComputeItems("{材料费}") = New ComputeItem(_ConstV.VMaterialFee)
        _ComputeItems("{价差}") = New ComputeItem(_ConstV.VDiffFee)
        _ComputeItems("{其它费用}") = New ComputeItem(_ConstV.VOtherFee)
        _ComputeItems("{未计价装置性材料费}") = New ComputeItem(_ConstV.VNotFeeMaterial)
        _ComputeItems("{中间单价}") = New ComputeItem(_ConstV.VSemiFee)
        _ComputeItems("{甲供材料原价}") = New ComputeItem(_ConstV.VMasterGive)
    End Sub

    ''' <summary>
    ''' First evaluates every item that is not yet Ok, passing its own name so each starts a fresh
    ''' recursion count. Then it builds the price formula's argument array from item values.
    ''' Hashtable order does not matter, because ComputeItemPrice resolves dependencies itself.
    ''' </summary>
    Public Function ComputeFee() As Decimal
        _ComputeCount = 0
        Dim key
        For Each key In _ComputeItems.Keys
            Dim ci As ComputeItem = CType(_ComputeItems(key), ComputeItem)
            ' SetBaseValue changes the item object, not the table, so enumerating Keys stays
            ' valid. Adding or removing a key inside this loop would throw.
            If (Not ci.Ok) Then
                ci.SetBaseValue(ComputeItemPrice(ci, key.ToString()))
            End If
        Next
        ' A fee sort without a price formula yields 0, though its items have still been evaluated
        ' above.
        If _PriceParaNames Is Nothing Then
            Return 0
        End If
        ' For example, with names {A},{B} where only {A} is an item worth 5, ps becomes {5, 0}.
        Dim ps(_PriceParaNames.Length - 1) As Double
        For i As Integer = 0 To _PriceParaNames.Length - 1
            If (_ComputeItems.Contains(_PriceParaNames(i))) Then
                ps(i) = CType(_ComputeItems(_PriceParaNames(i)), ComputeItem).Value
            Else
                ps(i) = 0
            End If
        Next
        Return _PricePhaser.GetResult(ps)
    End Function

    ''' <summary>
    ''' Recomputes and stores the price of every row in table 0 of the compute-all procedure. Column
    ''' 0 is the price id and column 1 the fee sort id, then a report amount procedure runs.
    ''' </summary>
    Public Shared Sub ComputeAllPriceFee(ByVal conn As SqlConnection)
        ' Emptying the cache first makes the first row of each fee sort reload its formula and
        ' items from the database. Later rows of the same fee sort reuse that instance with its
        ' values reset by GetProjFee.
        _FeeSortCach.Clear()
        Dim tOrder As DataTable = SqlHelper.ExecuteDataset(conn, CommandType.StoredProcedure, "[dbo].[PR_ProjPrice_ComputeAllPrice]").Tables(0)
        Dim pf As ProjFee
        For Each r As DataRow In tOrder.Rows()
            pf = ProjFee.GetProjFee(conn, r(1))
            ' @Price is declared with precision 25 and scale 2. It receives QuickComputePrice,
            ' which is itself rounded to 2 places.
            Dim costs() As SqlParameter =  _
                    {New SqlParameter("@PriceID", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Default, r(0)), New SqlParameter("@Price", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 25, 2, "", DataRowVersion.Default, pf.QuickComputePrice(r(0)))}
            SqlHelper.ExecuteNonQuery(conn, CommandType.StoredProcedure, "PR_ProjPrice_UpdatePrice", costs)
        Next
        ' Any failure of the amount write-back is swallowed, so the prices already stored stay in
        ' place.
        Try
            SqlHelper.ExecuteDataset(conn, CommandType.StoredProcedure, "[dbo].[PR_Report_SumGlj_WriteAmount]")
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Recomputes RationSumFee for every row in table 1 of the same procedure. Columns 0 to 3 are
    ''' the price id, fee sort id, ration id and amount.
    ''' </summary>
    Public Shared Sub ComputeAllRationFee(ByVal conn As SqlConnection)
        Dim tOrder As DataTable = SqlHelper.ExecuteDataset(conn, CommandType.StoredProcedure, "[dbo].[PR_ProjPrice_ComputeAllPrice]").Tables(1)
        For Each r As DataRow In tOrder.Rows()
            Dim tFee As DataTable = Nothing
            Dim tGlj As DataTable = Nothing
            ' A fresh instance for each row reloads the fee sort from the database and replaces
            ' its cache entry.
            Dim pf As ProjFee = New ProjFee(conn, r(1))
            ' The order matters. ComputeRationFee fills _ConstV, ClearAllValues marks formula
            ' items for recalculation, and ResetConstValues then installs the new totals.
            pf.ComputeRationFee(r(0), r(1), r(2), tFee, tGlj)
            pf.ClearAllValues()
            pf.ResetConstValues()
            ' Stores the fee times the row amount unrounded. For example, a fee of 12.5 and an
            ' amount of 3 store 37.5.
            SqlHelper.ExecuteNonQuery(conn, CommandType.Text, "UPDATE dbo.ProjRation SET RationSumFee=@RationSumFee where rationID=@RationID", New SqlParameter("@RationSumFee", pf.ComputeFee() * CDec(r(3))), New SqlParameter("@RationID", r(2)))
        Next
    End Sub
    ''' <summary>
    ''' Single-ration form of ComputeAllRationFee. It runs the same load, clear, reset and compute
    ''' sequence and writes RationSumFee for the one ration.
    ''' </summary>
    Public Shared Function ComputeOneRationFee(ByVal conn As SqlConnection, ByVal _FeeSortId As Integer, ByVal _RationID As Integer, ByVal _PriceId As Integer, ByVal _Amount As Decimal) As Decimal
        Dim tFee As DataTable = Nothing
        Dim tGlj As DataTable = Nothing
        Dim pf As ProjFee = New ProjFee(conn, _FeeSortId)
        pf.ComputeRationFee(_PriceId, _FeeSortId, _RationID, tFee, tGlj)
        pf.ClearAllValues()
        pf.ResetConstValues()

        ' The database receives this unrounded product. Only the returned value goes through
        ' RoundEx with 2 digits.
        Dim result As Decimal = pf.ComputeFee() * _Amount
        SqlHelper.ExecuteNonQuery(conn, CommandType.Text, "UPDATE dbo.ProjRation SET RationSumFee=@RationSumFee where rationID=@RationID", New SqlParameter("@RationSumFee", result), New SqlParameter("@RationID", CObj(_RationID)))
        Return RoundEx(result, 2)
    End Function
    ''' <summary>
    ''' Same sequence as ComputeOneRationFee, but it uses the road loader, which takes no price id.
    ''' </summary>
    Public Shared Function ComputeOneRationFeeRoad(ByVal conn As SqlConnection, ByVal _FeeSortId As Integer, ByVal _RationID As Integer, ByVal _Amount As Decimal) As Decimal
        Dim tFee As DataTable = Nothing
        Dim tGlj As DataTable = Nothing
        Dim pf As ProjFee = New ProjFee(conn, _FeeSortId)
        pf.ComputeRationFeeRoad(_FeeSortId, _RationID, tFee, tGlj)
        pf.ClearAllValues()
        pf.ResetConstValues()
        Dim result As Decimal = pf.ComputeFee() * _Amount
        SqlHelper.ExecuteNonQuery(conn, CommandType.Text, "UPDATE dbo.ProjRation SET RationSumFee=@RationSumFee where rationID=@RationID", New SqlParameter("@RationSumFee", result), New SqlParameter("@RationID", CObj(_RationID)))
        Return RoundEx(result, 2)
    End Function

    ''' <summary>
    ''' Computes one price's fee for the current fee sort without going through _ConstV. Item
    ''' values, hidden-fee overrides and cost totals are written straight into _ComputeItems. Only
    ''' items the price formula reaches are then evaluated.
    ''' </summary>
    Private Function QuickComputePrice(ByVal priceId) As Decimal
        Dim xparas() As SqlParameter = {New SqlParameter("@PriceId", SqlDbType.Int, 4, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, priceId), _
         New SqlParameter("@DiffPrice", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@ManualTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@MaterialTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@MachineTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@OtherTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@NotFeeMaterial", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@SemiFee", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value)}

        Dim dr As SqlDataReader = Nothing
        Try
            ' With SqlClient, output parameter values are set only after the reader is closed. So
            ' xparas is read only after the Finally block below.
            dr = SqlHelper.ExecuteReader(_Conn, CommandType.StoredProcedure, "dbo.PR_ProjRationDetail_SelectPriceDetailAndFee", xparas)
            While dr.Read()
                ' Each row gives an item name and a base value. Names that are not items of this
                ' fee sort are ignored by the TheBaseValue setter.
                TheBaseValue(dr.GetValue(0)) = dr.GetDecimal(1)
            End While
        Finally
            If (Not dr Is Nothing) Then
                dr.Close()
            End If
        End Try
        ' Hidden-fee rows are applied after the detail rows, so for the same name the hidden-fee
        ' value wins.
        Dim tNot As DataTable = GetNotShowFee(_Conn, priceId)
        For Each r As DataRow In tNot.Rows
            TheBaseValue(r(0)) = CDec(r(1))
        Next
        ' Output parameters 1 to 7 map to the constant items. The {价差} entry is replaced again
        ' further down by the result of the material-type query.
        _ComputeItems("{价差}") = New ComputeItem(xparas(1).Value)
        _ComputeItems("{人工费}") = New ComputeItem(xparas(2).Value)
        _ComputeItems("{材料费}") = New ComputeItem(xparas(3).Value)
        _ComputeItems("{机械使用费}") = New ComputeItem(xparas(4).Value)
        _ComputeItems("{其它费用}") = New ComputeItem(xparas(5).Value)
        _ComputeItems("{未计价装置性材料费}") = New ComputeItem(xparas(6).Value)
        _ComputeItems("{中间单价}") = New ComputeItem(xparas(7).Value)
        Dim Tdb As DataTable
        Dim DBs As DataSet
        Dim Ydb As DataTable
        Dim Adb As DataTable
        Dim M_str As String

        Dim GiveMasterMaterialPrice As Decimal = 0
        Dim GiveMasterPriceDiff As Decimal = 0

        Tdb = PriceMaterial.MaterialColTable(_Conn)
        M_str = ""

        ' The query template depends on which column name MaterialColTable lists: '原价' first, then
        ' '材料原价', otherwise the default template. The price id and 2 are formatted into it.
        If Tdb.Select("ItemName ='原价'").Length >= 1 Then
            M_str = String.Format(Resource.Items("201606_MasterGive_priceYJ"), priceId, 2)
        ElseIf Tdb.Select("ItemName ='材料原价'").Length >= 1 Then
            M_str = String.Format(Resource.Items("201606_MasterGive_priceCLYJ"), priceId, 2)
        Else
            M_str = String.Format(Resource.Items("201606_MasterGive_price"), priceId, 2)
        End If
        ' The result set must have a row in table 0 and in table 2. An empty table makes the
        ' Rows(0) access throw.
        DBs = SqlHelper.ExecuteDataset(_Conn, CommandType.Text, M_str)
        Ydb = DBs.Tables(0)
        ' This value replaces the {价差} value taken from the output parameter above.
        GiveMasterPriceDiff = CDec(Ydb.Rows(0)(0))
        Adb = DBs.Tables(2)
        ' The first cell of table 2 becomes the {甲供材料原价} item, which has no output parameter here.
        GiveMasterMaterialPrice = CDec(Adb.Rows(0)(0))
        _ComputeItems("{甲供材料原价}") = New ComputeItem(GiveMasterMaterialPrice)
        _ComputeItems("{价差}") = New ComputeItem(GiveMasterPriceDiff)
        _ComputeCount = 0
        If _PriceParaNames Is Nothing Then
            Return 0
        End If
        ' Unlike ComputeFee, this loop evaluates lazily. An item is computed only when a price
        ' formula parameter names it, or when such an item depends on it.
        Dim ps(_PriceParaNames.Length - 1) As Double
        For i As Integer = 0 To _PriceParaNames.Length - 1
            If (_ComputeItems.Contains(_PriceParaNames(i))) Then
                Dim ci As ComputeItem = CType(_ComputeItems(_PriceParaNames(i)), ComputeItem)
                ' Items already Ok keep their value. The others are computed with their own name
                ' so the recursion count starts at zero.
                If ci.Ok Then
                    ps(i) = CDbl(ci.Value)
                Else
                    ci.SetBaseValue(ComputeItemPrice(ci, _PriceParaNames(i)))
                    ps(i) = CDbl(ci.Value)
                End If

            Else
                ps(i) = 0
            End If
        Next
        ' Rounded to 2 places, matching the scale of the @Price parameter written by
        ' ComputeAllPriceFee.
        Return RoundEx(_PricePhaser.GetResult(ps), 2)
    End Function

    ''' <summary>
    ''' Loads one price's fee rows, detail rows and cost totals into _ConstV without evaluating
    ''' anything. The priced-material table comes back through tableGljJG.
    ''' </summary>
    Public Sub LoadPriceFee(ByVal priceId As Object, ByRef tableFee As DataTable, ByRef tableGlj As DataTable, Optional ByRef tableGljJG As DataTable = Nothing)
        ' The fee rows are selected by price id, and GetReportPriceFee reads them with the FeeCol*
        ' column layout.
        tableFee = SqlHelper.ExecuteDataset(_Conn, CommandType.StoredProcedure, "[dbo].[PR_ProjRationDetail_SelectPriceFee]", New SqlParameter("@PriceId", SqlDbType.Int, 4, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, priceId)).Tables(0)
        Dim xparas() As SqlParameter = {New SqlParameter("@PriceId", SqlDbType.Int, 4, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, priceId), _
         New SqlParameter("@DiffPrice", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@ManualTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@MaterialTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@MachineTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@OtherTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@NotFeeMaterial", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@SemiFee", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value)}
        ' A failing detail query is swallowed, so tableGlj keeps the caller's value and the output
        ' parameters may hold no totals.
        Try
            tableGlj = SqlHelper.ExecuteDataset(_Conn, CommandType.StoredProcedure, "dbo.PR_ProjRationDetail_SelectPriceDetail", xparas).Tables(0)
        Catch ex As Exception
        End Try
        ' Here the output parameters sit at index 2 to 7 because only @PriceId comes before them.
        ' The ration variants shift everything by one.
        _ConstV = New ConstValues
        _ConstV.VManuleFee = xparas(2).Value
        _ConstV.VMaterialFee = xparas(3).Value
        _ConstV.VMachineFee = xparas(4).Value
        _ConstV.VOtherFee = xparas(5).Value
        _ConstV.VNotFeeMaterial = xparas(6).Value
        _ConstV.VSemiFee = xparas(7).Value
        Dim Tdb As DataTable
        Dim DBs As DataSet
        Dim Ydb As DataTable
        Dim Adb As DataTable
        Dim M_str As String
        Tdb = PriceMaterial.MaterialColTable(_Conn)
        M_str = ""
        ' Chooses the query template for the master-supplied prices by column name, in the same
        ' way as QuickComputePrice.
        If Tdb.Select("ItemName ='原价'").Length >= 1 Then
            M_str = String.Format(Resource.Items("201606_MasterGive_priceYJ"), priceId, 2)
        ElseIf Tdb.Select("ItemName ='材料原价'").Length >= 1 Then
            M_str = String.Format(Resource.Items("201606_MasterGive_priceCLYJ"), priceId, 2)
        Else
            M_str = String.Format(Resource.Items("201606_MasterGive_price"), priceId, 2)
        End If
        DBs = SqlHelper.ExecuteDataset(_Conn, CommandType.Text, M_str)
        Ydb = DBs.Tables(0)
        ' VDiffFee comes from this query rather than from the @DiffPrice output parameter.
        _ConstV.VDiffFee = CDec(Ydb.Rows(0)(0))
        Adb = DBs.Tables(2)
        _ConstV.VMasterGive = CDec(Adb.Rows(0)(0))
        ' Table 3 of the same result set is returned as the priced-material table.
        tableGljJG = DBs.Tables(3)
    End Sub
    ''' <summary>
    ''' Ration form of LoadPriceFee. The fee rows are selected by the instance's own _feeSortId
    ''' rather than by price.
    ''' </summary>
    Public Sub LoadRationFee(ByVal priceId As Object, ByVal rationId As Object, ByRef tableFee As DataTable, ByRef tableGlj As DataTable, Optional ByRef tableGljJG As DataTable = Nothing)
        tableFee = SqlHelper.ExecuteDataset(_Conn, CommandType.StoredProcedure, "[dbo].[PR_ProjRationDetail_SelectRationFee]", New SqlParameter("@FeeSortId", SqlDbType.Int, 4, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, _feeSortId)).Tables(0)

        Dim xparas() As SqlParameter = {New SqlParameter("@PriceId", SqlDbType.Int, 4, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, priceId), _
         New SqlParameter("@RationId", SqlDbType.Int, 4, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, rationId), _
         New SqlParameter("@DiffPrice", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@ManualTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@MaterialTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@MachineTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@OtherTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@NotFeeMaterial", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@SemiFee", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value)}
        Try
            tableGlj = SqlHelper.ExecuteDataset(_Conn, CommandType.StoredProcedure, "dbo.PR_ProjRationDetail_SelectRationDetail", xparas).Tables(0)
        Catch ex As Exception
        End Try
        _ConstV = New ConstValues
        ' @RationId at index 1 shifts the outputs to index 3 to 8.
        _ConstV.VManuleFee = xparas(3).Value
        _ConstV.VMaterialFee = xparas(4).Value
        _ConstV.VMachineFee = xparas(5).Value
        _ConstV.VOtherFee = xparas(6).Value
        _ConstV.VNotFeeMaterial = xparas(7).Value
        _ConstV.VSemiFee = xparas(8).Value
        Dim Tdb As DataTable
        Dim DBs As DataSet
        Dim Ydb As DataTable
        Dim Adb As DataTable
        Dim M_str As String
        Tdb = PriceMaterial.MaterialColTable(_Conn)
        M_str = ""
        ' The ration templates take the price id, the ration id and 2.
        If Tdb.Select("ItemName ='原价'").Length >= 1 Then
            M_str = String.Format(Resource.Items("201606_MasterGive_Ration_YJ"), priceId, rationId, 2)
        ElseIf Tdb.Select("ItemName ='材料原价'").Length >= 1 Then
            M_str = String.Format(Resource.Items("201606_MasterGive_Ration_CLYJ"), priceId, rationId, 2)
        Else
            M_str = String.Format(Resource.Items("201606_MasterGive_Ration_Price"), priceId, rationId, 2)
        End If
        DBs = SqlHelper.ExecuteDataset(_Conn, CommandType.Text, M_str)
        Ydb = DBs.Tables(0)
        _ConstV.VDiffFee = CDec(Ydb.Rows(0)(0))
        Adb = DBs.Tables(2)
        _ConstV.VMasterGive = CDec(Adb.Rows(0)(0))
        tableGljJG = DBs.Tables(2)
    End Sub

    ''' <summary>
    ''' Same loading as LoadRationFee, but the fee rows are selected by the FeeSortId argument and
    ''' no priced-material table is returned. The shared ration methods call this before
    ''' ResetConstValues.
    ''' </summary>
    Public Sub ComputeRationFee(ByVal priceId As Object, ByVal FeeSortId As Object, ByVal rationId As Object, ByRef tableFee As DataTable, ByRef tableGlj As DataTable)
        tableFee = SqlHelper.ExecuteDataset(_Conn, CommandType.StoredProcedure, "[dbo].[PR_ProjRationDetail_SelectRationFee]", New SqlParameter("@FeeSortId", SqlDbType.Int, 4, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, FeeSortId)).Tables(0)

        Dim xparas() As SqlParameter = {New SqlParameter("@PriceId", SqlDbType.Int, 4, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, priceId), _
         New SqlParameter("@RationId", SqlDbType.Int, 4, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, rationId), _
         New SqlParameter("@DiffPrice", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@ManualTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@MaterialTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@MachineTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@OtherTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@NotFeeMaterial", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@SemiFee", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value)}
        Try
            tableGlj = SqlHelper.ExecuteDataset(_Conn, CommandType.StoredProcedure, "dbo.PR_ProjRationDetail_SelectRationDetail", xparas).Tables(0)
        Catch ex As Exception
        End Try
        ' Only _ConstV is refreshed. _ComputeItems is left unchanged until ResetConstValues copies
        ' these totals in.
        _ConstV = New ConstValues
        _ConstV.VManuleFee = xparas(3).Value
        _ConstV.VMaterialFee = xparas(4).Value
        _ConstV.VMachineFee = xparas(5).Value
        _ConstV.VOtherFee = xparas(6).Value
        _ConstV.VNotFeeMaterial = xparas(7).Value
        _ConstV.VSemiFee = xparas(8).Value
        Dim Tdb As DataTable
        Dim DBs As DataSet
        Dim Ydb As DataTable
        Dim Adb As DataTable
        Dim M_str As String
        Tdb = PriceMaterial.MaterialColTable(_Conn)
        M_str = ""
        If Tdb.Select("ItemName ='原价'").Length >= 1 Then
            M_str = String.Format(Resource.Items("201606_MasterGive_Ration_YJ"), priceId, rationId, 2)
        ElseIf Tdb.Select("ItemName ='材料原价'").Length >= 1 Then
            M_str = String.Format(Resource.Items("201606_MasterGive_Ration_CLYJ"), priceId, rationId, 2)
        Else
            M_str = String.Format(Resource.Items("201606_MasterGive_Ration_Price"), priceId, rationId, 2)
        End If
        DBs = SqlHelper.ExecuteDataset(_Conn, CommandType.Text, M_str)
        Ydb = DBs.Tables(0)
        _ConstV.VDiffFee = CDec(Ydb.Rows(0)(0))
        Adb = DBs.Tables(2)
        _ConstV.VMasterGive = CDec(Adb.Rows(0)(0))
    End Sub

    ''' <summary>
    ''' Deletes every custom fee row of the price inside the caller's transaction. The price id is
    ''' sent as a string.
    ''' </summary>
    Public Sub ClearCustomFee(ByVal tr As SqlTransaction, ByVal priceId As Object)
        SqlHelper.ExecuteNonQuery(tr, CommandType.Text, "DELETE FROM DBO.ProjPriceFee WHERE PriceId = @PriceId", New SqlParameter("@PriceId", CObj(priceId.ToString())))
    End Sub

    ''' <summary>
    ''' Updates SmallOrder on every ProjPriceDetail row with the given GljId, whatever price the row
    ''' belongs to.
    ''' </summary>
    Public Sub SavePriceDetailOrder(ByVal tr As SqlTransaction, ByVal order As Object, ByVal gljId As Object)
        SqlHelper.ExecuteNonQuery(tr, CommandType.Text, "UPDATE dbo.ProjPriceDetail Set SmallOrder = @SmallOrder WHERE GljId = @GljId", New SqlParameter("@SmallOrder", CObj(order)), New SqlParameter("@GljId", CObj(gljId)))
    End Sub

    ''' <summary>
    ''' Inserts one custom fee row. Nothing here checks for an existing row, so ClearCustomFee in
    ''' the same transaction is what clears a price's earlier rows.
    ''' </summary>
    Public Sub SavePriceCustomFee(ByVal tr As SqlTransaction, ByVal priceId As Object, ByVal treeId As Object, ByVal fee As Object)
        SqlHelper.ExecuteNonQuery(tr, CommandType.Text, "Insert dbo.ProjPriceFee (PriceId, FeeTreeId, FeeSum) VALUES (@PriceId,@FeeTreeId,@FeeSum)", New SqlParameter("@PriceId", CObj(priceId)), New SqlParameter("@FeeTreeId", CObj(treeId)), New SqlParameter("@FeeSum", CObj(fee)))
    End Sub


    ''' <summary>
    ''' Road loader. It takes no price id, so all eight totals, including the difference, come from
    ''' output parameters.
    ''' </summary>
    Public Sub ComputeRationFeeRoad(ByVal FeeSortId As Object, ByVal rationId As Object, ByRef tableFee As DataTable, ByRef tableGlj As DataTable)
        tableFee = SqlHelper.ExecuteDataset(_Conn, CommandType.StoredProcedure, "[dbo].[PR_ProjRationDetail_SelectRationFee]", New SqlParameter("@FeeSortId", SqlDbType.Int, 4, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, FeeSortId)).Tables(0)

        Dim xparas() As SqlParameter = {New SqlParameter("@RationId", SqlDbType.Int, 4, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, rationId), _
         New SqlParameter("@DiffPrice", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@ManualTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@MaterialTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@MachineTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@OtherTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@NotFeeMaterial", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@SemiFee", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value)}
        Try
            tableGlj = SqlHelper.ExecuteDataset(_Conn, CommandType.StoredProcedure, "dbo.PR_ProjRationDetail_SelectRationDetail_Road", xparas).Tables(0)
        Catch ex As Exception
        End Try
        _ConstV = New ConstValues
        ' @RationId is the only input, so the outputs start at index 1, and VDiffFee is taken from
        ' @DiffPrice directly.
        _ConstV.VDiffFee = xparas(1).Value
        _ConstV.VManuleFee = xparas(2).Value
        _ConstV.VMaterialFee = xparas(3).Value
        _ConstV.VMachineFee = xparas(4).Value
        _ConstV.VOtherFee = xparas(5).Value
        _ConstV.VNotFeeMaterial = xparas(6).Value
        _ConstV.VSemiFee = xparas(7).Value
        ' No master-supplied price query runs for this loader, so that total is always zero.
        _ConstV.VMasterGive = 0
    End Sub

    ''' <summary>
    ''' Builds the fee report for one price and returns its total. The steps are load totals,
    ''' install constants, apply custom amounts and hidden fees, compute, then copy item values back
    ''' into tableFee.
    ''' </summary>
    Public Function GetReportPriceFee(ByVal priceId As Object, ByRef tableFee As DataTable, ByRef tableGlj As DataTable, Optional ByRef tableGljJG As DataTable = Nothing) As Decimal
        Me.LoadPriceFee(priceId, tableFee, tableGlj, tableGljJG)
        Me.ResetConstValues()
        For i As Integer = 0 To tableFee.Rows.Count - 1
            ' Column 7 (FeeColCustom) marks rows whose amount in column 4 is entered by hand. The
            ' amount becomes the base value of the item named in column 2.
            If (CBool(tableFee.Rows(i)(7))) Then
                Me.TheBaseValue(tableFee.Rows(i)(2)) = CDec(tableFee.Rows(i)(4))
            End If
        Next

        ' Hidden fees are applied after the custom amounts, so for the same name the hidden-fee
        ' value wins.
        Dim tNot As DataTable = GetNotShowFee(_Conn, priceId)
        For Each r As DataRow In tNot.Rows
            TheBaseValue(r(0)) = CDec(r(1))
        Next
        ' No ClearAllValues runs before this call, so items already Ok from earlier use of a
        ' cached instance keep their values.
        Dim result As Decimal = Me.ComputeFee()
        For i As Integer = 0 To tableFee.Rows.Count - 1
            tableFee.Rows(i)(6) = Me.TheValue(tableFee.Rows(i)(2))
            ' String.Equals(Object) is true only for a String "%". A DBNull unit is never treated
            ' as a percentage. For percentage rows the amount column also shows the computed
            ' value.
            If ("%".Equals(tableFee.Rows(i)(3))) Then
                tableFee.Rows(i)(4) = Me.TheValue(tableFee.Rows(i)(2))
            End If
        Next
        Return result
    End Function
    ''' <summary>
    ''' Fills the semi-price fee and detail tables. The computed total and the priced-material table
    ''' are discarded.
    ''' </summary>
    Public Sub GetReportPriceFeeSemiRation(ByVal priceCode As Object, ByRef tableFee As DataTable, ByRef tableGlj As DataTable)
        Dim tableGljJG As DataTable = Nothing
        LoadSemiPriceFee(priceCode, tableFee, tableGlj, tableGljJG)
    End Sub
    ''' <summary>
    ''' Road counterpart of GetReportPriceFee. It uses the FeeCol*Road layout: name in column 1,
    ''' unit in 2, amount in 3 and total in 5.
    ''' </summary>
    Public Function GetReportPriceFeeRoadRation(ByVal FeeSortID As Object, ByVal rationID As Object, ByRef tableFee As DataTable, ByRef tableGlj As DataTable) As Decimal
        ComputeRationFeeRoad(FeeSortID, rationID, tableFee, tableGlj)
        Me.ResetConstValues()
        Dim result As Decimal = Me.ComputeFee()
        For i As Integer = 0 To tableFee.Rows.Count - 1
            tableFee.Rows(i)(5) = Me.TheValue(tableFee.Rows(i)(1))
            If ("%".Equals(tableFee.Rows(i)(2))) Then
                tableFee.Rows(i)(3) = Me.TheValue(tableFee.Rows(i)(1))
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Recomputes every semi-finished price. Column 0 is the price code and column 1 the fee sort
    ''' id. Afterwards, material prices linked through the memo are updated.
    ''' </summary>
    Public Shared Sub ComputeAllSemiPriceFee(ByVal conn As SqlConnection)
        Dim tOrder As DataTable = SqlHelper.ExecuteDataset(conn, CommandType.StoredProcedure, "[dbo].[PR_ProjSemiPrice_ComputeAllPrice]").Tables(0)
        ' With no rows the method returns before clearing the cache, and the material update is
        ' skipped as well.
        If tOrder.Rows.Count = 0 Then
            Return
        End If
        _FeeSortCach.Clear()
        Dim pf As ProjFee
        For Each r As DataRow In tOrder.Rows()
            pf = ProjFee.GetProjFee(conn, r(1))
            ' QuickComputeSemiPrice also leaves {价差} set from the @DiffPrice output, which the
            ' parameters below read.
            Dim tPrice As Decimal = pf.QuickComputeSemiPrice(r(0))
            ' @Price includes the difference and @LimitPrice does not. For example, tPrice 100 and
            ' a difference of 5 give 105 and 100.
            Dim costs() As SqlParameter = _
            {New SqlParameter("@PriceCode", SqlDbType.Char, 20, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Default, r(0)), _
                New SqlParameter("@Price", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 25, 2, "", DataRowVersion.Default, tPrice + pf.TheValue("{价差}")), _
                New SqlParameter("@LimitPrice", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 25, 2, "", DataRowVersion.Default, tPrice)}
            SqlHelper.ExecuteNonQuery(conn, CommandType.StoredProcedure, "PR_ProjSemiPrice_UpdatePrice", costs)
        Next
        ' Runs only after all semi prices are stored, because it reads ProjSemiPrice.
        ComputeMaterialPriceFromSemiMemo(conn)
    End Sub


    ''' <summary>
    ''' Semi-price counterpart of QuickComputePrice. ExecuteNonQuery returns with the output
    ''' parameters already set, and CDec throws if one comes back as DBNull.
    ''' </summary>
    Private Function QuickComputeSemiPrice(ByVal priceCode) As Decimal
        Dim xparas() As SqlParameter = _
        {New SqlParameter("@PriceCode", SqlDbType.Char, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, priceCode), _
         New SqlParameter("@DiffPrice", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@ManualTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@MaterialTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@MachineTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@OtherTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@NotFeeMaterial", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@SemiFee", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value)}
        SqlHelper.ExecuteNonQuery(_Conn, CommandType.StoredProcedure, "dbo.PR_ProjSemiRationDetail_GetPriceFee", xparas)
        ' {价差} is set here from @DiffPrice, and no later query replaces it.
        _ComputeItems("{价差}") = New ComputeItem(CDec(xparas(1).Value))
        _ComputeItems("{人工费}") = New ComputeItem(CDec(xparas(2).Value))
        _ComputeItems("{材料费}") = New ComputeItem(CDec(xparas(3).Value))
        _ComputeItems("{机械使用费}") = New ComputeItem(CDec(xparas(4).Value))
        _ComputeItems("{其它费用}") = New ComputeItem(CDec(xparas(5).Value))
        _ComputeItems("{未计价装置性材料费}") = New ComputeItem(CDec(xparas(6).Value))
        _ComputeItems("{中间单价}") = New ComputeItem(CDec(xparas(7).Value))
        ' Semi prices have no master-supplied material price, so that item is fixed at zero.
        _ComputeItems("{甲供材料原价}") = New ComputeItem(Decimal.Zero)
        _ComputeCount = 0
        If _PriceParaNames Is Nothing Then
            Return 0
        End If
        Dim ps(_PriceParaNames.Length - 1) As Double
        For i As Integer = 0 To _PriceParaNames.Length - 1
            If (_ComputeItems.Contains(_PriceParaNames(i))) Then
                Dim ci As ComputeItem = CType(_ComputeItems(_PriceParaNames(i)), ComputeItem)
                If ci.Ok Then
                    ps(i) = CDbl(ci.Value)
                Else
                    ci.SetBaseValue(ComputeItemPrice(ci, _PriceParaNames(i)))
                    ps(i) = CDbl(ci.Value)
                End If
            Else
                ps(i) = 0
            End If
        Next
        ' Not rounded here. The @Price and @LimitPrice parameters of the caller have scale 2.
        Return _PricePhaser.GetResult(ps)
    End Function

    ''' <summary>
    ''' Copies each semi price onto the material whose code equals the semi price's memo with braces
    ''' removed. It runs as one UPDATE over all rows.
    ''' </summary>
    Public Shared Sub ComputeMaterialPriceFromSemiMemo(ByVal conn As SqlConnection)
        ' The price is divided by the ratio of the two units' FUN_GetUnitPreNum values. For
        ' example, 200 with values 1000 for B and 1 for A gives 200/(1000/1) = 0.2.
        Const sql As String = "UPDATE A SET A.Price=B.Price/(dbo.FUN_GetUnitPreNum(B.unit)/dbo.FUN_GetUnitPreNum(A.unit))FROM dbo.PriceMaterial A,dbo.ProjSemiPrice B WHERE  replace(replace(B.Memo,'{',''),'}','')= A.MaterialCode"
        SqlHelper.ExecuteNonQuery(conn, CommandType.Text, sql)
    End Sub

    ''' <summary>
    ''' Returns a semi price's total straight from the output parameters, without formulas or
    ''' instance state.
    ''' </summary>
    Public Shared Function LoadDirectSemiPriceFee(ByVal conn As SqlConnection, ByVal priceCode As Object, ByRef tableFee As DataTable, ByRef tableGlj As DataTable) As Decimal
        Dim xparas() As SqlParameter = _
        {New SqlParameter("@PriceCode", SqlDbType.Char, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, priceCode), _
         New SqlParameter("@DiffPrice", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@ManualTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@MaterialTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@MachineTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@OtherTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@NotFeeMaterial", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@SemiFee", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value)}
        Try
            tableGlj = SqlHelper.ExecuteDataset(conn, CommandType.StoredProcedure, "dbo.PR_ProjSemiRationDetail_SelectPriceFee", xparas).Tables(0)
        Catch ex As Exception
        End Try
        Dim result As Decimal = Decimal.Zero
        ' Indexes 2 to 7 are the manual, material, machine, other, not-fee-material and semi
        ' totals. The difference at index 1 is excluded. For example, 10+20+30+0+0+0 = 60.
        For i As Integer = 2 To xparas.Length - 1
            result += CDec(xparas(i).Value)
        Next

        Return result
    End Function
    Public Shared Function LoadDirectSemiRationFee(ByVal conn As SqlConnection, ByVal priceCode As Object, ByVal rationId As Object, ByRef tableFee As DataTable, ByRef tableGlj As DataTable) As Decimal
        Dim xparas() As SqlParameter = _
        {New SqlParameter("@PriceCode", SqlDbType.Char, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, priceCode), _
        New SqlParameter("@RationId", SqlDbType.Int, 4, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, rationId), _
         New SqlParameter("@DiffPrice", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@ManualTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@MaterialTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@MachineTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@OtherTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@NotFeeMaterial", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@SemiFee", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value)}
        Try
            tableGlj = SqlHelper.ExecuteDataset(conn, CommandType.StoredProcedure, "dbo.PR_ProjSemiRationDetail_SelectRationFee", xparas).Tables(0)
        Catch ex As Exception
        End Try
        Dim result As Decimal = Decimal.Zero
        For i As Integer = 3 To xparas.Length - 1
            result += CDec(xparas(i).Value)
        Next

        Return result
    End Function
    ''' <summary>
    ''' Loads and evaluates one semi price's fees and writes each item value into tableFee using the
    ''' SemiFeeCol* layout. The result of ComputeFee is returned.
    ''' </summary>
    Public Function LoadSemiPriceFee(ByVal priceCode As Object, ByRef tableFee As DataTable, ByRef tableGlj As DataTable, Optional ByRef tableGljJG As DataTable = Nothing) As Decimal
        ' The fee rows come from the instance's _feeSortId, so the instance must have been built
        ' for the semi price's fee sort.
        tableFee = SqlHelper.ExecuteDataset(_Conn, CommandType.StoredProcedure, "dbo.PR_ProjSemiRationDetail_SelectFee", New SqlParameter("@FeeSortId", SqlDbType.Int, 4, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, _feeSortId)).Tables(0)

        Dim xparas() As SqlParameter = _
         {New SqlParameter("@PriceCode", SqlDbType.Char, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, priceCode), _
          New SqlParameter("@DiffPrice", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
          New SqlParameter("@ManualTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
          New SqlParameter("@MaterialTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
          New SqlParameter("@MachineTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
          New SqlParameter("@OtherTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
          New SqlParameter("@NotFeeMaterial", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
          New SqlParameter("@SemiFee", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value)}
        Try
            tableGlj = SqlHelper.ExecuteDataset(_Conn, CommandType.StoredProcedure, "dbo.PR_ProjSemiRationDetail_SelectPriceFee", xparas).Tables(0)
        Catch ex As Exception
        End Try
        _ConstV = New ConstValues
        _ConstV.VManuleFee = xparas(2).Value
        _ConstV.VMaterialFee = xparas(3).Value
        _ConstV.VMachineFee = xparas(4).Value
        _ConstV.VOtherFee = xparas(5).Value
        _ConstV.VNotFeeMaterial = xparas(6).Value
        _ConstV.VSemiFee = xparas(7).Value
        Dim Tdb As DataTable
        Dim DBs As DataSet
        Dim Ydb As DataTable
        Dim Adb As DataTable
        Dim M_str As String
        Tdb = PriceMaterial.MaterialColTable(_Conn)
        M_str = ""
        ' Chooses one of the semi-price templates by column name. Only the price code and 2 are
        ' formatted in.
        If Tdb.Select("ItemName ='原价'").Length >= 1 Then
            M_str = String.Format(Resource.Items("201606_MasterGive_priceSemiYJ"), priceCode, 2)
        ElseIf Tdb.Select("ItemName ='材料原价'").Length >= 1 Then
            M_str = String.Format(Resource.Items("201606_MasterGive_priceSemiCLYJ"), priceCode, 2)
        Else
            M_str = String.Format(Resource.Items("201606_MasterGive_priceSemi"), priceCode, 2)
        End If
        DBs = SqlHelper.ExecuteDataset(_Conn, CommandType.Text, M_str)
        Ydb = DBs.Tables(0)
        _ConstV.VDiffFee = CDec(Ydb.Rows(0)(0))
        Adb = DBs.Tables(2)
        _ConstV.VMasterGive = CDec(Adb.Rows(0)(0))
        tableGljJG = DBs.Tables(3)

        ' Installs the new totals before ComputeFee. No ClearAllValues runs, so formula items
        ' already Ok are not recomputed.
        Me.ResetConstValues()
        Dim result As Decimal = Me.ComputeFee()
        ' Column 1 holds the item name, column 5 receives the total and column 3 the amount when
        ' the unit in column 2 is "%".
        For i As Integer = 0 To tableFee.Rows.Count - 1
            tableFee.Rows(i)(5) = Me.TheValue(tableFee.Rows(i)(1))
            If ("%".Equals(tableFee.Rows(i)(2))) Then
                tableFee.Rows(i)(3) = Me.TheValue(tableFee.Rows(i)(1))
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Ration form of LoadSemiPriceFee. All totals, including the difference, come from output
    ''' parameters at index 2 to 8.
    ''' </summary>
    Public Function LoadSemiRationFee(ByVal priceCode As Object, ByVal rationId As Object, ByRef tableFee As DataTable, ByRef tableGlj As DataTable) As Decimal
        tableFee = SqlHelper.ExecuteDataset(_Conn, CommandType.StoredProcedure, "dbo.PR_ProjSemiRationDetail_SelectFee", New SqlParameter("@FeeSortId", SqlDbType.Int, 4, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, _feeSortId)).Tables(0)

        Dim xparas() As SqlParameter = _
        {New SqlParameter("@PriceCode", SqlDbType.Char, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, priceCode), _
         New SqlParameter("@RationId", SqlDbType.Int, 4, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, rationId), _
         New SqlParameter("@DiffPrice", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@ManualTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@MaterialTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@MachineTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@OtherTotal", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@NotFeeMaterial", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value), _
         New SqlParameter("@SemiFee", SqlDbType.Decimal, 9, ParameterDirection.Output, False, 18, 4, "", DataRowVersion.Default, DBNull.Value)}

        Try
            tableGlj = SqlHelper.ExecuteDataset(_Conn, CommandType.StoredProcedure, "dbo.PR_ProjSemiRationDetail_SelectRationFee", xparas).Tables(0)
        Catch ex As Exception
        End Try
        _ConstV = New ConstValues
        _ConstV.VDiffFee = xparas(2).Value
        _ConstV.VManuleFee = xparas(3).Value
        _ConstV.VMaterialFee = xparas(4).Value
        _ConstV.VMachineFee = xparas(5).Value
        _ConstV.VOtherFee = xparas(6).Value
        _ConstV.VNotFeeMaterial = xparas(7).Value
        _ConstV.VSemiFee = xparas(8).Value
        ' There is no master-supplied query for semi rations, so that total is zero.
        _ConstV.VMasterGive = Decimal.Zero
        Me.ResetConstValues()
        Dim result As Decimal = Me.ComputeFee()
        For i As Integer = 0 To tableFee.Rows.Count - 1
            tableFee.Rows(i)(5) = Me.TheValue(tableFee.Rows(i)(1))
            If ("%".Equals(tableFee.Rows(i)(2))) Then
                tableFee.Rows(i)(3) = Me.TheValue(tableFee.Rows(i)(1))
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Forces the next GetProjFee for any id to build a new instance from the database.
    ''' </summary>
    Public Shared Sub ClearCach()
        If Not _FeeSortCach Is Nothing Then
            _FeeSortCach.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Evaluates one item's formula by first evaluating every item it references. Each resolved
    ''' item is stored with SetBaseValue so later references reuse it. A non-empty Name marks a
    ''' top-level call, and recursive calls pass "".
    ''' </summary>
    Private Function ComputeItemPrice(ByVal citem As ComputeItem, ByVal Name As String) As Decimal
        ' The counter is reset only on a top-level call and never decremented. It therefore counts
        ' all nested evaluations under one top-level item, not the depth.
        If Name.Length > 0 Then
            _ComputeCount = 0
            _FirstItem = Name & " = " & citem.Formula
        Else
            _ComputeCount += 1
        End If
        ' With a cycle such as A referencing B and B referencing A, the nested calls alternate
        ' until the count passes 1000. That call then returns 0 and the chain unwinds with finite
        ' values. An item without parameters also yields 0.
        If citem.ParasName Is Nothing OrElse _ComputeCount > 1000 Then
            Return 0
        End If
        Dim ps(citem.ParasName.Length - 1) As Double
        For i As Integer = 0 To citem.ParasName.Length - 1
            ' A reference to a name that has no item makes the whole formula evaluate to 0, not
            ' just that term.
            If (Not _ComputeItems.Contains(citem.ParasName(i))) Then
                Return 0
            End If
            Dim pci As ComputeItem = CType(_ComputeItems(citem.ParasName(i)), ComputeItem)
            ' Referenced items already Ok are used as they are, so an item reached from several
            ' formulas is evaluated once.
            If (Not pci.Ok) Then
                pci.SetBaseValue(ComputeItemPrice(pci, ""))
            End If
            ps(i) = pci.Value
        Next
        ' Rounded to ItemProperty.PriceDigNum places. Each level of the dependency chain is
        ' rounded before the next level uses it.
        Return RoundEx(citem.Pharser.GetResult(ps), ItemProperty.PriceDigNum)
    End Function


    ''' <summary>
    ''' Column positions in the compute-all rows: code or id at 0, fee sort id at 1, ration id at 2
    ''' and amount at 3, as the shared methods above read them.
    ''' </summary>
    Private Const ColPriceCode As Integer = 0
    Private Const ColPriceId As Integer = 0
    Private Const ColFeeSortId As Integer = 1
    Private Const ColRationId As Integer = 2
    Private Const ColRationAmount As Integer = 3
    ''' <summary>
    ''' Hidden-fee rows hold the item name at 0 and the fee sum at 1.
    ''' </summary>
    Private Const ColName As Integer = 0
    Private Const ColFeeSum As Integer = 1

    ''' <summary>
    ''' Returns the highest fee sort id, or -1 when the table has no rows, because MAX then yields a
    ''' null that arrives as DBNull.
    ''' </summary>
    Public Shared Function GetNotFeeId(ByVal conn As SqlConnection) As Integer
        Dim result = SqlHelper.ExecuteScalar(conn, CommandType.Text, "SELECT MAX(FEESORTID) FROM ITEMFETCHFEESORT")
        If result Is Nothing OrElse result Is DBNull.Value Then
            Return -1
        End If
        Return CInt(result)
    End Function

    ''' <summary>
    ''' Column layout of the price fee table that GetReportPriceFee reads and writes: name at 2,
    ''' unit at 3, amount at 4, total at 6 and the custom flag at 7.
    ''' </summary>
    Public Const FeeColTreeID As Integer = 0
    Public Const FeeColUserCode As Integer = 1
    Public Const FeeColName As Integer = 2
    Public Const FeeColUnit As Integer = 3
    Public Const FeeColAmount As Integer = 4
    Public Const FeeColPrice As Integer = 5
    Public Const FeeColTotal As Integer = 6
    Public Const FeeColCustom As Integer = 7
    Public Const FeeColGljSort As Integer = 8

    ''' <summary>
    ''' Road fee table layout as used by GetReportPriceFeeRoadRation: name at 1, unit at 2, amount
    ''' at 3 and total at 5.
    ''' </summary>
    Public Const FeeColUserCodeRoad As Integer = 0
    Public Const FeeColNameRoad As Integer = 1
    Public Const FeeColUnitRoad As Integer = 2
    Public Const FeeColAmountRoad As Integer = 3
    Public Const FeeColPriceRoad As Integer = 4
    Public Const FeeColTotalRoad As Integer = 5
    Public Const FeeColGljSortRoad As Integer = 6

    ''' <summary>
    ''' Semi fee table layout, which matches the columns the semi loaders write: name at 1, unit at
    ''' 2, amount at 3 and total at 5.
    ''' </summary>
    Private Const SemiFeeColUserCode As Integer = 0
    Private Const SemiFeeColName As Integer = 1
    Private Const SemiFeeColUnit As Integer = 2
    Private Const SemiFeeColAmount As Integer = 3
    Private Const SemiFeeColPrice As Integer = 4
    Private Const SemiFeeColTotal As Integer = 5


    ''' <summary>
    ''' Returns the hidden fees of a price as rows of name and sum. The parameter type is inferred
    ''' from id.
    ''' </summary>
    Public Shared Function GetNotShowFee(ByVal conn As SqlConnection, ByVal id As Object) As DataTable
        Dim paras() As SqlParameter = {New SqlParameter("@PriceId", id)}
        Return SqlHelper.ExecuteDataset(conn, CommandType.StoredProcedure, "dbo.PR_ProjPrice_GetNotShowFee", paras).Tables(0)

    End Function
End Class
