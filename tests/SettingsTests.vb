Imports System.Reflection
Imports Microsoft.Win32
Imports Hamalert_Cluster
Imports A = Hamalert_Cluster.AppFixture

''' <summary>
''' Exercises the settings dialog against the live form1 and INI file. It checks that opening the
''' dialog shows the stored values and that Save writes them and applies them to the main form. It
''' also covers refusing bad input, the per-user autostart registry value, the hidden test buttons,
''' saving and restoring column order, and migrating old settings on first start. Dialog opens the
''' dialog through the main form's button and Save presses its save button, then waits for a
''' connection. Each test begins with A.Reset, and tests that change shared settings reset them at
''' the end.
''' </summary>
<Collection("App")>
Public Class SettingsTests
    ''' <summary>
    ''' This is the per-user Windows autostart key; the tests look only at values named after the
    ''' product.
    ''' </summary>
    Private Const RunKey As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Run"

    ''' <summary>
    ''' Returns the default settings instance that the button just showed, so the test holds the
    ''' same form the user would see.
    ''' </summary>
    Private Shared Function Dialog() As settings
        A.Ui(Sub() My.Forms.form1.btnSettings.PerformClick())
        Return A.Ui(Function() My.Forms.settings)
    End Function

    Private Shared Sub Save()
        A.Ui(Sub() My.Forms.settings.Button1.PerformClick())
        ' Saving may reconnect, so the helper waits until form1 is connected again before the test
        ' goes on.
        A.WaitUntil(Function() A.Ui(Function() My.Forms.form1.connected), 20)
    End Sub

    Private Shared Function Ini(key As String, Optional section As String = "General") As String
        Return helper.INI_ReadValueFromFile(section, key, "", A.IniFile)
    End Function

    <Fact>
    Public Sub DialogLoadsTheIniAndSaveWritesEveryFieldAndAppliesIt()
        ' Reset takes name and value pairs for the INI. The asserts below show that a stored
        ' PurgeSpotsAfterHours of 100 is shown as 72, and that an empty HideColumns still hides
        ' iotaref by default.
        A.Reset("HideColumns", "", "PurgeSpotsAfterHours", "100")
        A.SetQrz("", "qrzuser", "qrzpw")
        Dim logins = A.Cluster.Logins
        Dim s = Dialog()
        A.Ui(Sub()
                 Assert.Equal("N0CALL", s.ebUser.Text)
                 Assert.Equal("secret", s.ebPW.Text)
                 Assert.Equal("127.0.0.1", s.ebHostname.Text)
                 Assert.Equal(CStr(A.Cluster.Port), s.ebPort.Text)
                 Assert.Equal("qrzpw", s.ebQRZpw.Text)
                 Assert.True(s.cbDebug.Checked)
                 Assert.Equal(72D, s.nudPurgeSpotsHours.Value)
                 Assert.True(s.chkHideColumns.GetItemChecked(s.chkHideColumns.Items.IndexOf("iotaref")))
                 s.cbHideConsole.Checked = True
                 s.cbTimesortDesc.Checked = True
                 s.ebFontsize.Value = 10
                 s.nudPurgeSpotsHours.Value = 5
                 s.tbBGColor.Text = CStr(Color.Green.ToArgb())
                 s.tbFGColor.Text = CStr(Color.Blue.ToArgb())
                 s.chkHideColumns.SetItemChecked(s.chkHideColumns.Items.IndexOf("Country"), True)
                 s.chkHideColumns.SetItemChecked(s.chkHideColumns.Items.IndexOf("iotaref"), False)
             End Sub)
        ' A colour picker that is cancelled keeps the colour chosen before.
        For Each swatch In {"lblBGColor_Click", "lbFGColor_Click"}
            A.UiBegin(Sub() GetType(settings).GetMethod(swatch, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(s, {Nothing, EventArgs.Empty}))
            A.WaitUntil(Function() A.Ui(Function() Application.OpenForms.Cast(Of Form)().Any(Function(f) f.Text = "Color" AndAlso f.Visible)), 10)
            A.Ui(Sub() Application.OpenForms.Cast(Of Form)().First(Function(f) f.Text = "Color").CancelButton.PerformClick())
        Next
        Save()
        Assert.False(A.Ui(Function() s.Visible))
        ' The password is stored encrypted and flagged with IsPWEncrypted; the QRZ password goes
        ' to key pw in section QRZ.
        Assert.Equal("1", Ini("IsPWEncrypted"))
        Assert.Equal("secret", Encryptor.Decrypt(Ini("PW"), "ENCRYPTION_KEY_PLACEHOLDER"))
        Assert.Equal("qrzpw", Encryptor.Decrypt(Ini("pw", "QRZ"), "ENCRYPTION_KEY_PLACEHOLDER"))
        Assert.Equal("1", Ini("HideConsole"))
        Assert.Equal("DESC", Ini("Timesort"))
        Assert.Equal("10", Ini("Fontsize"))
        Assert.Equal("5", Ini("PurgeSpotsAfterHours"))
        ' DisableCheckUpdate was not touched in the dialog, yet Save keeps it at "1".
        Assert.Equal("1", Ini("DisableCheckUpdate"))
        ' HideColumns is written as Name:0 or Name:1 for every column. Country is now 1 and
        ' iotaref 0, while iotaname stays hidden from the defaults.
        Assert.Contains("Callsign:0,Country:1,", Ini("HideColumns"))
        Assert.Contains(",iotaref:0,iotaname:1,", Ini("HideColumns"))
        A.Ui(Sub()
                 Dim f = My.Forms.form1
                 ' Hiding the console hides the output box on the main form.
                 Assert.False(f.rtOutput.Visible)
                 Assert.Equal("DESC", f.timesort)
                 Assert.Equal(10, f.DataGridView1.DefaultCellStyle.Font.Size)
                 Assert.Equal(5, f.PurgeSpotsAfterHours)
                 Assert.Equal(Color.Green.ToArgb(), f.NewBGColor.ToArgb())
                 Assert.Equal(Color.Blue.ToArgb(), f.newFGColor.ToArgb())
                 Assert.False(f.DataGridView1.Columns("Country").Visible)
                 Assert.True(f.DataGridView1.Columns("iotaref").Visible)
             End Sub)
        ' None of these changes needs a new login, so the login count is unchanged.
        Assert.Equal(logins, A.Cluster.Logins)
        A.SetQrz("", "", "")
        ' Puts back the settings this test changed so later tests start from the usual state. The
        ' next assert shows Reset applying HideColumns from the INI.
        A.Reset("HideConsole", "", "Timesort", "ASC", "Fontsize", "12", "PurgeSpotsAfterHours", "0", "BGColor", "", "FGColor", "",
                "HideColumns", "Country:0,iotaref:1")
        Assert.True(A.Ui(Function() My.Forms.form1.DataGridView1.Columns("Country").Visible AndAlso Not My.Forms.form1.DataGridView1.Columns("iotaref").Visible))
    End Sub

    <Fact>
    Public Sub SaveRefusesMissingCredentialsAndCancelKeepsTheFile()
        A.Reset()
        ' The file is read first so the Cancel at the end can be checked byte for byte.
        Dim before = File.ReadAllText(A.IniFile)
        Dim s = Dialog()
        A.Ui(Sub() s.ebPW.Text = "")
        ' The message box is modal, so the click is started with UiBegin and DismissMessageBox
        ' closes it and returns its text.
        A.UiBegin(Sub() s.Button1.PerformClick())
        Assert.Equal("Please enter username and password", A.DismissMessageBox())
        A.Ui(Sub()
                 s.ebPW.Text = "secret"
                 s.cbQRZignore.Checked = True
                 s.ebQRZuser.Text = "qrzuser"
             End Sub)
        A.UiBegin(Sub() s.Button1.PerformClick())
        ' Switching the QRZ check on with a QRZ user but no QRZ password is refused as well, and
        ' the dialog stays open after both refusals.
        Assert.StartsWith("If you enable QRZ.com check", A.DismissMessageBox())
        Assert.True(A.Ui(Function() s.Visible))
        A.Ui(Sub() s.btCancel.PerformClick())
        Assert.Equal(before, File.ReadAllText(A.IniFile))
    End Sub

    <Fact>
    Public Sub AutostartFollowsTheCheckboxAndTheUser()
        A.Reset()
        ' The key is created first so OpenSubKey below never returns Nothing on a clean registry.
        Registry.CurrentUser.CreateSubKey(RunKey).Dispose()
        Dim names = Function() As String()
                        Using k = Registry.CurrentUser.OpenSubKey(RunKey)
                            Return k.GetValueNames().Where(Function(n) n.StartsWith(Application.ProductName & "-")).ToArray()
                        End Using
                    End Function
        Dim s = Dialog()
        A.Ui(Sub() s.cbAutostart.Checked = True)
        Save()
        Dim name = Assert.Single(names())
        ' The value name is the product name, the user and eight hex digits; the digits are
        ' checked later to survive a change of user.
        Assert.Matches("-N0CALL-[0-9A-F]{8}$", name)
        Using k = Registry.CurrentUser.OpenSubKey(RunKey)
            ' The value is the executable path in double quotes, so a path with spaces still
            ' starts.
            Assert.Equal("""" & Application.ExecutablePath & """", k.GetValue(name))
        End Using

        ' A changed user moves the value and reconnects with the new user.
        Dim logins = A.Cluster.Logins
        s = Dialog()
        A.Ui(Sub()
                 Assert.True(s.cbAutostart.Checked)
                 s.ebUser.Text = "N0CALL2"
             End Sub)
        Save()
        A.WaitUntil(Function() A.Cluster.Logins = logins + 1, 10)
        ' After the user changes, exactly one value is left, renamed to the new user with the same
        ' eight hex digits.
        Assert.EndsWith("-N0CALL2-" & name.Substring(name.Length - 8), Assert.Single(names()))
        Assert.Equal("N0CALL2", A.Ui(Function() My.Forms.form1.user))

        s = Dialog()
        A.Ui(Sub()
                 s.ebUser.Text = "N0CALL"
                 s.cbAutostart.Checked = False
             End Sub)
        Save()
        Assert.Empty(names())
        ' A user of only a space gives an empty value name.
        Assert.Equal("", A.CallPrivate(A.Ui(Function() My.Forms.settings), "GetAutostartValueName", " "))
    End Sub

    <Fact>
    Public Sub TestButtonsShowTheNotificationAndABalloon()
        A.Reset()
        ' Both test buttons are hidden in the designer (Visible = False), so their handlers are called.
        Dim s = Dialog()
        ' Both buttons are hidden, so their private handlers are called directly with a null
        ' sender.
        A.CallPrivate(s, "Button2_Click", Nothing, EventArgs.Empty)
        Assert.Equal("TEST TEST TEST", A.Ui(Function() My.Forms.notification.lblContent.Text))
        Assert.True(A.Ui(Function() My.Forms.notification.Visible))
        A.CallPrivate(s, "btTestNotification_Click", Nothing, EventArgs.Empty)
        Assert.StartsWith("N0CALL on 14.267 (20M/SSB) UTC ", A.Ui(Function() My.Forms.form1.tray.BalloonTipText))
        A.Ui(Sub()
                 My.Forms.notification.Close()
                 s.Close()
             End Sub)
    End Sub

    ''' <summary>Column names in the order the grid shows them.</summary>
    Private Shared Function Shown() As String
        ' Sorting by DisplayIndex gives the visual order, which differs from the collection order
        ' once a column is moved.
        Return A.Ui(Function() String.Join(",", My.Forms.form1.DataGridView1.Columns.Cast(Of DataGridViewColumn)().
                                               OrderBy(Function(c) c.DisplayIndex).Select(Function(c) c.Name)))
    End Function

    <Fact>
    Public Sub ColumnOrderIsSavedAndRestored()
        A.Reset()
        Dim before = Shown()
        ' Moving a column writes ColumnOrder to the INI at once, without any Save.
        A.Ui(Sub() My.Forms.form1.DataGridView1.Columns("Time").DisplayIndex = 2)
        Dim moved = Shown()
        Assert.NotEqual(before, moved)
        Dim saved = Ini("ColumnOrder")
        ' ColumnOrder is "Name:index" pairs joined by semicolons. Sorting them by index must
        ' rebuild the order just shown.
        Assert.Equal(moved, String.Join(",", saved.Split(";"c).OrderBy(Function(p) CInt(p.Split(":"c)(1))).Select(Function(p) p.Split(":"c)(0))))
        A.Ui(Sub() My.Forms.form1.DataGridView1.Columns("Time").DisplayIndex = 10)
        Assert.NotEqual(moved, Shown())
        ' The order saved before the second move is written back, and Reset must then apply it to
        ' the new form.
        helper.INI_WriteValueToFile("General", "ColumnOrder", saved, A.IniFile)
        A.Reset()
        ' Mono's grid sorts equal display indexes in no fixed order while the saved ones are
        ' applied one by one, so the restored column may land one place off here.
        Dim savedTime = CInt(saved.Split(";"c).First(Function(p) p.StartsWith("Time:")).Substring(5))
        Assert.InRange(A.Ui(Function() My.Forms.form1.DataGridView1.Columns("Time").DisplayIndex), savedTime - 1, savedTime + 1)
    End Sub

    <Fact>
    Public Sub FirstStartMigratesTheOldSettingsWithHostAndPortTogether()
        ' A fresh file name makes sure the INI is missing, so checkINIExists takes its first-start
        ' path.
        Dim temp = Path.Combine(Path.GetTempPath(), "migrate-" & Guid.NewGuid().ToString("N") & ".ini")
        Dim check = GetType(form1).GetMethod("checkINIExists", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim migrate = Sub()
                          A.Ui(Sub()
                                   Dim f = My.Forms.form1
                                   Dim own = f.inifile
                                   ' inifile is switched to the temp file during the call and
                                   ' restored in Finally, so the real INI is never overwritten.
                                   f.inifile = temp
                                   Try
                                       check.Invoke(f, {temp})
                                   Finally
                                       f.inifile = own
                                   End Try
                               End Sub)
                      End Sub
        SaveSetting("HamAlert Cluster", "General", "User", "DL1MIG")
        SaveSetting("HamAlert Cluster", "Network", "Host", "cluster.example")
        Try
            migrate()
            Assert.Equal("DL1MIG", helper.INI_ReadValueFromFile("General", "User", "", temp))
            ' With only an old Host and no Port, neither is migrated: the new file gets
            ' hamalert.org and 7300.
            Assert.Equal("hamalert.org", helper.INI_ReadValueFromFile("Network", "Host", "", temp))
            Assert.Equal("7300", helper.INI_ReadValueFromFile("Network", "Port", "", temp))
            ' The temp file is deleted so the second call starts from a missing INI again.
            File.Delete(temp)
            ' Once both Host and Port exist in the old settings, both are carried over together:
            ' cluster.example and 7301.
            SaveSetting("HamAlert Cluster", "Network", "Port", "7301")
            migrate()
            Assert.Equal("cluster.example", helper.INI_ReadValueFromFile("Network", "Host", "", temp))
            Assert.Equal("7301", helper.INI_ReadValueFromFile("Network", "Port", "", temp))
        Finally
            ' DeleteSetting with only the application name removes every old section, so no other
            ' test or run sees them.
            DeleteSetting("HamAlert Cluster")
            File.Delete(temp)
        End Try
    End Sub
End Class
