' Runs the main window's user actions: the button, tray-icon and grid handlers, window geometry
' persistence, a borderless drag-and-resize scheme, and small helpers for settings, the stored
' password and connection cleanup. Spot rows in DataGridView1 carry "1" in column 5 while
' unconfirmed. confirmOK clears that mark and repaints the grid, and the clear-table, disconnect
' and sh/dx paths call it before changing the grid. SavePosition writes geometry to the INI file
' under a "Geometry-" section per form when the form closes, and RestorePosition reads it back.
' For resizing, MouseMove picks a ResizeDirection from the pointer position, the resizeDir setter
' updates the cursor, and MouseDown hands that direction to Windows as a non-client hit-test so
' the system performs the drag.
Option Explicit On
Imports System.Diagnostics
Imports System.IO
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Threading

Partial Public Class form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Dekrypts the QRZ password that is stored in the INI file.
    ''' </summary>
    ''' <param name="pw">Will contain the decrypted password, or empty string on fail</param>
    ''' <returns>Returns false on decrypt error, else true</returns>
    Private Function TryGetQrzPassword(ByRef pw As String, showMessage As Boolean) As Boolean
        ' An empty or whitespace-only INI value means no password was stored, which counts as
        ' success with an empty pw rather than a failure.
        Dim encryptedPw As String = helper.INI_ReadValueFromFile("QRZ", "pw", "", inifile)
        If String.IsNullOrWhiteSpace(encryptedPw) Then
            pw = ""
            ' Resetting the flag here and on a successful decrypt means the error box appears
            ' again only after a later decrypt fails anew.
            qrzPasswordDecryptErrorShown = False
            Return True ' password not set, user did not choose to store password
        Else
            pw = Encryptor.Decrypt(encryptedPw, "ENCRYPTION_KEY_PLACEHOLDER")
            ' Encryptor.Decrypt signals failure through the returned text, not by throwing, so the
            ' text is checked for the "EXCEPTION: " marker.
            If InStr(pw, "EXCEPTION: ") > 0 Then
                ' The marked error text goes to the debug log before pw is blanked, so callers
                ' never receive the error text as a password.
                helper.writeDebug(pw)
                pw = ""
                qrzignore = False
                ' qrzPasswordDecryptErrorShown limits the message box to one per run of
                ' consecutive failures, even when the caller asks for a message each time.
                If (showMessage AndAlso Not qrzPasswordDecryptErrorShown) Then
                    qrzPasswordDecryptErrorShown = True
                    MsgBox("Error on decrypting the stored QRZ password! Please check settings.")
                End If
                Return False
            Else
                qrzPasswordDecryptErrorShown = False
                Return True
            End If
        End If

    End Function

    ''' <summary>
    ''' Each Close is wrapped in its own Try, so a failure closing the stream still lets the client
    ''' close. The null-conditional calls skip a Nothing stream or client, and connected is cleared
    ''' in every case.
    ''' </summary>
    Private Sub CleanupLocalConnection(stream As NetworkStream, client As TcpClient)
        Try
            stream?.Close()
        Catch
        End Try

        Try
            client?.Close()
        Catch
        End Try

        connected = False
    End Sub

    ''' <summary>
    ''' Copies settings from the VB registry store read by GetSetting into the INI file, after first
    ''' stamping the current product version. Keys that are missing in the registry are written as
    ''' empty strings.
    ''' </summary>
    Private Sub migrateSettings()
        Try
            helper.INI_WriteValueToFile("General", "Version", Application.ProductVersion, inifile)
            'General
            Dim uuser = GetSetting(appname, "General", "User", "")
            Dim upw = GetSetting(appname, "General", "PW", "")
            'Netzwerk
            Dim uhost = GetSetting(appname, "Network", "Host", "")
            Dim uport = GetSetting(appname, "Network", "Port", "")
            'Misc
            Dim udebug = GetSetting(appname, "General", "Debug", "")
            Dim ubtf = GetSetting(appname, "General", "BringToFront", "")
            Dim usm = GetSetting(appname, "General", "StartMinimized", "")
            'write into file
            helper.INI_WriteValueToFile("General", "User", uuser, inifile)
            helper.INI_WriteValueToFile("General", "PW", upw, inifile)
            helper.INI_WriteValueToFile("General", "Debug", udebug, inifile)
            helper.INI_WriteValueToFile("General", "BringToFront", ubtf, inifile)
            helper.INI_WriteValueToFile("General", "StartMinimized", usm, inifile)
            ' If either the host or the port is empty, both are replaced by the default pair, so a
            ' half-set host and port is never written.
            If uhost = "" Or uport = "" Then
                helper.INI_WriteValueToFile("Network", "Host", "hamalert.org", inifile)
                helper.INI_WriteValueToFile("Network", "Port", "7300", inifile)
            Else
                helper.INI_WriteValueToFile("Network", "Host", uhost, inifile)
                helper.INI_WriteValueToFile("Network", "Port", uport, inifile)
            End If

        Catch ex As System.Exception
            helper.writeDebug("error migrate settings. ex=" & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Blocks the calling thread until SendDataAsync finishes, with no cancellation.
    ''' GetAwaiter().GetResult() rethrows the task's own exception instead of wrapping it in an
    ''' AggregateException.
    ''' </summary>
    Private Sub SendData(data As String, log As Boolean)
        SendDataAsync(data, log, CancellationToken.None).GetAwaiter().GetResult()
    End Sub

    ''' <summary>
    ''' Only writes a debug line; the listener is started elsewhere by ConnectAndStartSessionAsync.
    ''' </summary>
    Sub startListener()
        helper.writeDebug("startListener() is managed automatically by ConnectAndStartSessionAsync")
    End Sub

    Private Sub btnDisconnect_Click(sender As Object, e As EventArgs) Handles btnDisconnect.Click
        helper.writeDebug("button disconnect clicked")
        Disconnect()
    End Sub

    ''' <summary>
    ''' Pending spots are confirmed first so the tray and notification are reset before the grid is
    ''' emptied below.
    ''' </summary>
    Sub Disconnect()
        confirmOK()
        connectionState = ManagedConnectionState.Disconnecting
        ' Both disconnect flags are set and the reconnect timer stopped before teardown, so the
        ' manual disconnect is on record before the connection is torn down.
        manualDisconnectRequested = True
        disconnectrequested = True
        connectionexception = False
        TimerReconnect.Stop()
        ' The atomic increment makes connectionRunId differ from any value read before this call.
        Interlocked.Increment(connectionRunId)

        CancelConnectionLifetime()
        CleanupSocketState()

        ' The UI updates sit in a Try so that a failure there still reaches the Finally, which
        ' always ends in the Disconnected state and raises that status.
        Try
            rtOutput.Text = ""
            DataGridView1.Rows.Clear()

            btnOK.Text = "OK"
            helper.writeOutput("Disconnected", False)
            helper.writeDebug("Disconnected")

            RaiseConnectionStatus("Disconnected")
            tray.Icon = My.Resources.hamalertoffline

        Catch ex As System.Exception
            helper.writeDebug("ERROR: btndisconnect ex=" & ex.Message)
            helper.writeDebug("ERROR: btndisconnect ex=" & ex.StackTrace)
            btnOK.Text = "OK"
            helper.writeOutput("Disconnected", False)
        Finally
            connected = False
            connectionState = ManagedConnectionState.Disconnected
            RaiseConnectionStatus(connectionState.ToString())
        End Try
    End Sub


    Private Sub startwebserver()
    End Sub

    ' https://stackoverflow.com/questions/36417750/vb-net-error-handling-form-settings
    '
    ' Purpose   : Sets the Left, Top, Width and Height properties for a form
    '
    ' Inputs    : frm       - The form to save (Typically just pass <<Me>>)
    '             app_name  - The application name. Use this for each of your
    '                         applications.
    '
    ' Outputs   : None.
    '
    Public Sub RestorePosition(frm As Form, app_name As String)
        ' The section name includes the form's name, so each form keeps its own geometry in the
        ' shared INI file.
        Dim sect As String = "Geometry-" & frm.Name
        ' Define the default values.
        With frm.RestoreBounds
            ' The current RestoreBounds values serve as defaults for missing keys and as fallbacks
            ' when a stored value is not a whole number.
            Dim default_x As String = CStr(.Left)
            Dim default_y As String = CStr(.Top)
            Dim default_wid As String = CStr(.Width)
            Dim default_hgt As String = CStr(.Height)

            Dim x As Integer
            If Not Integer.TryParse(helper.INI_ReadValueFromFile(sect, "Left", default_x, inifile), x) Then
                x = .Left
            End If

            Dim y As Integer
            If Not Integer.TryParse(helper.INI_ReadValueFromFile(sect, "Top", default_y, inifile), y) Then
                y = .Top
            End If

            Dim wid As Integer
            If Not Integer.TryParse(helper.INI_ReadValueFromFile(sect, "Width", default_wid, inifile), wid) Then
                wid = .Width
            End If

            Dim hgt As Integer
            If Not Integer.TryParse(helper.INI_ReadValueFromFile(sect, "Height", default_hgt, inifile), hgt) Then
                hgt = .Height
            End If

            ' If either stored dimension is below the form's minimum, both width and height are
            ' reset to the larger of the current bounds and the minimum. Example: a stored 200x900
            ' with a 400x300 minimum and current bounds 800x600 becomes 800x600.
            If wid < frm.MinimumSize.Width OrElse hgt < frm.MinimumSize.Height Then
                wid = Math.Max(.Width, frm.MinimumSize.Width)
                hgt = Math.Max(.Height, frm.MinimumSize.Height)
            End If

            Dim restoredBounds As New Rectangle(x, y, wid, hgt)
            Dim isVisibleOnAnyScreen As Boolean = False
            ' The stored rectangle counts as visible only if it overlaps some screen's working
            ' area by at least 50x50 pixels, so a window left on a detached monitor or pushed
            ' almost off-screen is caught.
            For Each currentScreen As Screen In Screen.AllScreens
                Dim visible_rect As Rectangle = Rectangle.Intersect(restoredBounds, currentScreen.WorkingArea)
                If visible_rect.Width >= 50 AndAlso visible_rect.Height >= 50 Then
                    isVisibleOnAnyScreen = True
                    Exit For
                End If
            Next currentScreen

            If Not isVisibleOnAnyScreen Then
                Dim primaryWorking As Rectangle = Screen.PrimaryScreen.WorkingArea
                wid = Math.Min(wid, primaryWorking.Width)
                hgt = Math.Min(hgt, primaryWorking.Height)
                ' The window is shrunk to fit and then centred on the primary working area.
                ' Example: an 800x600 window on a 1920x1040 area at origin (0,0) gets x =
                ' (1920-800)\2 = 560 and y = (1040-600)\2 = 220.
                x = primaryWorking.Left + (primaryWorking.Width - wid) \ 2
                y = primaryWorking.Top + (primaryWorking.Height - hgt) \ 2
                restoredBounds = New Rectangle(x, y, wid, hgt)
                helper.writeDebug("RestorePosition: stored window position is not visible; centering on primary screen")
            End If

            frm.SetBounds(restoredBounds.Left, restoredBounds.Top, restoredBounds.Width, restoredBounds.Height)
        End With
    End Sub

    ' Purpose   : Saves the form's size and position
    '
    ' Inputs    : frm       - The form to save (Typically just pass <<Me>>)
    '             app_name  - The application name. Use this for each of your
    '                         applications.
    '
    ' Outputs   : None.
    '
    Public Sub SavePosition(frm As Form, app_name As String)
        ' WindowState is stored as its integer value next to the bounds.
        helper.INI_WriteValueToFile("Geometry-" & frm.Name, "WindowState", CInt(frm.WindowState), inifile)
        ' When the form is minimized or maximized, Left/Top/Width/Height do not describe the normal
        ' window, so RestoreBounds is saved instead.
        If frm.WindowState = FormWindowState.Normal Then
            helper.INI_WriteValueToFile("Geometry-" & frm.Name, "Left", frm.Left, inifile)
            helper.INI_WriteValueToFile("Geometry-" & frm.Name, "Top", frm.Top, inifile)
            helper.INI_WriteValueToFile("Geometry-" & frm.Name, "Width", frm.Width, inifile)
            helper.INI_WriteValueToFile("Geometry-" & frm.Name, "Height", frm.Height, inifile)
        Else
            helper.INI_WriteValueToFile("Geometry-" & frm.Name, "Left", frm.RestoreBounds.Left, inifile)
            helper.INI_WriteValueToFile("Geometry-" & frm.Name, "Top", frm.RestoreBounds.Top, inifile)
            helper.INI_WriteValueToFile("Geometry-" & frm.Name, "Width", frm.RestoreBounds.Width, inifile)
            helper.INI_WriteValueToFile("Geometry-" & frm.Name, "Height", frm.RestoreBounds.Height, inifile)
        End If
    End Sub

    Private Sub Form1_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        helper.writeDebug("application closed")
    End Sub

    Private Sub btnClearConsole_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearConsole.Click
        ' When the console is hidden this button acts on the spot table, confirming and then
        ' clearing it. Otherwise it only empties the text console.
        If hideConsole Then
            helper.writeDebug("button cleartable clicked")
            confirmOK()
            clearTable()
        Else
            rtOutput.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Only writes a debug line; the heartbeat is handled by RunHeartbeatAsync.
    ''' </summary>
    Private Sub isAlive(ByVal wait As Object)
        helper.writeDebug("isAlive() is managed automatically by RunHeartbeatAsync")
    End Sub

    ''' <summary>
    ''' Counts the rows whose column 5 holds "1", meaning spots not yet confirmed. The counter
    ''' starts as a Double and is returned untyped. Any exception is logged and yields 0.
    ''' </summary>
    Public Function getUnconfirmedCount()
        Try
            Dim counter = 0.0
            For Each row As DataGridViewRow In DataGridView1.Rows
                If row.Cells(5).Value = "1" Then
                    counter += 1
                End If
            Next
            helper.writeDebug("getUnconfirmedCount: " & counter)
            Return counter
        Catch ex As System.Exception
            helper.writeDebug("ERROR: getUnconfirmedCount ex=" & ex.Message)
            helper.writeDebug("ERROR: getUnconfirmedCount ex=" & ex.StackTrace)
            Return 0
        End Try
    End Function

    Public Sub confirmOK()
        Try
            ' Closing the notification and setting spotsConfirmed come first, so both happen even
            ' if the grid repaint below throws.
            notification.Close()
            spotsConfirmed = True
            'set command to set background to black again
            For Each row As DataGridViewRow In DataGridView1.Rows
                ' Only the "1" marker is cleared. Each cell is then repainted, with the clickable
                ' callsign columns 0 and 3 in PowderBlue and the rest in white, all on black.
                If row.Cells(5).Value = "1" Then 'New Spot
                    row.Cells(5).Value = "" 'set no change, OK Button flashes only
                End If
                For Each cell As Object In row.Cells
                    If (cell.ColumnIndex = 0 Or cell.ColumnIndex = 3) Then 'column qrz link
                        cell.Style.BackColor = Color.Black
                        cell.style.ForeColor = Color.PowderBlue
                    Else
                        cell.Style.BackColor = Color.Black
                        cell.Style.ForeColor = Color.White
                    End If
                Next cell
            Next
            btnOK.Text = "OK"

            ' The tray tooltip and green icon signal that there are no unconfirmed spots.
            tray.Text = appname & " for " & UCase(user) & vbLf & "Right Click for options"
            tray.Icon = My.Resources.hamalertgreen

            helper.writeDebug("confirmOK executed")
        Catch ex As System.Exception
            helper.writeDebug("ERROR: confirmOK ex=" & ex.Message)
            helper.writeDebug("ERROR: confirmOK ex=" & ex.StackTrace)
        End Try
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        helper.writeDebug("button confirmOK clicked")
        confirmOK()
    End Sub

    ''' <summary>
    ''' Returns an empty string for a missing key. Because Dictionary throws on a Nothing key and
    ''' ContainsKey fails on a Nothing dictionary, those cases are logged and also give an empty
    ''' string.
    ''' </summary>
    Private Function myGetDicValue(dic As Dictionary(Of String, String), key As String) As String
        Try
            If dic.ContainsKey(key) Then
                Return dic(key)
            Else
                Return ""
            End If
        Catch ex As System.Exception
            helper.writeDebug("ERROR: myGetDicValue ex=" & ex.Message)
            helper.writeDebug("ERROR: myGetDicValue ex=" & ex.StackTrace)
        End Try
        Return ""
    End Function


    ''' <summary>
    ''' Drops Nothing and empty entries while keeping whitespace-only ones and the order. Example:
    ''' {"a", "", Nothing, " "} becomes {"a", " "}. If enumeration fails, for instance on a Nothing
    ''' argument, the error is logged and Nothing is returned.
    ''' </summary>
    Public Function cleanArray(myArray)
        Try
            Dim list As New List(Of String)
            For Each s In myArray
                If Not String.IsNullOrEmpty(s) Then
                    list.Add(s)
                End If
            Next
            myArray = list.ToArray()
            Return myArray
        Catch ex As System.Exception
            helper.writeDebug("ERROR: cleanArray ex=" & ex.Message)
            helper.writeDebug("ERROR: cleanArray ex=" & ex.StackTrace)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' The command is sent as ASCII with CRLF because the cluster reads line-terminated text.
    ''' </summary>
    Sub shdx100()

        Dim Bytes As [Byte]() = System.Text.Encoding.ASCII.GetBytes("sh/dx/100" & vbCrLf)
        ' hideflash is set and the table cleared before sending, so the rows the cluster returns
        ' fill an empty grid.
        hideflash = True
        confirmOK()
        clearTable()

        Try
            ThisStream.Write(Bytes, 0, Bytes.Length)
            helper.writeOutput("sh/dx 100 sent to cluster", True)
            DataGridView1.ClearSelection()
        Catch ex As System.Exception
            helper.writeOutput("ERROR Problem sending data to cluster", False)
            helper.writeOutput("Message from network is: " & ex.Message, False)
            helper.writeDebug("ERROR: stream.write. ex=" & ex.Message)
            helper.writeDebug("ERROR: stream.write. ex=" & ex.StackTrace)
            MsgBox("Cannot connect to HamAlert-Telnet-Cluster. Maybe a network problem?")
        End Try

        ' This debug line is written even when the send failed and the error box was shown.
        helper.writeDebug("sh/dx 100 sent to cluster")
    End Sub

    Private Sub btnShDX100_Click(sender As Object, e As EventArgs) Handles btnShDX100.Click
        helper.writeDebug("button sh/dx/100 clicked")
        ' When disconnected, this starts a connection through the Connect button and returns
        ' without sending, so the command needs another click once connected.
        If Not connected Then
            helper.writeDebug("We have state 'connected=False', we try to connect now")
            btnConnect.PerformClick() ' Try auto-reconnect
            Exit Sub
        End If
        shdx100()
    End Sub

    Public Sub clearTable()
        Try
            helper.writeDebug("cleartable()")
            DataGridView1.Rows.Clear()
            btnOK.Text = "OK"
            tray.Text = appname & " for " & UCase(user) & vbLf & "Right Click for options"
            ' Column 0 is reset to its narrow width and the grid is hidden until new rows arrive.
            DataGridView1.Columns(0).Width = 20
            DataGridView1.Visible = False
            helper.writeDebug("table cleared")
        Catch ex As System.Exception
            helper.writeDebug("ERROR: clearTable ex=" & ex.Message)
            helper.writeDebug("ERROR: clearTable ex=" & ex.StackTrace)
        End Try

    End Sub

    Private Sub btClearTable_Click(sender As Object, e As EventArgs) Handles btClearTable.Click
        helper.writeDebug("button cleartable clicked")
        confirmOK()
        clearTable()
    End Sub

    Private Sub DataGridView1_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellClick
        'User clicked on a column button

        If (e.ColumnIndex = 0 And e.RowIndex > -1) Then
            Dim link As String = DataGridView1(11, e.RowIndex).Value.ToString
            DataGridView1.ClearSelection()
            helper.writeDebug("qrz.com link clicked")
            Dim linkUri As System.Uri = Nothing
            ' Only absolute http or https addresses are handed to the shell, so other schemes or
            ' malformed values in column 11 are logged instead of launched.
            If System.Uri.TryCreate(link, System.UriKind.Absolute, linkUri) AndAlso
               (linkUri.Scheme = System.Uri.UriSchemeHttps OrElse linkUri.Scheme = System.Uri.UriSchemeHttp) Then
                System.Diagnostics.Process.Start(linkUri.AbsoluteUri)
            Else
                helper.writeDebug("qrz.com link ignored, not a web address: " & link)
            End If
        End If

        If (e.ColumnIndex = 3 And e.RowIndex > -1) Then
            ' Column 3 holds the spotter's callsign, which is appended to the fixed QRZ lookup
            ' URL.
            Dim link As String = "https://qrz.com/db/" & DataGridView1(3, e.RowIndex).Value.ToString
            DataGridView1.ClearSelection()
            helper.writeDebug("qrz.com link spotter clicked")
            System.Diagnostics.Process.Start(link)
        End If
    End Sub

    Private Sub DataGridView1_CellMouseEnter(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellMouseEnter
        ' The hand cursor marks the two link columns that CellClick acts on.
        If (e.ColumnIndex = 0 Or e.ColumnIndex = 3) Then
            DataGridView1.Cursor = Cursors.Hand
        Else
            DataGridView1.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub btnSettings_Click(sender As Object, e As EventArgs) Handles btnSettings.Click
        settings.Show()
    End Sub

    Private Sub Form1_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        resizing()
    End Sub

    Private Sub resizing()
    End Sub

    Private Sub tray_MouseClick(sender As Object, e As MouseEventArgs) Handles tray.MouseClick
        ' A right click opens trayform as the tray menu. Setting its size to 1x1 after Show keeps
        ' the window itself practically invisible.
        If e.Button = MouseButtons.Right Then
            helper.writeDebug("trayicon - right mouse clicked")
            trayform.Show()
            trayform.Activate()
            trayform.Width = 1
            trayform.Height = 1
        Else
            helper.writeDebug("trayicon - left mouse clicked")
            ' A left click fully restores the main window: visible, opaque, normal state and in
            ' front.
            form1visibility = True
            Me.Visible = True
            Me.Opacity = 1.0
            Me.WindowState = FormWindowState.Normal
            Me.BringToFront()
            Me.Activate()

        End If
    End Sub

    Friend Sub tray_DoubleClick(sender As Object, e As EventArgs) Handles tray.DoubleClick
        helper.writeDebug("trayicon - mouse double clicked")
        form1visibility = True
        Me.Visible = True
        Me.Opacity = 1.0
        Me.WindowState = FormWindowState.Normal
        Me.BringToFront()
        Me.Activate()
    End Sub

    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Geometry is saved on every close attempt, including one that is turned into a hide
        ' below.
        SavePosition(Me, "HamAlert Cluster")
        ' When shutdown has been requested, the close goes ahead without the hide-to-tray
        ' handling.
        If allowclose OrElse isApplicationClosing Then
            helper.writeDebug("FormClosing: Application shutdown requested")
        Else
            If MinimizeOnClose Then
                ' Cancelling the close keeps the form and the connection alive while the window
                ' goes to the tray.
                e.Cancel = True
                HideOrMinimizeMainWindow()
                tray.BalloonTipTitle = "I'm still here and listening for you to the cluster"
                tray.BalloonTipText = "You can exit the application via right-click on system tray icon."
                tray.ShowBalloonTip(2000)
                helper.writeDebug("FormClosing: Application minimized, setting MinimizeOnClose is set. Show tray notification")
            Else 'close application
                helper.writeDebug("closing - hide tray icon")
                helper.writeDebug("CLOSING NOW")
                ' Shutdown preparation runs here and the close is not cancelled, so the form then
                ' closes.
                PrepareForShutdown()
            End If
        End If
    End Sub

    Private Sub Form1_ResizeBegin(sender As Object, e As EventArgs) Handles Me.ResizeBegin

    End Sub

    ''' <summary>
    ''' Show() is called in addition to setting Visible, and the state is set to Normal after
    ''' BringToFront.
    ''' </summary>
    Private Sub tray_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles tray.MouseDoubleClick
        helper.writeDebug("trayicon - mouse double clicked")
        form1visibility = True
        Me.Visible = True
        Me.Opacity = 1.0
        Show()
        Me.BringToFront()
        Me.WindowState = FormWindowState.Normal
    End Sub

    Private Sub Form1_Resize(sender As Object, e As EventArgs) Handles Me.ResizeEnd

    End Sub

    Private Sub btnAbout_Click(sender As Object, e As EventArgs) Handles btnAbout.Click
        about.Show()
    End Sub

    Private Sub Form1_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        resizing()
    End Sub

    ''' <summary>
    ''' Same choice as FormClosing, but there is no close event to cancel. Without MinimizeOnClose
    ''' it only calls PrepareForShutdown.
    ''' </summary>
    Private Sub pbClose_Click(sender As Object, e As EventArgs)

        If MinimizeOnClose Then
            HideOrMinimizeMainWindow()
            tray.BalloonTipTitle = "I'm still here and listening for you to the cluster"
            tray.BalloonTipText = "You can exit the application via right-click on system tray icon."
            tray.ShowBalloonTip(2000)
            helper.writeDebug("FormClosing: Application minimized, setting MinimizeOnClose is set. Show tray notification")
        Else 'close application
            helper.writeDebug("closing - hide tray icon")
            helper.writeDebug("CLOSING NOW")
            PrepareForShutdown()
        End If
    End Sub

    Private Sub pbMove_MouseDown(sender As Object, e As MouseEventArgs)
        If e.Button = MouseButtons.Left Then
            ' Releasing the mouse capture held since the mouse-down lets the system take over. The
            ' fake title-bar click then moves the borderless window.
            ReleaseCapture()
            ' The HT_CAPTION hit-test code makes the window drag as if by its title bar.
            SendMessage(Handle, WM_NCLBUTTONDOWN, HT_CAPTION, 0)
        End If
    End Sub

#Region " Form Resizing Code"

    ''' <summary>
    ''' Setting the direction also sets the matching sizing cursor. Diagonals pair opposite corners:
    ''' BottomLeft and TopRight use SizeNESW, and BottomRight and TopLeft use SizeNWSE.
    ''' </summary>
    Public Property resizeDir As ResizeDirection
        Get
            Return _resizeDir
        End Get
        Set(value As ResizeDirection)
            _resizeDir = value
            Select Case value
                Case ResizeDirection.Left 'HTLEFT
                    Me.Cursor = Cursors.SizeWE
                Case ResizeDirection.Right 'HTRIGHT
                    Me.Cursor = Cursors.SizeWE
                Case ResizeDirection.Top ' HTTOP
                    Me.Cursor = Cursors.SizeNS
                Case ResizeDirection.Bottom 'HTBOTTOM
                    Me.Cursor = Cursors.SizeNS
                Case ResizeDirection.BottomLeft ' HTBOTTOMLEFT
                    Me.Cursor = Cursors.SizeNESW
                Case ResizeDirection.TopRight 'HTTOPRIGHT
                    Me.Cursor = Cursors.SizeNESW
                Case ResizeDirection.BottomRight 'HTBOTTOMRIGHT
                    Me.Cursor = Cursors.SizeNWSE
                Case ResizeDirection.TopLeft 'HTTOPLEFT
                    Me.Cursor = Cursors.SizeNWSE
                Case Else
                    Me.Cursor = Cursors.Default
            End Select

        End Set

    End Property

    Private Sub ResizeForm(direction As ResizeDirection)
        ' -1 stands for no hit-test code. ResizeDirection.None and any other unmatched value leave
        ' it, so no resize message is sent.
        Dim dirControl As Integer = -1
        Select Case direction
            Case ResizeDirection.Left
                dirControl = HTLEFT
            Case ResizeDirection.TopLeft
                dirControl = HTTOPLEFT
            Case ResizeDirection.Top
                dirControl = HTTOP
            Case ResizeDirection.TopRight
                dirControl = HTTOPRIGHT
            Case ResizeDirection.Right
                dirControl = HTRIGHT
            Case ResizeDirection.BottomRight
                dirControl = HTBOTTOMRIGHT
            Case ResizeDirection.Bottom
                dirControl = HTBOTTOM
            Case ResizeDirection.BottomLeft
                dirControl = HTBOTTOMLEFT
        End Select

        If dirControl <> -1 Then
            ReleaseCapture()
            ' The hit-test code in the non-client button-down message makes Windows start a sizing
            ' drag from that edge or corner.
            SendMessage(Handle, WM_NCLBUTTONDOWN, dirControl, 0)
        End If
    End Sub

    Private Sub Form1_MouseDown(sender As Object, e As MouseEventArgs) Handles MyBase.MouseDown
        ' A maximized window cannot be resized by dragging its edges, so mouse-downs are ignored
        ' in that state.
        If e.Button = MouseButtons.Left And Not Me.WindowState = FormWindowState.Maximized Then
            ResizeForm(resizeDir)
        End If
    End Sub

    Private Sub Form1_MouseMove(sender As Object, e As MouseEventArgs) Handles MyBase.MouseMove
        ' The resize border is a BorderWidth-pixel band. Corners are tested before edges so they take
        ' priority where two edges meet.
        If (e.Location.X < BorderWidth And e.Location.Y < BorderWidth) Then
            resizeDir = ResizeDirection.TopLeft
        ElseIf (e.Location.X < BorderWidth And e.Location.Y > Me.Height - BorderWidth) Then
            resizeDir = ResizeDirection.BottomLeft
        ElseIf (e.Location.X > Me.Width - BorderWidth And e.Location.Y > Me.Height - BorderWidth) Then
            resizeDir = ResizeDirection.BottomRight
        ElseIf (e.Location.X > Me.Width - BorderWidth And e.Location.Y < BorderWidth) Then
            resizeDir = ResizeDirection.TopRight
        ElseIf (e.Location.X < BorderWidth) Then
            resizeDir = ResizeDirection.Left
        ElseIf (e.Location.X > Me.Width - BorderWidth) Then
            resizeDir = ResizeDirection.Right
        ElseIf (e.Location.Y < BorderWidth) Then
            resizeDir = ResizeDirection.Top
        ElseIf (e.Location.Y > Me.Height - BorderWidth) Then
            resizeDir = ResizeDirection.Bottom
        Else
            resizeDir = ResizeDirection.None
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Same title-bar drag as pbMove_MouseDown, so the form can be moved from the title label.
    ''' </summary>
    Private Sub lblTitel_MouseDown(sender As Object, e As MouseEventArgs)
        If e.Button = MouseButtons.Left Then
            ReleaseCapture()
            SendMessage(Handle, WM_NCLBUTTONDOWN, HT_CAPTION, 0)
        End If
    End Sub

End Class
