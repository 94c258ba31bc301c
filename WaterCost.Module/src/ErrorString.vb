' Gathers eight fixed String tokens as constants, so every piece of code that uses a token shares
' one spelling of it.
Imports System.Data.SqlClient
Imports System.Transactions
Imports Microsoft.VisualBasic
Imports CommonCSharp.SystemStruct
Imports CommonCSharp.Progress
Imports CommonCSharp.Table
Imports CommonCSharp.FileStream
Imports CommonCSharp.SQL
Imports System.Reflection

Imports WaterCost.UpdateVer.MessegePack
Imports CommonCSharp.Security


Public Class ErrorString
    ''' <summary>
    ''' Const values are copied into calling assemblies at compile time, so changing one means
    ''' rebuilding those callers too.
    ''' </summary>
    Public Const PrimaryKey As [String] = "KeyRepeated"
    Public Const Relation As [String] = "RelationBreak"
    Public Const LocalNet As [String] = "LocalNetworkBreak"
    Public Const RemoteNet As [String] = "RemoteNetworkBreak"
    Public Const Synchron As [String] = "SynchronWrite"
    Public Const SqlShutDown As [String] = "SqlServerShutDown"
    Public Const Used As [String] = "USED"
    Public Const UnKnow As [String] = "Don'tKnow"
End Class
