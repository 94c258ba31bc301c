<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs an action that may open modal message boxes, answers each one as it appears (Cancel unless
''' told) and gives their captions, in order.
''' </summary>
Public Module MessageBoxes
    Public Function CloseAll(ByVal action As Action, Optional ByVal answer As DialogResult = DialogResult.Cancel) As List(Of String)
        Dim captions As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                       If f.GetType().Name = "MessageBoxForm" Then
                                           captions.Add(f.Text)
                                           f.DialogResult = answer
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        Return captions
    End Function
End Module
