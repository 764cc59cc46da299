Imports System.Reflection
Imports Hamalert_Cluster
Imports A = Hamalert_Cluster.AppFixture

<Collection("App")>
Public Class ConnectionTests
    Private Shared Function Output() As String
        Return A.Ui(Function() My.Forms.form1.rtOutput.Text)
    End Function

    <Fact>
    Public Sub ClosedSocketIsShownAndFollowedByAReconnect()
        A.Reset()
        ' The login count is taken before the socket is closed, so the last wait can require
        ' exactly one new login rather than any later one.
        Dim logins = A.Cluster.Logins
        ' Hiding the form first lets the next assertion prove that a closed socket brings the form
        ' back into view.
        A.Ui(Sub() My.Forms.form1.Visible = False)
        A.Cluster.CloseAll()
        A.WaitUntil(Function() Output().Contains("ERROR in connection: HamAlert closed the socket."), 10)
        Assert.True(A.Ui(Function() My.Forms.form1.Visible))
        A.WaitUntil(Function() A.Cluster.Logins = logins + 1 AndAlso A.Ui(Function() My.Forms.form1.connected), 20)
    End Sub

    <Fact>
    Public Sub HeartbeatEchoIsAnswered()
        A.Reset()
        A.WaitUntil(Function() A.Cluster.Count("echo hamalert-cluster-heartbeat-") > 0, 40)
        A.WaitUntil(Function() A.Log().Contains("Heartbeat: echo response received"), 5)
        Assert.True(A.Ui(Function() My.Forms.form1.connected))
    End Sub

    <Fact>
    Public Sub DisconnectClearsAndShDxConnectsWhenOffline()
        A.Reset()
        A.Ui(Sub() My.Forms.form1.btnDisconnect.PerformClick())
        Assert.False(A.Ui(Function() My.Forms.form1.connected))
        ' Only the "> Disconnected" line is left once the text is trimmed, which shows that
        ' disconnecting clears the earlier output as well as the grid.
        Assert.Equal("> Disconnected", Output().Trim())
        Assert.Equal(0, A.Rows())
        ' A manual disconnect must not arm the reconnect timer, unlike the closed socket in the
        ' first test.
        Assert.False(A.Ui(Function() My.Forms.form1.TimerReconnect.Enabled))
        Dim logins = A.Cluster.Logins
        ' While offline, the sh/dx 100 button has to connect first, which shows up as one more
        ' login at the cluster.
        A.Ui(Sub() My.Forms.form1.btnShDX100.PerformClick())
        A.WaitUntil(Function() A.Cluster.Logins = logins + 1 AndAlso A.Ui(Function() My.Forms.form1.connected), 10)
    End Sub

    <Fact>
    Public Sub WrongPasswordSchedulesAReconnectAndMissingUserOpensSettings()
        A.Reset()
        ' The stored password is kept so the Finally block can put it back and later tests can log
        ' in again.
        Dim stored = helper.INI_ReadValueFromFile("General", "PW", "", A.IniFile)
        ' The wrong password is encrypted with the same key the program decrypts with, so the
        ' login itself fails rather than the decryption.
        helper.INI_WriteValueToFile("General", "PW", Encryptor.Encrypt("wrong", "ENCRYPTION_KEY_PLACEHOLDER"), A.IniFile)
        Try
            A.Ui(Sub() My.Forms.form1.btnDisconnect.PerformClick())
            A.Ui(Sub() My.Forms.form1.btnConnect.PerformClick())
            A.WaitUntil(Function() Output().Contains("ERROR on login/connect"), 15)
            Assert.True(A.Ui(Function() My.Forms.form1.TimerReconnect.Enabled))

            ' With an empty user the program opens the settings dialog instead of trying to log
            ' in.
            helper.INI_WriteValueToFile("General", "User", "", A.IniFile)
            A.Ui(Sub() My.Forms.form1.btnConnect.PerformClick())
            A.WaitUntil(Function() A.Ui(Function() Application.OpenForms.OfType(Of settings)().Any(Function(f) f.Visible)), 10)
            A.Ui(Sub() My.Forms.settings.Close())
        Finally
            helper.INI_WriteValueToFile("General", "User", "N0CALL", A.IniFile)
            helper.INI_WriteValueToFile("General", "PW", stored, A.IniFile)
        End Try
        ' After the real credentials are restored, the pending reconnect timer has to bring the
        ' connection back.
        A.WaitUntil(Function() A.Ui(Function() My.Forms.form1.connected), 20)
    End Sub
End Class
