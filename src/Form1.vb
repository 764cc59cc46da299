' Main window of the cluster client, holding its settings fields, its startup sequence and the
' lifecycle of its TCP connection. Load reads the INI file beside the executable and stops early
' if another instance is running. Otherwise it restores the layout, records the grid's columns,
' loads the QSL user lists in the background, and then shows the window or keeps it hidden
' according to the startup settings. Connection code shares a run counter, a per-run loss marker
' and several suppression flags, so a lost connection is handled once and reconnects are only
' scheduled when nothing forbids them. Messages and status travel through two events that the
' constructor routes to writeOutput and writeDebug.
Imports System.ComponentModel
Imports System.Threading
Imports System.Net.Sockets
Imports Newtonsoft.Json
Imports System.Runtime.InteropServices
Imports System.Threading.Thread 'for delay
Imports System.Net.Http
Imports System.IO.Compression
Imports System.Security.Cryptography

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Raised by RaiseConnectionOutput. The constructor subscribes OnConnectionOutputRequested, so
    ''' connection code reaches writeOutput only through this event.
    ''' </summary>
    Public Event ConnectionOutputRequested As ConnectionOutputRequestedEventHandler
    Public Event ConnectionStatusChanged As ConnectionStatusChangedEventHandler
    ' main variables
    Public form1visibility As Boolean
    Public TelnetClient As TcpClient
    Public ThisStream As NetworkStream
    Public receivedspot As Boolean 'reset after successful spot processing; used to start fresh after connection
    Public hideflash As Boolean = True
    Public spotsConfirmed As Boolean = True
    Public appname as String = "HamAlert Cluster"
    Public connected As Boolean
    'events to to Telnet
    Public disconnectrequested As Boolean = False
    Public windowtitle As String 'gets set in Load with name and versionnumber
    Public alertingDisabled As Boolean
    Public hideConsole As Boolean
    Public fontsize As Short
    Public timesort As String
    Public DisableFreqCheck As Boolean
    Public TelnetRestartNeeded As Boolean = True
    Public fromSetup As Boolean = False
    Public currdir As String
    Public Shared QslUsers As QslUserSources
    Public user As String
    Public qrzuser As String
    Public qrzpw As String
    Public qrzignore As Boolean
    Public qrzpwDecrypted As String
    Public mycall As String
    Public DisTrayNot As Boolean
    Public UseWinNot As Boolean
    Public flashactive As Boolean
    Public flashingDisabled As Boolean
    Public NewBGColor As Color
    Public newFGColor As Color
    Public startupfinished As Boolean
    Public connectionexception As Boolean
    Public debug As Boolean = False
    Public bring2front As String
    Public debugconsole As Boolean = False
    Public inifile As String
    Public NotificationOnTop As Boolean = False 'Should Notification popup on top?
    Public MinimizeOnClose As Boolean
    Public startMinimized As Boolean
    Public ShowTaskbar As Boolean
    Public useutc As Boolean
    Public allowclose As Boolean
    Public PurgeSpotsAfterHours As Integer
    ''' <summary>
    ''' Load fills this with every visible column plus the optional columns that are hidden by
    ''' default.
    ''' </summary>
    Public VisibleColumnNames As List(Of String) = New List(Of String) 'can be emptied if new dataview was saved
    'new try for multithreading
    Private ReadOnly connectionGate As New SemaphoreSlim(1, 1)
    ''' <summary>
    ''' Heartbeat timing in seconds. The 90-second silence limit spans three 30-second intervals.
    ''' </summary>
    Private Const HeartbeatInitialDelaySeconds As Integer = 15
    Private Const HeartbeatIntervalSeconds As Integer = 30
    Private Const HeartbeatSilenceTimeoutSeconds As Integer = 90
    ''' <summary>
    ''' CancelConnectionLifetime cancels and disposes it, then sets it to Nothing.
    ''' </summary>
    Private connectionLifetimeCts As CancellationTokenSource
    Private listenerTask As Task = Task.CompletedTask
    Private heartbeatTask As Task = Task.CompletedTask
    Private connectionState As ManagedConnectionState = ManagedConnectionState.Disconnected
    ''' <summary>
    ''' PrepareForShutdown increments this atomically. HandleConnectionLoss drops any report that
    ''' carries an older value as stale.
    ''' </summary>
    Private connectionRunId As Integer
    Private lastReceiveUtc As Date = Date.MinValue
    Private pendingHeartbeatToken As String
    ''' <summary>
    ''' -1 means no loss has been claimed. HandleConnectionLoss stores a run id here only while the
    ''' field is still -1.
    ''' </summary>
    Private connectionLossHandledRunId As Integer = -1
    Private startupShDxPending As Boolean
    ''' <summary>
    ''' Ticks every 60000 ms, which is one minute. PrepareForShutdown stops it.
    ''' </summary>
    Private WithEvents spotPurgeTimer As New System.Windows.Forms.Timer With {.Interval = 60000}

    Private isApplicationClosing As Boolean
    Private manualDisconnectRequested As Boolean
    Private clusterPasswordDecryptErrorShown As Boolean
    ''' <summary>
    ''' Set when decrypting the stored cluster password fails. ScheduleReconnect then does nothing
    ''' until ResetConnectionIssueFlags clears it.
    ''' </summary>
    Private blockAutomaticReconnect As Boolean
    Private startupInitializationStarted As Boolean
    Private qrzPasswordDecryptErrorShown As Boolean
    'Maus on Form welches kein Taskbar Eintrag hat und Borderstyle none ist, bewegbar machen PINVOKE
    Public Const WM_NCLBUTTONDOWN As Integer = &HA1
    Public Const HT_CAPTION As Integer = &H2

    'ende Maus on Form welches kein Taskbar Eintrag hat und Borderstyle none ist, bewegbar machen PINVOKE


    Private Const HTBORDER As Integer = 18
    Private Const HTBOTTOM As Integer = 15
    Private Const HTBOTTOMLEFT As Integer = 16
    Private Const HTBOTTOMRIGHT As Integer = 17
    Private Const HTCAPTION As Integer = 2
    Private Const HTLEFT As Integer = 10
    Private Const HTRIGHT As Integer = 11
    Private Const HTTOP As Integer = 12
    Private Const HTTOPLEFT As Integer = 13
    Private Const HTTOPRIGHT As Integer = 14

    'Option: Make window border bigger for resizing on all sides
    Private _resizeDir As ResizeDirection = ResizeDirection.None
    ''' <summary>
    ''' Width of the resize zone in pixels along each side.
    ''' </summary>
    Private Const BorderWidth As Integer = 6 ' Größe der Resize-Zone in Pixeln

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents tray As NotifyIcon
    Friend WithEvents btnAbout As Button
    Friend WithEvents rtOutput As RichTextBox
    Friend WithEvents TimerReconnect As System.Windows.Forms.Timer
    Friend WithEvents pbDonate As PictureBox
    Friend WithEvents LblCallsign As Label
    Friend WithEvents btnExit As Button
    Friend WithEvents Callsign As DataGridViewTextBoxColumn
    Friend WithEvents Country As DataGridViewTextBoxColumn
    Friend WithEvents Continent As DataGridViewTextBoxColumn
    Friend WithEvents Spotter As DataGridViewTextBoxColumn
    Friend WithEvents Freq As DataGridViewTextBoxColumn
    Friend WithEvents neu As DataGridViewTextBoxColumn
    Friend WithEvents Band As DataGridViewTextBoxColumn
    Friend WithEvents mode As DataGridViewTextBoxColumn
    Friend WithEvents Time As DataGridViewTextBoxColumn
    Friend WithEvents Source As DataGridViewTextBoxColumn
    Friend WithEvents comment As DataGridViewTextBoxColumn
    Friend WithEvents qrz As DataGridViewLinkColumn
    Friend WithEvents qrzclick As DataGridViewTextBoxColumn
    Friend WithEvents summitref As DataGridViewTextBoxColumn
    Friend WithEvents summitname As DataGridViewTextBoxColumn
    Friend WithEvents summitheight As DataGridViewTextBoxColumn
    Friend WithEvents summitpoints As DataGridViewTextBoxColumn
    Friend WithEvents parkref As DataGridViewTextBoxColumn
    Friend WithEvents parkname As DataGridViewTextBoxColumn
    Friend WithEvents parkdivision As DataGridViewTextBoxColumn
    Friend WithEvents spotstate As DataGridViewTextBoxColumn
    Friend WithEvents iotaref As DataGridViewTextBoxColumn
    Friend WithEvents iotaname As DataGridViewTextBoxColumn
    Friend WithEvents triggercomment As DataGridViewTextBoxColumn
    Friend WithEvents QSL As DataGridViewTextBoxColumn
    Friend WithEvents SNR As DataGridViewTextBoxColumn
    Friend WithEvents WPM As DataGridViewTextBoxColumn

    ''' <summary>
    ''' Load counts these five columns as visible even when they start hidden. Any other name,
    ''' including Nothing, returns False.
    ''' </summary>
    Public Function IsDefaultHiddenOptionalColumn(columnName As String) As Boolean
        Return columnName = "spotstate" OrElse columnName = "iotaref" OrElse columnName = "iotaname" OrElse columnName = "triggercomment" OrElse columnName = "parkdivision"
    End Function

    ''' <summary>
    ''' The form starts transparent, hidden and out of the taskbar before InitializeComponent runs.
    ''' Load later decides whether it appears at all.
    ''' </summary>
    Public Sub New()
        Opacity = 0
        ShowInTaskbar = False
        Visible = False
        InitializeComponent()
        AddHandler ConnectionOutputRequested, AddressOf OnConnectionOutputRequested
        AddHandler ConnectionStatusChanged, AddressOf OnConnectionStatusChanged
    End Sub

    Public Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        EnableDoubleBufferingForAllControls(Me)

        ' Reading Handle creates the window handle if it does not exist yet, which the dark title
        ' bar call below needs.
        Dim Fensterhandle As IntPtr = Handle
        currdir = Application.StartupPath()
        ' Gives a path of the form "<startup folder>\HamAlert Cluster.ini".
        inifile = currdir & "\" & appname & ".ini"

        checkINIExists(inifile)
        ' Only the exact value "1" turns debug on. A missing key yields "" and leaves it off.
        If INI_ReadValueFromFile("General", "Debug", "", inifile) = "1" Then
            debug = True
        Else
            debug = False
        End If
        writeDebug("Load() Software: " & Application.ProductName & " Version: " & Application.ProductVersion, 0, False)

        ' When another instance is found, Load ends here. The form keeps its hidden constructor
        ' state and no tray icon is shown.
        If checkRunningInstance() Then Exit Sub

        checkDLL()

        windowtitle = "HamAlert Cluster Client by ZENRIDOR - V" & Application.ProductVersion
        Me.Text = windowtitle
        INI_WriteValueToFile("General", "Version", Application.ProductVersion, inifile)

        'Restore screensize and position
        writeDebug("Load() Restoring size and location", 0, False)
        RestorePosition(Me, "HamAlert Cluster") 'restore previous screensize postions
        ' Cleared before rebuilding so the list never carries stale or duplicate names.
        VisibleColumnNames.Clear()
        For Each col As DataGridViewColumn In DataGridView1.Columns
            If col.Visible OrElse IsDefaultHiddenOptionalColumn(col.Name) Then
                VisibleColumnNames.Add(col.Name)
            End If
        Next
        DarkModeHelper.UseImmersiveDarkMode(Fensterhandle, True) 'force the DarkBar on the our main window

        'load lotw, eqsl and club logbook clubbers in Thread:
        writeDebug("Form1: Load() Loading lotw/eqsl/clublog info async", 0, False)
        ' The instance is Shared, so it is created once and reused by later form instances.
        If QslUsers Is Nothing Then
            QslUsers = New QslUserSources()
        End If

        ' This task is not awaited, so Load keeps going while the lists load.
        ' getRecentClubannouncements runs only after LoadAsync completes.
        Task.Run(Async Function()
                     Await QslUsers.LoadAsync()
                     getRecentClubannouncements()
                 End Function)

        ' Each setting is True only when its INI value is exactly "1".
        startMinimized = (INI_ReadValueFromFile("General", "StartMinimized", "", inifile) = "1")
        ShowTaskbar = (INI_ReadValueFromFile("General", "ShowInTaskbar", "", inifile) = "1")
        ApplyTaskbarVisibility()

        ' There are three outcomes. When not starting minimized, the window is shown normally.
        ' When starting minimized with a taskbar entry, it is shown and then minimized. When
        ' starting minimized without a taskbar entry, it stays invisible and only the tray icon
        ' remains.
        If Not startMinimized Then
            writeDebug("Load() startminimized=false", 0, False)
            Opacity = 1
            Visible = True ' Escape Minimize
            DarkModeHelper.UseImmersiveDarkMode(Me.Handle, True) 'force the DarkBar on the our main window
            Show()
        Else
            writeDebug("Load() startminimized=true", 0, False)
            If ShowTaskbar Then
                Opacity = 1
                Visible = True ' Escape Minimize
                Show()
                WindowState = FormWindowState.Minimized
            End If
        End If
        ' The tray icon is shown in every case, so a hidden window can still be reached.
        tray.Visible = True

        If startMinimized Then
            tray.BalloonTipIcon = ToolTipIcon.Info
            tray.BalloonTipTitle = "HamAlert Cluster is running"
            tray.BalloonTipText = "HamAlert Cluster started minimized and is running in the notification area. Click the tray icon to open the main window."
            ' Asks Windows to show the balloon for 5000 ms.
            tray.ShowBalloonTip(5000)
            writeDebug("Load() displayed start-minimized notification", 0, False)
        End If

        writeDebug("Load() Finished", 0, False)

    End Sub

    ''' <summary>
    ''' The taskbar entry is hidden only when starting minimized with ShowInTaskbar off. For
    ''' example, StartMinimized=1 and ShowInTaskbar=0 give False, while StartMinimized=0 always
    ''' gives True.
    ''' </summary>
    Public Sub ApplyTaskbarVisibility()
        ShowInTaskbar = ShowTaskbar OrElse Not startMinimized
    End Sub

    ''' <summary>
    ''' For prereleases, append ' - PRERELEASE' to the window title
    ''' </summary>
    Public Sub MarkAsPrerelease()
        ' Calls from other threads are queued back onto the UI thread, which owns the title.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Action(AddressOf MarkAsPrerelease))
            Return
        End If

        ' The suffix check means repeated calls add " - PRERELEASE" only once.
        If Not windowtitle.EndsWith(" - PRERELEASE", StringComparison.Ordinal) Then
            windowtitle &= " - PRERELEASE"
        End If

        ' With mycall set to "ab1cd", the title becomes the window title followed by " (for
        ' AB1CD)".
        If String.IsNullOrWhiteSpace(mycall) Then
            Me.Text = windowtitle
        Else
            Me.Text = windowtitle & " (for " & UCase(mycall) & ")"
        End If
    End Sub

    ''' <summary>
    ''' Mirrors Load: with a taskbar entry the window is minimized, otherwise it is hidden and left
    ''' to the tray icon.
    ''' </summary>
    Private Sub HideOrMinimizeMainWindow()
        form1visibility = False
        If ShowTaskbar Then
            ShowInTaskbar = True
            Opacity = 1
            Visible = True
            WindowState = FormWindowState.Minimized
        Else
            Visible = False
            Opacity = 100
        End If
    End Sub

    ''' <summary>
    ''' TimerReconnect is stopped before Disconnect so no further reconnect tick arrives during the
    ''' teardown.
    ''' </summary>
    Public Sub CloseAllConnections()
        writeDebug("ReStart: CloseAllconnections", 0, False)
        TimerReconnect.Stop()
        Disconnect()
        writeDebug("ReStart: CloseAllconnections finished", 0, False)
    End Sub

    ''' <summary>
    ''' Clears the once-only error-message flags and the reconnect block, so the next attempt can
    ''' retry and report failures again.
    ''' </summary>
    Public Sub ResetConnectionIssueFlags()
        clusterPasswordDecryptErrorShown = False
        blockAutomaticReconnect = False
        qrzPasswordDecryptErrorShown = False
    End Sub

    ''' <summary>
    ''' RaiseEvent runs its handlers synchronously on the calling thread.
    ''' </summary>
    Private Sub RaiseConnectionOutput(message As String, state As Boolean?)
        RaiseEvent ConnectionOutputRequested(message, state)
    End Sub

    Private Sub RaiseConnectionStatus(status As String)
        RaiseEvent ConnectionStatusChanged(status)
    End Sub

    Private Sub OnConnectionOutputRequested(message As String, state As Boolean?)
        writeOutput(message, state)
    End Sub

    Private Sub OnConnectionStatusChanged(status As String)
        writeDebug("Connection status changed: " & status, 0, False)
    End Sub

    ''' <summary>
    ''' The flags are set first so that ScheduleReconnect and HandleConnectionLoss ignore anything
    ''' raised during teardown. Incrementing connectionRunId then makes any loss report already in
    ''' flight stale, before the timers, token and sockets are shut down.
    ''' </summary>
    Private Sub PrepareForShutdown()
        isApplicationClosing = True
        manualDisconnectRequested = True
        allowclose = True
        Interlocked.Increment(connectionRunId)
        TimerReconnect.Stop()
        spotPurgeTimer.Stop()
        CancelConnectionLifetime()
        CleanupSocketState()
        tray.Visible = False
    End Sub

    ''' <summary>
    ''' Cancel is wrapped because callbacks registered on the token may throw. Setting the field to
    ''' Nothing makes a second call do nothing.
    ''' </summary>
    Private Sub CancelConnectionLifetime()
        If connectionLifetimeCts IsNot Nothing Then
            Try
                connectionLifetimeCts.Cancel()
            Catch
            End Try
            connectionLifetimeCts.Dispose()
            connectionLifetimeCts = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Each close has its own Try, so a failure closing the stream still lets the client close. The
    ''' fields are always cleared and connected always becomes False.
    ''' </summary>
    Private Sub CleanupSocketState()
        Try
            If ThisStream IsNot Nothing Then ThisStream.Close()
        Catch
        End Try

        Try
            If TelnetClient IsNot Nothing Then TelnetClient.Close()
        Catch
        End Try

        ThisStream = Nothing
        TelnetClient = Nothing
        connected = False
    End Sub

    ''' <summary>
    ''' Any of the four flags blocks reconnecting. Otherwise the state becomes Reconnecting, and a
    ''' timer that is already running is left as it is instead of being restarted.
    ''' </summary>
    Private Sub ScheduleReconnect(reason As String)
        If isApplicationClosing OrElse manualDisconnectRequested OrElse disconnectrequested OrElse blockAutomaticReconnect Then
            writeDebug($"ScheduleReconnect skipped ({reason})", 0, False)
            Return
        End If

        connectionState = ManagedConnectionState.Reconnecting
        RaiseConnectionStatus(connectionState.ToString())
        writeDebug($"ScheduleReconnect: {reason}", 0, False)
        If Not TimerReconnect.Enabled Then
            TimerReconnect.Start()
        End If
    End Sub

    ''' <summary>
    ''' Three guards apply in order. First, a report from an older run is dropped: if run 4 is
    ''' current, a late failure from run 3 is ignored. Second, reports during shutdown or a manual
    ''' disconnect are dropped. Third, only the first report for a run gets past the
    ''' CompareExchange.
    ''' </summary>
    Private Sub HandleConnectionLoss(runId As Integer, source As String, ex As Exception)
        If runId <> connectionRunId Then
            writeDebug($"HandleConnectionLoss ignored for stale run {runId} ({source})", 0, False)
            Return
        End If

        If manualDisconnectRequested OrElse disconnectrequested OrElse isApplicationClosing Then
            writeDebug($"HandleConnectionLoss ignored because shutdown/manual disconnect is active ({source})", 0, False)
            Return
        End If

        If Interlocked.CompareExchange(connectionLossHandledRunId, runId, -1) <> -1 Then
            writeDebug($"HandleConnectionLoss ignored because run {runId} is already being handled ({source})", 0, False)
            Return
        End If

        writeDebug($"Connection lost in {source}. ex={ex.Message}", 0, False)
        writeDebug($"Connection lost in {source}. stack={ex.StackTrace}", 0, False)
        RaiseConnectionOutput("ERROR in connection: " & ex.Message, False)

        ' Tears down the run before rescheduling, so the reconnect starts from a null stream and
        ' client.
        CancelConnectionLifetime()
        CleanupSocketState()
        connectionexception = True
        RaiseConnectionStatus("ConnectionLost")
        ' Restores and activates the window so the error written above is seen, even if the window
        ' was hidden in the tray.
        form1visibility = True
        Visible = True
        Opacity = 1
        WindowState = FormWindowState.Normal
        BringToFront()
        Activate()
        tray.Visible = True
        ScheduleReconnect($"connection lost in {source}")
    End Sub

    ''' <summary>
    ''' Returns the password through pw. Unless IsPWEncrypted is exactly "1", the stored value is
    ''' used as it is. On a failed decryption, pw becomes "", automatic reconnects are blocked, and
    ''' the message box appears only once until a later success or ResetConnectionIssueFlags.
    ''' </summary>
    Private Function TryGetClusterPassword(ByRef pw As String) As Boolean
        Dim storedPw As String = INI_ReadValueFromFile("General", "PW", "", inifile)
        If INI_ReadValueFromFile("General", "IsPWEncrypted", "", inifile) <> "1" Then
            pw = storedPw
            clusterPasswordDecryptErrorShown = False
            Return True
        End If

        pw = Encryptor.Decrypt(storedPw, "ENCRYPTION_KEY_PLACEHOLDER")
        ' Decrypt signals failure through its returned text. InStr finds "EXCEPTION: " anywhere in
        ' that text, so this is treated as an error rather than as a password.
        If InStr(pw, "EXCEPTION: ") > 0 Then
            writeDebug(pw, 0, False)
            RaiseConnectionOutput(pw, False)
            pw = ""
            blockAutomaticReconnect = True
            ' The splash screen is hidden so it does not cover the message box.
            My.Forms.SplashScreen1.Visible = False
            If Not clusterPasswordDecryptErrorShown Then
                clusterPasswordDecryptErrorShown = True
                MsgBox("Error on decrypting the stored password! Maybe wrong/other windows account? Pls. check settings.")
            End If
            Return False
        End If

        clusterPasswordDecryptErrorShown = False
        Return True
    End Function

    ''' <summary>
    ''' Runs once the QSL user lists have loaded. Nothing in the program says where club
    ''' announcements come from or where they would be shown, so there is nothing to fetch yet:
    ''' this only lets the load task finish.
    ''' </summary>
    Private Sub getRecentClubannouncements()
        writeDebug("getRecentClubannouncements: no announcement source")
    End Sub

End Class
