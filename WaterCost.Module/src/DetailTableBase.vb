' Abstract TableBase subclass that keeps two integer fields for derived classes to assign, exposes
' them read-only, and requires each subclass to supply GljCode.
Imports CommonCSharp.Table
Imports CommonCSharp.SystemStruct

Public MustInherit Class DetailTableBase : Inherits TableBase
    ''' <summary>
    ''' These stay 0 unless a derived class assigns them, because nothing in this class sets them.
    ''' </summary>
    Protected m_ColGljCode As Integer
    Protected m_ColDetailCode As Integer

    Public Sub New()
        MyBase.New()
    End Sub

#Region "ItemTable's Ration Relation Table property list"

    Public ReadOnly Property XColGljCode() As Integer
        Get
            Return Me.m_ColGljCode
        End Get
    End Property

    Public ReadOnly Property XColDetailCode() As Integer
        Get
            Return Me.m_ColDetailCode
        End Get
    End Property

    Public MustOverride ReadOnly Property GljCode() As Object
#End Region
End Class
