''' <summary>
''' Project kinds (ItemProperty.m_ItemType_ADll) whose mix-ratio page shows the part, grade, ratio
''' and slump columns: the two water-conservancy kinds, simple cost (1) and bill pricing (2).
''' </summary>
Public Enum XItemTypeEnum
    水利定额暂估调价 = 1
    未核对调价暂估价 = 2
End Enum
