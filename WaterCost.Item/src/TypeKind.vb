''' <summary>
''' GljSort values of semi-price detail lines whose type may be changed (as ItemDataItemFeeType).
''' </summary>
Public Enum TypeKind
    Materials = 2
    Machine = 4
End Enum
