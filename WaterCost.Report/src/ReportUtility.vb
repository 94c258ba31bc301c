Imports System.IO
Imports System.Reflection
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Data
Imports System.Data.SqlClient


Imports WaterCost.Module

Public Class ReportUtility

    ''' <summary>
    ''' Scans startPath and all its subfolders for .dll files, creates each type whose direct base
    ''' is ReportBase with item as the constructor argument, and returns them sorted by report name.
    ''' </summary>
    Public Shared Function GetReportList(ByVal startPath As String, ByVal item As ItemModule, ByVal isSHowAll As Boolean) As ReportCollection
        Dim list As New ReportCollection
        Dim args(0) As Object
        args(0) = item
        If Not Directory.Exists(startPath) Then
            Return list
        End If
        Dim FileLists() As String = Directory.GetFiles(startPath, "*.dll")

        If FileLists IsNot Nothing Then
            Dim i As Integer
            For i = 0 To FileLists.Length - 1
                Try
                    ' An assembly that fails to load or enumerate is skipped without any trace,
                    ' unlike a failing report constructor below.
                    Dim assembly As Assembly = assembly.LoadFrom(FileLists(i))
                    Dim tt() As Type = assembly.GetTypes()
                    Dim t As Type
                    For Each t In tt
                        ' Only direct subclasses match; a class deriving from another ReportBase
                        ' subclass is not picked up.
                        If t.BaseType Is GetType(ReportBase) Then
                            Try
                                Dim obj As Object = System.Activator.CreateInstance(t, args)
                                If isSHowAll Then
                                    ' The template path is the folder where the dll was found.
                                    CType(obj, ReportBase).SetPath(startPath)
                                    list.Add(obj)
                                Else
                                    ' Unless isSHowAll is set, a report is listed only when its
                                    ' IsPrint column is true; a missing row converts to False.
                                    Dim IsPrint As Boolean = SqlHelper.ExecuteScalar(item.Connection, CommandType.Text, "select IsPrint from dbo.ItemReports where Name=@Name", _
                                        New SqlParameter("@Name", SqlDbType.VarChar, 100) With {.Value = If(CType(obj, ReportBase).ToString, String.Empty)})
                                    If IsPrint Then
                                        CType(obj, ReportBase).SetPath(startPath)
                                        list.Add(obj)
                                    End If
                                End If

                            Catch ex As Exception
                                System.Diagnostics.Trace.TraceError(ex.ToString())
                            End Try
                        End If
                    Next
                Catch ex As Exception

                End Try
            Next
        End If
        Dim dirs() As String = Directory.GetDirectories(startPath)
        If dirs IsNot Nothing Then
            Dim i As Integer
            For i = 0 To dirs.Length - 1
                ' Each subfolder returns its own sorted list, which is merged here and sorted
                ' again once at the end through ReportBase.CompareTo.
                Dim subs As ReportCollection = GetReportList(dirs(i), item, isSHowAll)
                For Each r As ReportBase In subs
                    list.Add(r)
                Next
            Next
        End If
        list.Sort()
        Return list
    End Function
End Class
