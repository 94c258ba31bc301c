Namespace WaterCost.Win
    ''' <summary>
    ''' A page of the option dialog (ToolOption): LoadOption fills it, SaveOption stores it.
    ''' </summary>
    Public Interface ISubOption
        Sub LoadOption()
        Sub SaveOption()
    End Interface
End Namespace
