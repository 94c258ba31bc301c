Imports System.Data.SqlClient
Imports System.Collections

Imports WaterCost.Module


Public Class ReportCollection
    Inherits ArrayList

    Public Sub New()
    End Sub


    ''' <summary>
    ''' Shadows the ArrayList indexer with a typed one: an out-of-range read returns Nothing and an
    ''' out-of-range write is ignored, but through an ArrayList reference the base indexer still
    ''' throws.
    ''' </summary>
    Default Public Shadows Property Item(ByVal index As Integer) As ReportBase
        Get
            If index < 0 OrElse index >= Me.Count Then
                Return Nothing
            End If
            Return CType(MyBase.Item(index), ReportBase)
        End Get
        Set(ByVal Value As ReportBase)
            If index >= 0 AndAlso index < Me.Count Then
                MyBase.Item(index) = Value
            End If
        End Set
    End Property

End Class
