Imports System.Data.SqlClient

''' <summary>
''' 配合比组成: the lines of one mix, selected by AssortCode when loaded.
''' </summary>
Public Class PriceAssortDetail
    Inherits TableBase

    ''' <summary>
    ''' TableName names both the SQL table and the DataTable that FillSet adds to a caller's set,
    ''' and FillSet's relation looks that table up by this name.
    ''' </summary>
    Public Const TableName As String = "PriceAssortDetail"
    ''' <summary>
    ''' These positions index m_dataTable, which is the first table PR_PriceAssortDetail_SelectAll
    ''' returns, so their order must match that result. GetNextEmptyRow, Paste and the three row
    ''' writers address columns only by these numbers.
    ''' </summary>
    Public Const ColAssortCode As Integer = 0
    Public Const ColDetailCode As Integer = 1
    Public Const ColName As Integer = 2
    Public Const ColUnit As Integer = 3
    Public Const ColPrice As Integer = 4
    Public Const ColLimitPrice As Integer = 5
    Public Const ColOldAmount As Integer = 6
    Public Const ColChangeFormula As Integer = 7
    Public Const ColNewAmount As Integer = 8

    Private _conn As SqlConnection
    ''' <summary>
    ''' _set holds the whole DataSet of the last ReLoad. ModuleSet exposes it, and SetTable is given
    ''' its first table.
    ''' </summary>
    Private _set As DataSet
    ''' <summary>
    ''' _assortCode picks the lines ReLoad fetches, is stamped on every new row, and narrows Replace
    ''' when reAll is False.
    ''' </summary>
    Private _assortCode As Object

    ''' <summary>
    ''' Setting this does not reload; ReLoad gets the lines of the new mix.
    ''' </summary>
    Public Property AssortCode() As Object
        Get
            Return _assortCode
        End Get
        Set(ByVal Value As Object)
            _assortCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Loading happens inside the constructor, so a mix code must be known before the object
    ''' exists. Later codes go through AssortCode followed by ReLoad.
    ''' </summary>
    Public Sub New(ByVal conn As SqlConnection, ByVal assortCode As Object)
        _conn = conn
        _assortCode = assortCode
        ReLoad()
    End Sub

    ''' <summary>
    ''' Each call builds a new DataSet from a fresh query and replaces the old one, so edits held
    ''' only in the previous set are left behind. The code is sent as a 20-character varchar.
    ''' </summary>
    Public Overrides Sub ReLoad()
        _set = SqlHelper.ExecuteDataset(_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceAssortDetail_SelectAll]", _
            New SqlParameter("@AssortCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, _assortCode))
        SetTable(_set.Tables(0))
    End Sub

    Public Overrides ReadOnly Property ModuleSet() As DataSet
        Get
            Return _set
        End Get
    End Property

    Public Overrides Function GetNextEmptyRow() As DataRow
        ' Every column gets a value, so a new line holds no DBNull: codes and texts are empty,
        ' money and amounts are 0, and ChangeFormula is "*1". The row is returned without being
        ' added to the table.
        Dim row As DataRow = m_dataTable.NewRow
        row(ColAssortCode) = _assortCode
        row(ColDetailCode) = ""
        row(ColName) = ""
        row(ColUnit) = ""
        row(ColPrice) = 0D
        row(ColLimitPrice) = 0D
        row(ColOldAmount) = 0D
        row(ColChangeFormula) = "*1"
        row(ColNewAmount) = 0D
        Return row
    End Function

    Public Overrides Function GetPrimaryKey(ByVal row As DataRow) As String
        ' For example, DetailCode A01 gives 代号"A01"; the doubled quotes in the literal yield one
        ' quote each.
        Return "代号""" & row(ColDetailCode).ToString & """"
    End Function

    ''' <summary>
    ''' Adds to dSet the lines of the mixes in its first table, related to them as "R".
    ''' </summary>
    Public Sub FillSet(ByVal dSet As DataSet)
        ' codes collects placeholder names and ps holds one parameter per mix row of dSet's first
        ' table, so the mix keys reach SQL as parameters rather than as text.
        Dim codes As New System.Text.StringBuilder
        Dim ps As New ArrayList
        For Each row As DataRow In dSet.Tables(0).Rows
            ' A separator goes before every name but the first, so three mixes give "@C0, @C1,
            ' @C2".
            If ps.Count > 0 Then codes.Append(", ")
            codes.Append("@C" & ps.Count)
            ps.Add(New SqlParameter("@C" & ps.Count, row(PriceAssort.KeyColName)))
        Next
        ' With no mixes the list becomes "NULL". The query "IN (NULL)" is still valid SQL and
        ' matches no line.
        If ps.Count = 0 Then codes.Append("NULL")
        ' Only these six columns are read, so the added table has no Name, Price or LimitPrice.
        SqlHelper.FillDataset(_conn, CommandType.Text, "SELECT AssortCode, DetailCode, Unit, OldAmount, ChangeFormula, NewAmount FROM dbo.PriceAssortDetail WHERE AssortCode IN (" & codes.ToString & ")", _
            dSet, New String() {TableName}, CType(ps.ToArray(GetType(SqlParameter)), SqlParameter()))
        ' DataRelationCollection.Add throws if dSet already has a relation named "R", so FillSet
        ' can run only once per set.
        dSet.Relations.Add(New DataRelation("R", dSet.Tables(0).Columns(PriceAssort.KeyColName), dSet.Tables(TableName).Columns("AssortCode")))
    End Sub

    ''' <summary>
    ''' Adds copied lines to the mix key; prices are those of the codes in this project.
    ''' </summary>
    Public Sub Paste(ByVal key As Object, ByVal rows() As DataRow)
        ' A Nothing array returns at once; an empty array adds nothing.
        If rows Is Nothing Then Return
        For i As Integer = 0 To rows.Length - 1
            Dim row As DataRow = m_dataTable.NewRow
            row(ColAssortCode) = key
            ' The source rows must carry the column names FillSet selects. Name stays empty
            ' because that query does not read it.
            row(ColDetailCode) = rows(i)("DetailCode")
            row(ColName) = ""
            row(ColUnit) = rows(i)("Unit")
            row(ColOldAmount) = rows(i)("OldAmount")
            row(ColChangeFormula) = rows(i)("ChangeFormula")
            row(ColNewAmount) = rows(i)("NewAmount")
            ' Prices are looked up by this project's code and unit instead of being copied, so
            ' each pasted line costs two scalar queries.
            row(ColPrice) = GetPrice("[dbo].[PR_GetPrice]", row(ColDetailCode), row(ColUnit))
            row(ColLimitPrice) = GetPrice("[dbo].[PR_GetLimitPrice]", row(ColDetailCode), row(ColUnit))
            m_dataTable.Rows.Add(row)
            ' A line the database refused is dropped.
            If row.HasErrors Then row.RejectChanges()
        Next
    End Sub

    ''' <summary>
    ''' Gives the lines with code oldcode the code newcode and unit, in this mix or, with reAll,
    ''' in every mix. False when a line could not be changed.
    ''' </summary>
    Public Function Replace(ByVal oldcode As Object, ByVal newcode As Object, ByVal unit As Object, ByVal reAll As Boolean) As Boolean
        ' Any failing query or update ends in False. Lines updated before the failure keep their
        ' new code.
        Try
            Dim sql As String = "SELECT AssortCode, OldAmount, ChangeFormula, NewAmount FROM dbo.PriceAssortDetail WHERE DetailCode=@DetailCode"
            Dim ps As New ArrayList
            ps.Add(New SqlParameter("@DetailCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, oldcode))
            ' Without reAll only the loaded mix is searched; with reAll every mix holding oldcode
            ' is found.
            If Not reAll Then
                sql &= " AND AssortCode=@AssortCode"
                ps.Add(New SqlParameter("@AssortCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, _assortCode))
            End If
            Dim lines As DataTable = SqlHelper.ExecuteDataset(_conn, CommandType.Text, sql, CType(ps.ToArray(GetType(SqlParameter)), SqlParameter())).Tables(0)
            ' The new code's prices are fetched once, before the loop, and every matched line
            ' shares them.
            Dim price As Object = GetPrice("[dbo].[PR_GetPrice]", newcode, unit)
            Dim limitPrice As Object = GetPrice("[dbo].[PR_GetLimitPrice]", newcode, unit)
            For Each line As DataRow In lines.Rows
                ' Each line keeps its own amounts and formula. oldcode goes as @DetailCodeOld so
                ' the procedure finds the row by its old code. The loaded table is not refreshed,
                ' so the change shows only after ReLoad.
                SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceAssortDetail_Update]", _
                    DetailParams(line("AssortCode"), newcode, unit, price, limitPrice, line("OldAmount"), line("ChangeFormula"), line("NewAmount"), oldcode))
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function GetPrice(ByVal procedure As String, ByVal code As Object, ByVal unit As Object) As Object
        ' The scalar is returned as it is, so it can be Nothing or DBNull when there is no price.
        ' It then goes into the row or the parameter unchanged.
        Return SqlHelper.ExecuteScalar(_conn, CommandType.StoredProcedure, procedure, _
            New SqlParameter("@CODE", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, code), _
            New SqlParameter("@UNIT", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, unit))
    End Function

    ''' <summary>
    ''' The parameters of PR_PriceAssortDetail_Insert, and @DetailCodeOld for the Update when given.
    ''' </summary>
    Private Shared Function DetailParams(ByVal assortCode As Object, ByVal detailCode As Object, ByVal unit As Object, ByVal price As Object, _
            ByVal limitPrice As Object, ByVal oldAmount As Object, ByVal changeFormula As Object, ByVal newAmount As Object, _
            Optional ByVal detailCodeOld As Object = Nothing) As SqlParameter()
        Dim ps As New ArrayList
        ps.Add(New SqlParameter("@AssortCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, assortCode))
        ps.Add(New SqlParameter("@DetailCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, detailCode))
        ps.Add(New SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, unit))
        ' Prices are sent as decimal(18,4) and amounts as decimal(24,4), so values beyond those
        ' bounds fail on the server.
        ps.Add(New SqlParameter("@Price", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Default, price))
        ps.Add(New SqlParameter("@LimitPrice", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Default, limitPrice))
        ps.Add(New SqlParameter("@OldAmount", SqlDbType.Decimal, 13, ParameterDirection.Input, False, 24, 4, "", DataRowVersion.Default, oldAmount))
        ps.Add(New SqlParameter("@ChangeFormula", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, changeFormula))
        ps.Add(New SqlParameter("@NewAmount", SqlDbType.Decimal, 13, ParameterDirection.Input, False, 24, 4, "", DataRowVersion.Default, newAmount))
        ' Only Nothing omits the parameter, which is how the insert sends eight parameters and the
        ' update nine. A DBNull old code is still added.
        If detailCodeOld IsNot Nothing Then
            ps.Add(New SqlParameter("@DetailCodeOld", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, detailCodeOld))
        End If
        Return CType(ps.ToArray(GetType(SqlParameter)), SqlParameter())
    End Function

#Region " 增删改 "
    Protected Overrides Function InsertRow(ByVal row As DataRow) As Boolean
        Return SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceAssortDetail_Insert]", _
            DetailParams(row(ColAssortCode), row(ColDetailCode), row(ColUnit), row(ColPrice), row(ColLimitPrice), row(ColOldAmount), row(ColChangeFormula), row(ColNewAmount))) >= 1
    End Function

    Protected Overrides Function UpdateRow(ByVal row As DataRow) As Boolean
        ' The original DetailCode is passed so that a line whose code was edited is still found by
        ' its old key.
        Return SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceAssortDetail_Update]", _
            DetailParams(row(ColAssortCode), row(ColDetailCode), row(ColUnit), row(ColPrice), row(ColLimitPrice), row(ColOldAmount), row(ColChangeFormula), row(ColNewAmount), _
                row(ColDetailCode, DataRowVersion.Original))) >= 1
    End Function

    Protected Overrides Function DeleteRow(ByVal row As DataRow) As Boolean
        ' Original versions are read because a deleted row's current values cannot be read.
        Return SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceAssortDetail_Delete]", _
            New SqlParameter("@AssortCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColAssortCode, DataRowVersion.Original)), _
            New SqlParameter("@DetailCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColDetailCode, DataRowVersion.Original))) >= 1
    End Function
#End Region
End Class
