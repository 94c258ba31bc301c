''' <summary>
''' 取费常量: the totals of one unit price or ration that the fee items are computed from.
''' </summary>
Public Class ConstValues
    Public VManuleFee As Object = 0
    Public VMaterialFee As Object = 0
    Public VMachineFee As Object = 0
    Public VDiffFee As Object = 0
    Public VOtherFee As Object = 0
    Public VNotFeeMaterial As Object = 0
    Public VSemiFee As Object = 0
    Public VMasterGive As Object = 0
End Class
