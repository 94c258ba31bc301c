Imports System.IO
Imports Microsoft.Win32

''' <summary>
''' 注册表与文件操作: the installed version under HKEY_LOCAL_MACHINE, and the update files, which
''' ship in the updater's own folder.
''' </summary>
Public NotInheritable Class Utility

    ''' <summary>
    ''' False when the key or the value is missing or cannot be read; value is then left as it was.
    ''' </summary>
    Public Shared Function ReadReg(ByVal subKey As String, ByVal name As String, ByRef value As String) As Boolean
        Try
            Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(subKey)
                If key Is Nothing OrElse key.GetValue(name) Is Nothing Then
                    Return False
                End If
                value = key.GetValue(name).ToString()
                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Function WriteReg(ByVal subKey As String, ByVal name As String, ByVal value As String) As Boolean
        Try
            Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(subKey)
                key.SetValue(name, value)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Copies the update file name from the updater's folder to dest, replacing it. False when the
    ''' file is not there or cannot be written.
    ''' </summary>
    Public Shared Function WriteFile(ByVal name As String, ByVal dest As String) As Boolean
        Try
            File.Copy(Path.Combine(Application.StartupPath, name), dest, True)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Moves source to dest, making dest's folder. A missing source does nothing; an existing dest is
    ''' kept unless overwrite is True.
    ''' </summary>
    Public Shared Sub MoveFile(ByVal source As String, ByVal dest As String, ByVal overwrite As Boolean)
        If Not File.Exists(source) Then Return
        If File.Exists(dest) Then
            If Not overwrite Then Return
            File.Delete(dest)
        End If
        Directory.CreateDirectory(Path.GetDirectoryName(dest))
        File.Move(source, dest)
    End Sub
End Class
