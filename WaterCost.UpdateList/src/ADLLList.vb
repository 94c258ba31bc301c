''' <summary>
''' Entry points of the dongle library A.dll (采用的加密锁动态库) that this updater installs and then
''' calls: the ADLLS declare block of WaterCost.Module's ADLL.vb, on that library.
''' </summary>
Public Class ADLLList
    Public Declare Function WriteCount Lib "A" Alias "WriteCount" (ByVal i As Integer) As Integer
    Public Declare Function U Lib "A" Alias "U" () As Integer
    Public Declare Function R Lib "A" Alias "R" () As Integer
    Public Declare Function H Lib "A" Alias "H" () As UInt32
    Public Declare Function W Lib "A" Alias "W" (ByVal Version As String) As Boolean
    Public Declare Function WU Lib "A" Alias "WU" (ByVal UserID As Integer) As Boolean
End Class
