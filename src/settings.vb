' Runs the settings dialog. loadSettings fills the controls from the INI file at form1.inifile,
' and saveSettings checks the controls and writes them back. After a successful save, the save
' button tells form1 whether the connection must restart, then re-runs form1's initialisation.
' Passwords go through Encryptor when read and when written. The user, password, host and port
' seen at load time are kept in fields so a change can be detected. Autostart is not kept in the
' INI file but as a value under the current user's Run registry key; older values without an
' install hash are still recognised and removed.
Imports System.Security
Imports System.IO
Imports Newtonsoft.Json
Imports System.Text
Imports Microsoft.Win32

Public Class settings
    ''' <summary>
    ''' Snapshot of what loadSettings put into the host, port, user and password boxes, compared by
    ''' Button1_Click after saving to decide whether the connection must restart. The password
    ''' snapshot holds the decrypted text, not the stored form.
    ''' </summary>
    Dim oldHost As String
    Dim oldPort As String
    Dim oldUser As String
    Dim oldPW As String

    ''' <summary>
    ''' Builds a short install-specific tag so copies of the program in different folders get
    ''' different Run value names. The startup folder is trimmed and lower-cased first, so the same
    ''' folder spelled with different case yields the same tag.
    ''' </summary>
    Private Function GetAutostartInstallSuffix() As String
        Dim installPath As String
        Dim hash As String

        installPath = Application.StartupPath.Trim().ToLowerInvariant()

        Using sha1 As System.Security.Cryptography.SHA1 = System.Security.Cryptography.SHA1.Create()
            Dim data As Byte() = System.Text.Encoding.UTF8.GetBytes(installPath)
            ' Only the first 4 bytes of the SHA-1 digest are kept; BitConverter gives them as
            ' "AB-CD-EF-01" and removing the dashes leaves an 8-character upper-case hex string.
            hash = BitConverter.ToString(sha1.ComputeHash(data), 0, 4).Replace("-", "")
        End Using

        Return hash
    End Function

    ''' <summary>
    ''' Name of the Run value for a user: product name, trimmed user text and install tag joined by
    ''' dashes, e.g. user " N0CALL " gives ProductName-N0CALL-ABCDEF01. Blank or whitespace-only
    ''' user text returns "", which callers treat as "no autostart entry possible".
    ''' </summary>
    Private Function GetAutostartValueName(ByVal userText As String) As String
        If String.IsNullOrWhiteSpace(userText) Then
            Return ""
        End If

        Return Application.ProductName & "-" & userText.Trim() & "-" & GetAutostartInstallSuffix()
    End Function

    ''' <summary>
    ''' Same name without the install tag, as written by older builds; used only to find and remove
    ''' such entries.
    ''' </summary>
    Private Function GetLegacyAutostartValueName(ByVal userText As String) As String
        If String.IsNullOrWhiteSpace(userText) Then
            Return ""
        End If

        Return Application.ProductName & "-" & userText.Trim()
    End Function

    ''' <summary>
    ''' Wraps the executable path in double quotes so a path containing spaces is read as one
    ''' command by the Run key.
    ''' </summary>
    Private Function GetQuotedExecutablePath() As String
        Return """" & Application.ExecutablePath & """"
    End Function

    ''' <summary>
    ''' Turns a Run value back into a bare path for comparison: a stored "\"C:\App Dir\app.exe\" "
    ''' becomes C:\App Dir\app.exe. A missing value (Nothing) becomes "", which never equals the
    ''' executable path.
    ''' </summary>
    Private Function NormalizeAutostartValue(ByVal value As Object) As String
        If value Is Nothing Then
            Return ""
        End If

        Return value.ToString().Trim().Trim(""""c)
    End Function

    ''' <summary>
    ''' Autostart counts as on only if a value for this user, under the hashed or the legacy name,
    ''' points at this exact executable (case-insensitive). An entry that points at another install
    ''' folder is therefore reported as off.
    ''' </summary>
    Private Function IsAutostartEnabledForUser(ByVal userText As String) As Boolean
        Dim valueName As String
        Dim legacyValueName As String

        valueName = GetAutostartValueName(userText)

        If valueName = "" Then
            Return False
        End If

        ' Opened read-only; a missing Run key simply means autostart is off.
        Using runKey As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", False)
            If runKey Is Nothing Then
                Return False
            End If

            ' The hashed name is checked first; the legacy name is only consulted when the hashed
            ' one does not match.
            If String.Equals(NormalizeAutostartValue(runKey.GetValue(valueName)), Application.ExecutablePath, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If

            legacyValueName = GetLegacyAutostartValueName(userText)

            Return String.Equals(NormalizeAutostartValue(runKey.GetValue(legacyValueName)), Application.ExecutablePath, StringComparison.OrdinalIgnoreCase)
        End Using
    End Function

    ''' <summary>
    ''' Brings the Run key in line with the dialog. It removes the entry of a previous user name,
    ''' then writes or deletes the current one. Any legacy entry for this executable is migrated
    ''' away. Called last in saveSettings, after the INI file is written.
    ''' </summary>
    Private Sub ApplyAutostartSetting(ByVal currentUserText As String, ByVal previousUserText As String, ByVal enabled As Boolean)
        Dim currentValueName As String
        Dim previousValueName As String
        Dim legacyCurrentValueName As String
        Dim legacyPreviousValueName As String

        currentValueName = GetAutostartValueName(currentUserText)
        previousValueName = GetAutostartValueName(previousUserText)
        legacyCurrentValueName = GetLegacyAutostartValueName(currentUserText)
        legacyPreviousValueName = GetLegacyAutostartValueName(previousUserText)

        ' Opened writable. If the key cannot be opened, nothing is changed and no error is raised.
        Using runKey As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True)
            If runKey Is Nothing Then
                Return
            End If

            ' When the user name changed, the old hashed value is deleted so autostart does not
            ' stay registered under the old name. Names that differ only in case count as the same
            ' value, so nothing is deleted then. DeleteValue with False tolerates a value that is
            ' already gone.
            If previousValueName <> "" AndAlso Not String.Equals(previousValueName, currentValueName, StringComparison.OrdinalIgnoreCase) Then
                runKey.DeleteValue(previousValueName, False)
            End If

            ' A legacy value of the previous user is removed only when it points at this
            ' executable, so an entry belonging to another install is left alone.
            If legacyPreviousValueName <> "" AndAlso String.Equals(NormalizeAutostartValue(runKey.GetValue(legacyPreviousValueName)), Application.ExecutablePath, StringComparison.OrdinalIgnoreCase) Then
                runKey.DeleteValue(legacyPreviousValueName, False)
            End If

            ' With an empty current user there is no name to write under, so after the cleanup
            ' above the method stops: clearing the user field removes autostart instead of
            ' enabling it.
            If currentValueName = "" Then
                Return
            End If

            If enabled Then
                runKey.SetValue(currentValueName, GetQuotedExecutablePath())
            Else
                runKey.DeleteValue(currentValueName, False)
            End If

            ' Runs after the new hashed value is set, so a migrating user ends up with exactly one
            ' Run entry, the hashed one.
            If legacyCurrentValueName <> "" AndAlso String.Equals(NormalizeAutostartValue(runKey.GetValue(legacyCurrentValueName)), Application.ExecutablePath, StringComparison.OrdinalIgnoreCase) Then
                runKey.DeleteValue(legacyCurrentValueName, False)
            End If
        End Using
    End Sub

    Private Sub settings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Dunkelmodus für Titelleiste aktivieren
        DarkModeHelper.UseImmersiveDarkMode(Me.Handle, True)

        ' Order matters: LoadColumns must fill the column list before loadSettings sets check
        ' marks on its items by index.
        LoadColumns()
        loadSettings()

    End Sub
    ''' <summary>
    ''' Reads every setting from the INI file into the dialog's controls and applies defaults for
    ''' missing keys. It also records the connection values in the old* fields. Most flags are
    ''' stored as "1" for on and "" for off, so any other value shows as unchecked.
    ''' </summary>
    Private Sub loadSettings()
        Dim host As String
        Dim port As String
        Dim du As String
        Dim bFront As String
        Dim bMinimized As String
        Dim bUseWindowNotification As String
        Dim bDisableTrayNotification As String
        Dim bNotificationOnTop As String
        Dim bUseUTC As String
        Dim bCheckupdateOn As String
        Dim bMinimizeOnClose As String
        Dim bShowInTaskbar As String
        Dim bDisableFlashing As String
        Dim bBGColor As String
        Dim bFGColor As String
        Dim bFontsize As String
        Dim bTimesort As String
        Dim bAlerting As String
        Dim bHideConsole As String
        Dim bDebugconsole As String
        Dim qpw As String
        Dim decryptedPw As String
        Dim iqrz As String
        Dim qrzuser As String
        Dim bFrequencyCheck As String
        Dim bSendShDxAfterStartup As String
        Dim purgeSpotsAfterHours As String

        'PW check encrypted or not ?
        Dim isPWEncrypted As String
        ' Older files may hold the password in plain text; only the flag value "1" makes the
        ' loader decrypt it. saveSettings always writes the encrypted form with this flag set.
        isPWEncrypted = INI_ReadValueFromFile("General", "IsPWEncrypted", "", form1.inifile)
        If isPWEncrypted = "1" Then
            'PW is encrypted
            decryptedPw = Encryptor.Decrypt(INI_ReadValueFromFile("General", "PW", "", form1.inifile), "ENCRYPTION_KEY_PLACEHOLDER")
            ' Encryptor.Decrypt signals failure by returning text containing "EXCEPTION: "; the
            ' box is then left empty rather than showing that text as a password.
            If InStr(decryptedPw, "EXCEPTION: ") > 0 Then
                ebPW.Text = ""
            Else
                ebPW.Text = decryptedPw
            End If
        Else
            ebPW.Text = INI_ReadValueFromFile("General", "PW", "", form1.inifile)
        End If
        oldPW = ebPW.Text

        ebUser.Text = INI_ReadValueFromFile("General", "User", "", form1.inifile)
        oldUser = ebUser.Text

        host = INI_ReadValueFromFile("Network", "Host", "", form1.inifile)
        port = INI_ReadValueFromFile("Network", "Port", "", form1.inifile)
        oldHost = host
        oldPort = port

        du = INI_ReadValueFromFile("General", "Debug", "", form1.inifile)
        bDebugconsole = INI_ReadValueFromFile("General", "DebugConsole", "", form1.inifile)
        bFront = INI_ReadValueFromFile("General", "BringToFront", "", form1.inifile)
        bMinimized = INI_ReadValueFromFile("General", "StartMinimized", "", form1.inifile)
        bUseWindowNotification = INI_ReadValueFromFile("General", "UseWindowNotification", "", form1.inifile)
        bDisableTrayNotification = INI_ReadValueFromFile("General", "DisableTrayNotification", "", form1.inifile)
        bNotificationOnTop = INI_ReadValueFromFile("General", "NotificationOnTop", "", form1.inifile)
        bUseUTC = INI_ReadValueFromFile("General", "UseUTC", "", form1.inifile)
        bCheckupdateOn = INI_ReadValueFromFile("General", "DisableCheckUpdate", "", form1.inifile)
        bMinimizeOnClose = INI_ReadValueFromFile("General", "MinimizeOnClose", "", form1.inifile)
        bShowInTaskbar = INI_ReadValueFromFile("General", "ShowInTaskbar", "", form1.inifile)
        bDisableFlashing = INI_ReadValueFromFile("General", "DisableFlashing", "", form1.inifile)
        ' The DisableFading key is read, but its result is not used anywhere in this dialog.
        INI_ReadValueFromFile("General", "DisableFading", "", form1.inifile)
        bBGColor = INI_ReadValueFromFile("General", "BGColor", "", form1.inifile)
        bFGColor = INI_ReadValueFromFile("General", "FGColor", "", form1.inifile)
        bFontsize = INI_ReadValueFromFile("General", "Fontsize", "", form1.inifile)
        bTimesort = INI_ReadValueFromFile("General", "Timesort", "", form1.inifile)
        bAlerting = INI_ReadValueFromFile("General", "DisableAlerting", "", form1.inifile)
        bHideConsole = INI_ReadValueFromFile("General", "HideConsole", "", form1.inifile)
        bFrequencyCheck = INI_ReadValueFromFile("General", "DisableFrequencyCheck", "", form1.inifile)
        bSendShDxAfterStartup = INI_ReadValueFromFile("General", "SendShDxAfterStartup", "", form1.inifile)
        ' The default "0" means spots are not purged when the key is absent.
        purgeSpotsAfterHours = INI_ReadValueFromFile("General", "PurgeSpotsAfterHours", "0", form1.inifile)

        'QRZ.com
        qpw = INI_ReadValueFromFile("QRZ", "pw", "", form1.inifile)
        ' The QRZ password has no encryption flag: a non-empty stored value is always decrypted,
        ' matching saveSettings, which only ever writes it encrypted.
        If qpw <> "" Then
            'PW is encrypted
            decryptedPw = Encryptor.Decrypt(qpw, "ENCRYPTION_KEY_PLACEHOLDER")
            If InStr(decryptedPw, "EXCEPTION: ") > 0 Then
                ebQRZpw.Text = ""
            Else
                ebQRZpw.Text = decryptedPw
            End If
        End If

        iqrz = INI_ReadValueFromFile("QRZ", "ignore", "", form1.inifile)
        qrzuser = INI_ReadValueFromFile("QRZ", "user", "", form1.inifile)

        ' Autostart state is read from the registry, not from the INI file, using the user name
        ' just loaded.
        cbAutostart.Checked = IsAutostartEnabledForUser(ebUser.Text)

        ' An empty host or port falls back to the defaults shown. The old* fields still hold "",
        ' so the first save with these defaults counts as a change and triggers a connection
        ' restart.
        If host = "" Then
            ebHostname.Text = "hamalert.org"
        Else
            ebHostname.Text = host
        End If
        If port = "" Then
            ebPort.Text = "7300"
        Else
            ebPort.Text = port
        End If

        If du = "1" Then
            cbDebug.Checked = True
        Else
            cbDebug.Checked = False
        End If

        If bFront = "1" Then
            cbBringToFront.Checked = True
        Else
            cbBringToFront.Checked = False
        End If

        If bMinimized = "1" Then
            cbStartMinimized.Checked = True
        Else
            cbStartMinimized.Checked = False
        End If

        If bUseWindowNotification = "1" Then
            cbUseWindowNotification.Checked = True
        Else
            cbUseWindowNotification.Checked = False
        End If

        If bDisableTrayNotification = "1" Then
            cbDisableNotification.Checked = True
        Else
            cbDisableNotification.Checked = False
        End If

        If bNotificationOnTop = "1" Then
            cbOnTop.Checked = True
        Else
            cbOnTop.Checked = False
        End If

        If bUseUTC = "1" Then
            cbUseUTC.Checked = True
        Else
            cbUseUTC.Checked = False
        End If

        If bCheckupdateOn = "1" Then
            cbDisableUpdate.Checked = True
        Else
            cbDisableUpdate.Checked = False
        End If

        If bMinimizeOnClose = "1" Then
            cbMinimizeOnClose.Checked = True
        Else
            cbMinimizeOnClose.Checked = False
        End If

        If bShowInTaskbar = "1" Then
            cbShowInTaskbar.Checked = True
        Else
            cbShowInTaskbar.Checked = False
        End If

        If bDisableFlashing = "1" Then
            cbDisableFlashing.Checked = True
        Else
            cbDisableFlashing.Checked = False
        End If

        ' Colours are stored as the decimal string of Color.ToArgb(); when absent, red background
        ' and white foreground are used. Setting the text fires the TextChanged handlers that
        ' colour the preview labels.
        If bBGColor = "" Then
            tbBGColor.Text = Drawing.Color.Red.ToArgb()
        Else
            tbBGColor.Text = bBGColor
        End If

        If bFGColor = "" Then
            tbFGColor.Text = Drawing.Color.White.ToArgb()
        Else
            tbFGColor.Text = bFGColor
        End If

        If bAlerting = "1" Then
            cbDisableAlerting.Checked = True
        Else
            cbDisableAlerting.Checked = False
        End If

        If bHideConsole = "1" Then
            cbHideConsole.Checked = True
        Else
            cbHideConsole.Checked = False
        End If

        If iqrz = "1" Then
            cbQRZignore.Checked = True
        Else
            cbQRZignore.Checked = False
        End If
        ebQRZuser.Text = qrzuser

        If bFontsize = "" Then
            ebFontsize.Value = 12
        Else
            ' Int() truncates a fractional value; the result must lie within the numeric box's
            ' range for the assignment to succeed.
            ebFontsize.Value = Int(bFontsize)
        End If

        ' Only the exact text "DESC" selects descending order; saveSettings writes "DESC" or
        ' "ASC".
        If bTimesort = "DESC" Then
            cbTimesortDesc.Checked = True
        Else
            cbTimesortDesc.Checked = False
        End If

        If bDebugconsole = "1" Then
            cbDebugConsole.Checked = True
        Else
            cbDebugConsole.Checked = False
        End If

        If bFrequencyCheck = "1" Then
            cbDisableFreqCheck.Checked = True
        Else
            cbDisableFreqCheck.Checked = False
        End If

        cbSendShDxAfterStartup.Checked = (bSendShDxAfterStartup = "1")

        Dim purgeHours As Integer
        ' Unparsable text falls back to 0 and the value is clamped to 0..72 before reaching the
        ' numeric box, e.g. "100" becomes 72, "-5" becomes 0, "abc" becomes 0.
        If Not Integer.TryParse(purgeSpotsAfterHours, purgeHours) Then purgeHours = 0
        purgeHours = Math.Max(0, Math.Min(72, purgeHours))
        nudPurgeSpotsHours.Value = purgeHours
        ' Called explicitly because the ValueChanged event does not fire when the value set equals
        ' the current one.
        UpdatePurgeStatusLabel()

        'hide Columns
        Dim hideColumns As String = INI_ReadValueFromFile("General", "HideColumns", "", form1.inifile)
        ' HideColumns has the form "Call:1,Band:0". Entries not split into exactly two parts by
        ' ":" are skipped, and column names are matched case-insensitively. A repeated name keeps
        ' its last value.
        Dim hiddenColumns As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        For Each item In hideColumns.Split(","c)
            Dim parts = item.Split(":"c)
            If parts.Length = 2 Then
                hiddenColumns(parts(0).Trim()) = parts(1).Trim()
            End If
        Next
        For i As Integer = 0 To chkHideColumns.Items.Count - 1
            Dim colName = chkHideColumns.Items(i).ToString()
            ' A column listed in the INI file is hidden only for the value "1". Columns never
            ' saved, such as newly added ones, take form1's default for optional columns.
            If hiddenColumns.ContainsKey(colName) Then
                chkHideColumns.SetItemChecked(i, hiddenColumns(colName) = "1")
            Else
                chkHideColumns.SetItemChecked(i, form1.IsDefaultHiddenOptionalColumn(colName))
            End If
        Next

    End Sub
    ''' <summary>
    ''' Validates the dialog and writes every setting to the INI file, then updates autostart in the
    ''' registry. Returns False on a validation message or on any exception, in which case
    ''' Button1_Click leaves the dialog open. Keys written before an exception keep their new
    ''' values.
    ''' </summary>
    Private Function saveSettings() As Boolean
        Try

            Dim previousUser As String
            Dim username As String
            previousUser = oldUser
            username = ebUser.Text.Trim()
            ' This is only a notice; saving continues, and ApplyAutostartSetting then writes no
            ' entry for an empty user.
            If cbAutostart.Checked = True And username = "" Then
                MsgBox("For enabling autostart we need a user in the settings!")
            End If

            Dim user As String
            user = ebUser.Text

            Dim host As String
            Dim port As String
            Dim newPw As String
            newPw = ebPW.Text
            Dim pwe As String
            ' The password is encrypted before validation; if validation fails, the encrypted text
            ' is simply discarded.
            pwe = Encryptor.Encrypt(newPw, "ENCRYPTION_KEY_PLACEHOLDER")


            Dim qpw As String
            Dim qbpw As String
            Dim qiqrz As String
            Dim qrzuser As String

            host = ebHostname.Text
            port = ebPort.Text
            ' User and password are both required; this check returns before anything is written
            ' to the INI file.
            If user = "" Or newPw = "" Then
                MsgBox("Please enter username and password")
                Return False
            End If
            ' Empty host and port are replaced by the same defaults loadSettings uses, in both the
            ' saved value and the visible box. Button1_Click compares against the boxes, so it
            ' sees these filled-in values.
            If host = "" Then
                ebHostname.Text = "hamalert.org"
                host = "hamalert.org"
            End If
            If port = "" Then
                ebPort.Text = "7300"
                port = "7300"
            End If

            'QRZ.com
            qrzuser = ebQRZuser.Text
            qpw = ebQRZpw.Text
            If qpw <> "" Then
                qbpw = Encryptor.Encrypt(qpw, "ENCRYPTION_KEY_PLACEHOLDER")
            Else
                qbpw = ""
            End If

            ' When this box is checked, both QRZ user and password must be present or the save is
            ' refused. The stored flag is "1" when checked, "" otherwise.
            If cbQRZignore.Checked = True Then
                If qrzuser = "" Or qpw = "" Then
                    MsgBox("If you enable QRZ.com check, you have to enter user & password for qrz.com")
                    Return False
                Else
                    qiqrz = "1"
                End If
            Else
                qiqrz = ""
            End If

            Dim bDebug As String
            Dim bFront As String
            Dim bMinimized As String
            Dim bUseWindowNotification As String
            Dim bDisableTrayNotification As String
            Dim bNotificationOnTop As String
            Dim bUseUTC As String
            Dim bCheckupdateOn As String
            Dim bMinimizeOnClose As String
            Dim bShowInTaskbar As String
            Dim bDisableFlashing As String
            Dim bBGcolor As String
            Dim bFGcolor As String
            Dim bFontsize As Short
            Dim bTimesort As String
            Dim bAlert As String
            Dim bHideConsole As String
            Dim bDebugconsole As String
            Dim bFrequencyCheck As String
            Dim bSendShDxAfterStartup As String

            If cbDebug.Checked Then
                bDebug = "1"
            Else bDebug = ""
            End If

            If cbBringToFront.Checked = True Then
                bFront = "1"
            Else
                bFront = ""
            End If

            If cbStartMinimized.Checked = True Then
                bMinimized = "1"
            Else
                bMinimized = ""
            End If

            If cbDisableNotification.Checked = True Then
                bDisableTrayNotification = "1"
            Else
                bDisableTrayNotification = ""
            End If

            If cbUseWindowNotification.Checked = True Then
                bUseWindowNotification = "1"
            Else
                bUseWindowNotification = ""
            End If

            If cbOnTop.Checked = True Then
                bNotificationOnTop = "1"
            Else
                bNotificationOnTop = ""
            End If

            If cbUseUTC.Checked = True Then
                bUseUTC = "1"
            Else
                bUseUTC = ""
            End If

            If cbDisableUpdate.Checked = True Then
                bCheckupdateOn = "1"
            Else
                bCheckupdateOn = ""
            End If

            If cbMinimizeOnClose.Checked = True Then
                bMinimizeOnClose = "1"
            Else
                bMinimizeOnClose = ""
            End If

            If cbShowInTaskbar.Checked = True Then
                bShowInTaskbar = "1"
            Else
                bShowInTaskbar = ""
            End If

            If cbDisableFlashing.Checked = True Then
                bDisableFlashing = "1"
            Else
                bDisableFlashing = ""
            End If

            If tbBGColor.Text = "" Then
                ' An emptied colour box is saved as the default colour's ARGB integer text, so the
                ' file never holds an empty colour.
                bBGcolor = Color.Red.ToArgb()
            Else
                bBGcolor = tbBGColor.Text
            End If

            If tbFGColor.Text = "" Then
                bFGcolor = Color.White.ToArgb()
            Else
                bFGcolor = tbFGColor.Text
            End If

            If cbDisableAlerting.Checked = True Then
                bAlert = "1"
            Else
                bAlert = ""
            End If

            If cbHideConsole.Checked = True Then
                bHideConsole = "1"
            Else
                bHideConsole = ""
            End If

            ' The numeric box's value is converted to Short here and written as its decimal text.
            bFontsize = ebFontsize.Value
            If cbTimesortDesc.Checked = True Then
                bTimesort = "DESC"
            Else
                bTimesort = "ASC"
            End If

            If cbDebugConsole.Checked Then
                bDebugconsole = "1"
            Else
                bDebugconsole = ""
            End If

            If cbDisableFreqCheck.Checked = True Then
                bFrequencyCheck = "1"
            Else
                bFrequencyCheck = ""
            End If

            bSendShDxAfterStartup = If(cbSendShDxAfterStartup.Checked, "1", "")

            ' The numeric box already limits the value, so the conversion only drops any fraction.
            Dim purgeSpotsAfterHours As Integer = CInt(nudPurgeSpotsHours.Value)

            Dim hideColumnsList As New List(Of String)
            ' Every column is written with ":1" or ":0", e.g. "Call:1,Mode:0". Once saved, a
            ' column no longer falls back to form1's default when loaded.
            For Each item As String In chkHideColumns.Items
                Dim isHidden As String = If(chkHideColumns.CheckedItems.Contains(item), "1", "0")
                hideColumnsList.Add($"{item}:{isHidden}")
            Next

            Dim hideColumns As String = String.Join(",", hideColumnsList)
            INI_WriteValueToFile("General", "HideColumns", hideColumns, form1.inifile)
            INI_WriteValueToFile("General", "User", user, form1.inifile)
            INI_WriteValueToFile("General", "PW", pwe, form1.inifile)
            ' The flag is always "1" after a save because the password above is always written
            ' encrypted.
            INI_WriteValueToFile("General", "IsPWEncrypted", "1", form1.inifile)
            INI_WriteValueToFile("General", "Debug", bDebug, form1.inifile)
            INI_WriteValueToFile("General", "DebugConsole", bDebugconsole, form1.inifile)
            INI_WriteValueToFile("General", "BringToFront", bFront, form1.inifile)
            INI_WriteValueToFile("General", "StartMinimized", bMinimized, form1.inifile)
            INI_WriteValueToFile("General", "DisableTrayNotification", bDisableTrayNotification, form1.inifile)
            INI_WriteValueToFile("General", "UseWindowNotification", bUseWindowNotification, form1.inifile)
            INI_WriteValueToFile("General", "NotificationOnTop", bNotificationOnTop, form1.inifile)
            INI_WriteValueToFile("General", "UseUTC", bUseUTC, form1.inifile)
            INI_WriteValueToFile("General", "DisableCheckUpdate", bCheckupdateOn, form1.inifile)
            INI_WriteValueToFile("General", "MinimizeOnClose", bMinimizeOnClose, form1.inifile)
            INI_WriteValueToFile("General", "ShowInTaskbar", bShowInTaskbar, form1.inifile)
            INI_WriteValueToFile("General", "DisableFlashing", bDisableFlashing, form1.inifile)
            INI_WriteValueToFile("General", "BGColor", bBGcolor, form1.inifile)
            INI_WriteValueToFile("General", "FGColor", bFGcolor, form1.inifile)
            INI_WriteValueToFile("General", "Fontsize", bFontsize, form1.inifile)
            INI_WriteValueToFile("General", "Timesort", bTimesort, form1.inifile)
            INI_WriteValueToFile("General", "DisableFrequencyCheck", bFrequencyCheck, form1.inifile)
            INI_WriteValueToFile("General", "SendShDxAfterStartup", bSendShDxAfterStartup, form1.inifile)
            INI_WriteValueToFile("General", "PurgeSpotsAfterHours", purgeSpotsAfterHours.ToString(), form1.inifile)
            INI_WriteValueToFile("Network", "Host", host, form1.inifile)
            INI_WriteValueToFile("Network", "Port", port, form1.inifile)
            INI_WriteValueToFile("General", "DisableAlerting", bAlert, form1.inifile)
            INI_WriteValueToFile("General", "HideConsole", bHideConsole, form1.inifile)

            'QRZ.com
            INI_WriteValueToFile("QRZ", "ignore", qiqrz, form1.inifile)
            INI_WriteValueToFile("QRZ", "user", qrzuser, form1.inifile)
            INI_WriteValueToFile("QRZ", "pw", qbpw, form1.inifile)
            ' Registry work comes after all INI writes. previousUser is the name from load time,
            ' so a changed name's old Run entry is removed.
            ApplyAutostartSetting(username, previousUser, cbAutostart.Checked)
            Return True
        Catch ex As Exception
            MsgBox("Exception on save. EX=" + ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the list of columns that can be hidden from form1's visible column names, all
    ''' unchecked at first; loadSettings sets the actual check marks. If form1 has no list, the box
    ''' stays empty.
    ''' </summary>
    Private Sub LoadColumns()
        chkHideColumns.Items.Clear()

        If form1.VisibleColumnNames IsNot Nothing Then
            For Each colName In form1.VisibleColumnNames
                chkHideColumns.Items.Add(colName, False)
            Next
        End If
    End Sub

    Private Sub nudPurgeSpotsHours_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudPurgeSpotsHours.ValueChanged
        UpdatePurgeStatusLabel()
    End Sub

    Private Sub UpdatePurgeStatusLabel()
        ' The label is the unit text beside the numeric box: 0 shows "no purge", 1 the singular,
        ' anything else the plural.
        If nudPurgeSpotsHours.Value = 0 Then
            lblPurgeStatus.Text = "no purge"
        ElseIf nudPurgeSpotsHours.Value = 1 Then
            lblPurgeStatus.Text = "hour"
        Else
            lblPurgeStatus.Text = "hours"
        End If
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        notification.Show()
        notification.lblContent.Text = "TEST TEST TEST"

    End Sub

    Private Sub btTestNotification_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btTestNotification.Click

        Dim lmsg As String
        Dim ltime As Date
        ltime = Date.UtcNow
        ' Builds a sample spot text stamped with the current UTC time, so the tray balloon can be
        ' previewed without a real spot.
        lmsg = "N0CALL on 14.267 (20M/SSB) UTC " & ltime.ToString("HH:mm:ss")
        ' Uses the user name as currently typed, not as saved, upper-cased for the title.
        form1.tray.BalloonTipTitle = "NEW SPOT for " & UCase(ebUser.Text)
        form1.tray.BalloonTipText = lmsg
        form1.tray.ShowBalloonTip(5)

    End Sub

    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click
        Me.Close()
    End Sub

    Private Sub settings_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    End Sub

    Private Sub lbFGColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbFGColor.Click
        Dim col As Color
        ' The text box holds an ARGB integer, which is converted back to a Color to seed the
        ' dialog. On Cancel the same colour is written back unchanged.
        col = Color.FromArgb(tbFGColor.Text)
        Dim dlg As New ColorDialog()
        dlg.Color = col
        Dim oc As DialogResult

        oc = dlg.ShowDialog()
        If oc = Windows.Forms.DialogResult.OK Then
            col = dlg.Color
        End If
        tbFGColor.Text = col.ToArgb()
    End Sub

    Private Sub lblBGColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblBGColor.Click
        Dim col As Color
        ' Same as the foreground picker, for the background colour box.
        col = Color.FromArgb(tbBGColor.Text)
        Dim dlg As New ColorDialog()
        dlg.Color = col
        Dim oc As DialogResult

        oc = dlg.ShowDialog()
        If oc = Windows.Forms.DialogResult.OK Then
            col = dlg.Color
        End If
        tbBGColor.Text = col.ToArgb()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim col As Color
        col = Color.FromArgb(tbBGColor.Text)
        Me.BackColor = col
    End Sub

    Private Sub tbBGColor_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbBGColor.TextChanged
        Dim col As Color
        ' Label back and fore colours are both set to the chosen colour, so the label acts as a
        ' plain colour swatch. This runs on every text change, including those made by
        ' loadSettings.
        col = Color.FromArgb(tbBGColor.Text)
        lblBGColor.BackColor = col
        lblBGColor.ForeColor = col
    End Sub

    Private Sub tbFGColor_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbFGColor.TextChanged
        Dim col As Color
        ' Same swatch update for the foreground colour.
        col = Color.FromArgb(tbFGColor.Text)
        lbFGColor.BackColor = col
        lbFGColor.ForeColor = col
    End Sub

    Private Sub Button3_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        form1.Visible = False
    End Sub

    Private Sub cbDisableAlerting_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbDisableAlerting.CheckedChanged

    End Sub

    ''' <summary>
    ''' Save button. It saves first and stops if saving fails. It then tells form1 whether the
    ''' connection must restart, closes the dialog and re-runs form1's initialisation.
    ''' </summary>
    Private Async Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If saveSettings() = False Then
            Exit Sub
        End If

        'Disconnect & connect with new user/pw - if user or pw has been changed
        If oldPort <> ebPort.Text Or oldHost <> ebHostname.Text Or oldUser <> ebUser.Text Or oldPW <> ebPW.Text Then
            form1.TelnetRestartNeeded = True
            form1.fromSetup = True
        Else
            form1.TelnetRestartNeeded = False
        End If

        'Reset Flags for connectionIssues and connection issue Counter
        form1.ResetConnectionIssueFlags()
        Me.Close()
        ' The dialog is closed before InitApp is awaited, so form1 reinitialises with the dialog
        ' already gone and with the settings just written.
        Await form1.InitApp()

        'Re-enable black theme
        DarkModeHelper.UseImmersiveDarkMode(form1.Handle, True)

    End Sub
End Class
