' Guards program start-up, loads settings into form-level fields, and runs the spot grid: its
' look, its column order and an age-based purge of old spots, plus small helpers that pull signal
' details out of spot text. checkDLL and checkRunningInstance can end the program before the rest
' runs. checkINIExists prepares the settings file, and readINIValues then fills the fields that
' the other methods read, starting the purge timer as a side effect. Each timer tick calls
' PurgeExpiredSpots, which deletes old rows and refreshes the OK button and tray tooltip. Column
' order is saved on every display-index change and restored by LoadColumnOrder.
Imports System.IO.IsolatedStorage
Imports System.IO
Imports System.Net.Mail
Imports System.Threading
Imports System.Security.Cryptography
Imports System.Math
Imports System.Media
Imports System.Timers
Imports System.ComponentModel
Imports System.Drawing
Imports System.Collections.Generic
Imports Newtonsoft.Json
Imports System.IO.Compression
Imports System.Net.WebSockets
Imports System.Net.Http
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Partial Public Class form1
    Inherits System.Windows.Forms.Form


    'Required by the Windows Form Designer

    '----------------------------
    Private Sub checkDLL()
        ' The library is looked for next to currdir, not the executable. When it is absent, the
        ' splash is hidden so the message box is visible, then the form closes and the application
        ' exits. Errors during the check are only logged, and the method returns normally.
        Dim libar As String = currdir + "\Newtonsoft.Json.dll"
        Try
            If Not System.IO.File.Exists(libar) Then
                helper.writeDebug("Missing NewtonSoft.json.dll", 0, False)
                SplashScreen1.Visible = False
                MsgBox("We are missing the NewtonSoft.json.dll in the current directoy! Please check " & currdir)
                Me.Close()
                Application.Exit()
            End If
        Catch ex As Exception
            helper.writeDebug("ERROR checking newtonsoft.json.dll. ex=" + ex.Message, 0, False)
            helper.writeDebug("Stacktrace=" + ex.StackTrace, 0, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True once another process with the same process name has a main module resolving to
    ''' this executable's full path, compared without case, after the user is told and exit is
    ''' requested. Otherwise it returns False, including when enumeration itself fails. Copies
    ''' started from other folders don't count, so separate installs can run side by side.
    ''' </summary>
    Private Function checkRunningInstance() As Boolean
        Try
            helper.writeDebug("Process-check: checking if an instance of the program is already running from the same directory", 0, False)
            Dim localp As Process
            Dim localFullPath As String

            localp = Process.GetCurrentProcess()

            localFullPath = IO.Path.GetFullPath(Application.ExecutablePath)

            For Each ip As Process In System.Diagnostics.Process.GetProcessesByName(localp.ProcessName)
                ' Using disposes every Process object returned by GetProcessesByName, including
                ' the current one that Continue For skips.
                Using (ip)
                    If ip.Id = localp.Id Then
                        Continue For
                    End If

                    Try
                        ' Reading MainModule can throw for processes this one may not inspect.
                        ' That is caught per process, so the scan goes on to the next PID.
                        Dim otherFullPath As String = IO.Path.GetFullPath(ip.MainModule.FileName)

                        If String.Equals(otherFullPath, localFullPath, StringComparison.OrdinalIgnoreCase) Then
                            SplashScreen1.Visible = False
                            helper.writeDebug("Process-check: found running instance file=" & otherFullPath & " PID=" & ip.Id, 0, False)
                            MsgBox("An instance of " & appname & " is already running from this directory. Exiting now!")
                            tray.Visible = False

                            Application.Exit()
                            ' Application.Exit does not end this method, so returning True is what
                            ' tells the caller a duplicate was found.
                            Return True
                        End If
                    Catch ex As Exception
                        helper.writeDebug("Process-check: unable to inspect PID=" & ip.Id & ". Ex=" & ex.Message, 0, False)

                        ' Access to process of Windows service may be denied >> just ignore.
                    End Try
                End Using
            Next
        Catch ex As Exception
            helper.writeDebug("ERROR: check running processes. Ex=" & ex.Message, 0, False)
            helper.writeDebug("ERROR: check running processes ex=" & ex.StackTrace, 0, False)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' If the file exists, a plain-text PW under General is encrypted in place and IsPWEncrypted is
    ''' set to 1, so later calls leave it alone. If the file is missing, migrateSettings runs
    ''' instead. The parameter is untyped, so it arrives as Object.
    ''' </summary>
    Private Sub checkINIExists(inifile)

        Try
            If File.Exists(inifile) Then

                Dim isPWEncrypted As String = helper.INI_ReadValueFromFile("General", "IsPWEncrypted", "", inifile)
                Dim ispw As String = helper.INI_ReadValueFromFile("General", "PW", "", inifile)

                ' Both conditions are needed: a flag other than "1" and a non-empty PW. For
                ' example, flag "" with PW "abc" gets the Encryptor output stored and the flag
                ' set, while an empty PW is never touched.
                If isPWEncrypted <> "1" And ispw <> "" Then
                    'ok, not encrypted - do it now 
                    Dim encryptedPW As String = Encryptor.Encrypt(ispw, "ENCRYPTION_KEY_PLACEHOLDER")
                    helper.INI_WriteValueToFile("General", "PW", encryptedPW, inifile)
                    helper.INI_WriteValueToFile("General", "IsPWEncrypted", "1", inifile)
                End If
            Else
                'copy old file
                migrateSettings()
            End If
        Catch ex As Exception
            helper.writeDebug("ERROR on checking if inifile exists. ex=" + ex.Message, 0, False)
            helper.writeDebug("Stacktrace=" + ex.StackTrace, 0, False)
        End Try

    End Sub

    ''' <summary>
    ''' Row heights are taken from the cell font, so this must run after readINIValues has set
    ''' fontsize. Columns(n) picks by collection position, not display position, so a user's
    ''' reordering does not move which columns are right-aligned or underlined.
    ''' </summary>
    Private Sub formatDataGrid()
        DataGridView1.ColumnHeadersDefaultCellStyle.BackColor = Color.DimGray
        DataGridView1.ColumnHeadersDefaultCellStyle.ForeColor = Color.LightGray
        DataGridView1.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 9, FontStyle.Bold)
        DataGridView1.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.None

        DataGridView1.DefaultCellStyle.Font = New Font("Tahoma", fontsize)

        DataGridView1.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

        ' Apply the font and underline style to the specific columns
        DataGridView1.Columns(0).DefaultCellStyle.Font = New Font(DataGridView1.DefaultCellStyle.Font, FontStyle.Underline)
        ' Both underline fonts derive from DefaultCellStyle.Font set above, so they follow the
        ' configured fontsize.
        DataGridView1.Columns(3).DefaultCellStyle.Font = New Font(DataGridView1.DefaultCellStyle.Font, FontStyle.Underline)

        AdjustRowHeights()
    End Sub

    Private Sub DataGridView1_SelectionChanged(sender As Object, e As EventArgs) Handles DataGridView1.SelectionChanged
        ' This and the next three handlers clear the selection whenever selection, cell state, row
        ' entry or data binding changes, so no row stays highlighted.
        DataGridView1.ClearSelection()
    End Sub

    Private Sub DataGridView1_CellStateChanged(sender As Object, e As DataGridViewCellStateChangedEventArgs) Handles DataGridView1.CellStateChanged
        DataGridView1.ClearSelection()
    End Sub

    Private Sub DataGridView1_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.RowEnter
        DataGridView1.ClearSelection()
    End Sub

    Private Sub DataGridView1_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles DataGridView1.DataBindingComplete
        DataGridView1.ClearSelection()
    End Sub

    ''' <summary>
    ''' Each existing row gets the cell font height plus 4 pixels; a font whose Height is 19 gives
    ''' rows 23 high. Rows added after this call are not touched.
    ''' </summary>
    Private Sub AdjustRowHeights()
        For Each row As DataGridViewRow In DataGridView1.Rows
            row.Height = DataGridView1.DefaultCellStyle.Font.Height + 4
        Next
    End Sub

    Private Sub ConfigureSpotPurgeTimer()
        ' Stopping first means a zero setting leaves the timer stopped and a positive one starts
        ' it afresh. readINIValues limits the value to 0..72 before calling here.
        spotPurgeTimer.Stop()

        If PurgeSpotsAfterHours > 0 Then
            spotPurgeTimer.Start()
            helper.writeDebug(String.Format("Spot purge enabled: removing spots older than {0} hour(s)", PurgeSpotsAfterHours), 0, False)
        Else
            helper.writeDebug("Spot purge disabled", 0, False)
        End If
    End Sub

    Private Sub spotPurgeTimer_Tick(sender As Object, e As EventArgs) Handles spotPurgeTimer.Tick
        PurgeExpiredSpots()
    End Sub

    ''' <summary>
    ''' Removes rows whose Time cell is older than PurgeSpotsAfterHours, then recomputes the
    ''' unconfirmed count to refresh the button, tray tooltip and icon. It does nothing when purging
    ''' is off or the grid is empty.
    ''' </summary>
    Private Sub PurgeExpiredSpots()
        If PurgeSpotsAfterHours <= 0 OrElse DataGridView1.Rows.Count = 0 Then
            Return
        End If

        ' The cutoff is in UTC; with 6 hours at 18:00 UTC, spots stamped before 12:00 UTC are
        ' removed.
        Dim cutoff As DateTime = DateTime.UtcNow.AddHours(-PurgeSpotsAfterHours)
        Dim removedSpots As Integer = 0

        ' Walking backward keeps the indexes of rows not yet visited valid while RemoveAt shifts
        ' later rows up.
        For i As Integer = DataGridView1.Rows.Count - 1 To 0 Step -1
            Dim cellValue = DataGridView1.Rows(i).Cells("Time").Value
            Dim ts As DateTime

            ' DateTime cells are used directly and other values are parsed from their text. Empty
            ' or unparseable cells are skipped, so those rows are never purged.
            If TypeOf cellValue Is DateTime Then
                ts = DirectCast(cellValue, DateTime)
            ElseIf cellValue IsNot Nothing AndAlso DateTime.TryParse(cellValue.ToString(), ts) Then
                ' continue
            Else
                Continue For
            End If

            ' Local times are converted to UTC. Unspecified ones, which is what TryParse gives for
            ' text without a zone, are relabelled as UTC without shifting the clock value.
            Select Case ts.Kind
                Case DateTimeKind.Utc
                    ' already UTC
                Case DateTimeKind.Local
                    ts = ts.ToUniversalTime()
                Case Else
                    ts = DateTime.SpecifyKind(ts, DateTimeKind.Utc)
            End Select

            If ts < cutoff Then
                Dim callsignCell = DataGridView1.Rows(i).Cells("Callsign").Value
                ' The callsign only feeds the log line; a missing value is logged as "unknown".
                Dim logCall As String = If(callsignCell Is Nothing, "unknown", callsignCell.ToString())
                helper.writeDebug(String.Format("Spot purge removing {0}, spot time={1:yyyy-MM-dd HH:mm:ss} UTC", logCall, ts), 0, False)
                DataGridView1.Rows.RemoveAt(i)
                removedSpots += 1
            End If
        Next

        If removedSpots <> 0 Then
            helper.writeDebug(String.Format("Spot purge removed {0} spot(s) older than {1} hour(s)", removedSpots, PurgeSpotsAfterHours), 0, False)

            ' An emptied grid is hidden.
            If DataGridView1.Rows.Count = 0 Then
                DataGridView1.Visible = False
            End If

            ' With alerting disabled the count is taken as zero without calling
            ' getUnconfirmedCount, so the state always becomes confirmed.
            Dim unconfirmed As Integer = If(alertingDisabled, 0, CInt(getUnconfirmedCount()))

            ' When none are left, spots are marked confirmed, the notification closes and the
            ' button and tooltip lose their counts. The icon turns green only while connected;
            ' otherwise it is left as it was.
            If unconfirmed = 0 Then
                spotsConfirmed = True
                notification.Close()
                btnOK.Text = "OK"
                tray.Text = appname & " for " & UCase(user) & vbLf & "Right Click for options"
                If connected Then
                    tray.Icon = My.Resources.hamalertgreen
                End If
            Else
                ' With 3 unconfirmed, the button reads "OK (3)" and the tooltip shows "(new: 3)".
                btnOK.Text = "OK (" & unconfirmed & ")"
                tray.Text = appname & " for " & UCase(user) & " (new: " & unconfirmed & ")" & vbLf & "Right Click for options"
            End If
        End If
    End Sub

    Private Sub DataGridView1_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.ColumnHeaderMouseClick
        ' Check if the click was on a header cell
        If e.RowIndex = -1 Then
            ' Access the column header text using e.ColumnIndex
            Dim columnHeaderText As String = DataGridView1.Columns(e.ColumnIndex).HeaderText

            ' The column is matched by header text, not column name, and the grid's SortOrder is
            ' read as it stands when this event is raised.
            If columnHeaderText = "Time" Then

                ' SortOrder.None leaves timesort unchanged.
                Dim sortState As SortOrder = DataGridView1.SortOrder

                If sortState = SortOrder.Ascending Then
                    timesort = "ASC"
                ElseIf sortState = SortOrder.Descending Then
                    timesort = "DESC"
                End If

            End If

        End If
    End Sub

    Private Sub DataGridView1_ColumnDisplayIndexChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles DataGridView1.ColumnDisplayIndexChanged
        SaveColumnOrder()
    End Sub

    ''' <summary>
    ''' Writes each column as Name:DisplayIndex joined by semicolons, for example
    ''' "Time:0;Callsign:1", under General/ColumnOrder. Every display-index change rewrites the
    ''' whole list.
    ''' </summary>
    Private Sub SaveColumnOrder()
        Dim order As New List(Of String)
        For Each column As DataGridViewColumn In DataGridView1.Columns
            order.Add(column.Name & ":" & column.DisplayIndex)
        Next

        helper.INI_WriteValueToFile("General", "ColumnOrder", String.Join(";", order), inifile)
    End Sub

    ''' <summary>
    ''' Reverses SaveColumnOrder. Entries without exactly two parts, with a non-integer index, or
    ''' naming no existing column are skipped. Each DisplayIndex assignment raises
    ''' ColumnDisplayIndexChanged, which saves the order again while loading.
    ''' </summary>
    Private Sub LoadColumnOrder()

        Dim columnOrder As String = helper.INI_ReadValueFromFile("General", "ColumnOrder", "", inifile)

        If Not String.IsNullOrEmpty(columnOrder) Then
            Dim parts As String() = columnOrder.Split(";"c)
            For Each part As String In parts
                Dim columnData As String() = part.Split(":"c)
                If columnData.Length = 2 Then
                    Dim columnName As String = columnData(0)
                    Dim displayIndex As Integer
                    If Integer.TryParse(columnData(1), displayIndex) Then
                        ' Retrieve the column by name
                        Dim column As DataGridViewColumn = DataGridView1.Columns(columnName)
                        If column IsNot Nothing Then
                            column.DisplayIndex = displayIndex
                        End If
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Most flags become True only for the exact text "1"; a missing key or any other value gives
    ''' False. ApplyTaskbarVisibility and ConfigureSpotPurgeTimer run in the middle of the read, so
    ''' their settings take effect at once.
    ''' </summary>
    Private Sub readINIValues(ByVal inifile As Object)
        '---
        Dim debugCons As String = helper.INI_ReadValueFromFile("General", "DebugConsole", "", inifile)

        If debugCons = "1" Then
            debugconsole = True
        Else
            debugconsole = False
        End If

        Dim startmin As String = helper.INI_ReadValueFromFile("General", "StartMinimized", "", Me.inifile)
        If startmin = "1" Then
            startMinimized = True
        Else
            startMinimized = False
        End If

        Dim showInTaskbar As String = helper.INI_ReadValueFromFile("General", "ShowInTaskbar", "", Me.inifile)
        ShowTaskbar = (showInTaskbar = "1")

        ApplyTaskbarVisibility()

        Dim toFront As String = helper.INI_ReadValueFromFile("General", "NotificationOnTop", "", Me.inifile)
        If toFront = "1" Then
            helper.writeDebug("Setting-General-NotificationOnTop=1", 0, False)
            NotificationOnTop = True
        Else
            NotificationOnTop = False
        End If

        Dim utconoff As String = helper.INI_ReadValueFromFile("General", "UseUTC", "", Me.inifile)
        If utconoff = "1" Then
            helper.writeDebug("Setting-General-UseUTC=1", 0, False)
            useutc = True
        Else
            useutc = False
        End If

        Dim minOnClose As String = helper.INI_ReadValueFromFile("General", "MinimizeOnClose", "", Me.inifile)
        If minOnClose = "1" Then
            MinimizeOnClose = True

        Else
            MinimizeOnClose = False
        End If

        Dim disTrayS As String = helper.INI_ReadValueFromFile("General", "DisableTrayNotification", "", inifile)
        If disTrayS = "1" Then
            DisTrayNot = True
            helper.writeDebug("Setting-General-DisableTrayNotification=1", 0, False)
        Else
            DisTrayNot = False
            helper.writeDebug("Setting-General-DisableTrayNotification=", 0, False)
        End If

        Dim useWinS As String = helper.INI_ReadValueFromFile("General", "UseWindowNotification", "", inifile)
        If useWinS = "1" Then
            UseWinNot = True
            helper.writeDebug("Setting-General-UseWindowNotification=1", 0, False)
        Else
            UseWinNot = False
            helper.writeDebug("Setting-General-UseWindowNotification=", 0, False)
        End If


        Dim disflash As String = helper.INI_ReadValueFromFile("General", "DisableFlashing", "", inifile)
        If disflash = "1" Then
            flashingDisabled = True
            helper.writeDebug("Setting-General-DisableFlashing=1", 0, False)
        Else
            flashingDisabled = False
            helper.writeDebug("Setting-General-DisableFlashing=", 0, False)
        End If


        Dim disSpots As String = helper.INI_ReadValueFromFile("General", "DisableAlerting", "", inifile)
        If disSpots = "1" Then
            alertingDisabled = True
            helper.writeDebug("Setting-General-DisableAlerting=1", 0, False)
        Else
            alertingDisabled = False
            helper.writeDebug("Setting-General-DisableAlerting=", 0, False)
        End If

        Dim hideCons As String = helper.INI_ReadValueFromFile("General", "HideConsole", "", inifile)

        If hideCons = "1" Then
            hideConsole = True
            helper.writeDebug("Setting-General-HideConsole=1", 0, False)
        Else
            hideConsole = False
            helper.writeDebug("Setting-General-HideConsole=", 0, False)
        End If

        Dim disFreq As String = helper.INI_ReadValueFromFile("General", "DisableFrequencyCheck", "", inifile)

        If disFreq = "1" Then
            DisableFreqCheck = True
            helper.writeDebug("Setting-General-DisableFrequencyCheck", 0, False)
        Else
            DisableFreqCheck = False
            helper.writeDebug("Setting-General-DisableFrequencyCheck=", 0, False)
        End If

        ' The key defaults to "0" and non-integer text also becomes 0, then the value is clamped
        ' to 0..72. For example, "100" becomes 72 and "-5" becomes 0.
        Dim purgeHoursString As String = helper.INI_ReadValueFromFile("General", "PurgeSpotsAfterHours", "0", inifile)
        Dim purgeHoursValue As Integer
        If Not Integer.TryParse(purgeHoursString, purgeHoursValue) Then
            purgeHoursValue = 0
        End If

        PurgeSpotsAfterHours = Math.Max(0, Math.Min(72, purgeHoursValue))
        ConfigureSpotPurgeTimer()

        ' Colours are stored as ARGB integer text. An empty background falls back to red and an
        ' empty foreground to white.
        Dim newBGColorInt As String = helper.INI_ReadValueFromFile("General", "BGColor", "", inifile)
        If newBGColorInt <> "" Then
            NewBGColor = System.Drawing.Color.FromArgb(newBGColorInt)
        Else
            NewBGColor = System.Drawing.Color.Red
        End If

        Dim newFGColorInt As String = helper.INI_ReadValueFromFile("General", "FGColor", "", inifile)
        If newFGColorInt <> "" Then
            newFGColor = System.Drawing.Color.FromArgb(newFGColorInt)
        Else
            newFGColor = System.Drawing.Color.White
        End If


        Dim setFont As String = helper.INI_ReadValueFromFile("General", "Fontsize", "", inifile)
        If setFont <> "" Then
            ' Int takes the floor of the numeric value, so "12.7" gives 12.
            fontsize = Int(setFont)
        Else
            ' With no Fontsize set, 12 is used.
            fontsize = 12
        End If

        '----- the spots list is sorted ASC (asc) or DESC (desc) - default on first startup is asc
        Dim setTimesort As String = helper.INI_ReadValueFromFile("General", "Timesort", "", inifile)
        ' Only the exact text "DESC" selects descending; anything else, including "desc", gives
        ' ASC.
        If setTimesort = "DESC" Then
            timesort = "DESC"
        Else
            timesort = "ASC"
        End If

        bring2front = helper.INI_ReadValueFromFile("General", "BringToFront", "", inifile)

        'qrz initial value
        Dim ignore As String = helper.INI_ReadValueFromFile("QRZ", "ignore", "", inifile)
        If ignore = "1" Then
            qrzignore = True
            helper.writeDebug("Setting-QRZ-ignore=1", 0, False)
        Else
            qrzignore = False
            helper.writeDebug("Setting-QRZ-ignore=", 0, False)
        End If

        qrzuser = helper.INI_ReadValueFromFile("QRZ", "user", "", inifile)
        helper.writeDebug("Setting-QRZ-user=" + qrzuser, 0, False)
        ' The password is logged only as *** when present. A failed TryGetQrzPassword or an empty
        ' stored value clears qrzpwDecrypted, so no earlier decrypted value is kept.
        qrzpw = helper.INI_ReadValueFromFile("QRZ", "pw", "", inifile)
        helper.writeDebug("Setting-QRZ-pw=" & If(qrzpw = "", "", "***"), 0, False)

        If qrzpw <> "" Then
            If Not TryGetQrzPassword(qrzpwDecrypted, False) Then
                qrzpwDecrypted = ""
            End If
        Else
            qrzpwDecrypted = ""
        End If

        ' Without both a user and a password, qrzignore is forced to False even when ignore=1.
        If qrzuser = "" Or qrzpw = "" Then
            helper.writeDebug("Setting-QRZ-ignore is False (no user/pw)", 0, False)

            qrzignore = False
        End If



        'read hide columns settings
        Dim hideColumns As List(Of String) = helper.INI_ReadValueFromFile("General", "HideColumns", "", inifile).Split(","c).ToList()

        ' Loop through each column in the DataGridView
        For Each column As DataGridViewColumn In DataGridView1.Columns
            ' Find the settings that match the column name
            Dim columnSetting As String = hideColumns.FirstOrDefault(Function(setting) setting.StartsWith(column.Name))

            If columnSetting IsNot Nothing Then
                ' Extract the value from the setting (assuming format: ColumnName:Value)
                If columnSetting.EndsWith(":0") Then
                    column.Visible = True
                ElseIf columnSetting.EndsWith(":1") Then
                    column.Visible = False
                End If
            End If
        Next

        ' CheckDonationKey runs after all settings above are loaded.
        helper.CheckDonationKey()

    End Sub


    Private Sub form1_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        helper.writeDebug("Form1.visibility changed to:" & Me.Visible & " e=" & e.ToString, 0, False)
    End Sub

    ''' <summary>
    ''' Splits at "&lt;" and keeps each piece that holds a "&gt;" not at its end and contains
    ''' "call:" in any case. It returns the trimmed text after that piece's first "&gt;", and the
    ''' last such piece wins. "&lt;call:4&gt;AB1C &lt;band:3&gt;20m" gives "AB1C"; no match gives
    ''' "". The untyped return is Object.
    ''' </summary>
    Private Function ExtractDataParts(ByVal origString As String)
        Dim comment As String = ""
        Dim parts() As String = origString.Split("<")

        For Each element As String In parts
            If element.Contains(">") And Not element.EndsWith(">") Then
                If LCase(element).Contains("call:") Then
                    comment = element.Substring(element.IndexOf(">") + 1).Trim()

                End If
            End If
        Next

        Return comment
    End Function

    ''' <summary>
    ''' Fills only snr and speed values still empty, from the comment and raw text joined by a
    ''' space, taking the first match of each. "CQ -12 dB 25 WPM" gives snr "-12" and speed "25".
    ''' The \b after the unit rejects text like "12dBm".
    ''' </summary>
    Private Sub FillSignalInfoFromText(ByVal comment As String, ByVal rawText As String, ByRef snr As String, ByRef speed As String)

        Dim combined As String = (comment & " " & rawText).Trim()

        If combined = "" Then
            Return
        End If

        If snr = "" Then
            Dim snrMatch As Match = Regex.Match(combined, "(-?\d+)\s*dB\b", RegexOptions.IgnoreCase)
            If snrMatch.Success Then
                snr = snrMatch.Groups(1).Value
            End If
        End If

        If speed = "" Then
            Dim speedMatch As Match = Regex.Match(combined, "(\d+)\s*WPM\b", RegexOptions.IgnoreCase)
            If speedMatch.Success Then
                speed = speedMatch.Groups(1).Value
            End If
        End If

    End Sub

    ''' <summary>
    ''' Joins the present parts: "-12" and "25" give "-12 dB, 25 WPM", one part alone has no comma,
    ''' and both empty give "".
    ''' </summary>
    Private Function BuildSignalInfo(ByVal snr As String, ByVal speed As String) As String
        Dim infoParts As New List(Of String)

        If snr <> "" Then
            infoParts.Add(snr & " dB")
        End If

        If speed <> "" Then
            infoParts.Add(speed & " WPM")
        End If

        Return String.Join(", ", infoParts)

    End Function

    ''' <summary>
    ''' Returns a suffix for a notification line, so an empty signal info adds nothing and leaves no
    ''' dangling comma.
    ''' </summary>
    Private Function FormatSignalInfoForNotification(ByVal signalInfo As String) As String
        If signalInfo = "" Then
            Return ""
        End If

        Return ", " & signalInfo
    End Function

    Private Sub pbDonate_Click(sender As Object, e As EventArgs) Handles pbDonate.Click
        ' Define the URL
        Dim url As String = "https://www.paypal.com/donate/?business=YOUR_PAYPAL_BUSINESS_ID&no_recurring=0&item_name=HamAlert-Cluster-Client&currency_code=EUR"
        ' A failure to launch is shown in a message box rather than thrown out of the click
        ' handler.
        Try
            ' Start the default web browser with the specified URL
            Dim psi As New ProcessStartInfo(url)
            psi.UseShellExecute = True ' Ensure the URL opens in the default browser
            Process.Start(psi)
        Catch ex As Exception
            ' Handle any errors that occur
            MessageBox.Show("Error opening URL: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
    ''' <summary>
    ''' Sets the non-public DoubleBuffered property through reflection on this control and all
    ''' descendants. A control named DataGridViewLog keeps its setting, but its children are still
    ''' visited.
    ''' </summary>
    Public Sub EnableDoubleBufferingForAllControls(control As Control)
        ' Enable double buffering for the current control
        If control.Name <> "DataGridViewLog" Then
            Dim doubleBufferProp As System.Reflection.PropertyInfo = control.GetType().GetProperty("DoubleBuffered", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic)
            If doubleBufferProp IsNot Nothing Then
                doubleBufferProp.SetValue(control, True, Nothing)
            End If
        End If
        For Each childControl As Control In control.Controls
            EnableDoubleBufferingForAllControls(childControl)
        Next
    End Sub

    Private Sub form1_Resize_1(sender As Object, e As EventArgs) Handles Me.Resize
        ' Only a move to Minimized is acted on; the window is handed to HideOrMinimizeMainWindow.
        If Me.WindowState = FormWindowState.Minimized Then
            HideOrMinimizeMainWindow()
        End If

    End Sub

    Friend Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        ' Shutdown preparation and saving the window position both happen before Close, while the
        ' form and its bounds still exist.
        PrepareForShutdown()

        SavePosition(Me, "HamAlert Cluster")

        Me.Close()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally ensures the base Dispose runs even if disposing the components throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
