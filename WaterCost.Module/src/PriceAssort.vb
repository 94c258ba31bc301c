' Keeps the PriceAssort price table in memory and writes row edits back to the database. ReLoad
' picks one of three row sets from SelectType and passes the first result table to SetTable.
' GetNextEmptyRow, InsertRow, UpdateRow and DeleteRow then work on rows of that table through the
' column constants. InsertRow and UpdateRow share two flags that control what happens when
' UpdateRow is reached while a row's edit is being ended. ImportsRation and the shared
' ComputeAllPrice act directly on the database and do not refresh the loaded rows.
Imports System.Collections.Specialized
Imports System.Data.SqlClient
Imports System.Windows.Forms

Public Class PriceAssort
    Inherits TableBase

    Public Const TableName As String = "PriceAssort" ' 表名
    Public Const KeyColName As String = "AssortCode"

    ''' <summary>
    ''' Pipe-separated headers with an empty slot before the first. The 15 names after it follow the
    ''' column constants from ColAssortCode (0) to ColAmount (14).
    ''' </summary>
    Public Const Captions As String = "|代号|名称|工程部位|混凝土强度等级|水泥强度等级|级配|水灰比|坍落度|Spell|单位|预算单价|限价|备注|是否打印|使用量"

    Public Const ColAssortCode As Integer = 0
    Public Const ColName As Integer = 1
    Public Const ColEngineerDepart As Integer = 2
    Public Const ColConcreteGrade As Integer = 3
    Public Const ColCementGrade As Integer = 4
    Public Const ColMixtureRatio As Integer = 5
    Public Const ColWaterCementRatio As Integer = 6
    Public Const ColDiposeRatio As Integer = 7
    ''' <summary>
    ''' Indexes after ColDiposeRatio are chained, giving ColSpell = 8, ColUnit = 9, ColPrice = 10
    ''' and so on up to ColAmount = 14. Inserting a column means shifting this chain and the
    ''' captions together.
    ''' </summary>
    Public Const ColSpell As Integer = ColDiposeRatio + 1
    Public Const ColUnit As Integer = ColSpell + 1
    Public Const ColPrice As Integer = ColUnit + 1
    Public Const ColLimitPrice As Integer = ColPrice + 1
    Public Const ColMemo As Integer = ColLimitPrice + 1
    Public Const ColToPrinter As Integer = ColMemo + 1
    Public Const ColAmount As Integer = ColToPrinter + 1

    ''' <summary>
    ''' Names for the values SelectType accepts. ReLoad compares the raw integer, so any value other
    ''' than 1 or 2 loads all rows.
    ''' </summary>
    Public Enum SelectTypeEnum
        All = 0
        Used = 1
        NotUse = 2
    End Enum

    Private _conn As SqlConnection
    Private _set As DataSet
    Private _SelectType As Integer
    ''' <summary>
    ''' Setting this only stores the mode; call ReLoad afterwards to get the matching rows.
    ''' </summary>
    Public Property SelectType() As Integer
        Get
            Return _SelectType
        End Get
        Set(ByVal Value As Integer)
            _SelectType = Value
        End Set
    End Property


    Public Sub New(ByVal conn As SqlConnection)
        _conn = conn
        ReLoad()
    End Sub

    Public Overrides Sub ReLoad()
        Try
            ' Mode 1 uses a stored procedure, mode 2 builds its query inline, and every other
            ' value uses the select-all procedure.
            If _SelectType = 1 Then
                _set = SqlHelper.ExecuteDataset(_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceAssort_SelectAll_Used]")
            ElseIf _SelectType = 2 Then
                ' Keeps only codes found in none of these places: DetailCode in
                ' AppendRationDetail, GljCode in ProjRationDetail rows whose Symbol is not 4, and
                ' GljCode in ProjSemiRationDetail. The selected columns are listed in the same
                ' order as the Col constants.
                _set = SqlHelper.ExecuteDataset(_conn, CommandType.Text, "SELECT" & _
                          vbTab & "[AssortCode],[Name],[EngineerDepart]," & _
                          vbTab & "[ConcreteGrade],[CementGrade]," & _
                          "[MixtureRatio]," & vbTab & "[WaterCementRatio],[DiposeRatio],[Spell],[Unit]," & _
                          "[Price],[LimitPrice],[Memo],[ToPrinter],[Amount] " & _
                          "FROM [dbo].[PriceAssort] " & _
                          " WHERE [AssortCode] not in (SELECT DetailCode FROM AppendRationDetail " & _
                          " UNION SELECT GljCode FROM ProjRationDetail WHERE Symbol<>4 " & _
                          " UNION SELECT GljCode FROM ProjSemiRationDetail " & vbTab & ")" & _
                          "ORDER BY [AssortCode] ASC")
            Else
                _set = SqlHelper.ExecuteDataset(_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceAssort_SelectAll]")
            End If
            SetTable(_set.Tables(0))
        Catch ex As Exception
            ' A failed load is only shown to the user and SetTable is not called, so the previous
            ' rows stay in place. If the constructor's first load fails, _set stays Nothing.
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Public Overrides Function GetNextEmptyRow() As DataRow
        Dim r As DataRow
        ' The row gets the table's schema but is not added to it. Amount is not set here and keeps
        ' its column default.
        r = m_dataTable.NewRow
        r(ColAssortCode) = ""
        r(ColName) = ""
        r(ColEngineerDepart) = ""
        r(ColConcreteGrade) = ""
        r(ColCementGrade) = ""
        r(ColMixtureRatio) = ""
        r(ColWaterCementRatio) = ""
        r(ColDiposeRatio) = ""
        r(ColSpell) = ""
        r(ColUnit) = ""
        r(ColPrice) = 0
        r(ColLimitPrice) = 0
        r(ColMemo) = ""
        r(ColToPrinter) = True
        Return r
    End Function

    Public Overrides Function GetPrimaryKey(ByVal row As DataRow) As String
        ' Puts the code in quotes after the code column's caption, so code A01 gives 代号"A01".
        Return "代号""" & row(PriceAssort.ColAssortCode).ToString & """"
    End Function

    Public Overrides ReadOnly Property ModuleSet() As DataSet
        Get
            Return _set
        End Get
    End Property

    Public Function GetMaxCode() As String
        Dim rtn As Object
        ' Max on text compares character by character, so it is limited to the codes of the
        ' greatest length. With codes 99, 100 and 101, only the three-character codes qualify and
        ' the result is 101, where a plain Max would give 99.
        rtn = SqlHelper.ExecuteScalar(_conn, CommandType.Text, "Select Max(AssortCode) " & _
                    "From dbo.PriceAssort AS M " & _
                    " Where not exists(Select * from dbo.PriceAssort AS S Where Len(S.AssortCode)>Len(M.AssortCode))")
        ' On an empty table Max returns NULL, which arrives as DBNull. Both that case and Nothing
        ' give "".
        If rtn Is Nothing OrElse rtn Is DBNull.Value Then
            Return ""
        End If
        Return rtn.ToString
    End Function

    ''' <summary>
    ''' Shared and independent of any instance's loaded rows; call ReLoad on an instance afterwards
    ''' to see the effect.
    ''' </summary>
    Public Shared Sub ComputeAllPrice(ByVal conn As SqlConnection)
        SqlHelper.ExecuteNonQuery(conn, CommandType.StoredProcedure, "[DBO].[PR_PriceAssort_ComputeAllPrice]")
    End Sub

    ''' <summary>
    ''' Links each given code to the ration id inside a single transaction. Returns how many calls
    ''' affected rows, or -1 when the whole batch was rolled back.
    ''' </summary>
    Public Function ImportsRation(ByVal assortCodes As StringCollection, ByVal ration As Integer) As Integer
        Dim rtn As Integer = 0
        Dim tran As SqlTransaction
        Dim update As Boolean
        update = True
        ' BeginTransaction requires _conn to be open already.
        tran = _conn.BeginTransaction

        Try
            With assortCodes
                For rowIndex As Integer = 0 To .Count - 1
                    Try
                        If SqlHelper.ExecuteNonQuery(tran, CommandType.StoredProcedure, "[DBO].[PR_PriceAssort_ImportsRation]", _
                            New SqlParameter("@RationId", SqlDbType.Int, 4, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, ration), _
                            New SqlParameter("@AssortCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, assortCodes(rowIndex))) > 0 Then
                            rtn += 1
                        End If
                    Catch ex As SqlException
                        ' 2627 is SQL Server's unique-key violation, so a code that is already
                        ' linked is skipped without being counted and the loop goes on. Any other
                        ' SQL error stops the loop and marks the batch for rollback. Example:
                        ' codes A, B and C, with B already linked, give 2 and commit. If B fails
                        ' with another error, nothing is kept and -1 is returned.
                        If ex.Errors(0).Number = 2627 Then

                        Else
                            update = False
                            Exit For
                        End If
                    End Try
                Next
            End With
        Finally
            ' A Finally block runs whether or not the loop threw, so the commit or rollback
            ' happens before the method exits.
            If update Then
                tran.Commit()
            Else
                tran.Rollback()
                rtn = -1
            End If
        End Try

        Return rtn
    End Function

    ''' <summary>
    ''' While True, UpdateRow reports success without touching the database. InsertRow sets it only
    ''' around its own EndEdit.
    ''' </summary>
    Private _NowRefrehs As Boolean = False
    ''' <summary>
    ''' True when no UpdateRow call is ending an edit. A nested call sees False and skips EndEdit.
    ''' </summary>
    Private _NowRefrehsUpdate As Boolean = True
    Protected Overrides Function InsertRow(ByVal row As DataRow) As Boolean
        _NowRefrehs = True
        ' Ending the edit commits the proposed values to the row before they are read. Any
        ' UpdateRow reached during this step returns at once because of the flag.
        row.EndEdit()
        _NowRefrehs = False
        ' Success means at least one affected row. Spell and Amount are not passed to the
        ' procedure.
        Return (SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceAssort_Insert]", _
                                            New SqlParameter("@AssortCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColAssortCode)), _
                                            New SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColName)), _
                                            New SqlParameter("@EngineerDepart", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColEngineerDepart)), _
                                            New SqlParameter("@ConcreteGrade", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColConcreteGrade)), _
                                            New SqlParameter("@CementGrade", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColCementGrade)), _
                                            New SqlParameter("@MixtureRatio", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColMixtureRatio)), _
                                            New SqlParameter("@WaterCementRatio", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColWaterCementRatio)), _
                                            New SqlParameter("@DiposeRatio", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColDiposeRatio)), _
                                            New SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColUnit)), _
                                            New SqlParameter("@Price", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row(ColPrice)), _
                                            New SqlParameter("@LimitPrice", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row(ColLimitPrice)), _
                                            New SqlParameter("@Memo", SqlDbType.VarChar, 200, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColMemo)), _
                                            New SqlParameter("@ToPrinter", SqlDbType.Bit, 1, ParameterDirection.Input, False, 1, 0, "", DataRowVersion.Proposed, row(ColToPrinter))) >= 1)

    End Function


    Protected Overrides Function UpdateRow(ByVal row As DataRow) As Boolean
        If _NowRefrehs Then Return True
        ' Only the outermost call ends the edit. The flag is then reset to True, ready for the
        ' next row.
        If _NowRefrehsUpdate Then
            _NowRefrehsUpdate = False
            row.EndEdit()
        End If
        _NowRefrehsUpdate = True

        ' @AssortCodeOld is read from the Original version so that a changed code still finds the
        ' stored row. For example, renaming A01 to A02 sends A02 as the new code and A01 as the
        ' old one.
        Return (SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceAssort_Update]", _
                   New SqlParameter("@AssortCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColAssortCode)), _
                   New SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColName)), _
                   New SqlParameter("@EngineerDepart", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColEngineerDepart)), _
                   New SqlParameter("@ConcreteGrade", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColConcreteGrade)), _
                   New SqlParameter("@CementGrade", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColCementGrade)), _
                   New SqlParameter("@MixtureRatio", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColMixtureRatio)), _
                   New SqlParameter("@WaterCementRatio", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColWaterCementRatio)), _
                   New SqlParameter("@DiposeRatio", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColDiposeRatio)), _
                   New SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColUnit)), _
                   New SqlParameter("@Price", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row(ColPrice)), _
                   New SqlParameter("@LimitPrice", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row(ColLimitPrice)), _
                   New SqlParameter("@Memo", SqlDbType.VarChar, 200, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColMemo)), _
                   New SqlParameter("@ToPrinter", SqlDbType.Bit, 1, ParameterDirection.Input, False, 1, 0, "", DataRowVersion.Proposed, row(ColToPrinter)), _
                   New SqlParameter("@AssortCodeOld", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(PriceAssort.ColAssortCode, DataRowVersion.Original))) >= 1)
    End Function


    Protected Overrides Function DeleteRow(ByVal row As DataRow) As Boolean
        ' A deleted row's current values can no longer be read, so the key comes from its Original
        ' version.
        Return (SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceAssort_Delete]", _
                    New SqlParameter("@AssortCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(PriceAssort.ColAssortCode, DataRowVersion.Original))) >= 1)
    End Function
End Class
