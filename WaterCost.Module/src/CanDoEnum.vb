''' <summary>
''' 权限类型: one bit per page of a project; 4095 (AllEnum) is every right. The pages name some
''' bits under a second name: EditPrice, ProjSemiPrice, ItemFetchFee and Ration.
''' </summary>
<Flags()> _
Public Enum CanDoEnum
    None = 0
    PropertyEnum = 1
    ManualEnum = 2
    MaterialEnum = 4
    AssortEnum = 8
    MachineEnum = 16
    FeeFsd = 32
    AppendRationEnum = 64
    ProjPriceEnum = 128
    ProjSemiPriceEnum = 256
    Item = 512
    PItemGljSum = 1024
    Report = 2048
    AllEnum = 4095
    AllCanDo = AllEnum
    EditPrice = ProjPriceEnum
    ProjSemiPrice = ProjSemiPriceEnum
    ItemFetchFee = FeeFsd
    Ration = AppendRationEnum
End Enum
