''' <summary>
''' Serializable holder for one Boolean flag, written only through setSum.
''' </summary>
<System.Serializable()> Public Class OptionMachine
    Private _SumManualMaterial As Boolean
    Public Sub setSum(ByVal SumManualMaterial As Boolean)
        _SumManualMaterial = SumManualMaterial
    End Sub
End Class
