' Shared helpers for a Windows Forms app that write debug and status text, read and write INI
' settings, check a donation key and turn spot times into UTC dates. The debug log and the output
' box both go through the main form's window thread, so calls from worker threads are forwarded
' there first. The donation key is a short hash of callsign, product name and a fixed seed;
' CheckDonationKey recomputes it from the stored INI values, and EnterDonationKey writes new
' values and then awaits the form's InitApp.
Imports Newtonsoft.Json.Linq
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text

Module helper
    Private debugfile As String
    Private fs As FileStream
    <DllImport("kernel32.dll", EntryPoint:="FreeConsole")>
    Private Function FreeConsole() As Boolean
    End Function
    Private debugAbort As Boolean = False

    ''' <summary>
    ''' Any text Double.TryParse accepts counts as valid, e.g. "7300" gives True and "" or "abc"
    ''' gives False; the Try turns any conversion error into False.
    ''' </summary>
    Function isValidPort(portStr) As Boolean
        Try
            Dim portStrIn As String = portStr
            Dim portOut As Double = 0
            If Not Double.TryParse(portStrIn, portOut) Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' code picks the console colour (see writeToConsole). forceWrite logs even when form1.debug is
    ''' off, but then skips the console.
    ''' </summary>
    Sub writeDebug(ByVal txt As String, Optional code As Short = 0, Optional ByVal forceWrite As Boolean = False)
        ' Like writeOutput, this checks the default instance without creating it: on another thread
        ' it would be a second form1, so the line is handed to the program's window thread.
        If My.Forms.m_form1 Is Nothing Then
            Dim main As form1 = Windows.Forms.Application.OpenForms.OfType(Of form1)().FirstOrDefault()
            If main IsNot Nothing AndAlso main.IsHandleCreated Then
                main.BeginInvoke(New Action(Of String, Short, Boolean)(AddressOf writeDebug), txt, code, forceWrite)
            End If
            Exit Sub
        End If
        ' Once debugAbort is set after one failed write, nothing more is logged for the rest of
        ' the run.
        If forceWrite OrElse form1.debug Then
            Try
                If Not debugAbort Then
                    Dim logpath As String = Windows.Forms.Application.StartupPath
                    If Not Directory.Exists(logpath) Then
                        Throw New Exception($"Folder '{logpath}' does not exist!")
                    End If
                    ' In VB an unset string equals "", so the log file is created and opened as
                    ' file number 1 on the first write only; later lines reuse that number.
                    If debugfile = "" Then
                        Dim now As DateTime = DateTime.Now
                        Dim timestamp As String = now.ToString("ddMMyyyy_HHmmss")
                        If logpath = "" Then
                            logpath = My.Computer.FileSystem.SpecialDirectories.MyDocuments
                        End If
                        ' Each run gets its own file, e.g. hamalert_debug_05032024_142233.log,
                        ' because the name carries the start time to the second.
                        debugfile = logpath + "\hamalert_debug_" & timestamp & ".log"
                        FileOpen(1, debugfile, OpenMode.Output, OpenAccess.Write, OpenShare.Shared)
                    End If
                    Dim now1 As DateTime = DateTime.Now
                    Dim timestamp1 As String = now1.ToString("dd.MM.yyyy HH:mm:ss")
                    Dim line As String = timestamp1 & ": " & txt & vbLf
                    Print(1, line)
                    If Not forceWrite AndAlso form1.debugconsole Then
                        writeToConsole(timestamp1 & ": " & txt, code)
                    End If
                End If
            Catch ex As Exception
                ' The message box shows only on the first failure, because the flag set next stops
                ' further attempts.
                MsgBox($"Error writing debug-file. Exception:{ex.Message}")
                debugAbort = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' A console window is allocated the first time one is needed. Colours are 1 green, 2 red, 3
    ''' dark yellow and anything else white; console errors are ignored.
    ''' </summary>
    Private Sub writeToConsole(ByVal str As String, code As Short)
        If GetConsoleWindow() = IntPtr.Zero Then
            AllocConsole()
        End If
        Try
            If code = 2 Then
                Console.ForegroundColor = ConsoleColor.Red
            ElseIf code = 1 Then
                Console.ForegroundColor = ConsoleColor.Green
            ElseIf code = 3 Then
                Console.ForegroundColor = ConsoleColor.DarkYellow
            Else
                Console.ForegroundColor = ConsoleColor.White
            End If
            Console.WriteLine(str)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' state True is green, Nothing is gray and False is salmon.
    ''' </summary>
    Sub writeOutput(ByVal txt As String, Optional ByVal state As Boolean? = Nothing)
        If My.Forms.m_form1 IsNot Nothing Then
            If Not form1.IsDisposed Then
                If form1.InvokeRequired Then
                    form1.BeginInvoke(New Action(Of String, Boolean?)(AddressOf writeOutput), txt, state)
                Else
                    ' With state Nothing the comparison is Nothing, which If treats as false, so
                    ' control reaches the Is Nothing branch instead of the salmon one.
                    If state = True Then
                        ' The selection colour is set before AppendText so the new line takes it;
                        ' then the caret is moved to the end and scrolled into view.
                        form1.rtOutput.SelectionColor = Color.Lime
                    ElseIf state Is Nothing Then
                        form1.rtOutput.SelectionColor = Color.LightGray
                    Else
                        form1.rtOutput.SelectionColor = Color.LightSalmon
                    End If
                    form1.rtOutput.AppendText("> " & txt & vbCrLf)
                    form1.rtOutput.SelectionStart = form1.rtOutput.Text.Length
                    form1.rtOutput.ScrollToCaret()
                End If
            End If
        End If
    End Sub

    Function INI_ReadValueFromFile(strSection As String, strKey As String, strDefault As String, strFile As String) As String
        Dim lRetVal As Integer
        Dim strBuff As String

        ' GetPrivateProfileString fills at most this 1024-character buffer and returns how many
        ' characters it copied, so Substring cuts off the unused padding; a missing key returns
        ' strDefault.
        strBuff = Space$(1024)
        lRetVal = GetPrivateProfileString(strSection, strKey, strDefault, strBuff, strBuff.Length, strFile)

        Return strBuff.Substring(0, lRetVal)
    End Function

    Function INI_WriteValueToFile(strSection As String, strKey As String, strValue As String, strFile As String) As Boolean
        Dim lRetVal As Integer
        lRetVal = WritePrivateProfileString(strSection, strKey, strValue, strFile)
        ' WritePrivateProfileString returns zero when it fails, so this is True only on success.
        Return lRetVal <> 0
    End Function

    ''' <summary>
    ''' The callsign is upper-cased, so "dl1abc" and "DL1ABC" give the same key. Only the first 8
    ''' hex characters (4 bytes) of the SHA-256 hash are kept, in upper case.
    ''' </summary>
    Public Function GenerateKey(callsign As String, applicationName As String) As String
        Dim staticSeed As String = "ZENRIDOR"
        Dim input As String = String.Format("{0}|{1}|{2}", callsign.ToUpper(), applicationName, staticSeed)
        Dim key As String
        Using sha256 As SHA256 = SHA256.Create()
            Dim hashBytes As Byte() = Encoding.UTF8.GetBytes(input)
            Dim hashValue As Byte() = sha256.ComputeHash(hashBytes)
            key = BitConverter.ToString(hashValue).Replace("-", "").Substring(0, 8).ToUpper()
        End Using
        Return key
    End Function

    Sub CheckDonationKey()
        ' A stored key is trusted only if it still matches the hash of the stored callsign and the
        ' current product name. On a mismatch all three INI values are cleared and the donate
        ' button shows again.
        If INI_ReadValueFromFile("General", "KeyValid", "", form1.inifile) = "1" Then
            Dim callsign As String = INI_ReadValueFromFile("General", "KeyCallsign", "", form1.inifile)
            Dim key As String = INI_ReadValueFromFile("General", "KeyValue", "", form1.inifile)
            Dim newKey As String = GenerateKey(callsign, Windows.Forms.Application.ProductName)
            If key <> newKey Then
                INI_WriteValueToFile("General", "KeyValue", "", form1.inifile)
                INI_WriteValueToFile("General", "KeyCallsign", "", form1.inifile)
                INI_WriteValueToFile("General", "KeyValid", "0", form1.inifile)
                form1.pbDonate.Visible = True
                form1.LblCallsign.Visible = False
            Else
                form1.LblCallsign.Visible = True
                form1.LblCallsign.Text = callsign.ToUpper()
                form1.pbDonate.Visible = False
            End If
        Else
            form1.pbDonate.Visible = True
            form1.LblCallsign.Visible = False
        End If
    End Sub


    ''' <summary>
    ''' Spot times have only a time of day, so today's UTC date is added. A time more than 5 minutes
    ''' ahead of now is taken as yesterday: at 00:02 UTC, "23:58" becomes yesterday 23:58. Text that
    ''' cannot be parsed gives the current time.
    ''' </summary>
    Function GetDateFromSpotTime(ByVal time As String) As DateTime
        Dim timeSpan As TimeSpan
        If Not TimeSpan.TryParse(time, timeSpan) Then
            Return DateTime.UtcNow
        End If
        Dim now As DateTime = DateTime.UtcNow
        Dim p As DateTime = now.Date + timeSpan
        Dim result As DateTime = DateTime.SpecifyKind(p, DateTimeKind.Utc)
        If result > now.AddMinutes(5) Then
            result = result.AddDays(-1)
        End If
        Return result
    End Function

    ''' <summary>
    ''' The key is compared exactly with GenerateKey's upper-case hex, so a key typed in lower case
    ''' fails. Either way the about window is closed and InitApp is awaited so the form picks up the
    ''' new INI state; Async Sub means callers cannot await this.
    ''' </summary>
    Async Sub EnterDonationKey()
        Dim callsign As String = InputBox("Please enter your callsign:", "Callsign", form1.mycall.ToUpper())
        If String.IsNullOrWhiteSpace(callsign) Then
            MessageBox.Show("Callsign cannot be empty. Please try again.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        Dim key As String = InputBox("Please enter or paste key:", "Key", "")
        If String.IsNullOrWhiteSpace(key) Then
            MessageBox.Show("Key cannot be empty. Please try again.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Dim correctKey As String = GenerateKey(callsign, Windows.Forms.Application.ProductName)

        If key <> correctKey Then
            MsgBox("Sorry the entered key is not valid!")
            INI_WriteValueToFile("General", "KeyValue", "", form1.inifile)
            INI_WriteValueToFile("General", "KeyCallsign", "", form1.inifile)
            INI_WriteValueToFile("General", "KeyValid", "0", form1.inifile)
            about.Close()
            Await form1.InitApp()

        Else
            MsgBox("Key is valid. Donate-Button will be hidden! Thank you very much! 73 de Ixdarel, ZENRIDOR")
            INI_WriteValueToFile("General", "KeyValue", key, form1.inifile)
            INI_WriteValueToFile("General", "KeyCallsign", callsign, form1.inifile)
            INI_WriteValueToFile("General", "KeyValid", "1", form1.inifile)
            about.Close()
            Await form1.InitApp()

        End If
    End Sub

End Module
