Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports Hamalert_Cluster

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
<Assembly: TestCollectionOrderer("Hamalert_Cluster.CollectionsByName", "Tests")>

''' <summary>
''' A HamAlert cluster that the tests control: login, set/json, echo, and spots sent on request.
''' </summary>
Public Class FakeCluster
    ''' <summary>
    ''' Listening on port 0 lets the system pick a free port, which is read back after Start.
    ''' </summary>
    Public ReadOnly Port As Integer
    ''' <summary>
    ''' Holds every line from every logged-in client, in arrival order, and is guarded by SyncLock
    ''' Received.
    ''' </summary>
    Public ReadOnly Received As New List(Of String)
    ''' <summary>
    ''' Counts successful logins and is incremented under the clients lock.
    ''' </summary>
    Public Logins As Integer
    Private ReadOnly listener As New TcpListener(IPAddress.Loopback, 0)
    ''' <summary>
    ''' Holds only the connections that passed the password check; Send writes to these.
    ''' </summary>
    Private ReadOnly clients As New List(Of TcpClient)

    ''' <summary>
    ''' Listening starts before the constructor returns, so Port is valid and connections queue
    ''' until the accept thread takes them.
    ''' </summary>
    Public Sub New()
        listener.Start()
        Port = CType(listener.LocalEndpoint, IPEndPoint).Port
        Dim t As New Thread(AddressOf AcceptLoop) With {.IsBackground = True}
        t.Start()
    End Sub

    ''' <summary>
    ''' Runs for the life of the process on a background thread and gives each connection its own
    ''' Serve thread.
    ''' </summary>
    Private Sub AcceptLoop()
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Serve(client)) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub

    ''' <summary>
    ''' The client must answer the user and password prompts. Any password other than "secret"
    ''' closes the connection before it is added to clients. After login, each line is recorded
    ''' until the client closes (ReadLine returns Nothing) or any exception ends the thread.
    ''' </summary>
    Private Sub Serve(client As TcpClient)
        Try
            Dim reader As New StreamReader(client.GetStream(), Encoding.ASCII)
            Write(client, "login: ")
            Dim user As String = reader.ReadLine()
            Write(client, "password: ")
            If reader.ReadLine() <> "secret" Then
                client.Close()
                Return
            End If
            SyncLock clients
                clients.Add(client)
                Logins += 1
            End SyncLock
            Write(client, "Hello " & user & ", this is HamAlert" & vbCrLf)
            Do
                Dim line As String = reader.ReadLine()
                If line Is Nothing Then Exit Do
                SyncLock Received
                    Received.Add(line)
                End SyncLock
                ' The two checks are independent: set/json gets "Operation successful", and "echo
                ' x" gets x back.
                If line = "set/json" Then Write(client, "Operation successful" & vbCrLf)
                If line.StartsWith("echo ") Then Write(client, line.Substring(5) & vbCrLf)
            Loop
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes the text as ASCII without adding a line ending, which the prompts rely on.
    ''' </summary>
    Private Sub Write(client As TcpClient, text As String)
        Dim bytes = Encoding.ASCII.GetBytes(text)
        client.GetStream().Write(bytes, 0, bytes.Length)
    End Sub

    ''' <summary>
    ''' Iterates over a copy so that a client whose write fails with IOException can be removed
    ''' inside the loop.
    ''' </summary>
    Public Sub Send(text As String)
        SyncLock clients
            For Each c In clients.ToArray()
                Try
                    Write(c, text & vbCrLf)
                Catch ex As IOException
                    clients.Remove(c)
                End Try
            Next
        End SyncLock
    End Sub

    ''' <summary>
    ''' Drops every logged-in connection, after which the program must connect and log in again.
    ''' </summary>
    Public Sub CloseAll()
        SyncLock clients
            For Each c In clients
                c.Close()
            Next
            clients.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Prefix match, so "sh/dx/100" and "sh/dx 100" are counted separately.
    ''' </summary>
    Public Function Count(line As String) As Integer
        SyncLock Received
            Return Received.Where(Function(l) l.StartsWith(line)).Count()
        End SyncLock
    End Function
End Class

