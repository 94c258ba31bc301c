''' <summary>
''' 工料机类别: the GljType codes of detail rows that a fee item's base formula stands for.
''' </summary>
Public Enum ItemDataItemFeeType
    人工 = 1
    材料 = 2
    机械 = 4
    机械费 = 8
    定额 = 16
    装置性 = 32
    其他 = 64
    甲供 = 128
    大型机械 = 256
End Enum
