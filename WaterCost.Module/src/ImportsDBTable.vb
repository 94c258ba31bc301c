Imports CommonCSharp
Imports System.Data.SqlClient

''' <summary>
''' Copies rows selected by a key list from another database into the current database's dbo tables
''' over one shared connection. It counts clashing keys up front and records how many rows the main
''' insert or update wrote.
''' </summary>
Public Class ImportsDBTable
    ''' <summary>
    ''' Connection used for every query and transaction; it must already be open, since
    ''' BeginTransaction is called on it directly.
    ''' </summary>
    Private _connet As SqlConnection
    ''' <summary>
    ''' Source database name, placed before ".." so that queries read {source}..Table.
    ''' </summary>
    Private _fromDbName As String
    ''' <summary>
    ''' Number of rows in the key table whose key is already in the selection list, set once in the
    ''' constructor. ImportTables treats zero as no overlap and does a plain insert.
    ''' </summary>
    Private _repeatCount As Integer
    ''' <summary>
    ''' Rows affected by the last main insert or update, or -1 after a failed special import.
    ''' </summary>
    Private _ResultCount As Integer

    ''' <summary>
    ''' Key column compared against the selection list in the generated WHERE clauses.
    ''' </summary>
    Private _KeyCol As String
    ''' <summary>
    ''' Comma-separated list placed verbatim inside IN (...): "1,2,3" gives WHERE Key IN (1,2,3). It
    ''' is not parameterised, so its values must already be valid SQL literals.
    ''' </summary>
    Private _SelList As String

    Public ReadOnly Property RepeatCount() As Integer
        Get
            Return _repeatCount
        End Get
    End Property
    Public ReadOnly Property ResultCount() As Integer
        Get
            Return _ResultCount
        End Get
    End Property
    ''' <summary>
    ''' Counts clashing keys in the target key table before any import. For ItemFetchFeeSort the
    ''' count is set to 0, and ImportFetchFee does not use it. If the count query throws, the error
    ''' is ignored and the field keeps its default of 0, so the import behaves as if nothing
    ''' clashed.
    ''' </summary>
    Public Sub New(ByVal conn As SqlConnection, ByVal fromDbName As String, ByVal keyColName As String, ByVal keyTableName As String, ByVal selList As String)
        _connet = conn
        _fromDbName = fromDbName
        _KeyCol = keyColName
        _SelList = selList
        If keyTableName Is "ItemFetchFeeSort" Then
            _repeatCount = 0
        Else
            Try
                ' ExecuteScalar returns an Object, so storing the COUNT(*) result relies on
                ' implicit conversion to Integer.
                _repeatCount = SqlHelper.ExecuteScalar(_connet, CommandType.Text, _
                    String.Format("SELECT COUNT(*) FROM DBO.{0} WHERE {1} IN ({2})", keyTableName, keyColName, selList))
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' tableNames(0) is the main table keyed by _KeyCol, and later entries are child tables
    ''' filtered by the same key. When keys clash, coverExit chooses between deleting and reloading
    ''' the rows or inserting only missing keys. Any caught error rolls back, and the function
    ''' returns False by default because no value was assigned.
    ''' </summary>
    Public Function ImportTables(ByVal tableNames() As String, ByVal coverExit As Boolean) As Boolean
        'special table
        If (tableNames(0) Is "ItemFetchFeeSort") Then
            Return ImportFetchFee()
        ElseIf tableNames(0) Is "ProjPrice" Then
            Return ImportPriceFee()
        ElseIf tableNames(0) Is "ProjSemiPrice" Then
            Return ImportSemiPriceFee()
        End If
        ' Every path below runs inside this one transaction, so the main and child inserts commit
        ' or roll back together.
        Dim tr As SqlTransaction = _connet.BeginTransaction
        Try
            ' No existing keys clash, so a straight copy cannot hit duplicate keys.
            If _repeatCount = 0 Then
                ImportsAllRecorders(tr, tableNames)
                tr.Commit()
                ImportTables = True
            ElseIf coverExit Then
                ControlTrigger.DisableTrigger(tableNames, tr)
                SqlHelper.ExecuteNonQuery(tr, CommandType.Text, _
                    String.Format("DELETE DBO.{0} WHERE {1} IN ({2})", tableNames(0), _KeyCol, _SelList))

                ImportsAllRecorders(tr, tableNames)

                ControlTrigger.EnableTrigger(tableNames, tr)
                tr.Commit()
                ImportTables = True
            Else
                ' Keep mode: existing rows stay untouched and only keys absent from the target are
                ' added.
                ImportsNotRepeated(tr, tableNames)
                tr.Commit()
                ImportTables = True
            End If
            'the following need to update the limitprice
            If tableNames(0) Is "PriceMaterial" Then
                Return UpdateMaterialPriceLimit20(_SelList)
            ElseIf tableNames(0) Is "PriceManual" Then
                Return UpdateManualPriceLimit20(_SelList)
            End If

        Catch sqlex As SqlException
            ' Only the first SQL error number is examined. In SQL Server, 213 is a column count
            ' mismatch in an INSERT, which SELECT * raises when source and target columns differ.
            ' For PriceMaterial the import then falls back to updating matching rows instead of
            ' inserting.
            Select Case sqlex.Errors(0).Number
                Case 213
                    tr.Rollback()
                    If tableNames(0) Is "PriceMaterial" Then
                        Return (UpdateMaterialPrice(_SelList))
                    End If

                Case Else
                    tr.Rollback()
            End Select

        Catch ex As Exception
            tr.Rollback()
        End Try
    End Function

    ''' <summary>
    ''' Copies every selected row of the main table, then copies child tables only if the main
    ''' insert wrote at least one row.
    ''' </summary>
    Private Sub ImportsAllRecorders(ByVal tr As SqlTransaction, ByVal tablenames() As String)
        ' PriceMachine and PriceAssort use stored SQL templates, tried from the first key to the
        ' last. A template that throws drops to the next one, and {0}/{1} receive the source
        ' database and the selection list. The nested tries give PriceMachine three templates in
        ' order.
        If tablenames(0) Is "PriceMachine" Then
            Try
                Try
                    _ResultCount = SqlHelper.ExecuteNonQuery(tr, CommandType.Text, _
                        String.Format(Resource.Items("IMPORTS_PRICEMACHINENEW20080624"), _
                        _fromDbName, _SelList))
                Catch
                    _ResultCount = SqlHelper.ExecuteNonQuery(tr, CommandType.Text, _
                        String.Format(Resource.Items("IMPORTS_PRICEMACHINENEW"), _
                        _fromDbName, _SelList))
                End Try
            Catch
                _ResultCount = SqlHelper.ExecuteNonQuery(tr, CommandType.Text, _
                    String.Format(Resource.Items("IMPORTS_PRICEMACHINE"), _
                    _fromDbName, _SelList))
            End Try
        ElseIf tablenames(0) Is "PriceAssort" Then
            Try
                _ResultCount = SqlHelper.ExecuteNonQuery(tr, CommandType.Text, _
                    String.Format(Resource.Items("IMPORTS_PRICEAssortNEW"), _
                    _fromDbName, _SelList))
            Catch
                _ResultCount = SqlHelper.ExecuteNonQuery(tr, CommandType.Text, _
                     String.Format(Resource.Items("IMPORTS_PRICEAssort"), _
                     _fromDbName, _SelList))
            End Try
        Else
            ' SELECT * requires the source and target tables to have the same columns in the same
            ' order.
            _ResultCount = SqlHelper.ExecuteNonQuery(tr, CommandType.Text, _
                 String.Format("INSERT INTO DBO.{0} SELECT * FROM {1}..{0} WHERE {2} IN (", _
                 tablenames(0), _fromDbName, _KeyCol) + _SelList + ")")
        End If
        ' An empty main insert leaves the child tables untouched.
        If _ResultCount <= 0 Then Exit Sub

        Dim i As Integer
        ' AppendRation's detail rows come from one resource query given the source database and
        ' the list, instead of the generic child loop.
        If tablenames(0) Is "AppendRation" Then
            SqlHelper.ExecuteNonQuery(tr, CommandType.Text, _
                Resource.Items("IMPORTS_APPENDRATIONDETAIL", _
                _fromDbName, _SelList))
        Else
            ' Children start at index 1, so with a single table name the loop does not run.
            For i = 1 To tablenames.Length - 1
                SqlHelper.ExecuteNonQuery(tr, CommandType.Text, _
                    String.Format("INSERT INTO DBO.{0} SELECT * FROM {1}..{0} WHERE {2} IN (", _
                    tablenames(i), _fromDbName, _KeyCol) + _SelList + ")")
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same flow as ImportsAllRecorders, but every insert excludes keys already present in its
    ''' target table, so existing rows are never overwritten.
    ''' </summary>
    Private Sub ImportsNotRepeated(ByVal tr As SqlTransaction, ByVal tablenames() As String)
        If tablenames(0) Is "PriceMachine" Then
            Try
                Try
                    _ResultCount = SqlHelper.ExecuteNonQuery(tr, CommandType.Text, _
                        String.Format(Resource.Items("IMPORTS_NEEDEDMACHINENEW20080624"), _
                        _fromDbName, _SelList))
                Catch
                    _ResultCount = SqlHelper.ExecuteNonQuery(tr, CommandType.Text, _
                        String.Format(Resource.Items("IMPORTS_NEEDEDMACHINENEW"), _
                        _fromDbName, _SelList))
                End Try
            Catch
                _ResultCount = SqlHelper.ExecuteNonQuery(tr, CommandType.Text, _
                     String.Format(Resource.Items("IMPORTS_NEEDEDMACHINE"), _
                     _fromDbName, _SelList))
            End Try
        ElseIf tablenames(0) Is "PriceAssort" Then
            Try
                _ResultCount = SqlHelper.ExecuteNonQuery(tr, CommandType.Text, _
                    String.Format(Resource.Items("IMPORTS_NEEDEDPRICEAssortNEW"), _
                    _fromDbName, _SelList))
            Catch
                _ResultCount = SqlHelper.ExecuteNonQuery(tr, CommandType.Text, _
                    String.Format(Resource.Items("IMPORTS_NEEDEDPRICEAssort"), _
                    _fromDbName, _SelList))
            End Try
        Else
            ' For table T, source Src, key K and list "1,2", the SQL is INSERT INTO DBO.T SELECT *
            ' FROM Src..T WHERE K NOT IN (SELECT K FROM DBO.T) AND K IN (1,2).
            _ResultCount = SqlHelper.ExecuteNonQuery(tr, CommandType.Text, _
                String.Format("INSERT INTO DBO.{0} SELECT * FROM {1}..{0} " + _
                "WHERE {2} NOT IN (SELECT {2} FROM DBO.{0}) " + _
                "AND {2} IN (", tablenames(0), _fromDbName, _KeyCol) + _SelList + ")")
        End If
        If _ResultCount <= 0 Then Exit Sub

        Dim i As Integer
        If tablenames(0) Is "AppendRation" Then
            SqlHelper.ExecuteNonQuery(tr, CommandType.Text, _
                Resource.Items("IMPORTS_NEEDEDAPPENDRATIONDETAIL", _
                _fromDbName, _SelList))
        Else
            ' Each child table is filtered by its own existing keys. A child that already holds
            ' any row for a key gets no new rows for that key, even if its parent was just
            ' inserted.
            For i = 1 To tablenames.Length - 1
                SqlHelper.ExecuteNonQuery(tr, CommandType.Text, _
                    String.Format("INSERT INTO DBO.{0} SELECT * FROM {1}..{0} " + _
                    "WHERE {2} NOT IN (SELECT {2} FROM DBO.{0}) " + _
                    "AND {2} IN ({3})", _
                    tablenames(i), _fromDbName, _KeyCol, _SelList))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Loads the selected fee sorts and their fee rows into a related DataSet, then hands the
    ''' parent view to SpecialImports.ImportFetchFeeRows under a new transaction.
    ''' </summary>
    Private Function ImportFetchFee() As Boolean
        Dim tr As SqlTransaction = Nothing
        Try
            Dim ds As DataSet
            ' If the source table lacks FetchFeeSortType, the query is retried without that
            ' column.
            Try
                ds = SqlHelper.ExecuteDataset(_connet, CommandType.Text, _
                    String.Format("SELECT FEESORTID, FEESORT, CALFORMULA,FetchFeeSortType" + _
                    " FROM {0}..ITEMFETCHFEESORT WHERE FEESORTID IN ({1}) ", _
                    _fromDbName, _SelList))
            Catch
                ds = SqlHelper.ExecuteDataset(_connet, CommandType.Text, _
                    String.Format("SELECT FEESORTID, FEESORT, CALFORMULA" + _
                    " FROM {0}..ITEMFETCHFEESORT WHERE FEESORTID IN ({1}) ", _
                    _fromDbName, _SelList))
            End Try
            ' Fee rows go into a second table named ItemFetchFee, ordered by TREECODE. The
            ' relation below finds the uppercase FEESORTID columns through DataTable's
            ' case-insensitive column lookup.
            SqlHelper.FillDataset(_connet, CommandType.Text, _
                String.Format("SELECT FEESORTID, TREECODE, USERCODE, NAME, UNIT, CALBASE, FEE, ISSHOW " + _
                "FROM {0}..ITEMFETCHFEE " + _
                "WHERE FEESORTID IN ({1}) " + _
                "ORDER BY TREECODE ASC", _
                _fromDbName, _SelList), ds, New String() {"ItemFetchFee"})
            ds.Relations.Add( _
                New DataRelation("RItemFetchFee", ds.Tables(0).Columns("FeeSortID"), ds.Tables(1).Columns("FeeSortID")))
            ' The transaction starts only after all reads, so a read failure leaves tr as Nothing
            ' and no rollback is attempted.
            tr = _connet.BeginTransaction
            _ResultCount = SpecialImports.ImportFetchFeeRows(tr, ds.Tables(0).DefaultView)
            tr.Commit()
            Return True
        Catch ex As Exception
            ' -1 in ResultCount marks the failure, and the function then returns False by default.
            _ResultCount = -1
            If Not tr Is Nothing Then tr.Rollback()
        End Try
    End Function

    ''' <summary>
    ''' Reads four result sets in one batch, all reached through the listed PriceIDs: prices,
    ''' price-ration links, rations and ration details. The whole DataSet goes to ImportPriceRows
    ''' together with the price view.
    ''' </summary>
    Private Function ImportPriceFee() As Boolean
        Dim tr As SqlTransaction = Nothing
        Try
            Dim s As String = _
                " SELECT * FROM {0}..ProjPrice WHERE PRICEID IN ({1})"
            s &= Environment.NewLine & _
                " SELECT * FROM {0}..ProjPriceAndRation WHERE PRICEID IN ({1})"
            ' The join to the link table orders rations by the price that uses them. A ration
            ' linked to several prices appears once per link.
            s &= Environment.NewLine & "" & _
               "  SELECT A.* " & _
               "FROM  {0}..ProjRation A , {0}..ProjPriceAndRation B " & _
               " WHERE A.RATIONID IN " & _
               " (SELECT RATIONID " & _
               "FROM {0}..ProjPriceAndRation " & _
               "WHERE PRICEID IN ({1})) " & _
               " and A.RationID=B.RationID order by B.priceid "

            s &= Environment.NewLine & _
              " SELECT * FROM {0}..ProjRationDetail WHERE RATIONID IN (SELECT RATIONID FROM {0}..ProjPriceAndRation WHERE PRICEID IN ({1}))"
            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(_connet, CommandType.Text, _
                String.Format(s, _fromDbName, _SelList))
            tr = _connet.BeginTransaction
            _ResultCount = SpecialImports.ImportPriceRows(tr, ds, ds.Tables(0).DefaultView)
            tr.Commit()
            Return True
        Catch ex As Exception
            _ResultCount = -1
            If Not tr Is Nothing Then tr.Rollback()
        End Try
    End Function

    ''' <summary>
    ''' Reads semi prices by PRICECODE, then their rations and details. The relations price to
    ''' ration by PriceCode and ration to detail by RationID let ImportSemiPriceRows walk from each
    ''' price row to its children.
    ''' </summary>
    Private Function ImportSemiPriceFee() As Boolean
        Dim tr As SqlTransaction = Nothing
        Try
            Dim s As String = _
              " SELECT * FROM {0}..ProjSemiPrice WHERE PRICECODE IN ({1})"
            s &= Environment.NewLine & _
                " SELECT * FROM {0}..ProjSemiRation WHERE RATIONID IN (SELECT RATIONID FROM {0}..ProjSemiPrice WHERE PRICECODE IN ({1})) "
            s &= Environment.NewLine & _
                " SELECT * FROM {0}..ProjSemiRationDetail WHERE RATIONID IN (SELECT RATIONID FROM {0}..ProjSemiPrice WHERE PRICECODE IN ({1}))"

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(_connet, CommandType.Text, _
                String.Format(s, _fromDbName, _SelList))
            ds.Relations.Add( _
                New DataRelation("RProjSemiPrice", ds.Tables(0).Columns("PriceCode"), ds.Tables(1).Columns("PriceCode")))

            ds.Relations.Add( _
                New DataRelation("RProjSemiRation", ds.Tables(1).Columns("RationID"), ds.Tables(2).Columns("RationID")))
            tr = _connet.BeginTransaction
            _ResultCount = SpecialImports.ImportSemiPriceRows(tr, ds.Tables(0).DefaultView)
            tr.Commit()
            Return True
        Catch ex As Exception
            _ResultCount = -1
            If Not tr Is Nothing Then tr.Rollback()
        End Try
    End Function

    ''' <summary>
    ''' Fallback after error 213: updates Price and LimitPrice of existing PriceMaterial rows from
    ''' the source instead of inserting. The syscolumns probe looks for a column named NameNew. When
    ''' no row matches, ExecuteScalar gives Nothing, which selects the update without NameNew.
    ''' </summary>
    Private Function UpdateMaterialPrice(ByVal list As String) As Boolean
        Dim tr As SqlTransaction = _connet.BeginTransaction
        _ResultCount = 0
        Try
            Dim o As Object = _
               SqlHelper.ExecuteScalar(tr, CommandType.Text, _
                    String.Format("Select * from {0}.dbo.syscolumns Where Name='NameNew' And ID=OBject_ID('PriceMaterial')", _
                    _fromDbName))
            If o Is Nothing OrElse o Is DBNull.Value Then
                ' ITEMSETUP is joined with no condition, so its LimitMaterialPrice acts as a
                ' switch: 0 sets every LimitPrice to 0, and any other value copies the source
                ' LimitPrice.
                _ResultCount = SqlHelper.ExecuteNonQuery(tr, CommandType.Text, _
                  String.Format("Update L set L.Price=R.Price, L.LimitPrice=CASE I.LimitMaterialPrice WHEN 0 THEN 0 ELSE R.LimitPrice END  From dbo.ITEMSETUP AS I , dbo.PriceMaterial AS L, {0}..PriceMaterial AS R where R.MaterialCode in ({1}) and L.MaterialCode=R.MaterialCode", _
                  _fromDbName, list))
            Else
                _ResultCount = SqlHelper.ExecuteNonQuery(tr, CommandType.Text, _
                  String.Format("Update L set L.Price=R.Price, L.LimitPrice=CASE I.LimitMaterialPrice WHEN 0 THEN 0 ELSE R.LimitPrice END,L.NameNew=R.Name  From  dbo.ITEMSETUP AS I ,dbo.PriceMaterial AS L, {0}..PriceMaterial AS R where R.MaterialCode in ({1}) and L.MaterialCode=R.MaterialCode", _
                  _fromDbName, list))
            End If
            tr.Commit()
            Return True
        Catch ex As Exception
            tr.Rollback()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs after a committed PriceMaterial import. It changes only LimitPrice, using the same
    ''' ITEMSETUP switch.
    ''' </summary>
    Private Function UpdateMaterialPriceLimit20(ByVal list As String) As Boolean
        Dim tr As SqlTransaction = _connet.BeginTransaction
        _ResultCount = 0
        Try
            _ResultCount = SqlHelper.ExecuteNonQuery(tr, CommandType.Text, _
                String.Format("Update L set  L.LimitPrice=CASE I.LimitMaterialPrice WHEN 0 THEN 0 ELSE R.LimitPrice END   From  dbo.ITEMSETUP AS I ,dbo.PriceMaterial AS L, {0}..PriceMaterial AS R where R.MaterialCode in ({1}) and L.MaterialCode=R.MaterialCode", _
                _fromDbName, list))
            tr.Commit()
            Return True
        Catch ex As Exception
            tr.Rollback()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same limit update for PriceManual, matched on ManualCode; it also reads LimitMaterialPrice
    ''' as the switch.
    ''' </summary>
    Private Function UpdateManualPriceLimit20(ByVal list As String) As Boolean
        Dim tr As SqlTransaction = _connet.BeginTransaction
        _ResultCount = 0
        Try
            _ResultCount = SqlHelper.ExecuteNonQuery(tr, CommandType.Text, _
                String.Format("Update L set  L.LimitPrice=CASE I.LimitMaterialPrice WHEN 0 THEN 0 ELSE R.LimitPrice END  From  dbo.ITEMSETUP AS I ,dbo.PriceManual AS L, {0}..PriceManual AS R where R.ManualCode in ({1}) and L.ManualCode=R.ManualCode", _
                _fromDbName, list))
            tr.Commit()
            Return True
        Catch ex As Exception
            tr.Rollback()
            Return False
        End Try
    End Function
End Class

''' <summary>
''' Format provider for String.Format that writes Boolean arguments as "1" or "0" when the format
''' string starts with "I".
''' </summary>
Public Class FormatBool
    Implements System.ICustomFormatter, IFormatProvider

    ''' <summary>
    ''' Returns itself only for ICustomFormatter requests, so String.Format routes each placeholder
    ''' through Format below.
    ''' </summary>
    Public Function GetFormat(ByVal service As Type) As Object _
        Implements System.IFormatProvider.GetFormat
        If service.ToString() = GetType(ICustomFormatter).ToString() Then
            Return Me
        End If
        Return Nothing
    End Function

    Public Function Format(ByVal theformat As String, ByVal arg As Object, ByVal provider As System.IFormatProvider) As String Implements System.ICustomFormatter.Format
        If theformat Is Nothing Then
            Return [String].Format("{0}", arg)
        End If
        Dim fmt As String = theformat
        Dim length As Integer = theformat.Length
        If Not theformat.StartsWith("I") Then
            If TypeOf arg Is System.IFormattable Then
                Return CType(arg, IFormattable).ToString(fmt, provider)
            End If
        ElseIf arg Is Nothing Then
            Return arg.ToString
        End If
        ' CType converts strings such as "True" and numbers (nonzero gives True). A value that
        ' cannot convert throws InvalidCastException.
        If CType(arg, Boolean) Then
            Return "1"
        Else
            Return "0"
        End If
    End Function
End Class
