Namespace WaterCost.Win
    ''' <summary>
    ''' Combo box of an insert dialog (or a grid editor): InsertDlgBase puts its text into column
    ''' XRowIndex of the new row. XKey names the field in messages; XRefresh clears it for the
    ''' next row.
    ''' </summary>
    Public Class VComboBox
        Inherits ComboBox

        Private m_CanEmpty As Boolean
        Private m_Key As String = ""
        Private m_Refresh As Boolean = True
        Private m_RowIndex As Integer = -1

        Public Property XCanEmpty() As Boolean
            Get
                Return m_CanEmpty
            End Get
            Set(ByVal value As Boolean)
                m_CanEmpty = value
            End Set
        End Property

        Public Property XKey() As String
            Get
                Return m_Key
            End Get
            Set(ByVal value As String)
                m_Key = value
            End Set
        End Property

        Public Property XRefresh() As Boolean
            Get
                Return m_Refresh
            End Get
            Set(ByVal value As Boolean)
                m_Refresh = value
            End Set
        End Property

        ''' <summary>
        ''' Column of the new row this box fills; -1 for none.
        ''' </summary>
        Public Property XRowIndex() As Integer
            Get
                Return m_RowIndex
            End Get
            Set(ByVal value As Integer)
                m_RowIndex = value
            End Set
        End Property
    End Class
End Namespace
