' Connects the form to the configured spot cluster server and starts a session on it. On the first
' Shown event it applies dark mode, schedules a delayed update check and queues the initial load.
' ConnectAndStartSessionAsync runs one attempt at a time through connectionGate: it resets the
' disconnect flags, cancels any earlier lifetime token, cleans up the old socket and runs the
' login handshake under a timeout. After a successful login the socket and stream are stored in
' shared fields, setup commands are sent, and a listener and heartbeat start on a lifetime token
' together with the new run id. If the attempt fails, a reconnect is scheduled unless
' blockAutomaticReconnect is set.
Imports System.Drawing.Drawing2D
Imports System.Net.Sockets
Imports System.IO
Imports System.Threading
Imports System.IO.Compression
Imports System.Security.Principal
Imports System.Runtime.InteropServices
Imports System.Linq
Imports System.Collections.Concurrent
Imports System.Threading.Tasks
Imports Newtonsoft.Json


Partial Public Class form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The connect path sets Connecting or Reconnecting at the start, Connected after the handshake
    ''' succeeds and Disconnected when it fails.
    ''' </summary>
    Private Enum ManagedConnectionState
        Disconnected
        Connecting
        Connected
        Reconnecting
        Disconnecting
    End Enum

    ''' <summary>
    ''' This is an Async Sub, so the caller cannot await it or see its errors; every exception is
    ''' caught here and logged. The eight-second delay keeps the check out of startup, and the
    ''' closing flag is checked again once the delay ends.
    ''' </summary>
    Private Async Sub StartUpdateCheckAsync()
        Try
            Await Task.Delay(TimeSpan.FromSeconds(8))
            If isApplicationClosing Then Return
            Await checkForUpdatesAsync(inifile)
        Catch ex As Exception
            writeDebug("StartUpdateCheckAsync ex=" & ex.Message, 0, False)
            writeDebug("StartUpdateCheckAsync ex=" & ex.StackTrace, 0, False)
        End Try
    End Sub

    Private Sub form1_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Call DarkModeHelper.UseImmersiveDarkMode(Me.Handle, True)
        ' Dark mode is applied on every Shown event, but the guard makes the startup work below
        ' run only once. The startup sh/dx option is on only when the INI value is exactly "1".
        If startupInitializationStarted Then Exit Sub
        startupInitializationStarted = True
        startupShDxPending = INI_ReadValueFromFile("General", "SendShDxAfterStartup", "", inifile) = "1"

        StartUpdateCheckAsync()

        ' BeginInvoke queues the initial load to run after this handler returns, so the form can
        ' finish showing first.
        BeginInvoke(New Action(Async Sub()
                                   Await StartInitialAppLoadAsync()
                               End Sub))
    End Sub

    Private Async Function ConnectAndStartSessionAsync(reason As String,
                                                      timeoutMs As Integer,
                                                      initialHeartbeatDelaySeconds As Integer,
                                                      Optional externalCancellation As Threading.CancellationToken = Nothing) As Task(Of Boolean)
        ' A second caller waits here until the current attempt ends, so two connects never
        ' overlap. The Finally block releases the gate on every path, including the early returns.
        Await connectionGate.WaitAsync()

        Try
            If isApplicationClosing Then Return False
            ' When a live session already exists, the method reports success without resetting
            ' flags or touching the socket.
            If connected AndAlso ThisStream IsNot Nothing AndAlso TelnetClient IsNot Nothing Then
                writeDebug($"ConnectAndStartSessionAsync skipped, already connected ({reason})", 0, False)
                Return True
            End If

            manualDisconnectRequested = False
            disconnectrequested = False
            connectionexception = False
            blockAutomaticReconnect = False
            ' The match is case-sensitive. A reason such as "timer reconnect" gives Reconnecting,
            ' while "Reconnect" gives Connecting.
            connectionState = If(reason.Contains("reconnect"), ManagedConnectionState.Reconnecting, ManagedConnectionState.Connecting)
            RaiseConnectionStatus(connectionState.ToString())
            TimerReconnect.Stop()
            CancelConnectionLifetime()
            CleanupSocketState()

            ' Each attempt gets a new run id that is passed to the handshake, the listener and the
            ' heartbeat. The loss marker is reset to -1 for the new run.
            Dim runId = Interlocked.Increment(connectionRunId)
            Interlocked.Exchange(connectionLossHandledRunId, -1)

            Dim lifetimeCts As New Threading.CancellationTokenSource()
            ' The linked token cancels the handshake on timeout, on lifetime cancellation or on
            ' external cancellation. A default externalCancellation is an empty token, so only the
            ' other two apply. The timeout covers only the handshake, because this source is
            ' disposed right after it.
            Dim tokenSource As Threading.CancellationTokenSource = Threading.CancellationTokenSource.CreateLinkedTokenSource(lifetimeCts.Token, externalCancellation)
            tokenSource.CancelAfter(timeoutMs)

            Dim TelnetConnected As Boolean
            Try
                TelnetConnected = Await ConnectHandshakeAsync(runId, tokenSource.Token)
            Finally
                tokenSource.Dispose()
            End Try

            If Not TelnetConnected Then
                ' On failure the lifetime source is cancelled and dropped, so
                ' connectionLifetimeCts never holds a token from a failed run.
                lifetimeCts.Cancel()
                lifetimeCts.Dispose()
                connectionState = ManagedConnectionState.Disconnected
                If Not blockAutomaticReconnect Then
                    ScheduleReconnect($"Connect attempt failed ({reason})")
                End If
                Return False
            End If

            ' The stored lifetime token has no timeout, so the listener and heartbeat run until
            ' CancelConnectionLifetime cancels it.
            connectionLifetimeCts = lifetimeCts
            connectionState = ManagedConnectionState.Connected
            lastReceiveUtc = DateTime.UtcNow

            ' These sends use CancellationToken.None, so cancelling the lifetime token does not
            ' cut them off.
            Await SendDataAsync("set/json", True, Threading.CancellationToken.None)
            If startupShDxPending Then
                writeDebug("Startup option enabled: sending sh/dx 100", 0, False)
                Await SendDataAsync("sh/dx 100", True, Threading.CancellationToken.None)
                ' The flag is cleared only after the send, so sh/dx 100 goes out once, on the
                ' first session that gets this far.
                startupShDxPending = False
            End If

            listenerTask = tcpListenerPassive(connectionLifetimeCts.Token, runId)
            heartbeatTask = RunHeartbeatAsync(initialHeartbeatDelaySeconds, connectionLifetimeCts.Token, runId)
            tray.Icon = My.Resources.hamalertgreen
            writeDebug($"ConnectAndStartSessionAsync connected successfully ({reason})", 0, False)

            Return True
        Catch ex As Exception
            writeDebug("ConnectAndStartSessionAsync failed. ex=" & ex.Message, 0, False)
            writeDebug("ConnectAndStartSessionAsync failed. ex=" & ex.StackTrace, 0, False)
            connectionState = ManagedConnectionState.Disconnected
            CleanupSocketState()
            If Not blockAutomaticReconnect Then
                ScheduleReconnect($"Connect exception ({reason})")
            End If

            Return False
        Finally
            connectionGate.Release()
        End Try
    End Function

    ''' <summary>
    ''' Returns False instead of throwing for missing credentials, timeouts and other errors. It
    ''' cleans up its own local socket in every failure case.
    ''' </summary>
    Private Async Function ConnectHandshakeAsync(runId As Integer, ct As Threading.CancellationToken) As Task(Of Boolean)
        Dim connectClient As System.Net.Sockets.TcpClient = Nothing
        Dim stream As System.Net.Sockets.NetworkStream = Nothing

        Try

            writeDebug($"Begin managed connect (run {runId})", 0, False)

            Dim CLUSTER_HOST As String, CLUSTER_PORT As String
            CLUSTER_HOST = INI_ReadValueFromFile("Network", "Host", "", inifile)
            CLUSTER_PORT = INI_ReadValueFromFile("Network", "Port", "", inifile)
            Dim clusterPassword As String = ""
            receivedspot = False

            ' set standard root server in case none is specified
            If CLUSTER_HOST = "" Then CLUSTER_HOST = "hamalert.org"
            If CLUSTER_PORT = "" Then CLUSTER_PORT = "7300"
            RaiseConnectionOutput("Connecting to " & CLUSTER_HOST & ":" & CLUSTER_PORT & " ...", True)
            writeDebug("Connecting to " & CLUSTER_HOST & ":" & CLUSTER_PORT & " ...", 0, False)
            user = INI_ReadValueFromFile("General", "User", "", inifile)
            ' If the password lookup fails, the method returns False without opening the settings
            ' window.
            If Not TryGetClusterPassword(clusterPassword) Then Return False
            writeDebug("user=" & user, 0, False)
            ' With no user or password the settings window is brought to the front, and the caller
            ' then schedules a reconnect unless blockAutomaticReconnect is set.
            If user = "" Or clusterPassword = "" Then
                settings.Show()
                settings.BringToFront()
                settings.TopMost = True
                Return False
            End If
            mycall = user
            Me.Text = windowtitle & " (for " & UCase(mycall) & ")"
            tray.Text = appname & " for " & UCase(user) & vbLf & "Right Click for options"

            connectClient = New TcpClient
            ' These timeouts apply to synchronous socket calls; the async steps below are bounded
            ' by ct instead.
            connectClient.ReceiveTimeout = 2000
            connectClient.SendTimeout = 2000
            ' CInt throws on a port that is not numeric, and the general Catch reports that error
            ' as the connect message.
            Await ConnectTcpClientAsync(connectClient, CLUSTER_HOST, CInt(CLUSTER_PORT), ct)
            stream = connectClient.GetStream()

            ' The steps must follow the server's order: login prompt, user, password prompt,
            ' password, then the welcome text that confirms the login.
            Await WaitForStringAsync(stream, ct, "login:")
            Await WriteLineAsync(stream, user, True, ct)
            Await WaitForStringAsync(stream, ct, "password:")
            Await WriteLineAsync(stream, clusterPassword, False, ct)
            Await WaitForStringAsync(stream, ct, "this is HamAlert")

            ' The shared fields are set only after the welcome text arrives, so a half-finished
            ' connection is never visible to other code.
            TelnetClient = connectClient
            ThisStream = stream
            connected = True
            connectionexception = False
            lastReceiveUtc = DateTime.UtcNow
            writeDebug("We have welcome msg! We are successfully connected!", 0, False)

            RaiseConnectionOutput("Successfully connected!", True)
            RaiseConnectionStatus("Connected")
            Return True

        Catch oce As OperationCanceledException
            writeDebug("ConnectHandshakeAsync canceled", 0, False)
            RaiseConnectionOutput("ERROR: connection timeout", False)
            CleanupLocalConnection(stream, connectClient)
            Return False

        Catch ex As Exception
            writeDebug("error on connect. ex=" & ex.Message, 0, False)
            writeDebug("error on connect. ex=" & ex.StackTrace, 0, False)
            RaiseConnectionOutput("ERROR: " & ex.Message, False)
            CleanupLocalConnection(stream, connectClient)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' The nullable state is passed as True for progress messages and False for errors.
    ''' </summary>
    Public Delegate Sub ConnectionOutputRequestedEventHandler(message As String, state As Boolean?)
    Public Delegate Sub ConnectionStatusChangedEventHandler(status As String)


    ''' <summary>
    ''' Values run clockwise from Left (1) to BottomLeft (8), with None as 0.
    ''' </summary>
    Public Enum ResizeDirection
        None = 0
        Left = 1
        TopLeft = 2
        Top = 3
        TopRight = 4
        Right = 5
        BottomRight = 6
        Bottom = 7
        BottomLeft = 8
    End Enum
End Class
