Imports WaterCost.Module
Namespace WaterCost.Win
    Public NotInheritable Class ErrorUtility
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Shows why a row could not be written (its RowError, with the table's key text) and
        ''' returns that message. A failed delete is always undone, so the row shows again; undo
        ''' also drops a failed new row and takes back a failed change.
        ''' </summary>
        Public Shared Function ParseError(ByVal row As DataRow, ByVal table As TableBase, ByVal action As DataRowAction, ByVal undo As Boolean) As String
            Dim err As String = row.RowError
            Dim key As String
            If action = DataRowAction.Delete Then
                row.RejectChanges()
                key = "ERR_ROW_DELETE"
            ElseIf action = DataRowAction.Add Then
                key = "ERR_ROW_ADD"
            Else
                key = "ERR_ROW_CHANGE"
            End If
            Dim rowKey As String = table.GetPrimaryKey(row)
            If err = rowKey Then err = ""
            Dim message As String = Resource.Items.Item(key, rowKey, err)
            If undo AndAlso action = DataRowAction.Add Then
                row.Table.Rows.Remove(row)
            ElseIf undo Then
                row.RejectChanges()
            End If
            MessageBox.Show(message, Resource.Items.Item("KEY_CAPTION_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return message
        End Function

        ''' <summary>
        ''' Result codes of the dongle library (ADLL): only RUN_OK lets the caller go on; any other
        ''' code, a missing dongle included, is refused (and shown when showMessage).
        ''' </summary>
        Public Shared Function ParseDllError(ByVal code As Integer, ByVal showMessage As Boolean) As Boolean
            If code = ADLL.RUN_OK Then Return True
            If showMessage Then
                Select Case code
                    Case ADLL.NO_RUCKEY
                        Resource.ShowError("DLL_NO_RUCKEY")
                    Case ADLL.TIME_OUNT
                        Resource.ShowError("DLL_TIME_OUNT")
                    Case ADLL.ROCKEY_FULL
                        Resource.ShowError("DLL_ROCKEY_FULL")
                    Case ADLL.MAC_SOFT
                        Resource.ShowError("DLL_MAC_SOFT")
                    Case Else
                        Resource.ShowError("DLL_RUN_ERROR")
                End Select
            End If
            Return False
        End Function
    End Class
End Namespace
