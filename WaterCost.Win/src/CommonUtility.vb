Namespace WaterCost.Win
    Public NotInheritable Class CommonUtility
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Puts value at index and moves the elements from there one place on; the array keeps its
        ''' length, so the last element drops out (the recent-users list keeps its 11 slots).
        ''' </summary>
        Public Shared Sub ArryInsertElement(ByRef array As String(), ByVal index As Integer, ByVal value As String)
            If index >= array.Length Then Return
            System.Array.Copy(array, index, array, index + 1, array.Length - index - 1)
            array(index) = value
        End Sub
    End Class
End Namespace
