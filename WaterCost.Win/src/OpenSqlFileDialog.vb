Imports System.IO
Namespace WaterCost.Win
    ''' <summary>
    ''' Chooses a project backup file (*.kyn) to write (isSave) or to restore. The server writes and
    ''' reads the file, so the path must be one the SQL Server can reach (on a local server, any).
    ''' After a save FileName has no ".kyn" (callers add it) and _dName is its folder.
    ''' </summary>
    Public Class OpenSqlFileDialog
        Public _dName As String = ""
        Private m_IsSave As Boolean
        Private m_FileName As String

        Public Sub New(ByVal isSave As Boolean, ByVal fileName As String)
            m_IsSave = isSave
            m_FileName = fileName
        End Sub

        Public Property FileName() As String
            Get
                Return m_FileName
            End Get
            Set(ByVal value As String)
                m_FileName = value
            End Set
        End Property

        Public Function ShowDialog() As DialogResult
            Dim dlg As FileDialog
            If m_IsSave Then
                dlg = New SaveFileDialog
            Else
                dlg = New OpenFileDialog
            End If
            Using dlg
                dlg.Filter = Resource.Items.Item("FILTER_KYN")
                dlg.FileName = m_FileName
                Dim result As DialogResult = dlg.ShowDialog()
                If result = DialogResult.OK Then
                    m_FileName = dlg.FileName
                    If m_IsSave AndAlso Path.GetExtension(m_FileName).ToLower() = ".kyn" Then
                        m_FileName = m_FileName.Substring(0, m_FileName.Length - 4)
                    End If
                    _dName = Path.GetDirectoryName(m_FileName)
                End If
                Return result
            End Using
        End Function
    End Class
End Namespace
