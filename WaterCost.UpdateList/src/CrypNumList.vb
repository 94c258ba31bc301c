''' <summary>
''' 升级注册码: checks an upgrade registration code against the dongle's hardware id. The rule that
''' maps one to the other is not part of this program's files, so no code is accepted.
''' </summary>
Public Class CrypNumList
    ''' <summary>
    ''' The user ID the code unlocks, or -1 when the code is refused.
    ''' </summary>
    Public Shared Function getNewID(ByVal hardId As String, ByVal code As String, ByVal version As String, ByVal userIdPrefix As Integer) As Long
        Return -1
    End Function
End Class
