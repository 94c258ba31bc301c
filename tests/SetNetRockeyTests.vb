Imports System.IO
Imports WaterCost.SetNetRockey

Public Class SetNetRockeyTests
    ''' <summary>
    ''' Path of the form's config file beside the program; each test deletes it first so the form
    ''' opens with no saved address.
    ''' </summary>
    Private ReadOnly iniFile As String = Path.Combine(Application.StartupPath, "CliCfg.ini")

    Private Function OpenForm() As FormSetRockey
        Dim form As New FormSetRockey()
        form.Show()
        Return form
    End Function

    <Fact>
    Public Sub TypedAddressIsSavedReadBackAndDroppedForAutomatic()
        File.Delete(iniFile)
        Try
            Dim form As FormSetRockey = OpenForm()
            ' With no config file, automatic (CheckBox1) is the starting choice.
            Assert.True(CType(form.Controls("CheckBox1"), CheckBox).Checked)
            CType(form.Controls("CheckBox1"), CheckBox).Checked = False
            form.Controls("TextBoxAddress").Text = "10.1.2.3"
            ' A valid typed address closes and disposes the form and is written as a SearchList
            ' line.
            CType(form.Controls("ButtonOk"), Button).PerformClick()
            Assert.True(form.IsDisposed)
            Assert.Contains("SearchList=10.1.2.3" & Environment.NewLine, File.ReadAllText(iniFile))

            ' Opened again, the form reads the saved address back and starts unticked.
            form = OpenForm()
            Assert.False(CType(form.Controls("CheckBox1"), CheckBox).Checked)
            Assert.Equal("10.1.2.3", form.Controls("TextBoxAddress").Text)
            CType(form.Controls("CheckBox1"), CheckBox).Checked = True
            ' Going back to automatic deletes the file rather than writing an empty address.
            CType(form.Controls("ButtonOk"), Button).PerformClick()
            Assert.False(File.Exists(iniFile))
        Finally
            ' Removes the file even when an assert fails, so later tests start without it.
            File.Delete(iniFile)
        End Try
    End Sub

    <Fact>
    Public Sub MalformedAddressIsRefused()
        File.Delete(iniFile)
        Dim form As FormSetRockey = OpenForm()
        CType(form.Controls("CheckBox1"), CheckBox).Checked = False
        ' The last part, 300, is above 255, so the address is malformed.
        form.Controls("TextBoxAddress").Text = "192.168.1.300"
        Dim shown As List(Of String) = MessageBoxes.CloseAll(Sub() CType(form.Controls("ButtonOk"), Button).PerformClick())
        Assert.Equal({"错误"}, shown)
        ' A refused address leaves the form open and writes no file.
        Assert.False(form.IsDisposed)
        Assert.False(File.Exists(iniFile))
        form.Close()
    End Sub
End Class
