' Stand-in for the Asterisk PBX's manager interface (TCP), written from what synoVan sends and
' reads; it is no PBX. It answers Login actions and, for each "<extension> <caller number>" line
' typed on its console, sends every logged-in connection a UserEventsynoVan event.
Imports System.Collections.Generic
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module AmiStandIn
    Private Username As String
    Private Secret As String
    Private ReadOnly LoggedIn As New List(Of NetworkStream)

    Sub Main(ByVal args() As String)
        If args.Length <> 3 Then
            Console.WriteLine("usage: mono AmiStandIn.exe <port> <username> <secret>")
            Environment.Exit(2)
        End If
        Username = args(1)
        Secret = args(2)
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("listening on 127.0.0.1:" & args(0) & "; type ""<extension> <caller number>"" to announce a call")
        Dim acceptThread As New Thread(Sub() AcceptConnections(listener))
        acceptThread.IsBackground = True
        acceptThread.Start()
        Dim line As String = Console.ReadLine()
        While line IsNot Nothing
            Dim parts() As String = line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            If parts.Length = 2 Then
                Announce(parts(0), parts(1))
            Else
                Console.WriteLine("usage: <extension> <caller number>")
            End If
            line = Console.ReadLine()
        End While
    End Sub

    Private Sub AcceptConnections(ByVal listener As TcpListener)
        While True
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim connection As New Thread(Sub() Serve(client))
            connection.IsBackground = True
            connection.Start()
        End While
    End Sub

    ' Reads action blocks: "Name: value" lines, each ended by CRLF, the block by an empty line.
    Private Sub Serve(ByVal client As TcpClient)
        ' Unlike Asterisk, which greets each new connection with an "Asterisk Call Manager/"
        ' banner line, this stub sends nothing until a Login block has been read.
        Dim stream As NetworkStream = client.GetStream()
        Dim reader As New StreamReader(stream, Encoding.ASCII)
        Dim headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Try
            Dim line As String = reader.ReadLine()
            While line IsNot Nothing
                Dim colon As Integer = line.IndexOf(":"c)
                If colon > 0 Then
                    headers(line.Substring(0, colon).Trim()) = line.Substring(colon + 1).Trim()
                ElseIf line.Length = 0 AndAlso headers.Count > 0 Then
                    ' Blocks with any action other than Login get no reply here, whereas Asterisk
                    ' answers every action, and an unknown one with a "Response: Error".
                    If headers.ContainsKey("Action") AndAlso headers("Action").Equals("Login", StringComparison.OrdinalIgnoreCase) Then Login(stream, headers)
                    headers.Clear()
                End If
                line = reader.ReadLine()
            End While
        Catch ex As IOException
        End Try
        SyncLock LoggedIn
            LoggedIn.Remove(stream)
        End SyncLock
        client.Close()
    End Sub

    Private Sub Login(ByVal stream As NetworkStream, ByVal headers As Dictionary(Of String, String))
        Dim user As String = ""
        Dim pass As String = ""
        headers.TryGetValue("Username", user)
        headers.TryGetValue("Secret", pass)
        If user = Username AndAlso pass = Secret Then
            Send(stream, "Response: Success" & vbCrLf & "Message: Authentication accepted" & vbCrLf & vbCrLf)
            SyncLock LoggedIn
                If Not LoggedIn.Contains(stream) Then LoggedIn.Add(stream)
            End SyncLock
            Console.WriteLine("login accepted: " & user)
        Else
            Send(stream, "Response: Error" & vbCrLf & "Message: Authentication failed" & vbCrLf & vbCrLf)
            Console.WriteLine("login refused: " & user)
        End If
    End Sub

    ' The fourth line reads "<key>: <extension>: <caller number>", as synoVan reads it.
    Private Sub Announce(ByVal extension As String, ByVal caller As String)
        Dim block As String = "Event: UserEventsynoVan" & vbCrLf & "Privilege: user,all" & vbCrLf & "UserEvent: synoVan" & vbCrLf &
            "CallerID: " & extension & ": " & caller & vbCrLf & vbCrLf
        SyncLock LoggedIn
            For Each stream As NetworkStream In LoggedIn
                Send(stream, block)
            Next
            Console.WriteLine("event sent to " & LoggedIn.Count & " connection(s): extension " & extension & ", caller " & caller)
        End SyncLock
    End Sub

    ' Each block goes out in one write, so that a reader gets it whole.
    Private Sub Send(ByVal stream As NetworkStream, ByVal text As String)
        Dim bytes() As Byte = Encoding.ASCII.GetBytes(text)
        Try
            stream.Write(bytes, 0, bytes.Length)
        Catch ex As IOException
        Catch ex As ObjectDisposedException
        End Try
    End Sub
End Module
