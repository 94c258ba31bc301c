Imports System.Data.SqlClient

''' <summary>
''' 工程属性: the project's ItemSetup row. The shared members hold what the last opened project
''' set for the whole program: its type by the dongle, whether semi prices show, the price digits.
''' </summary>
Public Class ItemProperty
    ''' <summary>
    ''' Set from ADLL.Itemtype by each constructor, after ReloadAll. Being shared, it holds the
    ''' value of the instance constructed last.
    ''' </summary>
    Public Shared m_ItemType_ADll As Integer
    ''' <summary>
    ''' Overwritten by every ReloadAll of any instance; a null IsSemi gives False.
    ''' </summary>
    Public Shared IsShowSemi As Boolean
    ''' <summary>
    ''' Stays 2 until a project is loaded. A null PRICEDIG then makes it 0.
    ''' </summary>
    Private Shared m_PriceDigNum As Integer = 2

    Private m_Conn As SqlConnection
    Private m_Row As DataRow

    Public Sub New(ByVal conn As SqlConnection)
        m_Conn = conn
        ' ReloadAll runs first, so the shared display settings are in place before the ADLL call.
        ReloadAll()
        m_ItemType_ADll = ADLL.Itemtype(conn)
    End Sub

    Public Sub ReloadAll()
        ' Only the first ItemSetup row is read; an empty table makes Rows(0) throw.
        m_Row = SqlHelper.ExecuteDataset(m_Conn, CommandType.Text, "SELECT * FROM dbo.ItemSetup").Tables(0).Rows(0)
        IsShowSemi = Convert.ToBoolean(Value("IsSemi"))
        m_PriceDigNum = Convert.ToInt32(Value("PRICEDIG"))
    End Sub

    Private Function Value(ByVal column As String) As Object
        ' Returning Nothing for DBNull lets each Convert call below yield its default: "", 0,
        ' False or DateTime.MinValue.
        If m_Row.IsNull(column) Then Return Nothing
        Return m_Row(column)
    End Function

    ''' <summary>
    ''' Shared, so it can be read without an instance; it reflects whichever project loaded last.
    ''' </summary>
    Public Shared ReadOnly Property PriceDigNum() As Integer
        Get
            Return m_PriceDigNum
        End Get
    End Property
    Public ReadOnly Property Connect() As SqlConnection
        Get
            Return m_Conn
        End Get
    End Property
    Public ReadOnly Property DBName() As String
        Get
            Return m_Conn.Database
        End Get
    End Property
    Public ReadOnly Property ItemName() As String
        Get
            Return Convert.ToString(Value("ItemName"))
        End Get
    End Property
    Public ReadOnly Property RationSort() As Integer
        Get
            Return Convert.ToInt32(Value("RationSort"))
        End Get
    End Property
    Public ReadOnly Property LimitMaterialPrice() As Boolean
        Get
            Return Convert.ToBoolean(Value("LimitMaterialPrice"))
        End Get
    End Property
    Public ReadOnly Property Is2014() As Boolean
        Get
            Return Convert.ToBoolean(Value("is2014"))
        End Get
    End Property
    Public ReadOnly Property TableDig() As Integer
        Get
            Return Convert.ToInt32(Value("TableDig"))
        End Get
    End Property
    Public ReadOnly Property ContractCode() As String
        Get
            Return Convert.ToString(Value("ContractCode"))
        End Get
    End Property
    Public ReadOnly Property ConstructUnit() As String
        Get
            Return Convert.ToString(Value("ConstructUnit"))
        End Get
    End Property
    Public ReadOnly Property EditerName() As String
        Get
            Return Convert.ToString(Value("EditerName"))
        End Get
    End Property
    Public ReadOnly Property CheckerName() As String
        Get
            Return Convert.ToString(Value("CheckerName"))
        End Get
    End Property
    Public ReadOnly Property EditTime() As DateTime
        Get
            Return Convert.ToDateTime(Value("EditTime"))
        End Get
    End Property
    ''' <summary>
    ''' The SQL expression over PriceMaterial's columns that gives a material's price.
    ''' </summary>
    Public ReadOnly Property MaterialCalFormula() As String
        Get
            Return Convert.ToString(Value("MaterialCalFormula"))
        End Get
    End Property

    Public Function GetRationId(ByVal dbName As String) As Integer
        ' Reads another database's RationSort over this connection. No row gives Nothing, which
        ' converts to 0.
        Return Convert.ToInt32(SqlHelper.ExecuteScalar(m_Conn, CommandType.Text, _
            String.Format("SELECT RationSort FROM [{0}].dbo.ItemSetup", dbName)))
    End Function

    Public Sub ReName(ByVal newName As String)
        ' The rename runs on the foundation connection, and the reload afterwards refreshes
        ' ItemName and the shared settings.
        ReName(DBName, newName)
        ReloadAll()
    End Sub

    Public Shared Sub ReName(ByVal dbName As String, ByVal newName As String)
        ' The UPDATE has no WHERE, so every ItemSetup row in that database gets the new name.
        SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, _
            String.Format("UPDATE [{0}].dbo.ItemSetup SET ItemName = @ItemName", dbName), _
            New SqlParameter("@ItemName", SqlDbType.VarChar, 500) With {.Value = newName})
    End Sub

    Public Shared Function GetItemName(ByVal dbName As String) As String
        ' A missing row gives Nothing, which converts to "".
        Return Convert.ToString(SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, _
            String.Format("SELECT ItemName FROM [{0}].dbo.ItemSetup", dbName)))
    End Function
End Class
