' Acts as a single shared clipboard for copied item rows, so it cannot be instantiated. Copy
' stores the DataSet with the source item's DBName, RationSort and a format. CanPaste compares a
' target item and format against what was stored. GetPasteData hands back the stored set only when
' CanPaste passes, and records whether the target is the source item for IsSameItem to report.
Imports WaterCost.Module

Public Class ClipDataRow
    Private Sub New()
    End Sub

    Private Shared m_Set As DataSet
    Private Shared m_Key As String
    Private Shared m_RationId As Integer
    ''' <summary>
    ''' Set only by GetPasteData and not reset by Clear, so it reflects the last paste lookup that
    ''' passed CanPaste.
    ''' </summary>
    Private Shared m_IsSameItem As Boolean
    Private Shared m_Format As ClipRowFormatEnum = ClipRowFormatEnum.None
    Public Shared Sub Clear()
        m_Set = Nothing
        m_Format = ClipRowFormatEnum.None
        m_Key = ""
        m_RationId = -1
    End Sub

    Public Shared Sub Copy(ByVal item As ItemModule, ByVal format As ClipRowFormatEnum, ByVal data As DataSet)
        m_Key = item.DBName
        m_RationId = item.TheProperty.RationSort
        m_Format = format
        m_Set = data
    End Sub
    Public Shared Function GetPasteData(ByVal item As ItemModule, ByVal format As ClipRowFormatEnum) As DataSet
        If Not CanPaste(item, format) Then Return Nothing
        ' Case-sensitive comparison of the target's DBName with the key saved by Copy.
        m_IsSameItem = item.DBName.Equals(m_Key)
        Return m_Set
    End Function
    Public Shared ReadOnly Property IsSameItem() As Boolean
        Get
            Return m_IsSameItem
        End Get
    End Property
    Public Shared Function CanPaste(ByVal item As ItemModule, ByVal format As ClipRowFormatEnum) As Boolean
        ' After Clear, or before any Copy, the format is None, so nothing can be pasted.
        If m_Format = ClipRowFormatEnum.None Then
            Return False
        ElseIf format = ClipRowFormatEnum.PriceMaterial Or format = ClipRowFormatEnum.ItemFetchFee Then
            Return format = m_Format
        Else
            ' Other formats also need the RationSort seen at copy time: copied with RationSort 3,
            ' a target with RationSort 4 is refused even when the format matches.
            If item.TheProperty.RationSort <> m_RationId OrElse format <> m_Format Then
                Return False
            Else
                Return True
            End If
        End If
    End Function
End Class
