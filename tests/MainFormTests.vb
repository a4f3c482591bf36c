Imports System.IO
Imports GME700_Updater

<Collection("Program")>
Public Class MainFormTests

    <Fact>
    Public Sub StartShowsTheMainWindowWithTheSavedVersionAndAddress()
        Using app As New Program(1, "127.0.0.1")
            Assert.Equal("GME-700 updater - v1.8.6.3", app.Get(Function() app.Main.Text))
            Assert.Equal("Idle", app.Get(Function() app.Main.ToolStripLabel2.Text))
            Assert.True(app.Get(Function() app.Main.BtnGo.Enabled))
            Assert.Equal(1, app.Main.GMEVersion)
            Assert.Equal("127.0.0.1", app.Main.GME700IP)
        End Using
    End Sub

    <Fact>
    Public Sub OnshoreUpdateInstallsTheNewFirmwareWithTheOldId()
        ' Reboots counts the lines of reboots.log, which persists between tests, so the check
        ' below compares with the count taken before this run.
        Dim reboots = StandIn.Reboots()
        Using app As New Program(0, "127.0.0.1")
            app.Click(Sub() app.Main.BtnGo.PerformClick())
            ' Answer returns the box text, which names the device id and the firmware found before
            ' updating.
            Dim question = app.Answer("User action required", "Yes")
            Assert.Contains("GME-700 (A12345) has firmware version: v1.8.5", question)
            ' WaitUntilDone polls for up to 120 s until Start is enabled and the BackgroundWorker
            ' is idle again.
            app.WaitUntilDone()
            Assert.Equal("GME-700 is rebooting, when rebooted the update process is completed 100%", app.Status)
        End Using
        ' With mode 0 the firmware lives under /var/lib/cloud9; the new gme.py keeps the old id,
        ' and the old file is kept as gme_v1.8.5.py.
        Dim firmware = File.ReadAllText("/var/lib/cloud9/gme.py")
        Assert.Contains("GME700_id=""A12345""", firmware)
        Assert.Contains("version=""v1.8.6""", firmware)
        Assert.Contains("version=""v1.8.5""", File.ReadAllText("/var/lib/cloud9/gme_v1.8.5.py"))
        Assert.True(File.Exists("/var/lib/cloud9/autorun/watchdog.py"))
        ' An egg-link anywhere under the venv folder of StandIn.Folder shows the package was
        ' installed there.
        Assert.NotEmpty(Directory.GetFiles(Path.Combine(StandIn.Folder, "venv"), "gme700.egg-link", SearchOption.AllDirectories))
        Assert.Equal(reboots + 1, StandIn.Reboots())
    End Sub

    <Fact>
    Public Sub OffshoreUpdateMovesTheOldFirmwareAndInstallsTheNewOne()
        Dim reboots = StandIn.Reboots()
        ' Mode 1 puts the same files under /home/gme700 instead.
        Using app As New Program(1, "127.0.0.1")
            ' Declined once, the kept connection is used again while SFTP goes to a new address
            ' that does not answer: the failure ends the run and closes the connection.
            app.Click(Sub() app.Main.BtnGo.PerformClick())
            app.Answer("User action required", "No")
            app.WaitUntilDone()
            ' Running the assignment through Do finishes it on the UI thread before the next click
            ' is queued.
            app.Do(Sub() app.Main.GME700IP = "127.0.0.2") ' as Advanced options' Update does
            app.Click(Sub() app.Main.BtnGo.PerformClick())
            app.Answer("User action required", "Yes")
            app.Answer("Update error", "OK")
            app.WaitUntilDone()
            ' Connected reads MainForm's private shared sshClient field by reflection, so this
            ' shows the failure closed the kept connection.
            Assert.Equal("Update failed, contact Garveno 0%", app.Status)
            Assert.False(Program.Connected)

            ' Back at the answering address, the third run connects anew and completes.
            app.Do(Sub() app.Main.GME700IP = "127.0.0.1")
            app.Click(Sub() app.Main.BtnGo.PerformClick())
            app.Answer("User action required", "Yes")
            app.WaitUntilDone()
            Assert.EndsWith("100%", app.Status)
        End Using
        Dim firmware = File.ReadAllText("/home/gme700/gme.py")
        Assert.Contains("GME700_id=""A12345""", firmware)
        Assert.Contains("version=""v1.8.6""", firmware)
        Assert.Contains("version=""v1.8.5""", File.ReadAllText("/home/gme700/gme_v1.8.5.py"))
        Assert.True(File.Exists("/home/gme700/autorun/watchdog.py"))
        ' Only the third run got through, so the count rises by exactly one.
        Assert.Equal(reboots + 1, StandIn.Reboots())
    End Sub

    <Fact>
    Public Sub NoAtTheQuestionCancelsAndKeepsTheConnectionForTheNextStart()
        Using app As New Program(0, "127.0.0.1")
            app.Click(Sub() app.Main.BtnGo.PerformClick())
            app.Answer("User action required", "No")
            app.WaitUntilDone()
            Assert.Equal("Update procedure canceled by user. 0%", app.Status)

            app.Click(Sub() app.Main.BtnGo.PerformClick())
            ' WaitForBox, unlike Answer, leaves the box open so the status can be read while the
            ' worker is waiting at the question.
            Dim question = app.WaitForBox("User action required")
            Assert.Equal("Allready connected 30%", app.Status)
            Program.Press(question, "No")
            app.WaitUntilDone()
        End Using
    End Sub

    <Fact>
    Public Sub RefusedLoginIsReported()
        ' Pass is set only in memory after the start and restored in Finally, since the shared
        ' Settings object outlives this test.
        Dim password = Program.Settings.Pass
        Using app As New Program(0, "127.0.0.1")
            Program.Settings("Pass") = "wrong"
            Try
                app.Click(Sub() app.Main.BtnGo.PerformClick())
                app.Answer("Connection refused", "OK")
                app.WaitUntilDone()
                Assert.Equal("Connection failed - GME-700 refused the connection 0%", app.Status)
            Finally
                Program.Settings("Pass") = password
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub NoAnswerAtTheAddressIsReported()
        Using app As New Program(0, "127.0.0.2")
            app.Click(Sub() app.Main.BtnGo.PerformClick())
            app.Answer("Error", "OK")
            app.WaitUntilDone()
            Assert.Equal("Connection failed - GME-700 did not respond 0%", app.Status)
        End Using
    End Sub

    <Fact>
    Public Sub UnicontrolBoxIsNotImplementedAndStartIsEnabledAgain()
        ' Mode 2 has no update path; the run ends at the Not implemented box without leaving a
        ' connection.
        Using app As New Program(2, "127.0.0.1")
            app.Click(Sub() app.Main.BtnGo.PerformClick())
            app.Answer("Not implemented", "OK")
            app.WaitUntilDone()
            Assert.False(Program.Connected)
        End Using
    End Sub

    <Fact>
    Public Sub ClosingTheWindowEndsTheOpenConnection()
        ' Not in a Using block, so Connected can be checked between the finished run and Dispose.
        Dim app As New Program(0, "127.0.0.1")
        app.Click(Sub() app.Main.BtnGo.PerformClick())
        app.Answer("User action required", "No")
        app.WaitUntilDone()
        Assert.True(Program.Connected)
        ' Dispose closes every window and waits up to 30 s for MyApplication.Main to return; the
        ' connection kept by No must be gone afterwards.
        app.Dispose()
        Assert.False(Program.Connected)
    End Sub

    <Fact>
    Public Sub HelpButtonOpensTheHelpWindow()
        Using app As New Program()
            app.Click(Sub() app.Main.ToolStripButton1.PerformClick())
            ' The label text is read directly, off the UI thread, once OpenForm has found the
            ' window visible.
            Assert.Contains("Start updating", CType(app.OpenForm(GetType(HelpForm)), HelpForm).LblHelp.Text)
        End Using
    End Sub
End Class
