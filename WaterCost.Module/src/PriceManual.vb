' Loads the whole manual price table through a stored procedure and binds it to the inherited
' table. Row edits are written back by the insert, update and delete overrides, which are keyed on
' the manual code. GetMaxCode provides the highest existing code for numbering. The dictionary
' methods supply id-to-text lists for the area, grade and engineering-type columns, each starting
' with a blank entry under key 0. ClearAllLimitPrice is shared and works on the database directly,
' so a loaded instance keeps stale limit prices until ReLoad.
Option Strict On

Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports SqlHelper
Imports System.Collections.Specialized
Imports System.Collections

Public Class PriceManual
    Inherits TableBase
    Private _item As ItemModule

    ''' <summary>
    ''' The first entry is empty and the twelve titles after it follow the Col constants 0 through
    ''' 11, which are positions in the loaded table.
    ''' </summary>
    Public Const Captions As String = "|AllowDelete|代号|名称|Spell|地区系数|工程类别|级别|单位|预算单价|限价|备注|使用量"
    Public Const ColAllowDelete As Int32 = 0
    Public Const ColManualCode As Int32 = 1
    Public Const ColName As Int32 = 2
    Public Const ColSpell As Int32 = 3
    Public Const ColAreaKind As Int32 = 4
    Public Const ColEngineeType As Int32 = 5
    Public Const ColGrade As Int32 = 6
    Public Const ColUnit As Int32 = 7
    Public Const ColPrice As Int32 = 8
    Public Const CollimitPrice As Int32 = 9
    Public Const ColMemo As Int32 = 10
    Public Const ColAmount As Int32 = 11

    Public Const TableName As String = "PriceManual"
    Public Const KeyColName As String = "ManualCode"


    Private m_conn As SqlConnection
    Private m_set As DataSet

    Public Sub New(ByVal conn As SqlConnection)
        m_conn = conn
        Call ReLoad()
    End Sub

    Public Overrides Sub ReLoad()
        m_set = SqlHelper.ExecuteDataset(m_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceManual_SelectAll]")
        Call Me.SetTable(m_set.Tables(0))
    End Sub

    ''' <summary>
    ''' Returns an unattached row that allows deletion, has area kind, type and grade set to 1, zero
    ''' prices and empty texts. The amount column is left unset.
    ''' </summary>
    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
        Dim row As DataRow = m_dataTable.NewRow
        row(0) = True
        row(ColManualCode) = ""
        row(ColName) = ""
        row(ColSpell) = ""
        row(ColAreaKind) = 1
        row(ColEngineeType) = 1
        row(ColGrade) = 1
        row(ColUnit) = ""
        row(ColPrice) = 0
        row(CollimitPrice) = 0
        row(ColMemo) = ""
        Return row
    End Function

    Public Overrides Function GetPrimaryKey(ByVal row As DataRow) As String
        ' Produces the caption text followed by the manual code in double quotes, for example
        ' "A01".
        Return "代号""" & row(ColManualCode).ToString & """"
    End Function

    Public Overrides ReadOnly Property ModuleSet() As DataSet
        Get
            Return m_set
        End Get
    End Property

    ''' <summary>
    ''' The inner NOT EXISTS keeps only codes of the greatest length, and MAX then picks the highest
    ''' among them. With codes 9, 10 and 11, plain MAX would give 9, but this returns 11.
    ''' </summary>
    Public Function GetMaxCode() As String
        Dim objCode As Object = SqlHelper.ExecuteScalar(m_conn, CommandType.Text, "Select Max(ManualCode) From dbo.PriceManual AS M Where not exists(Select * from dbo.PriceManual AS S Where Len(S.ManualCode)>Len(M.ManualCode))")
        ' An empty table makes MAX return NULL, which is reported as an empty string.
        If objCode Is Nothing OrElse objCode Is System.DBNull.Value Then
            Return ""
        End If
        Return objCode.ToString
    End Function

#Region " 增删改 "
    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        Dim _ParamValue(8) As SqlParameter
        ' Nine columns are sent. AllowDelete, Spell and the amount column are not written.
        _ParamValue(0) = New SqlParameter("@ManualCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColManualCode))
        _ParamValue(1) = New SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColName))
        _ParamValue(2) = New SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColUnit))
        _ParamValue(3) = New SqlParameter("@grade", SqlDbType.Int, 4, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColGrade))
        _ParamValue(4) = New SqlParameter("@areakind", SqlDbType.Int, 4, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColAreaKind))
        _ParamValue(5) = New SqlParameter("@engineetype", SqlDbType.Int, 4, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColEngineeType))
        _ParamValue(6) = New SqlParameter("@Price", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Default, row(ColPrice))
        _ParamValue(7) = New SqlParameter("@limitPrice", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Default, row(CollimitPrice))
        _ParamValue(8) = New SqlParameter("@Memo", SqlDbType.VarChar, 200, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColMemo))
        Dim _RetCode As Integer  '返回代码

        _RetCode = SqlHelper.ExecuteNonQuery(m_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceManual_Insert]", _ParamValue)
        Return _RetCode >= 1
    End Function

    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        Dim _ParamValue(9) As SqlParameter
        _ParamValue(0) = New SqlParameter("@ManualCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColManualCode))
        _ParamValue(1) = New SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColName))
        _ParamValue(2) = New SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColUnit))
        _ParamValue(3) = New SqlParameter("@grade", SqlDbType.Int, 4, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColGrade))
        _ParamValue(4) = New SqlParameter("@areakind", SqlDbType.Int, 4, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColAreaKind))
        _ParamValue(5) = New SqlParameter("@engineetype", SqlDbType.Int, 4, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColEngineeType))
        _ParamValue(6) = New SqlParameter("@Price", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Default, row(ColPrice))
        _ParamValue(7) = New SqlParameter("@limitPrice", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Default, row(CollimitPrice))
        _ParamValue(8) = New SqlParameter("@Memo", SqlDbType.VarChar, 200, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColMemo))
        ' The Original code is sent alongside the current one so that the procedure can find the
        ' row even when its code was edited.
        _ParamValue(9) = New SqlParameter("@ManualCodeOld", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColManualCode, DataRowVersion.Original))

        Dim _RetCode As Integer  '返回代码
        _RetCode = SqlHelper.ExecuteNonQuery(m_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceManual_Update]", _ParamValue)
        Return _RetCode >= 1
    End Function

    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        Dim _ParamValue(0) As SqlParameter
        ' Reads the Original version because the current values of a deleted row cannot be read.
        _ParamValue(0) = New SqlParameter("@ManualCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColManualCode, DataRowVersion.Original))

        Dim _RetCode As Integer  '返回代码
        _RetCode = SqlHelper.ExecuteNonQuery(m_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceManual_Delete]", _ParamValue)
        Return _RetCode >= 1
    End Function
#End Region

    Public Shared Sub ClearAllLimitPrice(ByVal conn As SqlClient.SqlConnection)
        ' Zeroes the limit price of every row in the table regardless of any loaded instance.
        SqlHelper.ExecuteNonQuery(conn, CommandType.Text, "UPDATE DBO.PRICEMANUAL SET LIMITPRICE = 0")
    End Sub


    ''' <summary>
    ''' The keys are inserted in order and ListDictionary keeps insertion order, so the blank key 0
    ''' comes first and the rest follow ascending ID.
    ''' </summary>
    Public Function ManualAreaDic(ByVal Rationsort As Integer) As IDictionary '地区
        Dim iDic As IDictionary = New ListDictionary
        ' This sort value bypasses the table and returns a fixed list with keys 0 to 5.
        If Rationsort = 2008260 Then
                iDic.Add(0, "")
                iDic.Add(1, "一类地区")
                iDic.Add(2, "二类地区")
                iDic.Add(3, "三类地区")
                iDic.Add(4, "四类地区")
                iDic.Add(5, "五类地区")
                Return iDic
        End If

        Dim dSet As DataSet = SqlHelper.ExecuteDataset(m_conn, CommandType.Text, "SELECT AreaName, ID FROM dbo.PriceManualArea  ORDER BY ID")
        If dSet IsNot Nothing Then
            ' A table row with ID 0 would collide with this blank entry and make Add throw.
            iDic.Add(0, "")
            For Each row As DataRow In dSet.Tables(0).Rows
                iDic.Add(row("ID"), row("AreaName"))
            Next
            Return iDic
        Else
            ' Returns Nothing only when the query yields no DataSet. An empty table still returns
            ' the blank entry alone.
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Built like the area list from the ID and Name columns of its table, with the same blank key
    ''' 0 and the same collision rule.
    ''' </summary>
    Public Function ManualGradeDic() As IDictionary '级别
        Dim iDic As IDictionary = New ListDictionary
        Dim dSet As DataSet = SqlHelper.ExecuteDataset(m_conn, CommandType.Text, "SELECT ID,Name FROM dbo.PriceManualBase ORDER BY ID")
        If dSet IsNot Nothing Then
            iDic.Add(0, "")
            For Each row As DataRow In dSet.Tables(0).Rows
                iDic.Add(row("ID"), row("Name"))
            Next
            Return iDic
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' A fixed list with keys 0 to 2 that needs no database access.
    ''' </summary>
    Public Function ManualEngineeTypeDic() As IDictionary '工程类型
        Dim iDic As IDictionary = New ListDictionary
        iDic.Add(0, "")
        iDic.Add(1, "枢纽工程")
        iDic.Add(2, "引水工程及河道工程")
        Return iDic
    End Function
End Class
