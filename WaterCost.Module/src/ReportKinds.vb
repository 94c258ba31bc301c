''' <summary>
''' Project kinds (ItemProperty.m_ItemType_ADll) the bill-pricing reports of 015 test: only the
''' bill-pricing kind (Assort) fills them.
''' </summary>
Public Enum EItemType
    Project = ADLL.IsTalreliaItemType_Cost
    Assort = ADLL.IsTalreliaItemType_List
    Section = ADLL.IsTalreliaItemType_Road
End Enum

''' <summary>
''' SORT_KIND_QD: the bill-pricing project kind; SORT_KIND_SBF: ProjTableSort.SortType of the
''' measure-item lists (0 bill items, 1 measures, 2 other items).
''' </summary>
Public Class SortKind
    Public Const SORT_KIND_QD As Integer = ADLL.IsTalreliaItemType_List
    Public Const SORT_KIND_SBF As Integer = 1
End Class

''' <summary>
''' Column texts shown in the grids; the suite has one language, so a text is its own.
''' </summary>
Public Class ColLanguage
    Public Shared Function GetColLanguage(ByVal text As String) As String
        Return text
    End Function
End Class
