' Holds report and pricing settings in Shared fields, so all code in the process reads and writes
' the same values without creating an instance.
Option Strict Off
Option Explicit On

Imports WaterCost.Module.sqlOperate
Imports System
Imports System.Data.SqlClient
Public Class priceSetup
    Public Shared blnReportRepeated As Boolean '读取报表是否要分页
    Public Shared intDjFw As Integer '分层单价分户
    Public Shared CodeandName As String
    Public Shared intGljCode As Integer
    Public Shared strGljcode As String '单价分析管理费编码
    Public Shared blnReportContinuous As Boolean '报表是否连续计算
    Dim i As Integer
    Public Sub New()
        MyBase.New()
    End Sub
End Class
