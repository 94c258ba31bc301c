' Abstract TableBase subclass exposing three integer fields read-only once derived classes assign
' them, with RationSort left for each subclass to implement.
Imports CommonCSharp.Table
Imports CommonCSharp.SystemStruct

Public MustInherit Class SortTableBase : Inherits TableBase
    ''' <summary>
    ''' All three default to 0 until a subclass assigns them.
    ''' </summary>
    Protected m_ColTreeId As Integer
    Protected m_ColTreeCode As Integer
    Protected m_ColUserCode As Integer

    Public Sub New()
        MyBase.New()
    End Sub

#Region "ItemTable's Ration Relation Table property list"

    Public ReadOnly Property XColTreeId() As Integer
        Get
            Return Me.m_ColTreeId
        End Get
    End Property

    Public ReadOnly Property XColTreeCode() As Integer
        Get
            Return Me.m_ColTreeCode
        End Get
    End Property

    Public ReadOnly Property XColUserCode() As Integer
        Get
            Return Me.m_ColUserCode
        End Get
    End Property

    ''' <summary>
    ''' Read-only and typed Object, so each subclass decides the returned value's type.
    ''' </summary>
    Public MustOverride ReadOnly Property RationSort() As Object
#End Region
End Class