''' <summary>
''' Starts the program once, as My.Application starts it, on its own thread, with an INI file
''' written beside the test assembly that points it at the FakeCluster.
''' </summary>
Public Class AppFixture
    Implements IDisposable
    ''' <summary>
    ''' Initialised before the body of Shared Sub New runs, which needs its port for the INI.
    ''' </summary>
    Public Shared ReadOnly Cluster As New FakeCluster()
    ''' <summary>
    ''' The program reads its INI beside the executable, the same folder as the test assembly.
    ''' </summary>
    Public Shared ReadOnly IniFile As String = Path.Combine(Application.StartupPath, "HamAlert Cluster.ini")
    Private Shared mainForm As Form
    Private Shared uiThread As Thread

    ''' <summary>
    ''' Runs on the first use of AppFixture. Deleting old debug logs first lets Log see only this
    ''' run. The INI logs in with the password Serve accepts, turns on the debug log, and points the
    ''' program at the loopback port.
    ''' </summary>
    Shared Sub New()
        For Each f In Directory.GetFiles(Application.StartupPath, "hamalert_debug_*.log")
            File.Delete(f)
        Next
        File.WriteAllText(IniFile, "[General]" & vbLf & "User=N0CALL" & vbLf & "PW=secret" & vbLf & "Debug=1" & vbLf &
                          "DisableCheckUpdate=1" & vbLf & "SendShDxAfterStartup=1" & vbLf & "DisableFlashing=1" & vbLf &
                          "[Network]" & vbLf & "Host=127.0.0.1" & vbLf & "Port=" & Cluster.Port & vbLf)
        ' The program runs its own message loop on a separate STA thread, as Windows Forms
        ' requires, while the test thread keeps going.
        uiThread = New Thread(Sub()
                                  Launched.Program = New My.MyApplication()
                                  Launched.Program.Run(New String() {})
                              End Sub)
        uiThread.SetApartmentState(ApartmentState.STA)
        uiThread.Start()
        ' Shown: under Mono the form gets a new handle while it loads, and meanwhile Invoke would run
        ' on the caller's thread.
        WaitUntil(Function() Application.OpenForms.OfType(Of form1)().Any(Function(f) f.IsHandleCreated AndAlso f.Visible AndAlso f.InvokeRequired), 30)
        Thread.Sleep(500)
        ' Must be set before any Ui call, including the one in the next line, because Ui invokes
        ' through it.
        mainForm = Application.OpenForms.OfType(Of form1)().First()
        WaitUntil(Function() Ui(Function() My.Forms.form1.connected), 30)
    End Sub

    ''' <summary>
    ''' Stays True until the program's message loop has ended.
    ''' </summary>
    Public Shared ReadOnly Property Running As Boolean
        Get
            Return uiThread.IsAlive
        End Get
    End Property

    ''' <summary>Ends the program as its Exit button does, unless a test has ended it.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Join waits at most 10 s, so a program that does not exit does not hang the test run.
        If Running Then Ui(Sub() My.Forms.form1.btnExit_Click(Nothing, EventArgs.Empty))
        uiThread.Join(10000)
    End Sub

    ''' <summary>Runs f on the program's UI thread, where My.Forms holds the program's forms.</summary>
    Public Shared Function Ui(Of T)(f As Func(Of T)) As T
        ' Invoke blocks until f returns, and an exception thrown in f is raised in the caller.
        Return CType(mainForm.Invoke(f), T)
    End Function

    Public Shared Sub Ui(a As Action)
        mainForm.Invoke(a)
    End Sub

    ''' <summary>
    ''' Does not wait. Use it when the action opens a modal dialog, which would keep Invoke from
    ''' returning until the dialog closes.
    ''' </summary>
    Public Shared Sub UiBegin(a As Action)
        mainForm.BeginInvoke(a)
    End Sub

    ''' <summary>Waits for a message box of the program, closes it and returns its text.</summary>
    Public Shared Function DismissMessageBox() As String
        ' Finds the box by the type name MessageBoxForm and reads its text from the private field
        ' msgbox_text.
        Dim isBox As Func(Of Form, Boolean) = Function(f) f.GetType().Name = "MessageBoxForm"
        WaitUntil(Function() Ui(Function() Application.OpenForms.Cast(Of Form)().Any(isBox)), 10)
        Return Ui(Function()
                      Dim box = Application.OpenForms.Cast(Of Form)().First(isBox)
                      Dim text = CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
                      box.Close()
                      Return text
                  End Function)
    End Function

    Public Shared Sub WaitUntil(condition As Func(Of Boolean), seconds As Double)
        Dim deadline = DateTime.UtcNow.AddSeconds(seconds)
        ' The condition is checked before the deadline, so one that is already true returns at
        ' once. Otherwise it polls every 100 ms.
        Do Until condition()
            If DateTime.UtcNow > deadline Then Throw New TimeoutException("condition not met")
            Thread.Sleep(100)
        Loop
    End Sub

    ''' <summary>Connected, grid empty, spots confirmed, settings as the INI holds them.</summary>
    Public Shared Sub Reset(ParamArray iniValues As String())
        ' The arguments must come in key and value pairs. An odd count makes iniValues(i + 1) out
        ' of range.
        For i As Integer = 0 To iniValues.Length - 1 Step 2
            helper.INI_WriteValueToFile("General", iniValues(i), iniValues(i + 1), IniFile)
        Next
        ' Clears TelnetRestartNeeded before InitApp re-reads the INI, then confirms and empties
        ' the grid, all in one UI call.
        Ui(Sub()
               My.Forms.form1.TelnetRestartNeeded = False
               My.Forms.form1.InitApp()
               My.Forms.form1.confirmOK()
               My.Forms.form1.clearTable()
           End Sub)
        ' Reconnects only if the connection is down, waiting up to 20 s.
        If Not Ui(Function() My.Forms.form1.connected) Then
            Ui(Sub() My.Forms.form1.btnConnect.PerformClick())
            WaitUntil(Function() Ui(Function() My.Forms.form1.connected), 20)
        End If
    End Sub

    ''' <summary>
    ''' Band, mode, entity, continent and source are fixed. The values are joined unescaped, so they
    ''' must not contain quotes, and extra must begin with a comma.
    ''' </summary>
    Public Shared Function Spot(callsign As String, spotter As String, frequency As String, time As String, Optional extra As String = "") As String
        Return "{""fullCallsign"":""" & callsign & """,""callsign"":""" & callsign & """,""spotter"":""" & spotter &
               """,""frequency"":""" & frequency & """,""band"":""20m"",""mode"":""cw"",""time"":""" & time &
               """,""entity"":""Germany"",""continent"":""EU"",""source"":""rbn""" & extra & "}"
    End Function

    ''' <summary>Calls a handler or method of the program's that is not public, on its thread.</summary>
    Public Shared Function CallPrivate(target As Object, name As String, ParamArray args As Object()) As Object
        ' Finds public or non-public instance methods. Any exception from the method arrives
        ' wrapped in TargetInvocationException, which is why callers use GetBaseException.
        Return Ui(Function() target.GetType().GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).Invoke(target, args))
    End Function

    ''' <summary>The QRZ section of the INI; a password is stored encrypted, as Settings does.</summary>
    Public Shared Sub SetQrz(ignore As String, user As String, pw As String)
        helper.INI_WriteValueToFile("QRZ", "ignore", ignore, IniFile)
        helper.INI_WriteValueToFile("QRZ", "user", user, IniFile)
        ' An empty password is stored empty; any other password is encrypted with the same key
        ' Decrypt is given in StartTests.
        helper.INI_WriteValueToFile("QRZ", "pw", If(pw = "", "", Encryptor.Encrypt(pw, "ENCRYPTION_KEY_PLACEHOLDER")), IniFile)
    End Sub

    ''' <summary>The program's debug logs, read while it writes them.</summary>
    Public Shared Function Log() As String
        Return String.Join("", Directory.GetFiles(Application.StartupPath, "hamalert_debug_*.log").Select(
            Function(f)
                ' FileShare.ReadWrite lets the file open while the program still holds it for
                ' writing.
                Using r As New StreamReader(New FileStream(f, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                    Return r.ReadToEnd()
                End Using
            End Function))
    End Function

    Public Shared Function Rows() As Integer
        Return Ui(Function() My.Forms.form1.DataGridView1.Rows.Count)
    End Function

    Public Shared Function Cell(row As Integer, column As String) As String
        ' A cell with no formatted value reads as "".
        Return Ui(Function() CStr(If(My.Forms.form1.DataGridView1.Rows(row).Cells(column).FormattedValue, "")))
    End Function
End Class

''' <summary>The program's application object; not in AppFixture, whose type initializer waits for it.</summary>
Friend Class Launched
    ''' <summary>
    ''' Read by WindowTests to raise the framework's unhandled-exception report.
    ''' </summary>
    Friend Shared Program As My.MyApplication
End Class

''' <summary>
''' Declares the shared collection without a fixture. Only ExitCollection names AppFixture as a
''' fixture, so its Dispose runs after that collection.
''' </summary>
<CollectionDefinition("App")>
Public Class AppCollection
End Class

''' <summary>Runs last: its test ends the program.</summary>
<CollectionDefinition("~Exit")>
Public Class ExitCollection
    Implements ICollectionFixture(Of AppFixture)
