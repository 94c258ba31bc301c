' Carries a find request's search key to event handlers; it is set once and read-only.
Imports System.Security.Cryptography
Public Class FindEventArgs
    Inherits System.EventArgs
    Private _findKey As String

    Public Sub New(ByVal findKey As String)
        _findKey = findKey
    End Sub

    Public ReadOnly Property FindKey() As String
        Get
            Return _findKey
        End Get
    End Property
End Class
