Imports CustomFormula

''' <summary>
''' 取费项: a fee item computed from its calculation base formula times its rate in percent, or
''' a fixed value. Ok tells whether the base value is known.
''' </summary>
Public Class ComputeItem
    Private m_Formula As String = ""
    ''' <summary>
    ''' 100 percent, so an item built from a value alone has Value equal to its base.
    ''' </summary>
    Private m_Fee As Decimal = 100
    Private m_BaseValue As Decimal
    Private m_Ok As Boolean
    Private m_Pharser As FormulaParser
    Private m_ParasName() As String

    Public Sub New(ByVal formula As String, ByVal fee As Decimal)
        m_Formula = formula
        m_Fee = fee
        m_Pharser = New FormulaParser()
        ' The parser returns the parameter names used in the formula, which ParasName exposes.
        m_ParasName = m_Pharser.SetFormula(formula)
    End Sub

    ''' <summary>
    ''' A fixed item has no formula and no parser, so Reset leaves it alone and Ok stays True.
    ''' </summary>
    Public Sub New(ByVal value As Object)
        SetBaseValue(value)
    End Sub

    Public ReadOnly Property Formula() As String
        Get
            Return m_Formula
        End Get
    End Property
    Public ReadOnly Property Pharser() As FormulaParser
        Get
            Return m_Pharser
        End Get
    End Property
    Public ReadOnly Property ParasName() As String()
        Get
            Return m_ParasName
        End Get
    End Property
    Public ReadOnly Property Ok() As Boolean
        Get
            Return m_Ok
        End Get
    End Property
    Public ReadOnly Property BaseValue() As Decimal
        Get
            Return m_BaseValue
        End Get
    End Property
    Public ReadOnly Property Value() As Decimal
        Get
            ' The rate is in percent: a base of 2000 with fee 15 gives 2000 * 15 / 100 = 300.
            Return m_BaseValue * m_Fee / 100
        End Get
    End Property

    Public Sub SetBaseValue(ByVal value As Object)
        ' A missing or database-null value counts as zero and still marks the item Ok.
        If value Is Nothing OrElse value Is DBNull.Value Then value = 0
        m_BaseValue = CDec(value)
        m_Ok = True
    End Sub

    Public Sub Reset()
        ' Only items with a formula are reset; fixed items keep their value.
        If m_Pharser Is Nothing Then Return
        m_BaseValue = 0
        ' Ok stays False until SetBaseValue supplies a new base.
        m_Ok = False
    End Sub
End Class