End Class

''' <summary>
''' Ordinal order puts "~" (code 126) after every letter, so "~Exit" runs after "App" and after
''' collections named from their class names.
''' </summary>
Public Class CollectionsByName
    Implements ITestCollectionOrderer

    Public Function OrderTestCollections(collections As IEnumerable(Of Abstractions.ITestCollection)) As IEnumerable(Of Abstractions.ITestCollection) Implements ITestCollectionOrderer.OrderTestCollections
        Return collections.OrderBy(Function(c) c.DisplayName, StringComparer.Ordinal)
    End Function
End Class

''' <summary>Answers the program's InputBox titled title with text.</summary>
Public Module InputBoxes
    ''' <summary>
    ''' The caller must have opened the box with UiBegin, because a box opened with Ui would block
    ''' until it closed. The first TextBox gets the text and the OK button is clicked.
    ''' </summary>
    Public Sub Answer(title As String, text As String)
        AppFixture.WaitUntil(Function() AppFixture.Ui(Function() Application.OpenForms.Cast(Of Form)().Any(Function(f) f.Text = title AndAlso f.Visible)), 10)
        AppFixture.Ui(Sub()
                          Dim box = Application.OpenForms.Cast(Of Form)().First(Function(f) f.Text = title AndAlso f.Visible)
                          box.Controls.OfType(Of TextBox)().First().Text = text
                          box.Controls.OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick()
                      End Sub)
    End Sub
End Module
