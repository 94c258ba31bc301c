''' <summary>
''' 项目类型: the project kinds ADLL.Itemtype tells apart (its IsTalreliaItemType values).
''' </summary>
Public Enum ItemType
    CONSTRUCTION_PROJECT = ADLL.IsTalreliaItemType_Cost
    CONSTRUCTION_CENEER = ADLL.IsTalreliaItemType_List
    HIGHWAY = ADLL.IsTalreliaItemType_Road
    WIND = ADLL.IsTalreliaItemType_Wind
    LAND = ADLL.IsTalreliaItemType_Grou
End Enum
