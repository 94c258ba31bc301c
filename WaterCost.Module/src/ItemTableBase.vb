' Abstract TableBase subclass holding three integer fields that derived classes assign and callers
' read through read-only properties; each subclass must also implement the read-write TreeId.
Imports CommonCSharp.Table
Imports CommonCSharp.SystemStruct

Public MustInherit Class ItemTableBase : Inherits TableBase
    ''' <summary>
    ''' These default to 0; only derived classes can assign them.
    ''' </summary>
    Protected m_ColTreeId As Integer
    Protected m_ColGljCode As Integer
    Protected m_ColName As Integer

    Public Sub New()
        MyBase.New()
    End Sub

#Region "ItemTable's Item Relation Table property list"

    Public ReadOnly Property XColTreeId() As Integer
        Get
            Return Me.m_ColTreeId
        End Get
    End Property

    ''' <summary>
    ''' Typed Object, so each subclass decides what value type it returns and accepts.
    ''' </summary>
    Public MustOverride Property TreeId() As Object

    Public ReadOnly Property XColGljCode() As Integer
        Get
            Return Me.m_ColGljCode
        End Get
    End Property

    Public ReadOnly Property XColName() As Integer
        Get
            Return Me.m_ColName
        End Get
    End Property

#End Region
End Class
