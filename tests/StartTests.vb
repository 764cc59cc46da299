Imports Hamalert_Cluster
Imports A = Hamalert_Cluster.AppFixture

''' <summary>
''' Runs against the program that AppFixture's type initializer started with its INI file.
''' </summary>
<Collection("App")>
Public Class StartTests
    <Fact>
    Public Sub ProgramStartsFromItsIniLogsInAndEncryptsThePlainPassword()
        A.Reset()
        ' The title ends with the user, N0CALL, that the fixture wrote into the INI.
        Assert.Equal("HamAlert Cluster Client by ZENRIDOR - V" & Application.ProductVersion & " (for N0CALL)", A.Ui(Function() My.Forms.form1.Text))
        Assert.True(A.Ui(Function() My.Forms.form1.Visible AndAlso My.Forms.form1.Opacity = 1))
        Assert.True(A.Ui(Function() My.Forms.form1.tray.Visible))
        ' Startup replaced the plain PW=secret written by the fixture with an encrypted value and
        ' set IsPWEncrypted. Decrypting with the program's key gives the password back.
        Assert.Equal("1", helper.INI_ReadValueFromFile("General", "IsPWEncrypted", "", A.IniFile))
        Dim stored = helper.INI_ReadValueFromFile("General", "PW", "", A.IniFile)
        Assert.NotEqual("secret", stored)
        Assert.Equal("secret", Encryptor.Decrypt(stored, "ENCRYPTION_KEY_PLACEHOLDER"))
        ' SendShDxAfterStartup=1: sh/dx 100 once after set/json, not again on later connects.
        Assert.Equal(1, A.Cluster.Count("sh/dx 100"))
        ' Counted with >= because set/json can be sent on each connect, including reconnects made
        ' by Reset.
        Assert.True(A.Cluster.Count("set/json") >= 1)
    End Sub
End Class

Public Class IniStandInTests
    ''' <summary>
    ''' xUnit creates a new instance for each test, so each test gets its own file that does not
    ''' exist yet.
    ''' </summary>
    Private ReadOnly file As String = Path.Combine(Path.GetTempPath(), "ini-" & Guid.NewGuid().ToString("N") & ".ini")

    <Fact>
    Public Sub ReadsAndWritesWithWindowsRules()
        ' Reading a file that does not exist returns the default.
        Assert.Equal("dflt", helper.INI_ReadValueFromFile("General", "User", "dflt", file))
        ' The file checks that section and key names match case-insensitively, that spaces around
        ' keys and values are trimmed, and that ';' lines are skipped.
        IO.File.WriteAllText(file, "; comment" & vbLf & "[general]" & vbLf & "  USER =  dl1abc  " & vbLf & vbLf & "[Other]" & vbLf & "x=1" & vbLf)
        Assert.Equal("dl1abc", helper.INI_ReadValueFromFile("General", "User", "", file))
        Assert.Equal("dflt", helper.INI_ReadValueFromFile("General", "Missing", "dflt", file))
        Assert.Equal("dflt", helper.INI_ReadValueFromFile("Missing", "User", "dflt", file))
        ' Writing an existing key replaces its line in place, including the case of the key name,
        ' and keeps the section header as written. A new key goes after the section's last entry
        ' and before the blank line. A new section is appended at the end of the file.
        Assert.True(helper.INI_WriteValueToFile("GENERAL", "user", "K1ABC", file))
        Assert.True(helper.INI_WriteValueToFile("General", "PW", "pw", file))
        Assert.True(helper.INI_WriteValueToFile("Network", "Port", "7300", file))
        Assert.Equal({"; comment", "[general]", "user=K1ABC", "PW=pw", "", "[Other]", "x=1", "[Network]", "Port=7300"}, IO.File.ReadAllLines(file))
    End Sub

    <Fact>
    Public Sub WriteCreatesTheFile()
        ' Writing to a file that does not exist creates it.
        Assert.True(helper.INI_WriteValueToFile("General", "Debug", "1", file))
        Assert.Equal("1", helper.INI_ReadValueFromFile("General", "Debug", "", file))
    End Sub
End Class

Public Class EncryptorTests
    <Fact>
    Public Sub RoundTripsAndAnswersAWrongKeyWithException()
        ' Decrypt reports a wrong key or input that is not base64 by returning text that starts
        ' with "EXCEPTION: ", not by throwing.
        Dim enc = Encryptor.Encrypt("pass word", "ENCRYPTION_KEY_PLACEHOLDER")
        Assert.NotEqual("pass word", enc)
        Assert.Equal("pass word", Encryptor.Decrypt(enc, "ENCRYPTION_KEY_PLACEHOLDER"))
        Assert.StartsWith("EXCEPTION: ", Encryptor.Decrypt(enc, "other key"))
        Assert.StartsWith("EXCEPTION: ", Encryptor.Decrypt("not base64!", "ENCRYPTION_KEY_PLACEHOLDER"))
    End Sub
End Class
