' Sets up the main window from the INI settings, connects to the cluster server and keeps the
' session alive with an echo-based heartbeat. InitApp lays out the controls, then connects through
' ConnectAndStartSessionAsync when a Telnet restart is flagged. If login fails, it brings the
' window forward. The heartbeat sends a unique token and waits for pendingHeartbeatToken to
' change. connectionRunId links each heartbeat loop to one connection run, so a loop left from an
' earlier run stops on its next check.
Imports System.Data.SqlClient
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Linq
Imports System.Net.Http
Imports System.Threading
Imports System.Net.Sockets
Imports System.Windows

Partial Public Class form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Throws instead of writing when no stream is open, so a caller's catch block handles the
    ''' missing stream.
    ''' </summary>
    Private Async Function SendDataAsync(data As String, log As Boolean, ct As CancellationToken) As Task
        If Me.ThisStream Is Nothing Then
            Throw New InvalidOperationException("No active network stream.")
        End If
        Await Me.WriteLineAsync(Me.ThisStream, data, log, ct)
    End Function

    ''' <summary>
    ''' Runs until cancelled or until the connection it was started for is gone; a missing echo
    ''' reply or a send error is passed to HandleConnectionLoss with this runId.
    ''' </summary>
    Private Async Function RunHeartbeatAsync(initialDelaySeconds As Integer, ct As CancellationToken, runId As Integer) As Task
        Try
            writeDebug("Starting managed heartbeat", 0, False)

            If initialDelaySeconds > 0 Then
                Await Task.Delay(TimeSpan.FromSeconds(initialDelaySeconds), ct)
            End If

            While Not ct.IsCancellationRequested
                ' Rechecked on every pass: a newer run id, a dropped connection or a missing
                ' stream ends the loop quietly, without reporting a loss.
                If ct.IsCancellationRequested OrElse runId <> Me.connectionRunId OrElse Not Me.connected OrElse Me.ThisStream Is Nothing Then Exit While

                ' Run id plus UTC ticks makes each probe distinct, so a late reply to an earlier
                ' probe cannot satisfy this one.
                Dim heartbeatToken = $"hamalert-cluster-heartbeat-{runId}-{DateTime.UtcNow.Ticks}"
                Me.pendingHeartbeatToken = heartbeatToken
                writeDebug("Heartbeat: sending echo probe", 0, False)
                Await Me.SendDataAsync("echo " & heartbeatToken, False, ct)

                ' The wait ends only once pendingHeartbeatToken no longer equals the sent token;
                ' for example, a 30-second timeout with 250 ms polling gives about 120 checks.
                Dim responseDeadline = DateTime.UtcNow.AddSeconds(HeartbeatSilenceTimeoutSeconds)
                While Me.pendingHeartbeatToken = heartbeatToken AndAlso DateTime.UtcNow < responseDeadline
                    Await Task.Delay(250, ct)
                End While

                ' An unchanged token means no reply arrived in time; the throw reaches the general
                ' catch and is treated as a lost connection.
                If Me.pendingHeartbeatToken = heartbeatToken Then
                    Throw New TimeoutException($"No heartbeat response received from HamAlert for {HeartbeatSilenceTimeoutSeconds} seconds.")
                End If

                writeDebug("Heartbeat: echo response received", 0, False)
                Await Task.Delay(TimeSpan.FromSeconds(HeartbeatIntervalSeconds), ct)
            End While
        Catch ex As OperationCanceledException
            ' Cancellation, including cancellation during either Task.Delay, counts as a normal
            ' stop rather than a connection loss.
            writeDebug("Heartbeat canceled", 0, False)
        Catch ex As Exception
            Me.HandleConnectionLoss(runId, "heartbeat", ex)
        End Try
    End Function

    Public Async Function InitApp() As Task
        writeDebug("InitApp() Start", 0, False)
        readINIValues(inifile)

        DarkModeHelper.UseImmersiveDarkMode(Me.Handle, True)

        ' With alerting disabled, the OK button is hidden and the clear-table button takes its
        ' place at the left edge.
        If alertingDisabled = True Then
            btnOK.Visible = False
            btClearTable.Left = 3
        Else
            btnOK.Visible = True
            btClearTable.Left = 99
        End If
        ' The grid height is the form height minus the grid top, the button panel and a 40-pixel
        ' margin; for example, with a 600-pixel form and a 40-pixel panel, 600-30-40-40 gives 490.
        If hideConsole = True Then
            rtOutput.Visible = False
            btnClearConsole.Visible = False
            btnShDX100.Visible = False
            btnSettings.Left = 175
            btnExit.Left = btnSettings.Left + btnSettings.Width + 1
            DataGridView1.Top = 30
            DataGridView1.Height = Me.Height - 30 - btnPanel.Height - 40
        Else
            rtOutput.Visible = True
            DataGridView1.Top = 126
            DataGridView1.Height = Me.Height - 126 - btnPanel.Height - 40
            btnClearConsole.Visible = True
            btnShDX100.Visible = True
            btnSettings.Left = btnShDX100.Left + btnShDX100.Width + 1
            btnExit.Left = btnSettings.Left + btnSettings.Width + 1
        End If
        formatDataGrid()
        LoadColumnOrder()
        ' The flag is cleared before connecting, so a failed connect is not retried by a later
        ' InitApp call unless something sets it again.
        If TelnetRestartNeeded Then
            If fromSetup Then
                ' JUST LOADED -> INI READ -> reconect everything
                CloseAllConnections()
                fromSetup = False
            End If

            TelnetRestartNeeded = False
            writeDebug("InitApp() Start connect to telnet", 0, False)
            ' Nothing is passed as the token, so this connect cannot be cancelled from here; the
            ' window is forced visible only when the call returned False and connected is False.
            Dim connectSuccess = Await ConnectAndStartSessionAsync("InitApp", 5000, HeartbeatInitialDelaySeconds, Nothing)
            If connected Then
                writeDebug("InitApp()  connected=" & connected, 0, False)
                writeDebug("InitApp()  Sending set/json to cluster-server", 0, False)
                tray.Icon = My.Resources.hamalertgreen
                startupfinished = True
            Else
                If Not connectSuccess Then
                    writeOutput("InitApp()  ERROR on login/connect. Please check user/password or connection in the settings!", False)
                    form1visibility = True
                    Me.Visible = True
                    Me.Opacity = 1
                    Me.WindowState = FormWindowState.Normal
                    Me.BringToFront()
                    Me.Activate()
                    tray.Visible = True
                End If
            End If
        End If


        Me.ActiveControl = btnAbout
        ' Dark mode is applied again after the layout changes, at the end of startup.
        DarkModeHelper.UseImmersiveDarkMode(Me.Handle, True)
        writeDebug("InitApp() End", 0, False)
    End Function

    Private Async Sub btnConnect_Click(sender As Object, e As EventArgs) Handles btnConnect.Click
        Try
            writeDebug("Button Connect clicked", 0, False)
            ' State flags are reset and any old client is closed before reconnecting; close errors
            ' are ignored because the client is replaced anyway.
            Me.connected = False
            Me.disconnectrequested = False
            Me.connectionexception = False
            rtOutput.Text = ""
            Try
                If Me.TelnetClient IsNot Nothing Then Me.TelnetClient.Close()
            Catch ex As Exception
            End Try

            Dim connectSuccess = Await Me.ConnectAndStartSessionAsync("manual connect", 5000, HeartbeatInitialDelaySeconds, Nothing)
            If connected Then
                tray.Icon = My.Resources.hamalertgreen
            Else
                ' As in InitApp, the window is surfaced only when the connect call reported
                ' failure and no connection was made.
                If Not connectSuccess Then
                    writeDebug("Error on login/connect. Pls check user/password and connection!", 0, False)
                    writeOutput("ERROR on login/connect. Please check user/password and connection in the settings!", False)
                    form1visibility = True
                    Me.Visible = True
                    Me.Opacity = 1.0
                    Me.WindowState = FormWindowState.Normal
                    Me.BringToFront()
                    Me.Activate()
                End If
            End If
        Catch ex As Exception
            writeDebug("Error on btnConnect ex=" & ex.Message, 0, False)
            writeDebug("Stacktrace=" & ex.StackTrace, 0, False)
            writeOutput("ERROR: connect", False)
        End Try
    End Sub

    ''' <summary>
    ''' Wrapper that forwards the caller's token to the shared connect routine with the same timeout
    ''' and heartbeat delay.
    ''' </summary>
    Private Async Function InitializeTelnetAsync(ct As CancellationToken) As Task
        writeDebug("InitializeTelnetAsync", 0, False)
        Await Me.ConnectAndStartSessionAsync("legacy initialize", 5000, HeartbeatInitialDelaySeconds, ct)
    End Function

    Private Async Function TelnetConnectAsync(ct As CancellationToken) As Task
        writeDebug("TelnetConnectAsync-Task", 0, False)
        Await Me.ConnectAndStartSessionAsync("legacy telnet connect", 5000, HeartbeatInitialDelaySeconds, ct)
    End Function

    ''' <summary>
    ''' Convenience overload that waits for the string on the current ThisStream.
    ''' </summary>
    Private Async Function WaitForStringAsync(ct As CancellationToken, targetString As String) As Task
        Await Me.WaitForStringAsync(Me.ThisStream, ct, targetString)
    End Function

End Class
