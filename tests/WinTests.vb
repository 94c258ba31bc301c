''' <summary>
''' WaterCost.Win (001) and WaterCost.Report (004).
''' </summary>
Public Class WinTests
    ''' <summary>
    ''' Types a formula into the formula dialog and presses OK; gives the dialog's result and the
    ''' messages it showed (an invalid formula leaves it open, and it is then cancelled).
    ''' </summary>
    Private Shared Function EditFormula(ByVal formula As String, ByVal shown As List(Of String)) As DialogResult
        ' The names collection holds the only field placeholders the formula may use; any other
        ' braced name is expected to be refused.
        Dim dlg As New FormulaEditDlg()
        Dim names As New Specialized.StringCollection()
        names.AddRange({"{人工费}", "{材料费}"})
        ' Input and click run in the Shown handler, once the dialog is on screen; every TextBox
        ' found anywhere in the dialog's control tree gets the formula.
        AddHandler dlg.Shown, Sub()
                                  For Each c As Control In AllControls(dlg)
                                      If TypeOf c Is TextBox Then c.Text = formula
                                  Next
                                  shown.AddRange(MessageBoxes.CloseAll(Sub() CType(dlg.AcceptButton, Button).PerformClick()))
                                  ' Setting DialogResult on a modal dialog closes it, so a refused
                                  ' formula ends as Cancel instead of leaving the dialog waiting.
                                  If dlg.DialogResult <> DialogResult.OK Then dlg.DialogResult = DialogResult.Cancel
                              End Sub
        Dim result As DialogResult = dlg.ShowDialog(names, "", False, False)
        ' Only an accepted formula is compared, to check that the dialog keeps the exact text
        ' typed.
        If result = DialogResult.OK Then Assert.Equal(formula, dlg.Formula)
        Return result
    End Function

    ''' <summary>
    ''' Walks the control tree depth first, each control before its children, and never yields
    ''' parent itself; a panel holding a text box yields the panel, then the text box.
    ''' </summary>
    Public Shared Iterator Function AllControls(ByVal parent As Control) As IEnumerable(Of Control)
        For Each c As Control In parent.Controls
            Yield c
            For Each child As Control In AllControls(c)
                Yield child
            Next
        Next
    End Function

    <Fact>
    Public Sub FormulaDialogAcceptsKnownNamesAndRefusesAnUnknownOne()
        Setting.Read("WidthGroupTests")
        ' One list collects messages across all three calls, so the counts are cumulative: 0 after
        ' the valid formula, 1 after the unknown {机械费}, 2 after the trailing operator.
        Dim shown As New List(Of String)
        Assert.Equal(DialogResult.OK, EditFormula("({人工费}+{材料费})*1.05", shown))
        Assert.Empty(shown)
        Assert.Equal(DialogResult.Cancel, EditFormula("{人工费}+{机械费}", shown))
        Assert.Single(shown)
        Assert.Equal(DialogResult.Cancel, EditFormula("{人工费}*", shown))
        Assert.Equal(2, shown.Count)
    End Sub

    <Fact>
    Public Sub SettingKeepsColumnWidthsAcrossASaveAndARead()
        ' A fresh key has nothing stored under it, so the first Read returns False.
        Dim key As String = "WidthGroup" & Guid.NewGuid.ToString("N")
        Assert.False(Setting.Read(key))
        Setting.WidthGroup("TEST_GRID") = New Integer() {16, 120, 75}
        ' The test relies on Save writing under the key given to the last Read; the later Read
        ' must then replace the in-memory widths {16, 1, 1} with the saved {16, 120, 75}.
        Setting.Save()
        Setting.WidthGroup("TEST_GRID") = New Integer() {16, 1, 1}
        Assert.True(Setting.Read(key))
        Assert.Equal(New Integer() {16, 120, 75}, Setting.get_Widths("TEST_GRID"))
    End Sub

    ''' <summary>The attribute form of ConfigManager.Write empties a section that is already in the file and sets the given attributes.</summary>
    <Fact>
    Public Sub ConfigSectionIsWrittenOverWithItsAttributes()
        Dim file As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(file, "<Config><Item Name=""old"" Kind=""x"" /></Config>")
        ConfigManager.Write(file, "Config", "Item", {"Name"}, {"new"})
        ' Kind="x" is dropped from the existing element, leaving only the Name attribute that was
        ' passed in.
        Assert.Contains("<Item Name=""new"" />", IO.File.ReadAllText(file))
    End Sub

    <Fact>
    Public Sub LoginDialogAcceptsTheSeededUserAndRefusesAWrongPassword()
        Dim config As New LoginConfig()
        config.SqlServName = ModuleTests.Server
        config.SqlServUser = "sa"
        config.DefaultUser = "admin"
        Using dlg As New Login(config, False)
            dlg.TextBoxPass.Text = "wrong"
            ' Starting at True proves CheckLogin itself returned False for the wrong password,
            ' while also raising exactly one message.
            Dim result As Boolean = True
            Assert.Single(MessageBoxes.CloseAll(Sub() result = dlg.CheckLogin()))
            Assert.False(result)
            Assert.False(dlg.LoginSuccess)
            ' An empty password is accepted for the seeded admin user, and a successful check
            ' records that user name in FoundationConnstr.
            dlg.TextBoxPass.Text = ""
            Assert.True(dlg.CheckLogin())
            Assert.True(dlg.LoginSuccess)
            Assert.Equal("admin", FoundationConnstr.UserName)
        End Using
    End Sub

    <Fact>
    Public Sub ReportListLeavesOutAReportThatIsNotPrinted()
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(folder)
        ' The test assembly is copied in as Reports.dll, so the reports the folder offers are the
        ' ReportBase classes in this file.
        IO.File.Copy(GetType(WinTests).Assembly.Location, IO.Path.Combine(folder, "Reports.dll"))
        Using item As New ItemModule(ModuleTests.NewProject(), CanDoEnum.AllEnum)
            ' Each row gives Name, SmallOrder and IsPrint; the names match the ReportName values
            ' of the two classes below.
            For Each r As Object() In {New Object() {"printed report", 1, True}, New Object() {"hidden report", 2, False}}
                SqlHelper.ExecuteNonQuery(item.Connection, CommandType.Text, "INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (@Name, @SmallOrder, @IsPrint)", _
                    New SqlParameter("@Name", r(0)), New SqlParameter("@SmallOrder", r(1)), New SqlParameter("@IsPrint", r(2)))
            Next
            ' With False only the row marked IsPrint comes back; with True both rows are listed.
            Dim list As ReportCollection = ReportUtility.GetReportList(folder, item, False)
            Assert.Equal({"printed report"}, list.Cast(Of ReportBase)().Select(Function(r) r.ToString()))
            Assert.Equal(2, ReportUtility.GetReportList(folder, item, True).Count)
        End Using
    End Sub
End Class

' Two report plug-ins: one the project prints, one it does not.
Public Class PrintedReport
    Inherits ReportBase
    Public Sub New(ByVal item As ItemModule)
        MyBase.New(item)
    End Sub
    ''' <summary>
    ''' Returns success without touching the cell control, since the test only lists reports and
    ''' never renders one.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Return True
    End Function
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "test"
        End Get
    End Property
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Must equal the Name of the printed row in ItemReports, and it is what the test reads back
    ''' through ToString.
    ''' </summary>
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "printed report"
        End Get
    End Property
    ''' <summary>
    ''' No file of this name is placed in the reports folder; building the list succeeds without it.
    ''' </summary>
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "printed.cll"
        End Get
    End Property
End Class

Public Class HiddenReport
    Inherits ReportBase
    Public Sub New(ByVal item As ItemModule)
        MyBase.New(item)
    End Sub
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Return True
    End Function
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "test"
        End Get
    End Property
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            ' Matches the row stored with IsPrint False, so this report shows up only when
            ' GetReportList is called with True.
            Return "hidden report"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "hidden.cll"
        End Get
    End Property
End Class
