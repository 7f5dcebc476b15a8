' Shows a caller-ID popup from a TCP event stream. On load it reads connection settings from the
' current user's registry, connects, sends a login block and starts a reader thread that polls the
' stream. Each chunk is raised through the shared onDataArrival event to UpdateStatus on that
' thread, which stores the number in strCID when the event names the configured extension. It then
' marshals Invalidate and comeHere onto the UI thread. comeHere slides the form up on a worker
' thread, and the pause timer or a mouse click slides it back down.
Imports Microsoft.Win32
Imports System.Threading
Imports System.Net.Sockets
Imports System.Drawing.Drawing2D
Imports System.Text
Imports System.Runtime.InteropServices


Public Class frmMain
    ''' <summary>
    ''' One client per form; networkStream is set only after a successful Connect, so after a failed
    ''' connection it stays Nothing and the Try blocks in Send and Read swallow the resulting
    ''' exception.
    ''' </summary>
    Private tcpClient As New System.Net.Sockets.TcpClient()
    Private networkStream As NetworkStream

    Private done As Boolean = False  'False when started
    ''' <summary>
    ''' Written by UpdateStatus on the reader thread and drawn by OnPaint on the UI thread; it
    ''' starts empty, so early paints show only the gradient.
    ''' </summary>
    Private strCID As String = "" 'Get the Cid
    Private Const WM_NCLBUTTONDOWN As Long = &HA1
    Private Const WM_NCLBUTTONUP As Long = &HA0
    ''' <summary>
    ''' Relative to HKEY_CURRENT_USER; Configuration and MakeConnection both read the values Exten,
    ''' Secret, Server and Port from it.
    ''' </summary>
    Public Const KeyName As String = "Software\Evleria\synoVan\Config"
    Public Exten As String = ""
    Public Secret As String = ""
    Public Server As String = ""
    Public Port As String = ""
    Private Delegate Sub onDataArrivalEventHandler(ByVal Data As String, ByVal TotalBytes As Integer)
    ''' <summary>
    ''' Raised from the reader thread, so its handler also runs there and must reach the form
    ''' through Invoke.
    ''' </summary>
    Private Shared Event onDataArrival As onDataArrivalEventHandler
    Private Shared connectDone As New ManualResetEvent(False)
    Private Shared sendDone As New ManualResetEvent(False)
    Private Shared receiveDone As New ManualResetEvent(False)

    ''' <summary>
    ''' STAThread is needed for Windows Forms.
    ''' </summary>
    <STAThread()> Public Shared Sub Main()
        System.Windows.Forms.Application.Run(New frmMain())
    End Sub

    Public Sub New()
        MyBase.New()
        System.Windows.Forms.Application.EnableVisualStyles()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#Region "Paint Events"
    'Paint the form
    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        ' Centring example: with a 300 by 100 form and 120 by 15 text, x = 150 - 60 = 90 and y =
        ' 50 - 7.5 - 5 = 37.5, which the Integer conversion rounds to 38.
        Dim g As Graphics = pe.Graphics

        '************************************
        DrawGradient(g, Color.White, Color.Orange, LinearGradientMode.Vertical)
        '************************************
        Dim b As Brush = Brushes.Gray              'To shade letters
        Dim txt As Brush = Brushes.Black
        ' Created on every paint and disposed at the end; the shared Brushes belong to the system
        ' and are not disposed.
        Dim f As New Font("Arial", 9, FontStyle.Regular)

        ' Measure string
        Dim sizeText As SizeF = g.MeasureString(strCID, f)


        ' Get screen position iis half of screen minus half string width.
        Dim x As Integer = ((Me.Width / 2) - (sizeText.Width / 2))

        ' Get screen position is half screen minus half string height, minus a third more to actually center it more
        Dim y As Integer = ((Me.Height / 2) - (sizeText.Height / 2) - (sizeText.Height / 3))

        '************************************
        g.DrawString(strCID, f, txt, x, y) ' Center text on screen
        '************************************

        f.Dispose()
    End Sub

    'Draw the gradient for the back of the form
    Private Sub DrawGradient(ByVal formGraphics As Graphics, ByVal color1 As Color, ByVal color2 As Color, ByVal mode As LinearGradientMode)
        ' Uses the form's outer Width and Height, and the same rectangle is filled, so the
        ' gradient spans exactly the painted area.
        Dim rect = New RectangleF(0, 0, Width, Height)
        Dim linGrBrush As New LinearGradientBrush(rect, color1, color2, mode)

        formGraphics.FillRectangle(linGrBrush, New RectangleF(0, 0, Width, Height))
        linGrBrush.Dispose()
    End Sub
