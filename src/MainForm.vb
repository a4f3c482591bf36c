' Drives a firmware update of a GME-700 over SSH and SFTP from a Windows form, using SSH.NET.
' Clicking Go starts a background worker that connects with credentials chosen by the saved mode,
' reads the device's id and version, asks the user to confirm, and then runs either WriteNewData
' or WriteNewDataOffshore. Both paths upload embedded scripts, back up the old firmware, write the
' old serial number back and reboot the device. The worker thread reaches form controls only
' through the Invoke-based helpers. Progress is a running percentage built from fixed small and
' big steps.
Imports Renci.SshNet
Imports Renci.SshNet.Common
Imports System.ComponentModel
Imports System.Reflection


Public Class MainForm
    ''' <summary>
    ''' Shared, so a session still connected from an earlier run is reused by StartConnection
    ''' instead of opening a new one.
    ''' </summary>
    Private Shared sshClient As SshClient
    Private Shared sftpClient As SftpClient
    Private Shared sshConnectionInfo As PasswordConnectionInfo
    ''' <summary>
    ''' Passed as the overwrite flag to every SFTP upload below.
    ''' </summary>
    Private canOverride As Boolean = True
    ''' <summary>
    ''' Progress model: NumberOfBigSteps steps of Bigstep percent plus NumberOfSmallSteps steps of
    ''' SmallStep together make up 100%.
    ''' </summary>
    Private Bigstep As Integer = 20
    Private NumberOfBigSteps As Integer = 2
    Private NumberOfSmallSteps As Integer = 12
    ''' <summary>
    ''' Set at load to (100 - 2 * 20) / 12 = 5.
    ''' </summary>
    Private SmallStep As Double

    ''' <summary>
    ''' Shared timer, started at load with a one-second interval.
    ''' </summary>
    Private Shared WithEvents sshConnectionCheck As New Timer
    Private Percentage As Double
    Private UpdaterVersion As String = "v1.8.6.3"
    Private ScriptVersion As String = "v1.8.6"

    ''' <summary>
    ''' Applied to the CommandTimeout of the permission commands in both update paths.
    ''' </summary>
    Dim timeout As TimeSpan = TimeSpan.FromSeconds(1)
    ''' <summary>
    ''' Default only; MainForm_Load replaces it with the saved IPAddress setting.
    ''' </summary>
    Friend GME700IP As String = "192.168.42.137"

    ''' <summary>
    ''' Saved mode: 0 uses Usr/Pass and WriteNewData, 1 uses the offshore credentials and
    ''' WriteNewDataOffshore, and 2 stops with a message.
    ''' </summary>
    Friend GMEVersion As Integer = 0

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = "GME-700 updater - " & UpdaterVersion

        SmallStep = (100 - (NumberOfBigSteps * Bigstep)) / NumberOfSmallSteps

        sshConnectionCheck.Interval = 1000 'check 1x/sec
        sshConnectionCheck.Start()

        StatusLabel.Enabled = False
        StatusLabel.Visible = False
        GMEVersion = My.Settings.Mode
        GME700IP = My.Settings.IPAddress
    End Sub

#Region "SSH setup"

    ''' <summary>
    ''' Runs on the worker thread. Each failure resets progress, re-enables Go and returns, so
    ''' GetSerialNumber is reached only with a connected client.
    ''' </summary>
    Private Sub StartConnection() 'end routine on failure
        UpdateToolStripLabel("Trying to connect")
        UpdatePercentage(SmallStep, (False))

        If Not sshClient Is Nothing AndAlso sshClient.IsConnected Then
            UpdateToolStripLabel("Allready connected")
            ' FromStart = True sets progress to an absolute 25, the same total a fresh connection
            ' reaches with the 5 above plus the 20 on success.
            UpdatePercentage((SmallStep + Bigstep), (True))
        Else
            Select Case GMEVersion
                Case 0
                    sshConnectionInfo = New PasswordConnectionInfo(GME700IP, My.Settings.Usr, My.Settings.Pass)
                Case 1
                    sshConnectionInfo = New PasswordConnectionInfo(GME700IP, My.Settings.OffshoreUsr, My.Settings.OffshorePass)
                Case 2
                    MessageBox.Show("The unicontrol box can currently not be update with this program." & vbCrLf & "Please contact service@garveno.example if you have any issues.", "Not implemented", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    BtnGoEnable(True)
                    Exit Sub
            End Select

            ' A new client replaces the shared one each time a connection is needed.
            sshClient = New SshClient(sshConnectionInfo)
            Try
                sshClient.Connect()


                If sshClient.IsConnected Then
                    UpdateToolStripLabel("Connection established")
                    UpdatePercentage(Bigstep, (False))
                Else
                    UpdateToolStripLabel("Connection failed")
                    UpdatePercentage(0, (False))
                    BtnGoEnable(True)
                    Exit Sub 'exit sub if connection failed
                End If


            Catch e As SshAuthenticationException
                UpdateToolStripLabel("Connection failed - GME-700 refused the connection")
                MessageBox.Show("Please ensure that you have selected the correct GME-700 version.", "Connection refused")
                UpdatePercentage(0, (False))
                BtnGoEnable(True)
                Exit Sub
            Catch ex As Exception
                UpdateToolStripLabel("Connection failed - GME-700 did not respond")
                MessageBox.Show(ex.Message, "Error")
                UpdatePercentage(0, (False))
                BtnGoEnable(True)
                Exit Sub
            End Try
        End If

        GetSerialNumber()

    End Sub


    Private Delegate Sub UpdateToolStripLabelDelegate(ByVal Input As String)
    ''' <summary>
    ''' If called off the UI thread, it re-invokes itself on the UI thread through the delegate.
    ''' Invoke is synchronous, so the worker waits until the label has changed.
    ''' </summary>
    Private Sub UpdateToolStripLabel(ByVal Input As String)
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New UpdateToolStripLabelDelegate(AddressOf UpdateToolStripLabel), New Object() {Input})
            Else
                ToolStripLabel2.Text = Input
            End If

        Catch Ex As Exception
            MessageBox.Show(Ex.Message, "Error")
        End Try
    End Sub

#End Region

#Region "Exe update process"
    ''' <summary>
    ''' Runs the GetOldData setting command, reads the current id and version from its output, and
    ''' asks before branching to the update path that matches GMEVersion.
    ''' </summary>
    Private Sub GetSerialNumber()
        Dim GME700version
        Dim GME700id
        Dim i As Int16 = 0

        Dim cmd = sshClient.RunCommand(My.Settings.GetOldData)

        Dim LargeList As New List(Of String)

        ' Splits on every newline style and drops empty entries, so output with CRLF or LF line
        ' endings gives the same lines.
        For Each Line As String In cmd.Result.Split(New String() {vbCrLf, vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries)
            LargeList.Add(Line)
            If Line.Contains("GME700_id=") Then
                ' The value is the text between the first pair of double quotes; for example,
                ' GME700_id="abc" gives abc.
                GME700id = Line.Split(""""c)(1)
                i += 1
                ' Counts matches of either key and stops scanning once two have been found.
                If i = 2 Then Exit For
            End If

            If Line.Contains("version=") Then
                GME700version = Line.Split(""""c)(1)
                i += 1
                If i = 2 Then Exit For
            End If
        Next

        UpdatePercentage(SmallStep, (False))

        If MessageBox.Show("This update is for onshore/standalone GME-700s." + vbCrLf +
                           "GME-700 (" + GME700id + ") has firmware version: " + GME700version + ", do you want to update to version: " + ScriptVersion, "User action required", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            If GMEVersion = 0 Then
                WriteNewData(GME700version, GME700id)
            Else
                WriteNewDataOffshore(GME700version, GME700id)
            End If
        Else
            UpdatePercentage(0, (False))
            BtnGoEnable(True)
            UpdateToolStripLabel("Update procedure canceled by user.")
            ' Also resets progress and re-enables Go, so a new run can start.
            BackgroundWorkerMain.CancelAsync()
        End If
    End Sub
    ''' <summary>
    ''' Offshore path. It uses the offshore credentials and paths, keeps the old firmware under a
    ''' name built from its version, and needs the sshClient connected by StartConnection.
    ''' </summary>
    Private Sub WriteNewDataOffshore(ByVal Version As String, ByVal Serial As String)
        Dim BasePathOld As String

        UpdateToolStripLabel("Changing rights")

        Dim cmd = sshClient.RunCommand(My.Settings.SetPermissionsWriteOffshore)
        cmd.CommandTimeout = timeout

        UpdatePercentage(SmallStep, (False))


        sftpClient = New SftpClient(GME700IP, My.Settings.OffshoreUsr, My.Settings.OffshorePass)
        sftpClient.Connect()

        If sftpClient.IsConnected Then

            UpdateToolStripLabel("Uploading firmware .")
            UpdatePercentage(SmallStep, (False))

            ' The firmware script is embedded in this assembly. The temp copy on the device is
            ' removed before the upload.
            Using fileStream = Assembly.GetExecutingAssembly.GetManifestResourceStream("GME700_Updater.gme.py")
                sshClient.RunCommand(My.Settings.RemoveGMETempOffshore)
                sftpClient.UploadFile(fileStream, My.Settings.BasePathTempOffshore, canOverride)
            End Using

            UpdateToolStripLabel("Backing up old firmware")
            sshClient.RunCommand(My.Settings.MoveFile1Offshore & Version & My.Settings.MoveFile2)
            ' The backup name is rebuilt here from the same version string, so its permissions can
            ' be set after the new file is in place.
            BasePathOld = My.Settings.OldFileNameOffshore & Version & My.Settings.MoveFile2

            Dim Pythoncheck = sshClient.RunCommand("which python3")
            UpdatePercentage(SmallStep, (False))

            ' The watchdog script and the startup script commands run only when the device has
            ' python3 on its path.
            If Pythoncheck.Result.Contains("python3") Then
                UpdateToolStripLabel("Uploading firmware ..")

                Using fileStream2 = Assembly.GetExecutingAssembly.GetManifestResourceStream("GME700_Updater.watchdog.py")
                    sshClient.RunCommand(My.Settings.RemoveWatchogTempOffshore)
                    sftpClient.UploadFile(fileStream2, My.Settings.BasePathTempWatchdogOffshore, canOverride)
                    UpdatePercentage(Bigstep, (False))

                    UpdateToolStripLabel("Changing rights")
                    sshClient.RunCommand(My.Settings.StartupScript1)
                    UpdatePercentage(SmallStep, (False))

                    sshClient.RunCommand(My.Settings.StartupScript2)
                    UpdatePercentage(SmallStep, (False))

                    sshClient.RunCommand(My.Settings.StartupScript4)
                End Using

            Else
                ' Adds the same 20 + 5 + 5 as the python3 branch, so both branches stand at 75%
                ' afterwards.
                UpdatePercentage(Bigstep, (False))
                UpdatePercentage(SmallStep, (False))
                UpdatePercentage(SmallStep, (False))
            End If

            UpdatePercentage(SmallStep, (False))

            sshClient.RunCommand(My.Settings.SetPermissionsOld & BasePathOld)

            UpdateToolStripLabel("Moving new firmware to final location")
            UpdatePercentage(SmallStep, (False))
            sshClient.RunCommand(My.Settings.RenameTempFileOffshore)

            UpdateToolStripLabel("Updating firmware with old serial number")
            UpdatePercentage(SmallStep, (False))
            ' The serial read in GetSerialNumber is written into the new firmware, so the device
            ' keeps its identity.
            sshClient.RunCommand(My.Settings.ChangeSerial1 & Serial & My.Settings.ChangeSerial2Offshore)

            UpdatePercentage(SmallStep, (False))
            UpdateToolStripLabel("GME-700 is rebooting, when rebooted the update process is completed")
            sshClient.RunCommand(My.Settings.RebootCmd)

            UpdatePercentage(SmallStep, (False))
            BtnGoEnable(True)
        Else
            UpdateToolStripLabel("Failed uploading, contact Garveno")
            UpdatePercentage(0, (False))
            BtnGoEnable(True)
        End If
        ' Both sessions are closed on success and on SFTP failure alike; the next run reconnects.
        sftpClient.Disconnect()
        sshClient.Disconnect()

    End Sub
    ''' <summary>
    ''' Onshore path. It follows the offshore order but copies the old firmware instead of moving
    ''' it, and it also installs the packaged Python archive before the final rename.
    ''' </summary>
    Private Sub WriteNewData(ByVal Version As String, ByVal Serial As String)
        Dim BasePathOld As String

        UpdateToolStripLabel("Changing rights and uploading new firmware")
        Dim cmd = sshClient.RunCommand(My.Settings.SetPermissionsWrite)

        cmd.CommandTimeout = timeout

        UpdatePercentage(SmallStep, (False))

        sftpClient = New SftpClient(GME700IP, My.Settings.Usr, My.Settings.Pass)
        sftpClient.Connect()

        If sftpClient.IsConnected Then
            UpdateToolStripLabel("Uploading new firmware to temp location")

            UpdatePercentage(SmallStep, (False))

            Using fileStream = Assembly.GetExecutingAssembly.GetManifestResourceStream("GME700_Updater.gme.py")
                sshClient.RunCommand(My.Settings.RemoveGMETemp)
                sftpClient.UploadFile(fileStream, My.Settings.BasePathTemp, canOverride)
            End Using

            UpdateToolStripLabel("Backing up old firmware")
            sshClient.RunCommand(My.Settings.CopyFile1 & Version & My.Settings.MoveFile2)
            BasePathOld = My.Settings.OldFileName & Version & My.Settings.MoveFile2

            Dim Pythoncheck = sshClient.RunCommand("which python3")

            UpdatePercentage(SmallStep, (False))

            If Pythoncheck.Result.Contains("python3") Then
                UpdateToolStripLabel("Uploading watchdog script")

                Using fileStream2 = Assembly.GetExecutingAssembly.GetManifestResourceStream("GME700_Updater.watchdog.py")
                    sshClient.RunCommand(My.Settings.RemoveWatchogTemp)

                    ' A failed watchdog upload is shown to the user, but the update carries on.
                    Try
                        sftpClient.UploadFile(fileStream2, My.Settings.BasePathTempWatchdog, canOverride)
                    Catch ex As Exception
                        MessageBox.Show(ex.Message, "Update error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                    UpdatePercentage(Bigstep, (False))
                    sshClient.RunCommand(My.Settings.StartupScript1)
                    sshClient.RunCommand(My.Settings.StartupScript2)
                    sshClient.RunCommand(My.Settings.StartupScript3)

                End Using

            Else
                UpdatePercentage(Bigstep, (False))
                UpdatePercentage(SmallStep, (False))
                UpdatePercentage(SmallStep, (False))
            End If

            UpdateToolStripLabel("Uploading firmware ...")
            UpdatePercentage(SmallStep, (False))
            Using fileStream2 = Assembly.GetExecutingAssembly.GetManifestResourceStream("GME700_Updater.pypi.tar.gz")
                ' Clears any earlier archive before uploading the new one.
                sshClient.RunCommand("rm -f " & My.Settings.BasePathPypi)
                sftpClient.UploadFile(fileStream2, My.Settings.BasePathPypi, canOverride)
            End Using

            UpdatePercentage(SmallStep, (False))
            UpdateToolStripLabel("Unpacking firmware")

            ' Extracts the uploaded archive into the same directory; the command output only goes
            ' to the console.
            Console.WriteLine(sshClient.RunCommand("tar -xzf /var/lib/cloud9/pypi.tar.gz -C /var/lib/cloud9").Result)
            ' An interactive shell is used so that the cd persists for the setup command that
            ' follows. Separate RunCommand calls would each start in a fresh context.
            Dim shellStream As ShellStream = sshClient.CreateShellStream("Python install", 0, 0, 0, 0, 0)
            shellStream.WriteLine("cd /var/lib/cloud9/pypi")
            Console.WriteLine(shellStream.ReadLine())
            shellStream.WriteLine("sudo python setup.py develop --always-unzip --allow-hosts=None --find-links=/pypi")
            Dim i As Integer = 0

            ' Reads at most 51 non-matching lines, stopping earlier on the line that reports
            ' finished processing. Each ReadLine waits for the next line of output.
            Do
                Dim v = shellStream.ReadLine()
                Console.WriteLine(v)
                If v.ToLower.Contains("finished processing") Then
                    Exit Do
                End If
                i += 1
            Loop Until i > 50

            shellStream.Close()

            UpdatePercentage(SmallStep, (False))
            ' Applies the old-file permissions to the backup named earlier from the firmware
            ' version.
            sshClient.RunCommand(My.Settings.SetPermissionsOldFile & BasePathOld)

            UpdateToolStripLabel("Moving new firmware to final location")
            UpdatePercentage(SmallStep, (False))
            sshClient.RunCommand(My.Settings.RenameTempFile)

            UpdateToolStripLabel("Updating firmware with old serial number")
            UpdatePercentage(SmallStep, (False))
            ' Writes the serial read earlier into the new firmware before the reboot.
            sshClient.RunCommand(My.Settings.ChangeSerial1 & Serial & My.Settings.ChangeSerial2)

            UpdatePercentage(SmallStep, (False))
            UpdateToolStripLabel("GME-700 is rebooting, when rebooted the update process is completed")
            sshClient.RunCommand(My.Settings.RebootCmd)


            UpdatePercentage(SmallStep, (False))
            BtnGoEnable(True)
        Else
            UpdateToolStripLabel("Failed uploading, contact Garveno")
            UpdatePercentage(0, (False))
            BtnGoEnable(True)
        End If
        sftpClient.Disconnect()
        sshClient.Disconnect()

    End Sub
#End Region

#Region "Update main form"
    Private Delegate Sub BtnGoEnableDelegate(ByVal Input As Boolean)
    ''' <summary>
    ''' Same Invoke pattern as UpdateToolStripLabel. It is used by every path that ends a run.
    ''' </summary>
    Private Sub BtnGoEnable(ByVal Input As Boolean)
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New BtnGoEnableDelegate(AddressOf BtnGoEnable), New Object() {Input})
            Else
                BtnGo.Enabled = Input
            End If
        Catch Ex As Exception
            MessageBox.Show(Ex.Message, "Error")
        End Try
    End Sub

    Private Delegate Sub UpdatePercentageDelegate(ByVal UpValue As Double, ByVal FromStart As Boolean)
    ''' <summary>
    ''' With FromStart set, UpValue is an absolute value. Otherwise 0 resets progress and any other
    ''' value is added. For example, 95 + 5 gives 100, and a further 5 stays at 100 because of the
    ''' clamp.
    ''' </summary>
    Private Sub UpdatePercentage(ByVal UpValue As Double, Optional ByVal FromStart As Boolean = False)
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New UpdatePercentageDelegate(AddressOf UpdatePercentage), New Object() {UpValue, FromStart})
            Else
                If FromStart Then
                    Percentage = UpValue
                    If Percentage > 100 Then Percentage = 100
                    ' F0 shows a whole number, for example 37.5 is shown as 38%.
                    LblPercentage.Text = Percentage.ToString("F0") & "%"
                    PGBMain.Value = Percentage
                Else
                    If UpValue = 0 Then
                        Percentage = 0
                    Else
                        Percentage += UpValue
                    End If
                    If Percentage > 100 Then Percentage = 100
                    LblPercentage.Text = Percentage.ToString("F0") & "%"
                    PGBMain.Value = Percentage
                End If
            End If
        Catch Ex As Exception
            MessageBox.Show(Ex.Message, "Error")
        End Try
    End Sub

#End Region

    Private Sub BtnGo_Click(sender As Object, e As EventArgs) Handles BtnGo.Click

        ' Resets to 0% and disables BtnGo so a second run cannot start. Every finishing path
        ' re-enables the button through BtnGoEnable.
        UpdatePercentage(0, (True))
        BtnGo.Enabled = False
        ' Starts DoWork on a background thread. The button disabled above keeps a second call from
        ' reaching a busy worker.
        BackgroundWorkerMain.RunWorkerAsync()
    End Sub

    Private Sub BackgroundWorkerMain_DoWork(sender As Object, e As ComponentModel.DoWorkEventArgs) Handles BackgroundWorkerMain.DoWork
        ' The whole update runs on this worker thread, including its MessageBox calls. A failure
        ' after connecting (SFTP or a remote command) ends the run here and closes both sessions.
        Try
            StartConnection()
        Catch ex As Exception
            If Not sftpClient Is Nothing Then sftpClient.Disconnect()
            sshClient.Disconnect()
            UpdateToolStripLabel("Update failed, contact Garveno")
            MessageBox.Show(ex.Message, "Update error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' UpValue 0 with FromStart False resets progress to 0%.
            UpdatePercentage(0, (False))
            BtnGoEnable(True)
        End Try
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        ' Each disconnect has its own Try, so a client that was never created or fails to close
        ' does not stop the other from closing.
        Try
            sftpClient.Disconnect()
        Catch ex As Exception
        End Try

        Try
            sshClient.Disconnect()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        HelpForm.Show()
    End Sub

    Private Sub BtnAdvanced_Click(sender As Object, e As EventArgs) Handles BtnAdvanced.Click
        AdvancedForm.Show()
    End Sub

End Class
