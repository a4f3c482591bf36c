Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports GME700_Updater

''' <summary>
''' Starts the program as its users do, through My.Application, and acts on its windows as a user
''' would. Disposing it closes its windows, which ends the program. Every start runs on the
''' same thread, since Windows Forms under Mono posts BackgroundWorker events to the first one.
''' </summary>
Public NotInheritable Class Program
    Implements IDisposable

    Private Shared ReadOnly Starting As New AutoResetEvent(False)
    Private Shared ReadOnly Ended As New AutoResetEvent(False)
    Private Shared ReadOnly UiThread As Thread = StartUiThread()
    Public ReadOnly Main As MainForm

    Private Shared Function StartUiThread() As Thread
        Dim ui As New Thread(Sub()
                                 Do
                                     Starting.WaitOne()
                                     Global.GME700_Updater.My.MyApplication.Main(New String() {})
                                     Ended.Set()
                                 Loop
                             End Sub) With {.IsBackground = True}
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        Return ui
    End Function

    ''' <summary>Saves the device version and address, as Advanced options would, then starts.</summary>
    Public Sub New(mode As Integer, address As String)
        Me.New(Sub()
                   Settings.Mode = mode
                   Settings.IPAddress = address
                   Settings.Save()
               End Sub)
    End Sub

    Public Sub New(Optional before As Action = Nothing)
        If before IsNot Nothing Then before()
        Starting.Set()
        Main = WaitFor(Function() Application.OpenForms.OfType(Of MainForm).FirstOrDefault(Function(f) f.IsHandleCreated))
        [Get](Function() Main.Text) ' Load has run once the main window answers
    End Sub

    Friend Shared ReadOnly Property Settings As Global.GME700_Updater.My.MySettings
        Get
            Return Global.GME700_Updater.My.MySettings.Default
        End Get
    End Property

    Public Function [Get](Of T)(f As Func(Of T)) As T
        Return CType(Main.Invoke(f), T)
    End Function

    Public Sub [Do](action As Action)
        Main.Invoke(action)
    End Sub

    ''' <summary>Runs a click on the program's thread without waiting, since it may open a message box.</summary>
    Public Sub Click(action As Action)
        Main.BeginInvoke(action)
    End Sub

    Public Function OpenForm(type As Type) As Form
        Return WaitFor(Function() [Get](Function() Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType() Is type AndAlso f.Visible)))
    End Function

    Public Function WaitForBox(caption As String) As Form
        Return WaitFor(Function() Application.OpenForms.Cast(Of Form).FirstOrDefault(
                           Function(f) f.GetType().Name = "MessageBoxForm" AndAlso f.Text = caption AndAlso f.Visible))
    End Function

    ''' <summary>Clicks a button of a message box and gives the box's text.</summary>
    Public Shared Function Press(box As Form, button As String) As String
        Dim text = CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
        box.Invoke(Sub() box.Controls.OfType(Of Button).First(Function(b) b.Text = button).PerformClick())
        Return text
    End Function

    Public Function Answer(caption As String, button As String) As String
        Return Press(WaitForBox(caption), button)
    End Function

    Public Sub WaitUntilDone()
        WaitFor(Function() [Get](Function() Main.BtnGo.Enabled AndAlso Not Main.BackgroundWorkerMain.IsBusy), 120)
    End Sub

    Public ReadOnly Property Status As String
        Get
            Return [Get](Function() Main.ToolStripLabel2.Text & " " & Main.LblPercentage.Text)
        End Get
    End Property

    Public Shared ReadOnly Property Connected As Boolean
        Get
            Dim client = CType(GetType(MainForm).GetField("sshClient", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), Renci.SshNet.SshClient)
            Return client IsNot Nothing AndAlso client.IsConnected
        End Get
    End Property

    Public Shared Function WaitFor(Of T)(found As Func(Of T), Optional seconds As Integer = 30) As T
        Dim deadline = DateTime.Now.AddSeconds(seconds)
        Do
            Dim value = found()
            If value IsNot Nothing AndAlso Not value.Equals(False) Then Return value
            If DateTime.Now > deadline Then Throw New TimeoutException("Waited " & seconds & " s in vain")
            Thread.Sleep(100)
        Loop
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The other windows first: on the shared thread they would outlive this start.
        Main.BeginInvoke(Sub()
                             For Each other In Application.OpenForms.Cast(Of Form).Where(Function(f) f IsNot Main).ToArray()
                                 other.Close()
                             Next
                             Main.Close()
                         End Sub)
        Ended.WaitOne(30000)
    End Sub
End Class

''' <summary>Starts the GME-700 stand-in of stubs/gme700 for the tests, a new device due for the update.</summary>
Public NotInheritable Class StandIn
    Implements IDisposable

    Public Shared ReadOnly Folder As String = FindFolder()
    Private ReadOnly Server As Process

    Public Sub New()
        Server = Process.Start(New ProcessStartInfo("/usr/bin/python3", Path.Combine(Folder, "gme700.py")) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        If Server.StandardOutput.ReadLine() Is Nothing Then
            Throw New InvalidOperationException("The stand-in did not start (run as root, port 22 free): " & Server.StandardError.ReadToEnd())
        End If
    End Sub

    Private Shared Function FindFolder() As String
        Dim dir = AppContext.BaseDirectory
        Do Until Directory.Exists(Path.Combine(dir, "stubs", "gme700"))
            dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
        Loop
        Return Path.Combine(dir, "stubs", "gme700")
    End Function

    Public Shared Function Reboots() As Integer
        Dim log = Path.Combine(Folder, "reboots.log")
        Return If(File.Exists(log), File.ReadAllLines(log).Length, 0)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Kill()
        Server.WaitForExit()
    End Sub
End Class

<CollectionDefinition("Program")>
Public Class ProgramCollection
    Implements ICollectionFixture(Of StandIn)
End Class