#End Region

    ''' <summary>
    ''' Configuration runs first because it may block on the modal preferences dialog until settings
    ''' exist. The handler is attached before Login starts the reader thread, so no chunk is raised
    ''' unheard.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Configuration()
        ' User painting with double buffering keeps the many repaints during a slide from
        ' flickering.
        SetStyle(ControlStyles.UserPaint, True)
        SetStyle(ControlStyles.DoubleBuffer, True)
        AddHandler onDataArrival, AddressOf Me.UpdateStatus
        ' The right edge is aligned to the working area, and Top at the working-area height places
        ' the form just below the visible area until SlideUp.
        Me.Left = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - Me.Width
        Me.Top = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height
        Opacity = 1
        Login()
    End Sub

    ''' <summary>
    ''' Each header line ends in CRLF, and the extra CRLF after Secret sends the blank line that
    ''' ends the action block.
    ''' </summary>
    Public Sub Login()
        MakeConnection()            'Connect to Asterisk
        Send("Action: Login" & vbCrLf)                'Send User Info
        Send("Username: " & Exten & vbCrLf)                'Send User Info
        Send("Secret: " & Secret & vbCrLf & vbCrLf)                'Send User Info

        ' The thread is not marked background; the exit handlers use End, which stops the process
        ' anyway.
        Dim nThread As Thread
        nThread = New Thread(AddressOf Me.Read)
        nThread.Name = "Socket Read"
        nThread.Start()
    End Sub

    Public Sub Configuration()
        Exten = (iB_Registry.iBGetRegKey(Registry.CurrentUser, KeyName, "Exten", ""))
        Secret = (iB_Registry.iBGetRegKey(Registry.CurrentUser, KeyName, "Secret", ""))
        Server = (iB_Registry.iBGetRegKey(Registry.CurrentUser, KeyName, "Server", ""))
        Port = (iB_Registry.iBGetRegKey(Registry.CurrentUser, KeyName, "Port", ""))
        ' Or evaluates every operand. An empty value in any of the four keys opens the dialog.
        If Exten.Length = 0 Or Secret.Length = 0 Or Server.Length = 0 Or Port.Length = 0 Then
            Dim prefs As New frmPrefs()
            prefs.ShowDialog()
            prefs.BringToFront()
        End If
    End Sub


    ''' <summary>
    ''' Only the first matching event in a chunk is handled. One whose closing blank line is not in
    ''' the same chunk, or with too few lines or fields, is skipped.
    ''' </summary>
    Private Sub UpdateStatus(ByVal Data As String, ByVal Totalbytes As Integer)
        ' parses data and updates the status control
        Dim Head As String
        Dim eventText As String
        Dim eventLength As Integer
        Dim eventStart As Integer
        Dim arrMsg() As String

        ' Example: if the fourth line of the event is "Name: 200: 5551234" and Exten is "200",
        ' strCID becomes "Phone: 5551234". The leading line feed left by splitting on vbCr is
        ' removed by Trim.
        Head = "Event: UserEventsynoVan"
        eventStart = Data.IndexOf(Head)

        If eventStart > -1 Then
            ' The terminator is searched from the event start, so eventLength is already a length
            ' from eventStart and can be passed straight to the second Substring.
            eventText = Data.Substring(eventStart)
            eventLength = eventText.IndexOf(vbCrLf & vbCrLf)
            If eventLength < 0 Then Exit Sub
            eventText = Data.Substring(eventStart, eventLength)
            arrMsg = eventText.Split(vbCr)
            If arrMsg.Length < 4 Then Exit Sub
            arrMsg = arrMsg(3).Trim.Split(":")
            If arrMsg.Length > 2 AndAlso arrMsg(1).Trim = Exten Then
                strCID = "Phone: " & arrMsg(2).Trim
                ' Invalidate comes first so the repaint shows the new strCID; comeHere then
                ' restarts the timer and the slide.
                Invoke(New MethodInvoker(AddressOf Invalidate))
                Invoke(New MethodInvoker(AddressOf comeHere))
            End If
            eventText = Nothing
            arrMsg = Nothing
        End If
    End Sub

    Private Sub FadeIn()
        Dim X As Decimal = 0
        ' Decimal steps are exact, so X reaches 1: 21 steps of 80 ms, about 1.7 seconds.
        For X = 0 To 1 Step 0.05
            Opacity = X
            System.Threading.Thread.Sleep(80)
            Me.Refresh()
        Next
    End Sub

    Private Sub FadeOut()
        Dim X As Decimal = 0
        ' 51 steps of 100 ms, about 5 seconds, ending at exactly 0.
        For X = 1 To 0 Step -0.02
            Opacity = X
            System.Threading.Thread.Sleep(100)
            Me.Refresh()
        Next
    End Sub

    Private Sub SlideDown()
        'Move down to the bottom of the screen
        Invoke(New MethodInvoker(Sub() TopMost = False))
        Dim Y As Integer
        ' If the form already sits at the working-area height, the loop runs one step, so the
        ' repeating timer ticks cost little.
        For Y = Me.Top To Screen.PrimaryScreen.WorkingArea.Height Step 1
            ' Invoke waits until the delegate has run, so the lambda reads the current iteration's
            ' Y.
            Invoke(New MethodInvoker(Sub() Me.Top = Y))
            System.Threading.Thread.Sleep(3)
            Invoke(New MethodInvoker(AddressOf Invalidate))
        Next

    End Sub

    Private Sub SlideUp()
        ' Starting from below the visible area makes each call restart the slide, even if the form
        ' is already shown.
        Invoke(New MethodInvoker(Sub() Me.Top = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height))
        Invoke(New MethodInvoker(Sub() TopMost = False))
        'Move here from the Bottom of the screen
        Dim Y As Integer
        ' Stops when the bottom edge meets the working-area bottom, moving one pixel per step with
        ' a 3 ms pause.
        For Y = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height To System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - Me.Height Step -1
            Invoke(New MethodInvoker(Sub() Me.Top = Y))
            System.Threading.Thread.Sleep(3)
            Invoke(New MethodInvoker(AddressOf Invalidate))
        Next

        ' TopMost is set only once the form is fully visible.
        Invoke(New MethodInvoker(Sub() TopMost = True))
    End Sub

