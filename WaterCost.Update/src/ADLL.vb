''' <summary>
''' Entry points of the native dongle library A0 that the updater calls: the ADLLS declare block of
''' WaterCost.Module's ADLL.vb.
''' </summary>
Public Class ADLL
    Public Declare Function WriteCount Lib "A0" Alias "WriteCount" (ByVal i As Integer) As Integer
    Public Declare Function U Lib "A0" Alias "U" () As Integer
    Public Declare Function R Lib "A0" Alias "R" () As Integer
    Public Declare Function H Lib "A0" Alias "H" () As UInt32
    Public Declare Function W Lib "A0" Alias "W" (ByVal Version As String) As Boolean
    Public Declare Function WU Lib "A0" Alias "WU" (ByVal UserID As Integer) As Boolean
End Class
