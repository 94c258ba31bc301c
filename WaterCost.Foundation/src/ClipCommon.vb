''' <summary>
''' GridTreeActionXml 里用于标记那些操作
''' </summary>
''' <remarks></remarks>
Public Enum GridTreeAction
    UnSort = 0
    Delete = 1               '删除明细
    Insert = 2               '插入明细
    DeleteNode = 3           '删除节点
    InsertNode = 4           '插入节点
    MoveLeft = 5
    MoveRight = 6
    MoveUp = 7
    MoveDown = 8
    DeleteDetail = 9
End Enum

''' <summary>
''' Each flag is a distinct power of two, so row kinds combine with Or; All is 63, which sets bits 1
''' through 32, one bit past GljConst.
''' </summary>
<Flags()> _
Public Enum ClipRowFormatEnum
    None = 0
    Manual = 1
    Material = 2
    Machine = 4
    Semi = 8
    GljConst = 16
    All = 63
End Enum
