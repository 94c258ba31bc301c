''' <summary>
''' 运行状态: values the main window sets at start and the pages read.
''' </summary>
Public Class ConstSring
    ''' <summary>1 reloads the bill list before each row edit.</summary>
    Public Shared RockeType As Integer
    ''' <summary>1 closes a project without offering a backup.</summary>
    Public Shared WState As Integer

    ''' <summary>
    ''' The version written in the dongle (0 when none answers); the compute commands need 201503.
    ''' </summary>
    Public Shared ReadOnly Property RockeyConstR() As Integer
        Get
            Return ADLL.R()
        End Get
    End Property
End Class
