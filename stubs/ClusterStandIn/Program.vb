' Stand-in for the HamAlert telnet cluster, which can't be reached here. It speaks the protocol as
' form1 expects it: "login: ", "password: ", a greeting with "this is HamAlert", set/json, echo,
' sh/dx N and sh/dx/N, and it sends every spot it is given (one JSON object per line, from a file
' it watches or from standard input) to each logged-in client.
' Usage: ClusterStandIn.exe --port 7300 --user N0CALL --password secret [--spots spots.txt]
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

''' <summary>
''' Accepts any number of clients on one port, logs each in against the single user and password
''' from the command line, answers a few commands and relays each JSON spot line it is given to all
''' logged-in clients. Unlike the public HamAlert service, it listens only on the loopback address
''' and knows only that one account. It also sends spots as JSON whether or not a client has sent
''' set/json, which here only gets a fixed answer.
''' </summary>
Module Program
    Private ReadOnly clients As New List(Of StreamWriter)
    Private ReadOnly sentSpots As New List(Of String)
    Private user As String = ""
    Private password As String = ""

    Function Main(args As String()) As Integer
        Dim port As Integer = 7300
        Dim spotFile As String = Nothing
        For i As Integer = 0 To args.Length - 2
            Select Case args(i)
                Case "--port" : port = Integer.Parse(args(i + 1))
                Case "--user" : user = args(i + 1)
                Case "--password" : password = args(i + 1)
                Case "--spots" : spotFile = args(i + 1)
            End Select
        Next
        If user = "" OrElse password = "" Then
            Console.Error.WriteLine("usage: ClusterStandIn --port N --user CALL --password PW [--spots FILE]")
            Return 2
        End If

        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine($"cluster stand-in listening on 127.0.0.1:{port}")
        Dim acceptThread As New Thread(Sub()
                                           Do
                                               Dim client As TcpClient = listener.AcceptTcpClient()
                                               Dim t As New Thread(Sub() Serve(client)) With {.IsBackground = True}
                                               t.Start()
                                           Loop
                                       End Sub) With {.IsBackground = True}
        acceptThread.Start()

        If spotFile Is Nothing Then
            Dim line As String = Console.ReadLine()
            Do While line IsNot Nothing
                SendSpot(line)
                line = Console.ReadLine()
            Loop
            Thread.Sleep(Timeout.Infinite)
        Else
            WatchFile(spotFile)
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Sends every line of the file, then each line appended to it later.
    ''' </summary>
    Private Sub WatchFile(path As String)
        Dim position As Long = 0
        Do
            If File.Exists(path) Then
                Using fs As New FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    If fs.Length < position Then position = 0
                    fs.Seek(position, SeekOrigin.Begin)
                    Dim reader As New StreamReader(fs)
                    Dim rest As String = reader.ReadToEnd()
                    Dim complete As Integer = rest.LastIndexOf(vbLf)
                    If complete >= 0 Then
                        For Each line In rest.Substring(0, complete).Split({vbLf}, StringSplitOptions.None)
                            SendSpot(line)
                        Next
                        position += Encoding.UTF8.GetByteCount(rest.Substring(0, complete + 1))
                    End If
                End Using
            End If
            Thread.Sleep(500)
        Loop
    End Sub

    Private Sub SendSpot(line As String)
        line = line.Trim()
        If Not line.StartsWith("{") Then Return
        SyncLock clients
            sentSpots.Add(line)
            For Each w In clients.ToArray()
                Try
                    w.Write(line & vbCrLf)
                Catch ex As IOException
                    clients.Remove(w)
                End Try
            Next
        End SyncLock
        Console.WriteLine("spot sent: " & line)
    End Sub

    Private Sub Serve(client As TcpClient)
        Dim writer As StreamWriter = Nothing
        Try
            Using client
                Dim stream As NetworkStream = client.GetStream()
                Dim reader As New StreamReader(stream, Encoding.ASCII)
                writer = New StreamWriter(stream, Encoding.ASCII) With {.AutoFlush = True}
                writer.Write("login: ")
                Dim loginUser As String = reader.ReadLine()
                writer.Write("password: ")
                Dim loginPassword As String = reader.ReadLine()
                If loginUser Is Nothing OrElse loginPassword Is Nothing OrElse
                   Not String.Equals(loginUser.Trim(), user, StringComparison.OrdinalIgnoreCase) OrElse loginPassword.Trim() <> password Then
                    writer.Write("Login failed: wrong user or password" & vbCrLf)
                    Console.WriteLine("login refused for " & loginUser)
                    Return
                End If
                writer.Write($"Hello {user}, this is HamAlert" & vbCrLf & $"{user} de HamAlert >" & vbCrLf)
                Console.WriteLine("logged in: " & user)
                SyncLock clients
                    clients.Add(writer)
                End SyncLock

                Dim command As String = reader.ReadLine()
                Do While command IsNot Nothing
                    command = command.Trim()
                    Dim lower As String = command.ToLowerInvariant()
                    Dim answer As String
                    If lower = "set/json" Then
                        answer = "Operation successful"
                    ElseIf lower.StartsWith("echo ") Then
                        answer = command.Substring(5)
                    ElseIf lower.StartsWith("sh/dx") Then
                        Dim count As Integer = 10
                        Integer.TryParse(lower.Substring(5).Trim(" "c, "/"c), count)
                        SyncLock clients
                            Dim last = sentSpots.Skip(Math.Max(0, sentSpots.Count - count)).ToList()
                            answer = If(last.Count = 0, "No spots", String.Join(vbCrLf, last))
                        End SyncLock
                    Else
                        answer = "Unknown command"
                    End If
                    SyncLock clients
                        writer.Write(answer & vbCrLf)
                    End SyncLock
                    Console.WriteLine($"{command} -> {answer.Split(ChrW(13))(0)}")
                    command = reader.ReadLine()
                Loop
            End Using
        Catch ex As IOException
        Finally
            SyncLock clients
                clients.Remove(writer)
            End SyncLock
            Console.WriteLine("client gone")
        End Try
    End Sub
End Module