#Region "Thread calls"
    Private Sub comeHere()
        ' Restarts the 7000 ms countdown to goAway. The timer is never left off, so goAway
        ' repeats on every tick.
        timerPause.Enabled = False
        timerPause.Enabled = True
        Dim cmThread As Thread
        ' The sleeping loop runs off the UI thread, so the message pump stays free to apply and
        ' paint each step.
        cmThread = New Thread(AddressOf Me.SlideUp)
        cmThread.Name = "Slide in"
        Dim fiThread As Thread
        fiThread = New Thread(AddressOf Me.FadeIn)
        fiThread.Name = "Fade in"
        cmThread.Start()
    End Sub

    ''' <summary>
    ''' Called on the UI thread from the timer tick and from a click anywhere on the form.
    ''' </summary>
    Private Sub goAway()
        'Timer pauseTime goes off then move to the bottom of screen
        Dim goThread As Thread
        goThread = New Thread(AddressOf Me.SlideDown)
        goThread.Name = "Slide out"
        Dim foThread As Thread
        foThread = New Thread(AddressOf Me.FadeOut)
        foThread.Name = "Fade out"

        goThread.Start()
    End Sub
#End Region


#Region "Socket Calls"
    ''' <summary>
    ''' ASCII encoding turns any non-ASCII character into '?'. When the stream cannot write or any
    ''' exception occurs, nothing is sent and no error is reported.
    ''' </summary>
    Private Sub Send(ByVal str As String)
        Try
            If networkStream.CanWrite Then
                Dim sendBytes As [Byte]() = Encoding.ASCII.GetBytes(str)
                networkStream.Write(sendBytes, 0, sendBytes.Length)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Read()
        Try

            ' Polls every 10 ms rather than blocking. The loop ends only when the stream stops
            ' being readable or an exception is thrown.
            While networkStream.CanRead

                If networkStream.DataAvailable = True Then
                    Dim bytes(tcpClient.ReceiveBufferSize) As Byte
                    networkStream.Read(bytes, 0, tcpClient.ReceiveBufferSize)
                    Dim strData As String = Encoding.ASCII.GetString(bytes)
                    bytes = Nothing
                    ' UpdateStatus runs synchronously here, so the next read waits until parsing
                    ' and both Invokes finish.
                    RaiseEvent onDataArrival(strData, strData.Length)
                    strData = Nothing
                End If
                System.Threading.Thread.Sleep(10)
            End While

        Catch ex As Exception
        End Try
    End Sub

    Public Sub MakeConnection()
        Try

            ' Reads the registry again, so values saved by the dialog opened in Configuration are
            ' used.
            Exten = (iB_Registry.iBGetRegKey(Registry.CurrentUser, KeyName, "Exten", ""))
            Secret = (iB_Registry.iBGetRegKey(Registry.CurrentUser, KeyName, "Secret", ""))
            Server = (iB_Registry.iBGetRegKey(Registry.CurrentUser, KeyName, "Server", ""))
            Port = (iB_Registry.iBGetRegKey(Registry.CurrentUser, KeyName, "Port", ""))
            ' A non-numeric Port makes CInt throw; like a failed connect, this opens the
            ' preferences window without a modal wait, and Login carries on.
            tcpClient.Connect(Server, CInt(Port))            'Connect to the TCP Server

            networkStream = tcpClient.GetStream()                           ' gets the network stream
        Catch ex As Exception
            Dim prefs As New frmPrefs()
            prefs.Show()
            prefs.BringToFront()
        End Try
    End Sub

    Public Sub Disconnect()
        ' Closing the client also closes the stream it returned, which ends the Read loop.
        tcpClient.Close()
    End Sub
#End Region

#Region "Event Handlers"
    Private Sub mnuQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Dispose()
        End
    End Sub

    Private Sub timerPause_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerPause.Tick
        goAway()
    End Sub

    Private Sub frmMain_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        goAway()
    End Sub

    Private Sub mnuTrayExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTrayExit.Click
        ' Hiding and disposing the tray icon before End keeps a stale icon from staying in the
        ' notification area.
        iconSysTray.Visible = False
        iconSysTray.Dispose()
        Me.Dispose()
        End
    End Sub

    Private Sub mnuPrefs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPrefs.Click
        ' Opened without a modal wait.
        Dim prefs As New frmPrefs()
        prefs.Show()
        prefs.BringToFront()
    End Sub

    Private Sub mnuTrayAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTrayAbout.Click
        ' A new window is created on each click.
        Dim about As New frmAbout()
        about.Show()
        about.BringToFront()
    End Sub
#End Region

End Class
