Imports System.Reflection
Imports C1.Win.C1FlexGrid

''' <summary>
''' The report page (013 PReport) with the report plug-ins of bin/Reports, on a project with a bill list, a price with its
''' ration, resource lines and fees, computed as compute all does.
''' </summary>
Public Class ReportTests
    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance

    ''' <summary>
    ''' ComputeTests' project (labour R001 at 10, material M001 at 5, category 建筑工程) with price 1-1 土方开挖 (110, direct 100)
    ''' on row 1 of list 建筑工程 with quantity 4 (total 440); opened in the project window.
    ''' </summary>
    Friend Shared Function Open() As FormItem
        ' PReport lists Reports\ beside the program; under the test host that is the host's folder, so bin/Reports goes there.
        Dim reports As String = IO.Path.Combine(Application.StartupPath, "Reports")
        IO.Directory.CreateDirectory(reports)
        For Each file As String In IO.Directory.GetFiles(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Reports"))
            ' A new file each time: a plug-in already loaded keeps the one it was loaded from.
            Dim target As String = IO.Path.Combine(reports, IO.Path.GetFileName(file))
            IO.File.Delete(target)
            IO.File.Copy(file, target)
        Next
        Dim f As FormItem = ItemTests.Open(ModuleTests.NewProject())
        Dim item As ItemModule = f.TheItem
        Dim priceId As Integer = ComputeTests.NewPrice(item, ComputeTests.NewProject(item))
        ProjRationDetail.UpdateDetailPrice(item.Connection)
        ProjFee.ComputeAllPriceFee(item.Connection)
        ProjFee.ComputeAllRationFee(item.Connection)
        SqlHelper.ExecuteNonQuery(item.Connection, CommandType.Text,
            "INSERT dbo.ProjTableSort (SortCode, SortName, SmallOrder) VALUES ('1', '建筑工程', 1) " &
            "INSERT dbo.ProjTable (SortID, TreeCode, Code, Name, Unit, Amount, Price, Total, PriceID) " &
            "SELECT SortID, '0001', '500101001001', '土方开挖', 'm3', 4, 110, 440, " & priceId & " FROM dbo.ProjTableSort")
        Return f
    End Function

    ''' <summary>Stores a report's option string as its format dialog saves it.</summary>
    Friend Shared Sub SaveOption(ByVal f As FormItem, ByVal name As String, ByVal text As String)
        Dim m As New IO.MemoryStream
        Call New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(m, text)
        SqlHelper.ExecuteNonQuery(f.TheItem.Connection, CommandType.StoredProcedure, "dbo.PR_ItemReports_SetOption",
                                  New SqlParameter("@Name", name), New SqlParameter("@OptionObject", m.ToArray()))
    End Sub

    ''' <summary>The report page of the window.</summary>
    Friend Shared Function Page(ByVal f As FormItem) As PReport
        Return CType(ItemTests.Show(f, "PageAllTotal"), PReport)
    End Function

    ''' <summary>
    ''' Makes the named report as a double click on its row of the list does. Each options dialog it opens is given to
    ''' fill when one is passed, else accepted with its 确定 button; message boxes get answer. Gives the sheet control;
    ''' the message boxes' captions go to captions.
    ''' </summary>
    Friend Shared Function Generate(ByVal f As FormItem, ByVal name As String, Optional ByVal fill As Action(Of Form) = Nothing,
                                    Optional ByVal answer As DialogResult = DialogResult.Yes, Optional ByVal captions As List(Of String) = Nothing) As AxCELL50Lib.AxCell
        Dim p As PReport = Page(f)
        Dim list As C1FlexGrid = CType(BillTests.Member(p, "m_Flex"), C1FlexGrid)
        Dim row As Integer = list.FindRow(name, list.Rows.Fixed, 1, True, True, False)
        Assert.True(row > 0, name & " is not listed")
        list.Row = row
        Dim shown As List(Of String) = WithDialogs(Sub() p.GetType().GetMethod("m_Flex_DoubleClick", Flags).Invoke(p, New Object() {list, EventArgs.Empty}), fill, answer)
        If captions IsNot Nothing Then captions.AddRange(shown)
        Return CType(BillTests.Member(p, "m_Grid"), AxCELL50Lib.AxCell)
    End Function

    ''' <summary>
    ''' Runs an action; each dialog it opens is given to fill when one is passed, else accepted with its 确定 button;
    ''' message boxes get answer. Gives the message boxes' captions.
    ''' </summary>
    Friend Shared Function WithDialogs(ByVal action As Action, Optional ByVal fill As Action(Of Form) = Nothing, Optional ByVal answer As DialogResult = DialogResult.Yes) As List(Of String)
        Dim seen As New List(Of Form), shown As New List(Of Form)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each d As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                       If d.Modal AndAlso d.Visible AndAlso d.GetType().Name <> "MessageBoxForm" AndAlso Not seen.Contains(d) Then
                                           ' Answered on the next tick, once its modal loop runs.
                                           If Not shown.Contains(d) Then
                                               shown.Add(d)
                                               Continue For
                                           End If
                                           seen.Add(d)
                                           If fill IsNot Nothing Then
                                               fill(d)
                                           Else
                                               Accept(d)
                                           End If
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            Return MessageBoxes.CloseAll(action, answer)
        Finally
            timer.Dispose()
            ' Some dialogs only hide themselves; left open, they crash the test host at its end.
            For Each d As Form In seen
                d.Dispose()
            Next
        End Try
    End Function

    ''' <summary>Presses the dialog's 确定 button.</summary>
    Friend Shared Sub Accept(ByVal d As Form)
        Dim ok As Button = AllControls(d).OfType(Of Button)().FirstOrDefault(Function(b) b.Text.StartsWith("确定"))
        If ok IsNot Nothing Then ok.PerformClick()
    End Sub

    Private Shared Function AllControls(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(AllControls(x)))
    End Function

    ''' <summary>The texts of a sheet's cells, a line a row, cells joined by "|" (trailing empty cells dropped).</summary>
    Friend Shared Function Text(ByVal cell As AxCELL50Lib.AxCell, Optional ByVal sheet As Integer = 0) As String
        Dim lines As New List(Of String)
        For r As Integer = 1 To cell.GetRows(sheet) - 1
            Dim cells As New List(Of String)
            For c As Integer = 1 To cell.GetCols(sheet) - 1
                cells.Add(cell.GetCellString(c, r, sheet))
            Next
            lines.Add(String.Join("|", cells).TrimEnd("|"c))
        Next
        Return String.Join(Environment.NewLine, lines)
    End Function
End Class
