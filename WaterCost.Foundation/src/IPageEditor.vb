''' <summary>
''' Contract for a grid editing page, which exposes its GridDataHelper and is handed each
''' GridTreeAction through AfterGridAction.
''' </summary>
Public Interface IPageGridEditor

  Sub Insert()
  Sub SaveGrid()
  ' 编辑界面加载的时候，该函数被OnLoad函数调用，可以删除等不需要的操作
  Sub Active()

  ReadOnly Property GridHelper() As WaterCost.Win.GridDataHelper
  Sub AfterGridAction(ByVal action As GridTreeAction)

  Property OnlyNotSort() As Boolean
  Property MatchTreeId() As Boolean

End Interface

Public Interface IPageTreeEditor

  Sub SaveTree()
  ReadOnly Property TreeHelper() As WaterCost.Win.TreeDataHelper
  ''' <summary>
  ''' Unlike the grid and detail callbacks, this one also receives an untyped Object array of keys
  ''' with the action.
  ''' </summary>
  Sub AfterTreeAction(ByVal action As GridTreeAction, ByVal affectedKeys() As Object)

End Interface

''' <summary>
''' Detail pages also supply a clipboard row format and add dialog text.
''' </summary>
Public Interface IPageDetailEditor

  Sub AfterDetailAction(ByVal action As GridTreeAction)

  ReadOnly Property DetailHelper() As WaterCost.Win.GridDataHelper
  ReadOnly Property CopyFormat() As ClipRowFormatEnum

  ReadOnly Property AddDlgCaption() As String
  ReadOnly Property AddDlgDescription() As String

End Interface
