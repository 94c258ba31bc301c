''' <summary>
''' 数据访问帮助类, the name the parts use for WaterCost.UpdateVer.SqlHelp: the same shared methods
''' on a connection string, a SqlConnection or a SqlTransaction.
''' </summary>
Public NotInheritable Class SqlHelper
    Inherits WaterCost.UpdateVer.SqlHelp

    Private Sub New()
    End Sub
End Class
