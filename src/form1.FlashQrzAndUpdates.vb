' Drives the form's attention signals and several background tasks. Flash blinks the output box a
' fixed number of times, while flashbutton keeps the OK button, panel and tray icon alternating
' until spotsConfirmed becomes true, and reports this through flashactive. getQRZDataAsync fetches
' a callsign's XML record from QRZ and flattens it into a dictionary with lowercase keys,
' returning Nothing on blank credentials or any error. The remaining methods check for updates
' unless the ini file disables this, retry the connection from a timer or a button, and wrap
' startup so that exceptions are logged rather than propagated.
Option Explicit On
Imports System.Net
Imports System.Net.Http
Imports System.Threading
Imports System.Xml

Partial Public Class form1
    Inherits System.Windows.Forms.Form

    ' Spot-Flash anzeigen/aktivieren
    Private Async Sub Flash()
        If Not Me.flashingDisabled Then
            Try
                ' The counter rises after each toggle, and the loop exits once it passes 7. That
                ' gives eight toggles 500 ms apart, about four seconds, always ending on
                ' DarkSlateGray whatever the last colour was.
                Dim counter As Integer = 0
                Do
                    Await Task.Delay(500)
                    If rtOutput.BackColor = Color.Red Then
                        rtOutput.BackColor = Color.Black
                    Else
                        rtOutput.BackColor = Color.Red
                    End If
                    counter = counter + 1
                    If counter > 7 Then
                        rtOutput.BackColor = Color.DarkSlateGray
                        Exit Do
                    End If
                Loop
            Catch ex As Exception
                writeDebug("ERROR: flash() ex=" & ex.Message, 0, False)
                writeDebug("ERROR: flash() ex=" & ex.StackTrace, 0, False)
            End Try
        End If
    End Sub

    ' button blinkt so lange bis auf OK klick wenn spot/alarm da ist
    Private Async Sub flashbutton()
        Try
            If Not Me.flashingDisabled Then
                ' spotsConfirmed is checked again once per second. If it is already true, the body
                ' never runs and the idle colours below are applied at once.
                Do Until Me.spotsConfirmed
                    Me.flashactive = True
                    Await Task.Delay(1000)
                    If Me.btnOK.BackColor = Color.Red Then
                        Me.btnOK.BackColor = Color.White
                        Me.btnOK.ForeColor = Color.Red
                        Me.btnPanel.BackColor = Color.Red
                        Me.tray.Icon = My.Resources.hamalertred
                    Else
                        Me.btnOK.BackColor = Color.Red
                        Me.btnOK.ForeColor = Color.White
                        Me.btnPanel.BackColor = Color.Black
                        Me.tray.Icon = My.Resources.hamalertgreen
                    End If
                Loop
                ' Restores the idle look once the spots have been confirmed.
                Me.flashactive = False
                Me.btnOK.BackColor = Color.Lime
                Me.btnOK.ForeColor = Color.Black
                Me.btnPanel.BackColor = Color.Black
                Me.tray.Icon = My.Resources.hamalertgreen
            End If
        Catch ex As Exception
            writeDebug("ERROR: flashbutton ex=" & ex.Message, 0, False)
            writeDebug("ERROR: flashbutton ex=" & ex.StackTrace, 0, False)
        End Try
    End Sub

    Public Async Function getQRZDataAsync(callsign As String) As Task(Of Dictionary(Of String, String))
        writeDebug("getQRZDataAsync for " & callsign, 0, False)

        Try
            ' With a blank user or password, no request is made. Callers get Nothing both here and
            ' on any failure, so they must handle Nothing.
            If String.IsNullOrWhiteSpace(Me.qrzuser) OrElse String.IsNullOrWhiteSpace(Me.qrzpwDecrypted) Then
                Return Nothing
            End If

            Dim url As String = "https://xmldata.qrz.com/xml/current/?username=" + Me.qrzuser + ";password=" + Me.qrzpwDecrypted + ";callsign=" + callsign
            Using client As HttpClient = New HttpClient()
                client.Timeout = TimeSpan.FromSeconds(10) ' Set a timeout

                Using response As HttpResponseMessage = Await client.GetAsync(url)
                    ' A non-200 status throws. The Catch below turns this into a Nothing result
                    ' after logging.
                    If response.StatusCode <> HttpStatusCode.OK Then
                        writeDebug("getQRZDataAsync - response status is NOT OK - return nothing", 0, False)
                        Throw New Exception("Could not retrieve document from the URL, response code: " & response.StatusCode)
                    End If

                    writeDebug("getQRZDataAsync - response status is OK", 0, False)

                    Dim responseContent As String = Await response.Content.ReadAsStringAsync()
                    Dim doc As New XmlDocument()
                    doc.LoadXml(responseContent)

                    Dim elemList As XmlNodeList = doc.DocumentElement.SelectNodes("/*")
                    Dim qrzDict As Dictionary(Of String, String) = New Dictionary(Of String, String)()
                    ' Adding "callsign" first means any returned element whose lowercased name is
                    ' callsign is skipped by the ContainsKey check. For duplicate names, the first
                    ' occurrence wins.
                    qrzDict.Add("callsign", callsign)

                    For Each nodeParent As XmlNode In elemList
                        For Each node As XmlNode In nodeParent.FirstChild

                            ' Semicolons are removed from values, and keys are lowercased so
                            ' lookups do not depend on case.
                            Dim value As String = Replace(node.InnerText, ";", "")
                            Dim key As String = LCase(node.Name)

                            If Not (qrzDict.ContainsKey(key)) Then
                                qrzDict.Add(key, value)
                            End If
                        Next
                    Next
                    Return qrzDict
                End Using
            End Using

        Catch ex As Exception
            writeDebug("ERROR: getQRZDataAsync ex=" & ex.Message, 0, False)
            writeDebug("ERROR: getQRZDataAsync ex=" & ex.StackTrace, 0, False)
            Return Nothing
        End Try
    End Function

    'checks if a update is available in the background during start
    Private Async Function checkForUpdatesAsync(inifile As String) As Task
        ' Only the exact value "1" disables the check. A missing key yields the default "", so the
        ' check runs.
        If Not (INI_ReadValueFromFile("General", "DisableCheckUpdate", "", inifile) = "1") Then
            writeDebug("Checking for updates ...", 0, False)
            Await updater.CheckVersionAsync()
        Else
            writeDebug("Checking for updates is disabled", 0, False)
        End If
    End Function

    ''' <summary>
    ''' The timer is stopped before awaiting, so it cannot tick again while an attempt is in
    ''' progress. A new attempt is only scheduled if the attempt failed and connected is still
    ''' false.
    ''' </summary>
    Private Async Sub TimerReconnect_Tick(sender As Object, e As EventArgs) Handles TimerReconnect.Tick
        If connected = True Then
            TimerReconnect.Stop()
            writeDebug("TimerReconnect. We have connection. Stopping Timer", 0, False)
        Else
            writeDebug("TimerReconnect. Trying to reconnect", 0, False)
            TimerReconnect.Stop()
            Dim recOK = Await ConnectAndStartSessionAsync("timer reconnect", 5000, HeartbeatInitialDelaySeconds, CancellationToken.None)
            If recOK = False AndAlso connected = False Then
                ScheduleReconnect("timer reconnect retry")
            End If
        End If
    End Sub

    ''' <summary>
    ''' The output is cleared before a manual connection attempt.
    ''' </summary>
    Private Async Sub Button5_Click_1(sender As Object, e As EventArgs)
        rtOutput.Text = ""
        Dim connectok = Await ConnectAndStartSessionAsync("manual retry button", 5000, HeartbeatInitialDelaySeconds, CancellationToken.None)
        If connected Then
            tray.Icon = My.Resources.hamalertgreen
        ElseIf connectok = False Then
            writeDebug("Error on login. Pls check user and password!", 0, False)
            writeOutput("ERROR on login. Please check user and password in the settings!", False)
            ' The form is made visible, opaque, restored and focused so that the user sees the
            ' login error.
            form1visibility = True
            Me.Visible = True
            Me.Opacity = 1
            Me.WindowState = FormWindowState.Normal
            Me.BringToFront()
            Me.Activate()
        End If
    End Sub

    ''' <summary>
    ''' Exceptions from InitApp are caught here, so a startup failure is logged and shown instead of
    ''' faulting the returned task.
    ''' </summary>
    Private Async Function StartInitialAppLoadAsync() As Task
        Try
            Await InitApp()
        Catch ex As Exception
            writeDebug("StartInitialAppLoadAsync ex=" + ex.Message, 0, False)
            writeDebug("StartInitialAppLoadAsync ex=" + ex.StackTrace, 0, False)
            writeOutput("ERROR during startup initialization", False)
        End Try
    End Function

End Class
