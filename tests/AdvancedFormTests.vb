Imports System.IO
Imports GME700_Updater

''' <summary>
''' Being in the "Program" collection makes these tests run one at a time with MainFormTests,
''' sharing one StandIn whose process starts before the first test and is killed after the last.
''' </summary>
<Collection("Program")>
Public Class AdvancedFormTests

    ''' <summary>
    ''' Click only queues the Advanced click with BeginInvoke, so OpenForm then polls for up to 30 s
    ''' until a visible AdvancedForm exists, or throws TimeoutException.
    ''' </summary>
    Private Shared Function OpenAdvanced(app As Program) As AdvancedForm
        app.Click(Sub() app.Main.BtnAdvanced.PerformClick())
        Return CType(app.OpenForm(GetType(AdvancedForm)), AdvancedForm)
    End Function

    <Fact>
    Public Sub ChosenVersionIsTheOnlyOneCheckedAndReachesTheMainWindowAndTheNextStart()
        ' The before action runs on the test thread ahead of Starting.Set, so MyApplication.Main
        ' reads the settings as left here.
        Using app As New Program(Sub()
                                     ' A first start: no saved settings, the address still at its default.
                                     For Each saved In Directory.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "user.config", SearchOption.AllDirectories)
                                         ' Only saved settings whose path holds the test host's
                                         ' name are deleted; other programs' user.config files
                                         ' under LocalApplicationData stay.
                                         If saved.Contains("GME700Updater.Tests") Then File.Delete(saved)
                                     Next
                                     ' Reload drops values that earlier tests left in memory in
                                     ' the shared MySettings.Default, so the defaults apply.
                                     Program.Settings.Reload()
                                 End Sub)
            Dim advanced = OpenAdvanced(app)
            ' A click on an unchecked item checks it, then selects it.
            app.Do(Sub()
                       advanced.ChckdLstBxGMEVersion.SetItemChecked(1, True)
                       advanced.ChckdLstBxGMEVersion.SelectedIndex = 1
                   End Sub)
            ' Comparing with {1} also fails if item 0 is still checked, so the check must have
            ' moved, not been added.
            Assert.Equal({1}, app.Get(Function() advanced.ChckdLstBxGMEVersion.CheckedIndices.Cast(Of Integer).ToArray()))
            Assert.Equal(1, app.Main.GMEVersion)
        End Using
        ' Settings is the same MySettings.Default object across starts, so Reload reads what
        ' closing the first start saved.
        Program.Settings.Reload()
        Using app As New Program()
            Assert.Equal(1, app.Main.GMEVersion)
            ' The address was never assigned in this test, so it reaches the saved file only
            ' through the reassignment in MySettings_SettingsSaving.
            Assert.Equal("192.168.42.137", app.Main.GME700IP) ' saved too, though never changed
            ' The arrow keys select an item without checking it.
            Dim advanced = OpenAdvanced(app)
            ' SelectedIndex is set with no SetItemChecked; the assertion expects the form to check
            ' item 0 itself and clear item 1.
            app.Do(Sub() advanced.ChckdLstBxGMEVersion.SelectedIndex = 0)
            Assert.Equal({0}, app.Get(Function() advanced.ChckdLstBxGMEVersion.CheckedIndices.Cast(Of Integer).ToArray()))
            Assert.Equal(0, app.Main.GMEVersion)
        End Using
        Program.Settings.Reload()
        Assert.Equal(0, Program.Settings.Mode)
    End Sub

    <Fact>
    Public Sub ValidAddressIsSavedAndUsedAtOnceAndAfterARestart()
        Using app As New Program(0, "127.0.0.1")
            Dim advanced = OpenAdvanced(app)
            app.Click(Sub()
                          advanced.TxtBxIPAddress.Text = "127.0.0.3"
                          advanced.BtnUpdateIP.PerformClick()
                      End Sub)
            ' Get's Invoke is queued behind the BeginInvoke from Click, so the Update handler has
            ' run when the address is read.
            Assert.Equal("127.0.0.3", app.Get(Function() app.Main.GME700IP))
        End Using
        Program.Settings.Reload()
        Using app As New Program()
            Assert.Equal("127.0.0.3", app.Main.GME700IP)
        End Using
    End Sub

    ''' <summary>
    ''' A string of three dotted parts and an empty string must both be refused.
    ''' </summary>
    <Theory>
    <InlineData("1.2.3")>
    <InlineData("")>
    Public Sub InvalidAddressIsASyntaxErrorAndThePreviousOneComesBack(address As String)
        Using app As New Program(0, "127.0.0.1")
            Dim advanced = OpenAdvanced(app)
            app.Click(Sub()
                          advanced.TxtBxIPAddress.Text = address
                          advanced.BtnUpdateIP.PerformClick()
                      End Sub)
            app.Answer("Syntax error", "OK")
            ' The text box is restored after the box is dismissed, so the test polls for the old
            ' address instead of reading it once.
            Program.WaitFor(Function() app.Get(Function() advanced.TxtBxIPAddress.Text = "127.0.0.1"))
            Assert.Equal("127.0.0.1", app.Main.GME700IP)
            ' The saved setting is unchanged too, so a refused address is never saved.
            Assert.Equal("127.0.0.1", Program.Settings.IPAddress)
        End Using
    End Sub

    <Fact>
    Public Sub RestoreToDefaultShowsUsesAndSavesOnshoreAndTheDefaultAddress()
        ' Starting from version 1 and a custom address makes every restored value differ from its
        ' starting one.
        Using app As New Program(1, "127.0.0.1")
            Dim advanced = OpenAdvanced(app)
            ' Do waits for the handler, which only works because this path opens no message box.
            app.Do(Sub() advanced.BtnRestoreDefault.PerformClick())
            Assert.Equal({0}, app.Get(Function() advanced.ChckdLstBxGMEVersion.CheckedIndices.Cast(Of Integer).ToArray()))
            Assert.Equal("192.168.42.137", app.Get(Function() advanced.TxtBxIPAddress.Text))
            Assert.Equal(0, app.Main.GMEVersion)
            Assert.Equal("192.168.42.137", app.Main.GME700IP)
        End Using
        ' Reloading shows the defaults were saved, not only shown.
        Program.Settings.Reload()
        Assert.Equal(0, Program.Settings.Mode)
        Assert.Equal("192.168.42.137", Program.Settings.IPAddress)
    End Sub
End Class
