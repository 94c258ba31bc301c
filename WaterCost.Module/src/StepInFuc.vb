''' <summary>
''' 进度回调: the native A() reports each step of building a new project through it.
''' </summary>
Public Delegate Sub StepInFuc(ByVal i As Integer)
