Imports System.Text
Imports System.Windows.Forms

''' <summary>
''' 符号列 of ration adjustment numbers.
''' </summary>
Public Enum ChangeSignEnum
    Add
    Multiply
    RATIO
End Enum

''' <summary>
''' Shared helpers of the data layer: rounding, grid column maps and SQL text built from a table.
''' </summary>
Public Module ModuleUtility
    Private ReadOnly m_Signs() As String = {"+", "*", "比例"}
    Private m_FetchFeeSortMap As Hashtable
    Private m_GljMap As Hashtable
    Private m_MaterialMap As Hashtable
    Private m_SemiMap As Hashtable

    ''' <summary>
    ''' Rounds half away from zero, as money is rounded: 2.345 to 2 digits gives 2.35.
    ''' </summary>
    Public Function RoundEx(ByVal value As Decimal, ByVal digits As Integer) As Decimal
        Return Math.Round(value, digits, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' A cell value as Double; DBNull, Nothing and text that is not a number give 0.
    ''' </summary>
    Public Function CDouble(ByVal value As Object) As Double
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0
        Dim d As Double
        If Double.TryParse(value.ToString, d) Then Return d
        Return 0
    End Function

    Public Sub MsgBoxEx(ByVal text As String, ByVal icon As MessageBoxIcon)
        MessageBox.Show(text, Application.ProductName, MessageBoxButtons.OK, icon)
    End Sub

    Public Function ChangeSign(ByVal sign As ChangeSignEnum) As String
        Return m_Signs(sign)
    End Function

    ''' <summary>
    ''' The signs as a C1FlexGrid ComboList.
    ''' </summary>
    Public ReadOnly Property ChangeSignList() As String
        Get
            Return String.Join("|", m_Signs)
        End Get
    End Property

    ''' <summary>
    ''' FetchFeeSortType → 取费类别 name.
    ''' </summary>
    Public ReadOnly Property FetchFeeSortMap() As Hashtable
        Get
            If m_FetchFeeSortMap Is Nothing Then
                m_FetchFeeSortMap = New Hashtable
                m_FetchFeeSortMap.Add(0, "")
                m_FetchFeeSortMap.Add(1, "建筑工程")
                m_FetchFeeSortMap.Add(2, "安装工程")
            End If
            Return m_FetchFeeSortMap
        End Get
    End Property

    ''' <summary>
    ''' GljType code → name (the codes of ItemDataItemFeeType).
    ''' </summary>
    Public ReadOnly Property GljMap() As Hashtable
        Get
            If m_GljMap Is Nothing Then
                m_GljMap = New Hashtable
                For Each t As ItemDataItemFeeType In [Enum].GetValues(GetType(ItemDataItemFeeType))
                    m_GljMap.Add(CInt(t), t.ToString)
                Next
            End If
            Return m_GljMap
        End Get
    End Property

    ''' <summary>
    ''' The GljTypes a material or mix line may take.
    ''' </summary>
    Public ReadOnly Property MaterialMap() As Hashtable
        Get
            If m_MaterialMap Is Nothing Then
                m_MaterialMap = SubMap(ItemDataItemFeeType.材料, ItemDataItemFeeType.装置性, ItemDataItemFeeType.甲供)
            End If
            Return m_MaterialMap
        End Get
    End Property

    ''' <summary>
    ''' The GljTypes a semi-finished line may take.
    ''' </summary>
    Public ReadOnly Property SemiMap() As Hashtable
        Get
            If m_SemiMap Is Nothing Then
                m_SemiMap = SubMap(ItemDataItemFeeType.其他, ItemDataItemFeeType.甲供)
            End If
            Return m_SemiMap
        End Get
    End Property

    Private Function SubMap(ByVal ParamArray types() As ItemDataItemFeeType) As Hashtable
        Dim map As New Hashtable
        For Each t As ItemDataItemFeeType In types
            map.Add(CInt(t), t.ToString)
        Next
        Return map
    End Function

    ''' <summary>
    ''' The number at the start of the text: "100m3" gives 100; no leading number gives 0.
    ''' </summary>
    Public Function GetPreNumber(ByVal text As String) As Decimal
        Dim i As Integer = 0
        Dim d As Decimal
        If text Is Nothing Then Return 0
        text = text.Trim
        Do While i < text.Length AndAlso (Char.IsDigit(text.Chars(i)) OrElse text.Chars(i) = "."c)
            i += 1
        Loop
        If Decimal.TryParse(text.Substring(0, i), d) Then Return d
        Return 0
    End Function

    ''' <summary>
    ''' INSERT text for String.Format(New FormatBool, cmd, row.ItemArray): {i} per column, text
    ''' quoted, Boolean as {i:I}.
    ''' </summary>
    Public Function GetInsertFormatStr(ByVal table As DataTable) As String
        Dim names As New StringBuilder, values As New StringBuilder
        For i As Integer = 0 To table.Columns.Count - 1
            If i > 0 Then
                names.Append(", ")
                values.Append(", ")
            End If
            names.Append("[" & table.Columns(i).ColumnName & "]")
            values.Append(ValueFormat(table.Columns(i), i))
        Next
        Return "INSERT DBO." & table.TableName & " (" & names.ToString & ") VALUES (" & values.ToString & ")"
    End Function

    ''' <summary>
    ''' UPDATE text setting every other column, keyed on column keyCol (by its current value).
    ''' </summary>
    Public Function GetUpdateFormatStr(ByVal table As DataTable, ByVal keyCol As Integer) As String
        Dim sets As New StringBuilder
        For i As Integer = 0 To table.Columns.Count - 1
            If i <> keyCol Then
                If sets.Length > 0 Then sets.Append(", ")
                sets.Append("[" & table.Columns(i).ColumnName & "] = " & ValueFormat(table.Columns(i), i))
            End If
        Next
        Return "UPDATE DBO." & table.TableName & " SET " & sets.ToString & _
            " WHERE [" & table.Columns(keyCol).ColumnName & "] = " & ValueFormat(table.Columns(keyCol), keyCol)
    End Function

    Private Function ValueFormat(ByVal col As DataColumn, ByVal i As Integer) As String
        If col.DataType Is GetType(Boolean) Then Return "{" & i & ":I}"
        If col.DataType Is GetType(String) Then Return "'{" & i & "}'"
        Return "{" & i & "}"
    End Function
End Module
