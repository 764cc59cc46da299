' Reads spot alerts from an open TCP stream, splits the text into complete brace-delimited JSON
' objects, and turns each accepted spot into a grid row, tray text, a balloon tip and an optional
' notification window. tcpListenerPassive keeps looping until its cancellation token fires, the
' stream stops being readable or the form's connected flag drops. Each read stamps lastReceiveUtc
' and looks for the echo of any pending heartbeat token before the text is parsed. A spot may be
' checked on QRZ.com through getQRZDataAsync, is compared with existing grid rows to skip
' duplicates, and is tagged with QSL sources from QslUsers when those lists are loaded.
' Cancellation ends the method quietly, while a closed socket or any other uncaught failure goes
' to HandleConnectionLoss with the run id.
Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.ComponentModel
Imports System.Net.Mail
Imports System.Net.Sockets
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.IO.Compression


Partial Public Class form1
    Inherits Form

#Region "functions"

    ''' <summary>
    ''' The method returns only when its loop conditions fail or an exception ends the read loop.
    ''' runId is used only when a failure is handed to HandleConnectionLoss.
    ''' </summary>
    Private Async Function tcpListenerPassive(connectionToken As CancellationToken, runId As Integer) As Task

        writeDebug("tcpListenerPassiv Init")

        ' sb carries unparsed text from one read to the next, so a JSON object split across two
        ' reads is rebuilt before it is parsed.
        Dim sb As StringBuilder = Nothing
        ' lineBuffer gathers text only while a heartbeat token is pending, so a token that arrives
        ' split across two reads can still be matched.
        Dim lineBuffer As New StringBuilder()

        Try
            ' All three conditions are checked again after every read, because the inner Do loop
            ' exits after each pass.
            While Not connectionToken.IsCancellationRequested AndAlso ThisStream IsNot Nothing AndAlso ThisStream.CanRead

                ' A dropped connected flag ends the loop normally, without an exception and
                ' without HandleConnectionLoss.
                If Not connected Then Exit While

                ' Each read returns at most 1024 bytes, and any longer message is rebuilt through
                ' sb.
                Dim buffer(0 To 1023) As Byte

                If sb Is Nothing Then
                    sb = New StringBuilder
                End If

                Do While ThisStream.CanRead

                    Dim readInterval As Double
                    ' Passing the token means a cancelled read surfaces as
                    ' OperationCanceledException, which the outer Catch handles quietly.
                    Dim bytesRead As Integer = Await ReadFromStreamAsync(ThisStream, buffer, connectionToken)

                    ' Zero bytes means the remote side closed the stream. Throwing sends control
                    ' to the general Catch and HandleConnectionLoss instead of spinning on empty
                    ' reads.
                    If bytesRead = 0 Then
                        Throw New IOException("HamAlert closed the socket.")
                    End If

                    ' The stamp is set on every non-empty read, including heartbeat echoes and "No
                    ' spots" text, so it records stream activity rather than spots.
                    lastReceiveUtc = DateTime.UtcNow
                    ' ASCII is one byte per character, so no character is split between chunks.
                    ' Bytes outside ASCII decode as '?'.
                    Dim receivedText As String = Encoding.ASCII.GetString(buffer, 0, bytesRead)

                    ' --- Detect heartbeat echo if a heartbeat is active ---
                    Dim activeToken As String = pendingHeartbeatToken
                    ' The field is read once into a local, so every test in this pass uses the
                    ' same token.
                    If activeToken IsNot Nothing Then
                        lineBuffer.Append(receivedText)
                        ' A match clears both the pending token and the buffer, so the next
                        ' heartbeat starts from empty text.
                        If lineBuffer.ToString().Contains(activeToken) Then
                            pendingHeartbeatToken = Nothing
                            lineBuffer.Clear()
                        ElseIf lineBuffer.Length > 512 Then
                            ' Only the last 512 characters are kept, enough to catch a token that
                            ' straddles reads. For example, at 700 characters the first 188 are
                            ' removed.
                            lineBuffer.Remove(0, lineBuffer.Length - 512)
                        End If
                    Else
                        ' With no token pending, leftover text is dropped so it cannot match a
                        ' later token.
                        If lineBuffer.Length > 0 Then
                            lineBuffer.Clear()
                        End If
                    End If

                    ' Heartbeat echo text is parsed here as well, but anything outside braces is
                    ' dropped by the scan below.
                    sb.Append(receivedText)

                    Dim fulltext As String = sb.ToString()
                    Dim jsonObjects As New List(Of String)

                    ' depth counts open braces, and only characters at depth above zero are
                    ' copied. Text between objects, such as "No spots" or status lines, never
                    ' reaches tmpSb.
                    Dim depth As Integer = 0
                    Dim tmpSb As New System.Text.StringBuilder()

                    ' Check for complete JSON objects in incoming data
                    For Each c As Char In fulltext
                        If c = "{"c Then depth += 1
                        If depth > 0 Then tmpSb.Append(c)
                        If c = "}"c Then
                            depth -= 1
                            ' When depth returns to zero, one whole object is complete, nested
                            ' braces included. For example, xx{"a":{"b":1}}yy{"c": yields
                            ' {"a":{"b":1}} and leaves {"c": open at depth 1.
                            If depth = 0 Then
                                ' The Trim and Replace act only on text inside the object's
                                ' braces.
                                Dim cleaned As String = tmpSb.ToString().Trim().Replace("Operation successful", "")
                                jsonObjects.Add(cleaned)
                                writeDebug("tcpListenerPassiv line=" & cleaned)
                                tmpSb.Clear()
                            End If
                        End If
                    Next
                    ' Depth zero means no object is left open. Otherwise tmpSb holds the
                    ' unfinished object from its first brace, and it becomes all of sb, so the
                    ' next read is appended to it.
                    If depth = 0 Then
                        ' All objects processed
                        sb.Clear()
                    Else
                        ' Still waiting for the end of an object
                        sb.Clear()
                        sb.Append(tmpSb.ToString()) ' remaining partial object
                    End If
                    ' fulltext includes any carried-over partial object, so the same fragment can
                    ' appear in several log lines.
                    writeDebug("tcpListenerPassiv fulltext received=" & fulltext)
                    writeDebug("tcpListenerPassiv: detected JSON count = " & jsonObjects.Count)

                    ' The test runs on fulltext, which includes text carried over from earlier
                    ' reads as well as this read.
                    If fulltext.Contains("No spots") Then
                        writeDebug("tcpListenerPassiv - received msg from hamalert-telnet: 'No spots'")
                        If Not useutc Then
                            writeOutput("No new spots (" & DateTime.Now.ToString("HH:mm:ss") & " Local Time)", True)
                        Else
                            writeOutput("No new spots (" & DateTime.UtcNow.ToString("HH:mm:ss") & " UTC)", True)
                        End If
                        ' The tray text is reset to the plain form, without a new-spot count.
                        tray.Text = appname & " for " & UCase(user) & vbLf & "Right Click for options"
                        ' Any objects found in the same text are dropped as well, so the block
                        ' below runs with an empty batch.
                        jsonObjects.Clear() ' entfernt "No spots" zuverlässig aus der Liste
                    End If

                    ' Only text with neither objects nor "No spots" waits for more data. A "No
                    ' spots" message still runs the block below with zero objects, which refreshes
                    ' highlighting, scrolling and flashing.
                    If jsonObjects.Count = 0 AndAlso Not fulltext.Contains("No spots") Then
                        writeDebug("tcpListenerPassiv: no valid JSON objects found - wait for new data")
                    Else
                        Dim jsonArray As String() = jsonObjects.ToArray()
                        ' One UTC stamp serves the whole batch and appears in each spot's UTC log
                        ' line.
                        Dim ts As DateTime = DateTime.UtcNow

                        writeDebug("tcpListenerPassiv received spot(s):" & jsonObjects.Count)

                        'Flash TaskBar
                        If jsonArray.Length > 0 Then
                            ' This is set before any duplicate or QRZ.com filtering. A batch made
                            ' only of duplicates is marked unconfirmed until the add test after
                            ' the loop.
                            spotsConfirmed = False
                            writeDebug("tcpListenerPassiv received unconfirmed spot. flashing now")
                            If flashactive = False Then flashbutton()
                            writeDebug("tcpListenerPassiv received unconfirmed spot. resizing datagrid now")
                            resizing()
                        End If

                        Dim alertbody As String = ""
                        Dim alerttext As String = ""
                        ' i counts only the spots actually added. The o* arrays start with one
                        ' empty slot and are grown to i+1 entries for each added spot.
                        Dim i As Short = 0
                        Dim ocall(0), ofreq(0), oband(0), omode(0), ogesendet(0), oRawSignal(0) As String
                        Dim calllen As Short = 0
                        Dim freqlen As Short = 0
                        ' add and foundOnQRZ are reset for each object. add is declared outside
                        ' the loop, so after the loop it holds the last object's result.
                        Dim add As Boolean = True
                        Dim foundOnQRZ As Boolean = True
                        Dim newSpot As Boolean = False
                        Dim QSLsources As String = ""

                        'loop thru jsonarray containing the tcp spot(s)
                        For Each JSONstring In jsonArray

                            ' A parse or lookup failure in one object is logged and skipped, and
                            ' the remaining objects are still processed.
                            Try
                                add = True
                                foundOnQRZ = True

                                Dim spotObject As JObject = JObject.Parse(JSONstring)

                                Dim fullCallsign As JToken = spotObject("fullCallsign")
                                Dim spotter As JToken = spotObject("spotter")
                                Dim entity As JToken = spotObject("entity")
                                Dim continent As JToken = spotObject("continent")
                                Dim frequency As JToken = spotObject("frequency")
                                ' For example, "14.074" becomes 14074 and then "14,074.00", with
                                ' separators from the current culture. The string is stored back
                                ' into a JToken, so the grid, duplicate check and notifications
                                ' all use this formatted text.
                                frequency = (CDbl(frequency) * 1000).ToString("#,###.00") 'tcp spots provide only 2 decimals place
                                Dim fmode As JToken = spotObject("mode")
                                Dim modeDetail As JToken = spotObject("modeDetail")
                                Dim band As JToken = spotObject("band")
                                Dim spottime As JToken = spotObject("time")
                                ' dxtime is what goes into the grid and the duplicate comparison.
                                ' The raw spottime text is used in logs and notifications.
                                Dim dxtime As DateTime = GetDateFromSpotTime(spottime)
                                Dim title As JToken = spotObject("title")
                                ' Assigning the token to a String gives Nothing when the key is
                                ' missing, which is why the fallback call passes an empty string
                                ' instead.
                                Dim comment As String = spotObject("comment")
                                Dim spotSource As JToken = spotObject("source")
                                Dim rawText As String = If(spotObject("rawText")?.ToString(), "")
                                Dim snr As String = If(spotObject("snr")?.ToString(), "")
                                Dim speed As String = If(spotObject("speed")?.ToString(), "")
                                ' snr and speed are passed with the comment and the raw text. The
                                ' call is skipped only when both values came with the JSON.
                                If snr = "" OrElse speed = "" Then
                                    FillSignalInfoFromText(If(comment, ""), rawText, snr, speed)
                                End If
                                ' SignalInfo feeds only the notification texts. The grid gets snr
                                ' and speed as separate columns.
                                Dim SignalInfo As String = BuildSignalInfo(snr, speed)
                                Dim Summit As String = If(spotObject("summitRef")?.ToString(), "")
                                Dim SummitName As String = If(spotObject("summitName")?.ToString(), "")
                                Dim SummitMeters As String = If(spotObject("summitHeight")?.ToString(), "")
                                ' For example, "2962" becomes "2962m". An empty height stays
                                ' empty, so no lone "m" appears.
                                If SummitMeters <> "" Then SummitMeters = SummitMeters & "m"
                                Dim SummitPoints As String = If(spotObject("summitPoints")?.ToString(), "")
                                Dim WWFFRef As String = If(spotObject("wwffRef")?.ToString(), "")
                                Dim WWFFName As String = If(spotObject("wwffName")?.ToString(), "")
                                Dim WWFFDivision As String = If(spotObject("wwffDivision")?.ToString(), "")
                                Dim IOTA As String = If(spotObject("iotaGroupRef")?.ToString(), "")
                                Dim IOTAGroupName As String = If(spotObject("iotaGroupName")?.ToString(), "")
                                Dim triggerComment As String = If(spotObject("triggerComment")?.ToString(), "")
                                Dim state As String = ""
                                Dim stateToken As JToken = spotObject("state")
                                ' State can come as an array or a single value. For example,
                                ' ["NY","NJ"] becomes "NY, NJ".
                                If TypeOf stateToken Is JArray Then
                                    state = String.Join(", ", stateToken.Values(Of String)())
                                ElseIf stateToken IsNot Nothing Then
                                    state = stateToken.ToString()
                                End If

                                ' The comment is capped at 30 characters. Len of a missing
                                ' comment is 0, so nothing is cut.
                                If Len(comment) > 30 Then
                                    comment = Mid(comment, 1, 30)
                                End If

                                If useutc = True Then
                                    writeOutput($"{ts} UTC: received spot ({fullCallsign},{frequency},{spottime}) for {UCase(mycall)}", True)
                                Else
                                    writeOutput($"{Now} Local Time: received spot ({fullCallsign},{frequency},{spottime}) for {UCase(mycall)}", True)
                                End If

                                'Check if callsign in QRZ.com
                                If qrzignore = True Then

                                    ' Each lookup is awaited, so within a batch the QRZ.com
                                    ' queries run one after another.
                                    Dim qrzanswer = Await getQRZDataAsync(fullCallsign.ToString())

                                    'Fehlercheck
                                    Dim errorcheck As String = myGetDicValue(qrzanswer, "error")
                                    ' The binary compare is case-sensitive, so only error text
                                    ' containing lowercase "incorrect" skips the check. Other
                                    ' error text falls through to the name tests.
                                    If InStr(errorcheck, "incorrect", vbBinaryCompare) > 0 Then
                                        writeOutput("Error connecting qrz.com: " & errorcheck, False)
                                        writeDebug("tcpListenerPassiv -Error connecting qrz.com: " & errorcheck)
                                        ' On this path foundOnQRZ stays True, as set for each
                                        ' object.
                                        GoTo SkipQRZTest
                                    End If

                                    Dim qrzname As String = myGetDicValue(qrzanswer, "name")
                                    Dim qrzfname As String = myGetDicValue(qrzanswer, "fname")
                                    Dim qrzdxcc As String = myGetDicValue(qrzanswer, "dxcc")

                                    writeDebug("tcpListenerPassiv name/fname for " & fullCallsign.ToString() & " on qrz.com =" & qrzname & "/" & qrzfname)

                                    ' A call counts as unknown only when name, fname and dxcc are
                                    ' all empty.
                                    If String.IsNullOrEmpty(qrzname) And String.IsNullOrEmpty(qrzfname) And String.IsNullOrEmpty(qrzdxcc) = True Then
                                        'fullcallsign not found on qrz.com
                                        'Second check - try to strip out special characters (e.g. /p /m ...)
                                        Dim checkCallsign As String = LCase(fullCallsign.ToString())

                                        ' Only these suffixes trigger a second lookup, and the
                                        ' stripped call is looked up in lower case. "/mm" is
                                        ' removed before "/m", so "DL1XYZ/MM" becomes "dl1xyz" and
                                        ' not "dl1xyzm".
                                        If InStr(checkCallsign, "/p") > 0 Or InStr(checkCallsign, "/m") > 0 Or InStr(checkCallsign, "/mm") > 0 Or InStr(checkCallsign, "/am") > 0 Then
                                            checkCallsign = Replace(checkCallsign, "/p", "")
                                            checkCallsign = Replace(checkCallsign, "/mm", "")
                                            checkCallsign = Replace(checkCallsign, "/m", "")
                                            checkCallsign = Replace(checkCallsign, "/am", "")

                                            qrzanswer = Await getQRZDataAsync(checkCallsign)
                                            qrzname = myGetDicValue(qrzanswer, "name")
                                            qrzfname = myGetDicValue(qrzanswer, "fname")
                                            qrzdxcc = myGetDicValue(qrzanswer, "dxcc")

                                            If String.IsNullOrEmpty(qrzname) And String.IsNullOrEmpty(qrzfname) And String.IsNullOrEmpty(qrzdxcc) = True Then
                                                foundOnQRZ = False
                                                writeOutput("Ignoring spot " & fullCallsign.ToString() & " (Spotter: " & spotter.ToString() & ") - " & fullCallsign.ToString() & " not found on qrz.com (checked all versions without suffix)")
                                            Else
                                                foundOnQRZ = True
                                                writeDebug("Callsign found on QRZ.com: " & checkCallsign & " (removed all suffixes)")
                                                writeOutput("QRZ.com query: No entry found for '" & fullCallsign.ToString() & "'. But found entry for '" & UCase(checkCallsign) & "'", True)
                                            End If
                                        Else
                                            ' Calls without one of the listed suffixes, such as
                                            ' "EA8/DL1XYZ", get no second lookup and are rejected
                                            ' at once.
                                            foundOnQRZ = False
                                            writeOutput("Ignoring spot " & fullCallsign.ToString() & " (Spotter: " & spotter.ToString() & ") - " & fullCallsign.ToString() & " not found on qrz.com")
                                        End If
                                    Else
                                        foundOnQRZ = True
                                        writeDebug("Callsign found on QRZ.com: " & fullCallsign.ToString())
                                    End If
                                Else
                                    writeDebug("tcpListenerPassiv - qrz.com-check disabled")
                                    foundOnQRZ = True
                                End If
