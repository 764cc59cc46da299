Imports System.ComponentModel
Imports System.Reflection
Imports Hamalert_Cluster
Imports A = Hamalert_Cluster.AppFixture

''' <summary>
''' Shares the running program and its INI with the other "App" tests.
''' </summary>
<Collection("App")>
Public Class WindowTests
    <Fact>
    Public Sub RestorePositionKeepsTheMinimumSizeAndCentresAWindowOnNoScreen()
        A.Reset()
        Dim sect = "Geometry-form1"
        ' The window's own bounds are saved and put back in Finally, since RestorePosition moves
        ' the shared form.
        Dim own = A.Ui(Function() My.Forms.form1.Bounds)
        Try
            ' A width of 10 is below the minimum, and a height of 900 is expected not to be taken
            ' as written.
            For Each kv In {"Left=100", "Top=80", "Width=10", "Height=900"}
                helper.INI_WriteValueToFile(sect, kv.Split("="c)(0), kv.Split("="c)(1), A.IniFile)
            Next
            ' The location is kept as written, while the size is raised to at least 550 by 320.
            A.Ui(Sub() My.Forms.form1.RestorePosition(My.Forms.form1, "HamAlert Cluster"))
            Dim b = A.Ui(Function() My.Forms.form1.Bounds)
            Assert.Equal(New Point(100, 80), b.Location)
            Assert.True(b.Width >= 550 AndAlso b.Height >= 320 AndAlso b.Height <> 900, b.ToString())

            ' A Left of -5000 lies on no screen, so the 600 by 400 window is centred in the
            ' primary working area. With a working area of 1920 by 1040 at 0,0, that gives (660,
            ' 320), using integer division.
            helper.INI_WriteValueToFile(sect, "Left", "-5000", A.IniFile)
            helper.INI_WriteValueToFile(sect, "Width", "600", A.IniFile)
            helper.INI_WriteValueToFile(sect, "Height", "400", A.IniFile)
            A.Ui(Sub() My.Forms.form1.RestorePosition(My.Forms.form1, "HamAlert Cluster"))
            Dim area = A.Ui(Function() Screen.PrimaryScreen.WorkingArea)
            b = A.Ui(Function() My.Forms.form1.Bounds)
            Assert.Equal(New Rectangle(area.Left + (area.Width - 600) \ 2, area.Top + (area.Height - 400) \ 2, 600, 400), b)
        Finally
            A.Ui(Sub() My.Forms.form1.Bounds = own)
        End Try
    End Sub

    <Theory>
    <InlineData(True, False, False)>
    <InlineData(True, True, True)>
    <InlineData(False, False, True)>
    Public Sub TaskbarButtonIsHiddenOnlyWhenStartedMinimizedWithoutTheOption(minimized As Boolean, taskbar As Boolean, expected As Boolean)
        ' A new form1 that is never shown and is disposed by Using. Started minimized without the
        ' option gives False; every other case gives True.
        A.Reset()
        ' A form of its own: under Mono a changed ShowInTaskbar gives the shown form a new handle.
        Dim shown = A.Ui(Function()
                             Using f As New form1()
                                 f.startMinimized = minimized
                                 f.ShowTaskbar = taskbar
                                 f.ApplyTaskbarVisibility()
                                 Return f.ShowInTaskbar
                             End Using
                         End Function)
        Assert.Equal(expected, shown)
    End Sub

    <Fact>
    Public Sub CloseWithMinimizeOnCloseHidesToTheTrayAndKeepsTheConnection()
        A.Reset("MinimizeOnClose", "1")
        ' Left is emptied first, so a non-empty Left afterwards proves that closing saved the
        ' geometry.
        helper.INI_WriteValueToFile("Geometry-form1", "Left", "", A.IniFile)
        ' With MinimizeOnClose set, Close hides the window to the tray and keeps the connection.
        A.Ui(Sub() My.Forms.form1.Close())
        Assert.False(A.Ui(Function() My.Forms.form1.Visible))
        Assert.Equal("I'm still here and listening for you to the cluster", A.Ui(Function() My.Forms.form1.tray.BalloonTipTitle))
        Assert.NotEqual("", helper.INI_ReadValueFromFile("Geometry-form1", "Left", "", A.IniFile))
        Assert.True(A.Ui(Function() My.Forms.form1.connected))

        ' Left click and double click on the tray icon bring the window back.
        A.CallPrivate(A.Ui(Function() My.Forms.form1), "tray_MouseClick", Nothing, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
        Assert.True(A.Ui(Function() My.Forms.form1.Visible))
        A.Ui(Sub() My.Forms.form1.Visible = False)
        A.Ui(Sub() My.Forms.form1.tray_DoubleClick(Nothing, EventArgs.Empty))
        Assert.True(A.Ui(Function() My.Forms.form1.Visible))
        A.Reset("MinimizeOnClose", "")
    End Sub

    <Fact>
    Public Sub RightClickOnTheTrayOpensTheMenuWhoseOpenRestoresTheWindow()
        A.Reset()
        A.Ui(Sub() My.Forms.form1.Visible = False)
        ' The right click shows trayform with its menu. Open restores form1 and hides trayform,
        ' which the test waits for.
        A.CallPrivate(A.Ui(Function() My.Forms.form1), "tray_MouseClick", Nothing, New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0))
        Assert.True(A.Ui(Function() My.Forms.trayform.Visible AndAlso My.Forms.trayform.trayMenu.Visible))
        A.Ui(Sub() My.Forms.trayform.mnuOpen.PerformClick())
        A.WaitUntil(Function() A.Ui(Function() My.Forms.form1.Visible AndAlso Not My.Forms.trayform.Visible), 5)
    End Sub

    <Fact>
    Public Sub AboutShowsTheVersionAndRefusesAWrongDonationKey()
        A.Reset()
        A.Ui(Sub() My.Forms.form1.btnAbout.PerformClick())
        Assert.Contains(Application.ProductVersion, A.Ui(Function() My.Forms.about.lblProduct.Text))
        ' UiBegin is used because the button opens input boxes that stay open until answered.
        A.UiBegin(Sub() My.Forms.about.btnDonationKey.PerformClick())
        InputBoxes.Answer("Callsign", "")
        Assert.Equal("Callsign cannot be empty. Please try again.", A.DismissMessageBox())

        ' Setting KeyValid first lets the check below show that a refused key resets it to 0.
        helper.INI_WriteValueToFile("General", "KeyValid", "1", A.IniFile)
        A.UiBegin(Sub() My.Forms.about.btnDonationKey.PerformClick())
        InputBoxes.Answer("Callsign", "N0CALL")
        InputBoxes.Answer("Key", "")
        Assert.Equal("Key cannot be empty. Please try again.", A.DismissMessageBox())
        A.UiBegin(Sub() My.Forms.about.btnDonationKey.PerformClick())
        InputBoxes.Answer("Callsign", "N0CALL")
        InputBoxes.Answer("Key", "NOTAKEY1")
        Assert.Equal("Sorry the entered key is not valid!", A.DismissMessageBox())
        ' After the refusal the About form closes and the donate picture shows.
        A.WaitUntil(Function() Not A.Ui(Function() Application.OpenForms.OfType(Of about)().Any()), 5)
        Assert.Equal("0", helper.INI_ReadValueFromFile("General", "KeyValid", "", A.IniFile))
        Assert.True(A.Ui(Function() My.Forms.form1.pbDonate.Visible))
    End Sub

    <Fact>
    Public Sub AStoredKeyThatDoesNotMatchIsCleared()
        helper.INI_WriteValueToFile("General", "KeyCallsign", "N0CALL", A.IniFile)
        helper.INI_WriteValueToFile("General", "KeyValue", "00000000", A.IniFile)
        ' InitApp in Reset checks the stored callsign and key, clears the key that does not match,
        ' and sets KeyValid to 0.
        A.Reset("KeyValid", "1")
        Assert.Equal("0", helper.INI_ReadValueFromFile("General", "KeyValid", "", A.IniFile))
        Assert.Equal("", helper.INI_ReadValueFromFile("General", "KeyValue", "", A.IniFile))
        Assert.True(A.Ui(Function() My.Forms.form1.pbDonate.Visible AndAlso Not My.Forms.form1.LblCallsign.Visible))
    End Sub

    <Fact>
    Public Sub DebugLogConsoleAndUnhandledExceptionsAreWritten()
        ' The startup line is there because the fixture deleted old logs and turned Debug on.
        Assert.Contains(": Load() Software: ", A.Log())
        Dim console As New StringWriter()
        Dim own = System.Console.Out
        ' Captures the console so the settings lines written with DebugConsole=1 can be checked.
        ' Finally restores the real console.
        System.Console.SetOut(console)
        Try
            A.Reset("DebugConsole", "1")
            A.Reset("DebugConsole", "")
        Finally
            System.Console.SetOut(own)
        End Try
        Assert.Contains(": Setting-General-HideConsole=", console.ToString())

        ' As the application framework reports it, but without ending the program.
        Dim report = GetType(Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase).GetMethod("OnUnhandledException", BindingFlags.NonPublic Or BindingFlags.Instance)
        ' The first argument False asks the framework not to exit. The program is expected to
        ' write the exception to its debug log.
        A.Ui(Sub() report.Invoke(Launched.Program, {New Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs(False, New InvalidOperationException("test failure on the UI thread"))}))
        A.WaitUntil(Function() A.Log().Contains("UNHANDLED EXCEPTION: System.InvalidOperationException: test failure on the UI thread"), 5)
    End Sub

    <Fact>
    Public Sub CallsignAndSpotterClicksHandOnTheirQrzAddress()
        A.Reset()
        A.Cluster.Send(A.Spot("DL1LNK", "OK1LNK", "14.062", DateTime.UtcNow.ToString("HH:mm")))
        A.WaitUntil(Function() A.Rows() = 1, 10)
        ' Columns 0 and 3 give the callsign and spotter clicks that the log lines below expect.
        For Each column In {0, 3}
            Try
                A.CallPrivate(A.Ui(Function() My.Forms.form1), "DataGridView1_CellClick", Nothing, New DataGridViewCellEventArgs(column, 0))
            Catch ex As Exception When TypeOf ex.GetBaseException() Is Win32Exception
                ' Mono here hands a web address to no program (Process.Start).
            End Try
        Next
        Assert.Contains("qrz.com link clicked", A.Log())
        Assert.Contains("qrz.com link spotter clicked", A.Log())
        ' Nothing in the QRZ section is set to ignore the clicks.
        Assert.DoesNotContain("qrz.com link ignored", A.Log())
    End Sub
End Class

''' <summary>
''' Orders after "App", so the program ends only after every other test has run.
''' </summary>
<Collection("~Exit")>
Public Class ExitTests
    <Fact>
    Public Sub TrayMenuExitEndsTheProgramWithItsPositionSaved()
        A.Reset()
        ' Width is emptied first, so a non-empty Width afterwards proves that exit saved the
        ' geometry.
        helper.INI_WriteValueToFile("Geometry-form1", "Width", "", A.IniFile)
        ' The tray is taken before exit, so it can still be checked after the forms are gone.
        Dim tray = A.Ui(Function() My.Forms.form1.tray)
        ' UiBegin is used because exit ends the UI thread, and a blocking Invoke might never
        ' return.
        A.UiBegin(Sub() My.Forms.trayform.mnuExit.PerformClick())
        ' Running turns False once the program's thread has ended.
        A.WaitUntil(Function() Not A.Running, 15)
        Assert.False(tray.Visible)
        Assert.NotEqual("", helper.INI_ReadValueFromFile("Geometry-form1", "Width", "", A.IniFile))
    End Sub
End Class
