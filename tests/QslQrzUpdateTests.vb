Imports System.Reflection
Imports Hamalert_Cluster
Imports A = Hamalert_Cluster.AppFixture

''' <summary>
''' Checks the QSL column data loaded from cached user lists, the QRZ.com filter on spots and the
''' update check. None of these can reach their servers here, so each test shows what the program
''' does without an answer. WriteCache back-dates cache files, and the chosen ages decide which
''' lists count as fresh. Each list is then either used or downloaded again; a failed download
''' leaves that list unloaded while the others stay usable. QRZ settings are switched through
''' A.SetQrz, and every test that changes them sets them back in Finally.
''' </summary>
<Collection("App")>
Public Class QslQrzUpdateTests
    Private Shared ReadOnly Cache As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "cache-hash")

    Private Shared Sub WriteCache(name As String, text As String, age As TimeSpan)
        Directory.CreateDirectory(Cache)
        Dim file = Path.Combine(Cache, name)
        IO.File.WriteAllText(file, text)
        ' The asserts bound the freshness limits: a LoTW list aged 1 hour is used and one aged 25
        ' hours is not; eQSL at 23 hours is used; Club Log at 6 days is used and at 8 days is not.
        IO.File.SetLastWriteTimeUtc(file, DateTime.UtcNow - age)
    End Sub

    <Fact>
    Public Sub QslColumnComesFromFreshCacheFiles()
        WriteCache("lotw-users.csv", "DL1QSL,2024-01-01,00:00:00" & vbLf & "K1ABC,2024-01-01,00:00:00" & vbLf, TimeSpan.FromHours(1))
        ' The first eQSL line is a header and is not counted: the second test's file with one
        ' header and one call logs "eQSL loaded: 1".
        WriteCache("eqsl-users.txt", "List header" & vbLf & "dl1qsl" & vbLf, TimeSpan.FromHours(1))
        WriteCache("clublog-users.v2.json", "{""DL1QSL"":{""oqrs"":true,""lastupload"":""2024""},""G4AAA"":{""firstqso"":""2001""}}", TimeSpan.FromDays(6))
        Dim sources As New QslUserSources()
        sources.LoadAsync().Wait()
        ' Lookup ignores case on both sides (the lowercase eQSL entry and the lowercase query both
        ' match DL1QSL). The sources are joined in the order L, E, C, and "(OQRS)" follows C
        ' because that entry has oqrs true.
        Assert.Equal("L | E | C (OQRS)", sources.GetUserSourcesShort("dl1qsl"))
        ' G4AAA is only in the Club Log list and has no oqrs flag, so just "C" is returned; a call
        ' in no list gives an empty string.
        Assert.Equal("C", sources.GetUserSourcesShort("G4AAA"))
        Assert.Equal("L", sources.GetUserSourcesShort("K1ABC"))
        Assert.Equal("", sources.GetUserSourcesShort("N0NE"))

        ' The program's own lists, loaded the same way, fill the QSL column of a spot.
        form1.QslUsers = sources
        A.Reset()
        A.Cluster.Send(A.Spot("DL1QSL", "OK1XYZ", "14.062", DateTime.UtcNow.ToString("HH:mm")))
        A.WaitUntil(Function() A.Rows() = 1, 10)
        Assert.Equal("L | E | C (OQRS)", A.Cell(0, "QSL"))
    End Sub

    <Fact>
    Public Sub AStaleCacheIsDownloadedAgainAndAFailureLeavesTheOtherListsLoaded()
        WriteCache("lotw-users.csv", "DL1OLD,2024-01-01" & vbLf, TimeSpan.FromHours(25))
        WriteCache("eqsl-users.txt", "header" & vbLf & "DL1NEW" & vbLf, TimeSpan.FromHours(23))
        WriteCache("clublog-users.v2.json", "{""DL1OLD"":{}}", TimeSpan.FromDays(8))
        Dim sources As New QslUserSources()
        sources.LoadAsync().Wait()
        ' No server can be reached here, so the stale lists stay unloaded.
        Assert.False(sources.IsLotwLoaded)
        Assert.False(sources.IsClublogLoaded)
        Assert.True(sources.IsEqslLoaded)
        Assert.Equal("E", sources.GetUserSourcesShort("DL1NEW"))
        Assert.Equal("", sources.GetUserSourcesShort("DL1OLD"))
        A.WaitUntil(Function() A.Log().Contains("LoadLotwAsync failed: ") AndAlso A.Log().Contains("eQSL loaded: 1"), 5)
    End Sub

    <Fact>
    Public Sub QrzCheckWithoutCredentialsOrSwitchedOffLetsEverySpotThrough()
        ' SetQrz takes the switch, the QRZ user and the password. Switching the check on with no
        ' credentials leaves qrzignore off, so the spot gets a row.
        A.SetQrz("1", "", "")
        Try
            A.Reset()
            Assert.False(A.Ui(Function() My.Forms.form1.qrzignore))
            A.Cluster.Send(A.Spot("DL1NOQ", "OK1XYZ", "14.062", DateTime.UtcNow.ToString("HH:mm")))
            A.WaitUntil(Function() A.Rows() = 1, 10)

            ' With credentials but the switch off, the password is still decrypted for use, yet
            ' the spot is again let through.
            A.SetQrz("", "qrzuser", "qrzpw")
            A.Reset()
            Assert.Equal("qrzpw", A.Ui(Function() My.Forms.form1.qrzpwDecrypted))
            A.Cluster.Send(A.Spot("DL2NOQ", "OK1XYZ", "14.062", DateTime.UtcNow.ToString("HH:mm")))
            A.WaitUntil(Function() A.Rows() = 1, 10)
        Finally
            A.SetQrz("", "", "")
        End Try
    End Sub

    <Fact>
    Public Sub QrzCheckIgnoresASpotWhoseCallIsNotFoundAlsoWithoutItsSuffix()
        ' Only the switch together with both credentials turns qrzignore on.
        A.SetQrz("1", "qrzuser", "qrzpw")
        Try
            A.Reset()
            Assert.True(A.Ui(Function() My.Forms.form1.qrzignore))
            ' QRZ.com can't be reached here: no answer counts as not found.
            A.Cluster.Send(A.Spot("DL1QRZ/P", "OK1XYZ", "14.062", DateTime.UtcNow.ToString("HH:mm")))
            A.WaitUntil(Function() A.Ui(Function() My.Forms.form1.rtOutput.Text).Contains("Ignoring spot DL1QRZ/P (Spotter: OK1XYZ) - DL1QRZ/P not found on qrz.com (checked all versions without suffix)"), 30)
            Assert.Equal(0, A.Rows())
        Finally
            A.SetQrz("", "", "")
        End Try
    End Sub

    <Fact>
    Public Sub UpdateCheckIsSkippedWhenDisabledAndOnlyLoggedWhenNoSourceAnswers()
        A.Reset()
        Dim title = A.Ui(Function() My.Forms.form1.Text)
        Dim run = Sub()
                      ' checkForUpdatesAsync is private, so it is called by reflection with the
                      ' INI path, and its Task is awaited through WaitUntil.
                      Dim t = CType(A.CallPrivate(A.Ui(Function() My.Forms.form1), "checkForUpdatesAsync", A.IniFile), Task)
                      A.WaitUntil(Function() t.IsCompleted, 40)
                  End Sub
        ' The first run relies on the fixture's INI having DisableCheckUpdate set, which is why
        ' the Finally block writes "1" back.
        run()
        Assert.Contains("Checking for updates is disabled", A.Log())
        helper.INI_WriteValueToFile("General", "DisableCheckUpdate", "", A.IniFile)
        Try
            run()
        Finally
            helper.INI_WriteValueToFile("General", "DisableCheckUpdate", "1", A.IniFile)
        End Try
        ' With the flag cleared and no source reachable, the failure is only logged: no updater
        ' window is shown and the title stays as it was.
        Assert.Contains("ERROR in checkVersion.", A.Log())
        Assert.False(A.Ui(Function() My.Forms.updater.Visible))
        Assert.Equal(title, A.Ui(Function() My.Forms.form1.Text))

        ' What an older published version leads to, once however often.
        Dim plain = A.Ui(Function() My.Forms.form1.windowtitle)
        ' Calling it twice must add " - PRERELEASE" only once, before the " (for N0CALL)" part of
        ' the title.
        A.Ui(Sub() My.Forms.form1.MarkAsPrerelease())
        A.Ui(Sub() My.Forms.form1.MarkAsPrerelease())
        Assert.Equal(title.Replace(" (for N0CALL)", " - PRERELEASE (for N0CALL)"), A.Ui(Function() My.Forms.form1.Text))
        ' Both the stored window title and the shown text are put back so later tests see the
        ' plain title.
        A.Ui(Sub()
                 My.Forms.form1.windowtitle = plain
                 My.Forms.form1.Text = title
             End Sub)
    End Sub
End Class
