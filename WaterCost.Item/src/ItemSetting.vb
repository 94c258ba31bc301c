''' <summary>
''' Stores three display flags and a colour for editable columns, each exposed as a read-write
''' property that stores straight into its backing field with no checks.
''' </summary>
Public Class ItemSetting
    ''' <summary>
    ''' ShowMaterialLeft and ShowMachineLeft are independent, so setting one never changes the other
    ''' and both can be True.
    ''' </summary>
    Public Property ShowMaterialLeft() As Boolean
        Get
            Return _bShowMaterialLeft
        End Get
        Set(ByVal Value As Boolean)
            _bShowMaterialLeft = Value
        End Set
    End Property
    Public Property ShowMachineLeft() As Boolean
        Get
            Return _bShowMachineLeft
        End Get
        Set(ByVal Value As Boolean)
            _bShowMachineLeft = Value
        End Set
    End Property
    Public Property ShowTitle() As Boolean
        Get
            Return _bShowTitle
        End Get
        Set(ByVal Value As Boolean)
            _bShowTitle = Value
        End Set
    End Property
    Public Property EditableColumnColor() As Color
        Get
            Return _EditableColumnColor
        End Get
        Set(ByVal Value As Color)
            _EditableColumnColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults: material on the left hidden, machine on the left and the title shown, editable
    ''' columns tinted AliceBlue.
    ''' </summary>
    Private _bShowMaterialLeft As Boolean = False
    Private _bShowMachineLeft As Boolean = True
    Private _bShowTitle As Boolean = True
    ''' <summary>
    ''' The field is Public, so callers can set the colour directly or through EditableColumnColor;
    ''' both share one value.
    ''' </summary>
    Public _EditableColumnColor As Color = Color.AliceBlue
End Class
