Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' One test a job, through the program's own forms as frmMain joins them, with a TcpListener on
' 127.0.0.1 as the manager server. Each test deletes the settings key it wrote.
Public Class JobTests
    Implements IDisposable

    ''' <summary>
    ''' Registry value names under frmMain.KeyName, in the order that Save takes its arguments and
    ''' Saved returns its values.
    ''' </summary>
    Private Shared ReadOnly Names() As String = {"Server", "Port", "Exten", "Secret"}

    Public Sub New()
        Control.CheckForIllegalCrossThreadCalls = True ' as under a debugger: a form touched off its thread throws
        ' Starts each test with no saved settings, so a key left by an earlier failed run cannot
        ' make settings look saved; False means no exception when the key is absent.
        Registry.CurrentUser.DeleteSubKeyTree(frmMain.KeyName, False)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Copied to an array first, because disposing a form takes it out of Application.OpenForms
        ' while the loop would still be walking it.
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            f.Dispose()
        Next
        ' The disposed forms' handlers of the shared data event go too.
        GetType(frmMain).GetField("onDataArrivalEvent", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Nothing)
        Registry.CurrentUser.DeleteSubKeyTree(frmMain.KeyName, False)
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub MissingSettingsAreAskedForModallyThenTheLoginIsSent(ByVal threeSaved As Boolean)
        Dim server As TcpListener = StartServer()
        Dim port As String = CType(server.LocalEndpoint, IPEndPoint).Port.ToString()
        ' Saving only three values still leaves the secret missing, so preferences are asked for
        ' in both cases; the port field then shows the saved port, or otherwise the 5038 default
        ' checked below.
        If threeSaved Then Save("127.0.0.1", port, "201", Nothing)
        Dim wasModal As Boolean = False
        Dim portShown As String = ""
        Dim main As New frmMain()
        ' main.Show does not return until the modal preferences form and the notice after it are
        ' closed, so the first action fills in and confirms the form and the second closes the
        ' notice; the Using stops the timer once Show returns.
        Using Answer(Sub(f As Form)
                         Dim prefs As frmPrefs = DirectCast(f, frmPrefs)
                         ' Read before btnOk closes the form.
                         wasModal = prefs.Modal
                         portShown = prefs.txtPort.Text
                         prefs.txtServer.Text = "127.0.0.1"
                         prefs.txtPort.Text = port
                         prefs.txtExten.Text = "201"
                         prefs.txtSecret.Text = "s3cret"
                         prefs.btnOk.PerformClick()
                     End Sub,
                     Sub(notice As Form) notice.Close())
            main.Show()
        End Using
        Assert.True(wasModal)
        Assert.Equal(If(threeSaved, port, "5038"), portShown)
        Assert.Equal({"127.0.0.1", port, "201", "s3cret"}, Saved())
        ' main's login connection already waits in the listener's backlog; the 5000 ms timeout
        ' makes a missing login fail the ReadLine calls instead of hanging the test.
        Using client As TcpClient = server.AcceptTcpClient()
            client.ReceiveTimeout = 5000
            Dim reader As New StreamReader(client.GetStream())
            ' The login block is three header lines and a closing blank line, with the extension
            ' as Username.
            Assert.Equal({"Action: Login", "Username: 201", "Secret: s3cret", ""}, {reader.ReadLine(), reader.ReadLine(), reader.ReadLine(), reader.ReadLine()})
        End Using
        main.Disconnect()
        server.Stop()
    End Sub

    <Fact>
    Public Sub ACallForTheExtensionSlidesThePopupUpAndAClickSlidesItDown()
        Dim server As TcpListener = StartServer()
        Save("127.0.0.1", CType(server.LocalEndpoint, IPEndPoint).Port.ToString(), "201", "s3cret")
        Dim main As New frmMain()
        main.timerPause.Interval = 600000 ' so that only the click slides the popup down here
        main.Show()
        Dim area As System.Drawing.Rectangle = Screen.PrimaryScreen.WorkingArea
        ' Holds once the popup has slid fully up, with its bottom edge at the working area's
        ' height.
        Dim shown As Func(Of Boolean) = Function() main.Top = area.Height - main.Height
        ' strCID is private, so the caller text is read through reflection.
        Dim text As FieldInfo = GetType(frmMain).GetField("strCID", BindingFlags.NonPublic Or BindingFlags.Instance)
        Using client As TcpClient = server.AcceptTcpClient()
            ' The call is for extension 202, not the saved 201, so the popup stays down, strCID
            ' stays empty and Top stays at area.Height.
            Announce(client.GetStream(), "202", "5550000")
            Assert.False(WaitFor(shown, 1000))
            Assert.Equal("", text.GetValue(main))
            Assert.Equal(area.Height, main.Top)

            ' An event whose closing blank line is still to come is skipped, and later calls still show.
            Announce(client.GetStream(), "201", "5559999", "")
            ' The empty fourth argument leaves this block without its closing blank line.
            Assert.False(WaitFor(shown, 500))
            Announce(client.GetStream(), "201", "5551234")
            Assert.True(WaitFor(shown, 5000))
            Assert.Equal("Phone: 5551234", text.GetValue(main))

            ' OnMouseDown is protected, so a left click at (5, 5) is raised through reflection.
            GetType(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(main, {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})
            Assert.True(WaitFor(Function() main.Top = area.Height, 5000))

            ' A call restarts the countdown, so the popup stays up a whole interval after it.
            main.timerPause.Interval = 3000
            ' Only pumps messages for 2000 ms; the condition is never true.
            WaitFor(Function() False, 2000)
            ' The 2000 ms wait before this call and the 1500 ms watch after it add up to more than
            ' the 3000 ms interval, so a countdown that kept running from before the call would
            ' slide the popup down during the watch.
            Announce(client.GetStream(), "201", "5554321")
            Assert.True(WaitFor(shown, 1000))
            ' False here means the popup stayed up for the whole 1500 ms.
            Assert.False(WaitFor(Function() Not shown(), 1500))
        End Using
        main.Disconnect()
        server.Stop()
    End Sub

    <Fact>
    Public Sub ARefusedConnectionOpensPreferencesNotModal()
        Dim server As TcpListener = StartServer()
        Dim port As String = CType(server.LocalEndpoint, IPEndPoint).Port.ToString()
        ' Stopping the listener leaves nothing on the port, so main's connection is refused.
        server.Stop()
        Save("127.0.0.1", port, "201", "s3cret")
        Dim main As New frmMain()
        main.Show()
        ' Single also checks that exactly one preferences form opened; Show returned because that
        ' form is not modal.
        Assert.False(Application.OpenForms.OfType(Of frmPrefs)().Single().Modal)
        main.Disconnect()
    End Sub

    <Fact>
    Public Sub TrayPreferencesShowsTheSavedSettingsAndCancelWritesNothing()
        Save("127.0.0.1", "5039", "201", "s3cret")
        Dim main As New frmMain()
        main.mnuPrefs.PerformClick()
        Dim prefs As frmPrefs = Application.OpenForms.OfType(Of frmPrefs)().Single()
        Assert.Equal({"127.0.0.1", "5039", "201", "s3cret"}, {prefs.txtServer.Text, prefs.txtPort.Text, prefs.txtExten.Text, prefs.txtSecret.Text})
        prefs.txtSecret.Text = "changed"
        prefs.btnCancel.PerformClick()
        ' Cancel disposes the form as well as closing it.
        Assert.True(prefs.IsDisposed)
        ' The edited secret was not written back.
        Assert.Equal({"127.0.0.1", "5039", "201", "s3cret"}, Saved())
    End Sub

    <Fact>
    Public Sub TrayAboutShowsTheVersion()
        Dim main As New frmMain()
        main.mnuTrayAbout.PerformClick()
        Assert.Matches("^Version: [0-9]", Application.OpenForms.OfType(Of frmAbout)().Single().lblVersion.Text)
    End Sub

    <Fact>
    Public Sub RegistryHelpersCreateReadAndDeleteTheKeyTree()
        Dim subKey As String = frmMain.KeyName & "\Beneath"
        ' The constructor deleted the whole tree, so the subkey starts absent.
        Assert.True(Registry.CurrentUser.OpenSubKey(subKey) Is Nothing)
        iBSetRegKey(Registry.CurrentUser, subKey, "Name", "value")
        Assert.Equal("value", iBGetRegKey(Registry.CurrentUser, subKey, "Name"))
        ' A value that does not exist gives back the default passed in.
        Assert.Equal("default", iBGetRegKey(Registry.CurrentUser, subKey, "Missing", "default"))
        ' A write that keeps failing, here for a name longer than the registry takes, is reported once.
        Using Answer(Sub(errorBox As Form) errorBox.Close())
            ' The timer closes the error box so that the call can return, and the failed write
            ' returns False.
            Assert.False(iBSetRegKey(Registry.CurrentUser, subKey, New String("n"c, 300), "value"))
        End Using
        ' Deleting the parent key removes the Beneath subkey with it.
        Assert.True(iBDeleteRegKey(Registry.CurrentUser, frmMain.KeyName))
        Assert.True(Registry.CurrentUser.OpenSubKey(frmMain.KeyName) Is Nothing)
    End Sub

    Private Shared Function StartServer() As TcpListener
        ' Port 0 lets the system pick a free port, which the tests read back from LocalEndpoint.
        Dim server As New TcpListener(IPAddress.Loopback, 0)
        server.Start()
        Return server
    End Function

    ' Saves the settings that are not Nothing, in the order Server, Port, Exten, Secret.
    Private Shared Sub Save(ByVal ParamArray values() As String)
        ' CreateSubKey opens the key if it exists; callers must pass all four values, using
        ' Nothing for any setting to leave out.
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(frmMain.KeyName)
            For i As Integer = 0 To 3
                If values(i) IsNot Nothing Then key.SetValue(Names(i), values(i))
            Next
        End Using
    End Sub

    Private Shared Function Saved() As String()
        ' A setting that is not saved reads as "".
        Return Names.Select(Function(name) iBGetRegKey(Registry.CurrentUser, frmMain.KeyName, name, "")).ToArray()
    End Function

    ''' <summary>
    ''' The default vbCrLf closes the block with a blank line; passing "" leaves the block open.
    ''' </summary>
    Private Shared Sub Announce(ByVal stream As NetworkStream, ByVal exten As String, ByVal number As String, Optional ByVal blankLine As String = vbCrLf)
        Dim bytes() As Byte = Text.Encoding.ASCII.GetBytes("Event: UserEventsynoVan" & vbCrLf & "Privilege: user,all" & vbCrLf &
            "UserEvent: synoVan" & vbCrLf & "CallerID: " & exten & ": " & number & vbCrLf & blankLine)
        stream.Write(bytes, 0, bytes.Length)
    End Sub

    ' Hands each new top form to the next action, found on a UI timer and run from the message loop,
    ' so that the actions run inside the modal loops that the test's own call opens.
    Private Shared Function Answer(ByVal ParamArray actions() As Action(Of Form)) As Timer
        ' answered holds the last form handed out, so a form whose action is still pending or
        ' closing is not handed out a second time.
        Dim answered As Form = Nothing
        Dim count As Integer = 0
        Dim timer As New Timer()
        timer.Interval = 200
        AddHandler timer.Tick, Sub()
                                   ' The last entry of OpenForms is taken as the newest top form.
                                   Dim top As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                                   ' frmMain is skipped, so only the forms opened over it are
                                   ' answered, and each action is used once.
                                   If count < actions.Length AndAlso top IsNot answered AndAlso TypeOf top IsNot frmMain Then
                                       answered = top
                                       count += 1
                                       ' BeginInvoke queues the action on the form's thread, so it
                                       ' runs from the message loop after this Tick returns,
                                       ' inside any modal loop that is open.
                                       top.BeginInvoke(actions(count - 1), top)
                                   End If
                               End Sub
        timer.Start()
        Return timer
    End Function

    ' Lets the forms run until the condition holds or the milliseconds pass.
    Private Shared Function WaitFor(ByVal condition As Func(Of Boolean), ByVal milliseconds As Integer) As Boolean
        Dim deadline As Date = Date.Now.AddMilliseconds(milliseconds)
        ' Application.DoEvents pumps the messages, so the forms' timers and queued calls run on
        ' this thread while it waits.
        While Not condition() AndAlso Date.Now < deadline
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        ' Checked again, so a condition that turns true at the deadline still counts.
        Return condition()
    End Function
End Class
