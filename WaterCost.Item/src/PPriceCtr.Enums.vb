Partial Public Class PPriceCtr

    ' Column positions of a ProjRationDetail row (PR_ProjRationDetail_SelectAllWRationIDLogic).
    Private Enum Column
        ProduceTeamId = 1   ' GljID, the team line's id (GetTeamTable column 5)
        Bid = 2             ' GljCode
        ProduceTeamName2 = 3 ' Name
        Unit = 4
        UnitPrice = 5
        UnitLimitPrice = 6
        Unit2 = 8           ' ChangeFormula, "*1" when unchanged
        Amount = 9          ' NewAmount
        IsTeamFreeze = 11   ' CalState: the team line computed
        GljType = 13        ' GljSort
        GljTypeName = 14    ' Team
    End Enum

    ' Column positions of a ProjPrice row.
    Private Enum PriceColumn
        IsUsed = 0          ' AllowEdit
    End Enum

    ' Column positions of a ProjRation row.
    Private Enum RationColumn
        IsTeamFreeze = 2    ' AllowEdit
    End Enum

    ' GljSort of a line taken from a semi-price (BCP) or a mix (HNT), as ItemDataItemFeeType.
    Private Enum GljTypeEnum
        HNT = 2             ' 材料
        BCP = 16            ' 定额
    End Enum

End Class
