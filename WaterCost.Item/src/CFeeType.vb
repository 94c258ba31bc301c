''' <summary>
''' Holds a fee type's id and display name, both fixed at construction; ToString returns the name,
''' so list controls display the name rather than the class name.
''' </summary>
Public Class CFeeType
    Private _id As Object
    Private _name As String

    Sub New(ByVal id As Object, ByVal name As String)
        Me._id = id
        Me._name = name
    End Sub

    ReadOnly Property Name() As String
        Get
            Return CStr(_name)
        End Get
    End Property
    ReadOnly Property Id() As Object
        Get
            Return _id
        End Get
    End Property
    Public Overrides Function ToString() As String
        Return CStr(_name)
    End Function
End Class