SkipQRZTest:

                                ' The link always uses the full spotted call, even when only the
                                ' stripped call was found.
                                Dim qrzLink As String = $"https://qrz.com/db/{fullCallsign}"

                                writeDebug($"tcpListenerPassiv: check if new spot ({fullCallsign},{spotter},{spottime}) is already in table")

                                'If grid empty then add spot
                                If (DataGridView1.Rows.Count = 0) Then
                                    writeDebug($"tcpListenerPassiv: grid has now rows, set add to true")
                                    add = True
                                End If

                                'If grid not empty then check for dups (frequency is compared unless DisableFreqCheck is set)
                                For Each row As DataGridViewRow In DataGridView1.Rows
                                    ' With DisableFreqCheck set, only callsign, spotter and time
                                    ' are compared. Otherwise the same call, spotter and time on
                                    ' another frequency is added as a new row.
                                    If DisableFreqCheck = True Then
                                        writeDebug($"tcpListenerPassiv: checking row: {row.Cells("Callsign").Value}, {row.Cells("Spotter").Value}, {row.Cells("Time").Value}")
                                        writeDebug($"tcpListenerPassiv: to check: {fullCallsign.ToString()},{spotter.ToString()},{dxtime.ToString()}")
                                        'Check only callsign, spotter and time
                                        If row.Cells("Callsign").Value = fullCallsign.ToString() And row.Cells("Spotter").Value = spotter.ToString() And row.Cells("Time").Value = dxtime.ToString() Then
                                            add = False
                                            writeDebug($"tcpListenerPassiv: checking rows for existing entry. found one - set add to false")
                                        End If
                                    Else
                                        writeDebug($"tcpListenerPassiv: checking row: {row.Cells("Callsign").Value}, {row.Cells("Spotter").Value}, {row.Cells("Time").Value}, {row.Cells("Freq").Value}")
                                        writeDebug($"tcpListenerPassiv: to check: {fullCallsign.ToString()},{spotter.ToString()},{dxtime.ToString()},{frequency.ToString()}")
                                        ' Time is compared with dxtime's text and Freq with the
                                        ' formatted frequency text from above, so both sides must
                                        ' be formatted the same way to match.
                                        If row.Cells("Callsign").Value = fullCallsign.ToString() And row.Cells("Spotter").Value = spotter.ToString() And row.Cells("Time").Value = dxtime.ToString() And CStr(frequency) = row.Cells("Freq").Value.ToString() Then
                                            add = False
                                            writeDebug($"tcpListenerPassiv: checking rows for existing entry. found one - set add to false")
                                        Else
                                            writeDebug($"tcpListenerPassiv: checking rows for existing entry. found none - keep add to true")
                                        End If

                                    End If
                                Next

                                writeDebug($"tcpListenerPassiv: after checking datagrid. add={add}")
                                writeDebug($"tcpListenerPassiv: foundOnQRZ for {fullCallsign.ToString()}={foundOnQRZ}")

                                'Don't add spot if not found on qrz.com
                                If foundOnQRZ = False Then
                                    add = False
                                    writeDebug($"tcpListenerPassiv: not on qrz.com - set add to False")
                                End If

                                ' LoTW/eQSL/Clublog user check (only if a user list is loaded)
                                If QslUsers IsNot Nothing Then
                                    If QslUsers.IsLotwLoaded OrElse QslUsers.IsEqslLoaded OrElse QslUsers.IsClublogLoaded Then
                                        QSLsources = QslUsers.GetUserSourcesShort(fullCallsign)
                                    End If
                                End If

                                'Add new spots to datagrid if not already in grid
                                If add = True Then
                                    DataGridView1.Visible = True
                                    writeDebug($"tcpListenerPassiv: add=true, adding {fullCallsign.ToString()}")
                                    newSpot = True

                                    DataGridView1.BackgroundColor = Color.Black

                                    Dim rowindex As Integer
                                    ' The sixth value fills the "neu" column. "1" marks the row
                                    ' for highlighting, while rows added with alerting disabled
                                    ' are stored blank and are never highlighted later.
                                    If alertingDisabled = False Then
                                        ' The values must follow the grid's column order, 27 cells
                                        ' in all.
                                        rowindex = DataGridView1.Rows.Add(fullCallsign, entity, continent, spotter, frequency, "1", band, fmode, dxtime, spotSource, comment, qrzLink, "QRZ",
                                                                          Summit, SummitName, SummitMeters, SummitPoints, WWFFRef, WWFFName, WWFFDivision, state, IOTA, IOTAGroupName, triggerComment, QSLsources, snr, speed)
                                    Else
                                        rowindex = DataGridView1.Rows.Add(fullCallsign, entity, continent, spotter, frequency, "", band, fmode, dxtime, spotSource, comment, qrzLink, "QRZ",
                                                                          Summit, SummitName, SummitMeters, SummitPoints, WWFFRef, WWFFName, WWFFDivision, state, IOTA, IOTAGroupName, triggerComment, QSLsources, snr, speed)
                                    End If

                                    ' The Time cell keeps the full DateTime for sorting and
                                    ' comparison and only displays HH:mm.
                                    DataGridView1.Rows(rowindex).Cells("time").Style.Format = "HH:mm"
                                    DataGridView1.Rows(DataGridView1.Rows.Count - 1).Height = DataGridView1.DefaultCellStyle.Font.Height + 4
                                    DataGridView1.AutoResizeColumn(DataGridView1.Columns("Callsign").Index, DataGridViewAutoSizeColumnMode.AllCells)
                                    DataGridView1.AutoResizeColumn(DataGridView1.Columns("Band").Index, DataGridViewAutoSizeColumnMode.AllCells)
                                    DataGridView1.AutoResizeColumn(DataGridView1.Columns("mode").Index, DataGridViewAutoSizeColumnMode.AllCells)
                                    DataGridView1.ClearSelection()

                                    ' alertbody collects every spot added in this batch for the
                                    ' balloon text.
                                    alertbody = alertbody + vbCrLf + $"{fullCallsign.ToString()} on {frequency.ToString()} ({band.ToString()}/{UCase(fmode.ToString())}{FormatSignalInfoForNotification(SignalInfo)}) UTC {spottime.ToString()}"

                                    ' Each array grows by one slot, and the new slot is filled at
                                    ' index i.
                                    ReDim Preserve ocall(i)
                                    ReDim Preserve ofreq(i)
                                    ReDim Preserve oband(i)
                                    ReDim Preserve omode(i)
                                    ReDim Preserve ogesendet(i)
                                    ReDim Preserve oRawSignal(i)
                                    ocall(i) = fullCallsign.ToString
                                    ofreq(i) = frequency.ToString
                                    oband(i) = band.ToString
                                    omode(i) = fmode.ToString
                                    ogesendet(i) = spottime.ToString
                                    oRawSignal(i) = SignalInfo
                                    i = i + 1

                                    'sort table
                                    If timesort = "DESC" Then
                                        DataGridView1.Sort(DataGridView1.Columns("Time"), System.ComponentModel.ListSortDirection.Descending)
                                    Else
                                        DataGridView1.Sort(DataGridView1.Columns("Time"), System.ComponentModel.ListSortDirection.Ascending)
                                    End If
                                End If
                            Catch ex As Exception
                                writeDebug("ERROR on json parsing. ex=" & ex.Message)
                                writeDebug("Stacktrace=" & ex.StackTrace)
                            End Try
                        Next

                        'turn flash on
                        Dim newCount As Double

                        ' With alerting disabled the count is zero, so the button and tray show 0
                        ' and Flash is not triggered.
                        If alertingDisabled = True Then
                            newCount = 0
                        Else
                            newCount = getUnconfirmedCount()
                        End If

                        ' This block runs only when this batch added at least one row.
                        If newSpot = True Then
                            writeDebug("newSpot is true")
                            ' bring2front is compared as the string "1", not as a Boolean.
                            If bring2front = "1" Then
                                writeDebug("bring main window to front")
                                'Main-Window to front and unhide
                                form1visibility = True
                                Me.Visible = True
                                Me.Opacity = 1
                                Me.WindowState = FormWindowState.Normal
                                Me.BringToFront()
                                Me.Activate()
                            End If
                            btnOK.Text = "OK" & " (" & newCount & ")"
                            tray.Text = appname & " for " & UCase(user) & " (new: " & newCount & ")" & vbLf & "Right Click for options"
                            tray.BalloonTipTitle = "NEW SPOT for " & UCase(user)
                            tray.BalloonTipText = vbCrLf & vbCrLf & alertbody
                            If alertingDisabled = False AndAlso DisTrayNot = False Then
                                writeDebug("tray notification not disabled - show tray notification")
                                ' The balloon tip is asked to stay up for 3000 ms.
                                tray.ShowBalloonTip(3000)
                            End If
                            If alertingDisabled = False Then
                                If UseWinNot = True Then
                                    writeDebug("use windows notification enabled - open notification window")
                                    'Open spot-notification-window to show the new spots
                                    ' Pads calls and frequencies to the longest in this batch,
                                    ' e.g. "K1ABC" next to "DL1XYZ/P" (8 characters) gets 3
                                    ' trailing spaces.
                                    For k As Integer = 0 To UBound(ocall, 1)
                                        ' ocall has at least one filled entry here, because
                                        ' newSpot is True only after an add.
                                        If ocall(k).Length > calllen Then calllen = ocall(k).Length
                                    Next
                                    For k As Integer = 0 To UBound(ofreq, 1)
                                        If ofreq(k).Length > freqlen Then freqlen = ofreq(k).Length
                                    Next
                                    For k As Integer = 0 To UBound(ocall, 1)
                                        Dim lcall As String = ocall(k).PadRight(calllen)
                                        Dim lfreq As String = ofreq(k).PadRight(freqlen)
                                        Dim lband As String = oband(k)
                                        Dim lmode As String = UCase(omode(k))
                                        Dim lgesendet As String = ogesendet(k)
                                        Dim lSignal As String = FormatSignalInfoForNotification(oRawSignal(k))
                                        alerttext = alerttext + vbCrLf + $"{lcall} on {lfreq} ({lband}/{lmode}{lSignal}) UTC {lgesendet}"
                                    Next
                                    ' The new lines are appended to the label's current text
                                    ' instead of replacing it.
                                    notification.lblContent.Text = notification.lblContent.Text & alerttext
                                    notification.Show()
                                    notification.BringToFront()
                                    'auto-adjust window height for single line (empty lblcontent = 78px)
                                    Dim contentHeight As Double = notification.lblContent.Height
                                    ' For example, a label 120 px high gives an excess of 42, and
                                    ' the window grows by 52, the excess plus a 10 px margin. At
                                    ' 78 px or less the height is unchanged.
                                    If contentHeight > 78 Then
                                        Dim excess As Double = contentHeight - 78
                                        notification.Height += excess + 10
                                    End If
                                    If NotificationOnTop = True Then notification.TopMost = True
                                End If
                                ' The red tray icon is set only when alerting is enabled.
                                tray.Icon = My.Resources.hamalertred
                            End If
                        End If

                        ' Every row still marked "1" is recoloured, not only this batch's rows,
                        ' because sorting can move rows anywhere.
                        If alertingDisabled = False Then
                            For Each row As DataGridViewRow In DataGridView1.Rows
                                'highlight new callsigns
                                If row.Cells("neu").Value = "1" Then
                                    For Each cell As Object In row.Cells
                                        cell.Style.BackColor = NewBGColor
                                        cell.Style.ForeColor = newFGColor
                                    Next
                                End If
                            Next
                            DataGridView1.ClearSelection()
                        Else
                            ' With alerting disabled, every row is reset, including rows
                            ' highlighted earlier.
                            For Each row As DataGridViewRow In DataGridView1.Rows
                                'reset the datagrid to black
                                For Each cell As Object In row.Cells
                                    cell.Style.BackColor = Color.Black
                                    cell.Style.ForeColor = Color.White
                                Next
                            Next
                        End If

                        'Scroll To First displayed scrolling row
                        Try
                            ' Setting the index throws for an empty grid, where RowCount - 1 is
                            ' -1, or for a row that cannot be shown. The Catch ignores that error.
                            If timesort = "DESC" Then
                                DataGridView1.FirstDisplayedScrollingRowIndex = 0
                            Else
                                DataGridView1.FirstDisplayedScrollingRowIndex = DataGridView1.RowCount - 1
                            End If
                        Catch ex As Exception
                        End Try

                        ' add holds only the last object's result. If that object was a duplicate
                        ' or rejected, spotsConfirmed becomes True even when earlier objects were
                        ' added. An empty batch leaves add True.
                        If add = False Then
                            spotsConfirmed = True
                        End If

                        If alertingDisabled = False Then
                            ' hideflash suppresses exactly one flash and is then reset.
                            If hideflash = False Then
                                If newCount > 0 Then
                                    writeDebug("activate flashing")
                                    Flash()
                                Else
                                    writeDebug("flashing is active, but unconfirmed = 0 => no flashing")
                                End If
                            Else
                                hideflash = False
                            End If
                        End If

                    End If

                    ' readInterval keeps its default of 0 here, so the Do loop exits after every
                    ' read and the outer While checks its conditions again.
                    If Not (readInterval > 0) Then Exit Do
                Loop

            End While

        Catch ex As OperationCanceledException
            ' Cancellation ends the listener without calling HandleConnectionLoss.
            writeDebug("tcpListenerPassiv canceled")

        Catch ex As Exception
            writeDebug("ERROR: tcpListenerPassiv DisconnectRequested=" & disconnectrequested)
            ' This path is reached by a closed socket, a failed read, or any error outside the
            ' per-object Try, such as the UI updates after the loop. The listener then ends.
            HandleConnectionLoss(runId, "listener", ex)
        End Try

    End Function

#End Region

End Class
