Imports Microsoft.Win32

''' <summary>
''' The two updaters, WaterCost.Update (012) and WaterCost.UpdateList (016), with no dongle present.
''' </summary>
Public Class UpdaterTests
    ''' <summary>
    ''' Shared by both updaters: each passes its own registry subkey, and that key must be absent on
    ''' this machine or the first assertion fails before the form is ever shown.
    ''' </summary>
    Private Shared Sub AssertStopsWithoutInstall(ByVal form As Form, ByVal subKey As String)
        Assert.Null(Registry.LocalMachine.OpenSubKey(subKey))
        form.Show()
        ' The label is already set by the time Show returns, before any button is clicked, so the
        ' missing install is detected as the form opens.
        Assert.Equal("未找到已安装的版本，无法升级！", form.Controls("LabelOldVersion").Text)
        ' Clicking Begin with nothing installed must raise exactly one message box and end with
        ' the form disposed, not just hidden.
        Dim shown As List(Of String) = MessageBoxes.CloseAll(Sub() CType(form.Controls("ButtonBegin"), Button).PerformClick())
        Assert.Equal({"提示"}, shown)
        Assert.True(form.IsDisposed)
    End Sub

    ''' <summary>
    ''' Any 16-character code will do; the check is that it is refused with one message and the
    ''' dialog stays open for another try, so the test has to close it itself.
    ''' </summary>
    Private Shared Sub AssertRefusesCode(ByVal dlg As Form)
        dlg.Show()
        dlg.Controls("txtGetHardcode").Text = "0123456789ABCDEF"
        Dim shown As List(Of String) = MessageBoxes.CloseAll(Sub() CType(dlg.Controls("btnOK"), Button).PerformClick())
        Assert.Single(shown)
        Assert.False(dlg.IsDisposed)
        dlg.Close()
    End Sub

    ''' <summary>
    ''' With an install registered and the missing-dongle warning confirmed, the upgrade goes on; none
    ''' of its update files ship beside the test, so it fails and puts the installed files back.
    ''' </summary>
    Private Shared Sub AssertFailedUpgradeRestoresFiles(ByVal form As Form, ByVal subKey As String)
        Dim setupDir As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(IO.Path.Combine(setupDir, "Reports"))
        IO.File.WriteAllText(IO.Path.Combine(setupDir, "WaterCost.Item.exe"), "old")
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(subKey)
            key.SetValue("Version", "2009.03")
            key.SetValue("SetupDir", setupDir)
        End Using
        Try
            form.Show()
            Dim shown As List(Of String) = MessageBoxes.CloseAll(Sub() CType(form.Controls("ButtonBegin"), Button).PerformClick(), DialogResult.OK)
            ' Order matters here: the warning must come before the error, so the failure happens
            ' only after the warning has been answered.
            Assert.Equal({"警告", "错误"}, shown)
            ' Unchanged file content and an unchanged Version value together show the rollback
            ' covered both the installed files and the registry entry.
            Assert.Equal("old", IO.File.ReadAllText(IO.Path.Combine(setupDir, "WaterCost.Item.exe")))
            Assert.Equal("2009.03", Registry.LocalMachine.OpenSubKey(subKey).GetValue("Version"))
        Finally
            ' Cleanup runs even when an assertion fails, so the key is gone again for the
            ' no-install tests, whose first assertion needs it absent.
            Registry.LocalMachine.DeleteSubKeyTree(subKey)
            IO.Directory.Delete(setupDir, True)
        End Try
    End Sub

    <Fact>
    Public Sub UpdateStopsWhenNoVersionIsInstalled()
        AssertStopsWithoutInstall(New WaterCost.Update.FormMain(), "SOFTWARE\WaterCost")
    End Sub

    <Fact>
    Public Sub UpdateListStopsWhenNoVersionIsInstalled()
        AssertStopsWithoutInstall(New WaterCost.UpdateList.FormMainList(), "SOFTWARE\WaterCostList")
    End Sub

    <Fact>
    Public Sub UpdateFailureRestoresInstalledFiles()
        AssertFailedUpgradeRestoresFiles(New WaterCost.Update.FormMain(), "SOFTWARE\WaterCost")
    End Sub

    <Fact>
    Public Sub UpdateListFailureRestoresInstalledFiles()
        AssertFailedUpgradeRestoresFiles(New WaterCost.UpdateList.FormMainList(), "SOFTWARE\WaterCostList")
    End Sub

    <Fact>
    Public Sub UpdateRefusesRegistrationCode()
        Dim dlg As New WaterCost.Update.ForInValid()
        AssertRefusesCode(dlg)
        ' CodeRight is read after Close and is still False, so neither the refusal nor closing the
        ' dialog sets it.
        Assert.False(dlg.CodeRight)
    End Sub

    <Fact>
    Public Sub UpdateListRefusesRegistrationCode()
        Dim dlg As New WaterCost.UpdateList.ForInValidList()
        AssertRefusesCode(dlg)
        Assert.False(dlg.CodeRight)
    End Sub
End Class
