''' <summary>
''' The positions of a detail table's columns (-1 where the table has none), read from their names,
''' so rows can be copied between detail tables of different layouts.
''' </summary>
Public Class ColIndexs
    Public ColGljCode As Integer = -1
    Public ColName As Integer = -1
    Public ColUnit As Integer = -1
    Public ColAmount As Integer = -1
    Public ColType As Integer = -1
    Public ColGljType As Integer = -1
    Public ColTeam As Integer = -1

    ''' <summary>
    ''' False when the table lacks the code, name, unit or amount column.
    ''' </summary>
    Public Function FromTable(ByVal table As DataTable) As Boolean
        ColGljCode = table.Columns.IndexOf("DetailCode")
        ColName = table.Columns.IndexOf("Name")
        ColUnit = table.Columns.IndexOf("Unit")
        ColAmount = table.Columns.IndexOf("Amount")
        ColType = table.Columns.IndexOf("Type")
        ColGljType = table.Columns.IndexOf("GljType")
        ColTeam = table.Columns.IndexOf("Team")
        Return ColGljCode >= 0 AndAlso ColName >= 0 AndAlso ColUnit >= 0 AndAlso ColAmount >= 0
    End Function
End Class
