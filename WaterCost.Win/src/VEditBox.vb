Namespace WaterCost.Win
    ''' <summary>
    ''' Text box of an insert dialog (or a grid editor): InsertDlgBase puts its value into column
    ''' XRowIndex of the new row. XKey names the field in messages; XPrifix, when set, starts every
    ''' code typed in; XRefresh clears the box for the next row.
    ''' </summary>
    Public Class VEditBox
        Inherits TextBox

        Public Enum DataTypeEnum
            DTString
            Number
            Digit
        End Enum

        Private m_CanEmpty As Boolean
        Private m_DataType As DataTypeEnum = DataTypeEnum.DTString
        Private m_DecimalDigits As Integer = 2
        Private m_Key As String = ""
        Private m_Prifix As Char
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

        ''' <summary>
        ''' Number takes a decimal (rounded to XDecimalDigits), Digit an integer; the keys typed
        ''' are limited to match.
        ''' </summary>
        Public Property XDataType() As DataTypeEnum
            Get
                Return m_DataType
            End Get
            Set(ByVal value As DataTypeEnum)
                m_DataType = value
            End Set
        End Property

        Public Property XDecimalDigits() As Integer
            Get
                Return m_DecimalDigits
            End Get
            Set(ByVal value As Integer)
                m_DecimalDigits = value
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

        Public Property XPrifix() As Char
            Get
                Return m_Prifix
            End Get
            Set(ByVal value As Char)
                m_Prifix = value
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

        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            If m_DataType <> DataTypeEnum.DTString AndAlso Not Char.IsControl(e.KeyChar) AndAlso Not Char.IsDigit(e.KeyChar) _
               AndAlso Not (m_DataType = DataTypeEnum.Number AndAlso (e.KeyChar = "."c OrElse e.KeyChar = "-"c)) Then
                e.Handled = True
            End If
            MyBase.OnKeyPress(e)
        End Sub

        ' What the user types gets the prefix in front.
        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            If m_Prifix <> Nothing AndAlso Focused AndAlso Text.Length > 0 AndAlso Char.ToUpper(Text(0)) <> Char.ToUpper(m_Prifix) Then
                Text = m_Prifix & Text
                SelectionStart = Text.Length
                Return
            End If
            MyBase.OnTextChanged(e)
        End Sub
    End Class
End Namespace
