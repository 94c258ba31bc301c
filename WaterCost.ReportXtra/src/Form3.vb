''' <summary>
''' Gives each grid data row an outline level from the tree code in the matching dt row, so dt must
''' be set before the form loads.
''' </summary>
Public Class Form3

    Public dt As DataTable

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub Form3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim rw As C1.Win.C1FlexGrid.Row
        Dim i As Integer
        Dim n As Integer
        For i = 0 To Me.C1FlexGrid1.Rows.Count - 2
            rw = Me.C1FlexGrid1.Rows(i + 1)
            ' Every four code characters is one level: a trimmed code of length 8 gives 8 / 4 - 1
            ' = level 1.
            n = (CStr(dt.Rows(i)("treecode"))).Trim.Length / 4 - 1
            rw.Node.Level = n
        Next

    End Sub

End Class
