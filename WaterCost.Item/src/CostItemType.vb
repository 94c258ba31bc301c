''' <summary>
''' Project kinds (ItemProperty.m_ItemType_ADll) with their own total-investment list: bill pricing
''' (construction ways) and land consolidation (its other fees).
''' </summary>
Public Enum CostItemType
    Building = 2
    Other = 16
End Enum
