Imports System.Reflection
Imports Hamalert_Cluster
Imports A = Hamalert_Cluster.AppFixture

''' <summary>
''' The "App" collection runs these tests one after another against the single program that
''' AppFixture starts. They share one form1 and one INI file, so each test begins with A.Reset and
''' puts back any setting it changed.
''' </summary>
<Collection("App")>
Public Class SpotTests
    ''' <summary>
    ''' Taken once when the class is first used, so every test here sends the same HH:mm minute as
    ''' the spot time.
    ''' </summary>
    Private Shared ReadOnly Now As String = DateTime.UtcNow.ToString("HH:mm")

    ''' <summary>
    ''' Returns once the grid has at least the given number of rows and form1.spotsConfirmed has
    ''' turned False, which a new alerted spot causes. It throws TimeoutException after 10 s. The
    ''' 300 ms pause lets styling and notifications finish after the row appears.
    ''' </summary>
    Private Shared Sub SendAndWait(json As String, rows As Integer)
        A.Cluster.Send(json)
        A.WaitUntil(Function() A.Rows() >= rows AndAlso Not A.Ui(Function() My.Forms.form1.spotsConfirmed), 10)
        Thread.Sleep(300)
    End Sub

    <Fact>
    Public Sub SpotFieldsLandInTheirColumnsAndAlert()
        ' Reset takes key and value pairs. The colours are written as ARGB integers so the cell
        ' style can be compared through ToArgb below.
        A.Reset("UseWindowNotification", "1", "NotificationOnTop", "1", "BGColor", CStr(Color.Blue.ToArgb()), "FGColor", CStr(Color.Yellow.ToArgb()))
        ' The extra fields are appended after the fixed fields of A.Spot, so they begin with a
        ' comma. The comment is longer than the grid keeps.
        SendAndWait(A.Spot("DL1ABC/P", "OK1XYZ", "14.062", Now,
            ",""comment"":""599 -12 dB 25 WPM and a long tail of text"",""summitRef"":""DM/BW-001"",""summitName"":""Feldberg"",""summitHeight"":1493,""summitPoints"":10," &
            """wwffRef"":""DLFF-0001"",""wwffName"":""Park"",""wwffDivision"":""BW"",""state"":[""BW"",""BY""],""iotaGroupRef"":""EU-001"",""iotaGroupName"":""Isle"",""triggerComment"":""my trigger"""), 1)
        ' The comment column keeps the first 30 characters ("599 ... a long t"). The height 1493
        ' gains "m", and the state array is joined with ", ". SNR and WPM come from "-12 dB" and
        ' "25 WPM" in the comment. Freq is 14.062 * 1000 = 14062, formatted on the UI thread so
        ' its separators follow that thread's culture.
        Dim expected As New Dictionary(Of String, String) From {
            {"Callsign", "DL1ABC/P"}, {"Country", "Germany"}, {"Continent", "EU"}, {"Spotter", "OK1XYZ"},
            {"Freq", A.Ui(Function() (14.062 * 1000).ToString("#,###.00"))}, {"neu", "1"}, {"Band", "20m"}, {"mode", "cw"},
            {"Time", Now}, {"Source", "rbn"}, {"comment", "599 -12 dB 25 WPM and a long t"}, {"qrz", "https://qrz.com/db/DL1ABC/P"},
            {"summitref", "DM/BW-001"}, {"summitname", "Feldberg"}, {"summitheight", "1493m"}, {"summitpoints", "10"},
            {"parkref", "DLFF-0001"}, {"parkname", "Park"}, {"parkdivision", "BW"}, {"spotstate", "BW, BY"},
            {"iotaref", "EU-001"}, {"iotaname", "Isle"}, {"triggercomment", "my trigger"}, {"SNR", "-12"}, {"WPM", "25"}}
        For Each kv In expected
            ' Cell compares FormattedValue, so every expectation is the displayed text.
            Assert.Equal(kv.Value, A.Cell(0, kv.Key))
        Next
        ' The count in brackets is the number of unconfirmed spots.
        Assert.Equal("OK (1)", A.Ui(Function() My.Forms.form1.btnOK.Text))
        ' Cells(1) carries the BGColor and FGColor styling written by Reset above.
        Assert.Equal(Color.Blue.ToArgb(), A.Ui(Function() My.Forms.form1.DataGridView1.Rows(0).Cells(1).Style.BackColor.ToArgb()))
        Assert.Equal(Color.Yellow.ToArgb(), A.Ui(Function() My.Forms.form1.DataGridView1.Rows(0).Cells(1).Style.ForeColor.ToArgb()))
        Assert.Contains("DL1ABC/P on", A.Ui(Function() My.Forms.form1.tray.BalloonTipText))
        ' The notification joins the SNR and WPM as "-12 dB, 25 WPM".
        Assert.Contains("-12 dB, 25 WPM", A.Ui(Function() My.Forms.notification.lblContent.Text))
        Assert.True(A.Ui(Function() My.Forms.notification.Visible AndAlso My.Forms.notification.TopMost))

        ' A click on the notification's text brings the main window back; its X confirms.
        A.Ui(Sub() My.Forms.form1.Visible = False)
        ' Runs the private click handler on the UI thread with a Nothing sender.
        A.CallPrivate(A.Ui(Function() My.Forms.notification), "lblContent_Click", Nothing, EventArgs.Empty)
        Assert.True(A.Ui(Function() My.Forms.form1.Visible))
        A.CallPrivate(A.Ui(Function() My.Forms.notification), "PictureBox1_Click", Nothing, EventArgs.Empty)
        ' Confirming resets the button text, clears the "neu" mark and returns the row colour to
        ' black.
        Assert.Equal("OK", A.Ui(Function() My.Forms.form1.btnOK.Text))
        Assert.Equal("", A.Cell(0, "neu"))
        Assert.Equal(Color.Black.ToArgb(), A.Ui(Function() My.Forms.form1.DataGridView1.Rows(0).Cells(1).Style.BackColor.ToArgb()))
    End Sub

    <Fact>
    Public Sub SignalInfoFromSnrAndSpeedFields()
        ' With no pairs, Reset writes nothing and only reinitialises and clears.
        A.Reset()
        ' The snr and speed fields are expected over the "+3 dB" in the comment: -5 and 30, not
        ' +3.
        SendAndWait(A.Spot("K1ABC", "W1AW", "7.074", Now, ",""snr"":-5,""speed"":30,""comment"":""FT8 +3 dB"""), 1)
        Assert.Equal("-5", A.Cell(0, "SNR"))
        Assert.Equal("30", A.Cell(0, "WPM"))
    End Sub

    <Fact>
    Public Sub DuplicateIsSkippedAndOtherFrequencyCountsUnlessTheCheckIsOff()
        ' With the frequency check on, the same callsign, spotter and frequency is a duplicate,
        ' while 14.063 gives a second row.
        A.Reset("DisableFrequencyCheck", "")
        SendAndWait(A.Spot("DL2AA", "OK1XYZ", "14.062", Now), 1)
        ' Sent without SendAndWait because no row should appear. The fixed sleep gives the program
        ' time to drop it.
        A.Cluster.Send(A.Spot("DL2AA", "OK1XYZ", "14.062", Now))
        Thread.Sleep(1500)
        Assert.Equal(1, A.Rows())
        SendAndWait(A.Spot("DL2AA", "OK1XYZ", "14.063", Now), 2)
        Assert.Equal(2, A.Rows())

        A.Reset("DisableFrequencyCheck", "1")
        SendAndWait(A.Spot("DL2AA", "OK1XYZ", "14.062", Now), 1)
        ' With the check off, DL2AA at 14.070 is still dropped.
        A.Cluster.Send(A.Spot("DL2AA", "OK1XYZ", "14.070", Now))
        Thread.Sleep(1500)
        Assert.Equal(1, A.Rows())
        ' Restores the setting for later tests in the collection.
        A.Reset("DisableFrequencyCheck", "")
    End Sub

    <Theory>
    <InlineData("ASC")>
    <InlineData("DESC")>
    Public Sub RowsAreSortedByTime(order As String)
        A.Reset("Timesort", order)
        ' DL3AA is sent at Now and DL4AA two minutes earlier. ASC puts DL4AA in row 0, and DESC
        ' puts DL3AA there.
        Dim earlier = DateTime.UtcNow.AddMinutes(-2).ToString("HH:mm")
        SendAndWait(A.Spot("DL3AA", "OK1XYZ", "14.062", Now), 1)
        SendAndWait(A.Spot("DL4AA", "OK1XYZ", "14.062", earlier), 2)
        Assert.Equal(If(order = "ASC", "DL4AA", "DL3AA"), A.Cell(0, "Callsign"))
        A.Reset("Timesort", "ASC")
    End Sub

    <Fact>
    Public Sub DisabledAlertingAddsRowsWithoutAlert()
        ' BringToFront is emptied so only the alerting switch is under test.
        A.Reset("DisableAlerting", "1", "UseWindowNotification", "1", "BringToFront", "")
        A.Ui(Sub() My.Forms.form1.tray.BalloonTipText = "")
        A.Cluster.Send(A.Spot("DL5AA", "OK1XYZ", "14.062", Now))
        ' Waits on the row count alone, without the spotsConfirmed condition of SendAndWait.
        A.WaitUntil(Function() A.Rows() = 1, 10)
        Thread.Sleep(300)
        Assert.Equal("", A.Cell(0, "neu"))
        ' No OK button, no visible notification and no colour mark show that no alert ran.
        Assert.False(A.Ui(Function() My.Forms.form1.btnOK.Visible))
        Assert.False(A.Ui(Function() Application.OpenForms.OfType(Of notification)().Any(Function(f) f.Visible)))
        Assert.Equal(Color.Black.ToArgb(), A.Ui(Function() My.Forms.form1.DataGridView1.Rows(0).Cells(1).Style.BackColor.ToArgb()))
        A.Reset("DisableAlerting", "", "UseWindowNotification", "")
    End Sub

    <Fact>
    Public Sub BringToFrontRaisesTheHiddenWindow()
        A.Reset("BringToFront", "1")
        ' The hidden window must come back by itself when the spot arrives.
        A.Ui(Sub() My.Forms.form1.Visible = False)
        SendAndWait(A.Spot("DL6AA", "OK1XYZ", "14.062", Now), 1)
        Assert.True(A.Ui(Function() My.Forms.form1.Visible))
        A.Reset("BringToFront", "")
    End Sub

    <Fact>
    Public Sub NoSpotsGivesItsConsoleLine()
        A.Reset()
        A.Cluster.Send("No spots")
        ' WaitUntil is the assertion here: it throws if the console line never appears within 10
        ' s.
        A.WaitUntil(Function() A.Ui(Function() My.Forms.form1.rtOutput.Text.Contains("No new spots (")), 10)
    End Sub

    <Fact>
    Public Sub ButtonsConfirmClearAndAskForTheLastSpots()
        A.Reset()
        SendAndWait(A.Spot("DL7AA", "OK1XYZ", "14.062", Now), 1)
        A.Ui(Sub() My.Forms.form1.btnOK.PerformClick())
        Assert.True(A.Ui(Function() My.Forms.form1.spotsConfirmed))
        Assert.Equal("OK", A.Ui(Function() My.Forms.form1.btnOK.Text))
        A.Ui(Sub() My.Forms.form1.btnClearConsole.PerformClick())
        Assert.Equal("", A.Ui(Function() My.Forms.form1.rtOutput.Text))
        A.Ui(Sub() My.Forms.form1.btClearTable.PerformClick())
        Assert.Equal(0, A.Rows())
        ' Count matches by prefix. Counting before the click makes the test independent of earlier
        ' requests.
        Dim asked = A.Cluster.Count("sh/dx/100")
        A.Ui(Sub() My.Forms.form1.btnShDX100.PerformClick())
        A.WaitUntil(Function() A.Cluster.Count("sh/dx/100") = asked + 1, 5)
    End Sub

    <Fact>
    Public Sub OldSpotsArePurged()
        A.Reset("PurgeSpotsAfterHours", "1")
        ' With a one-hour limit, DL8AA at 90 minutes old is purged and DL9AA at Now stays. The
        ' purge is called directly through reflection.
        SendAndWait(A.Spot("DL8AA", "OK1XYZ", "14.062", DateTime.UtcNow.AddMinutes(-90).ToString("HH:mm")), 1)
        SendAndWait(A.Spot("DL9AA", "OK1XYZ", "14.062", Now), 2)
        A.CallPrivate(A.Ui(Function() My.Forms.form1), "PurgeExpiredSpots")
        Assert.Equal(1, A.Rows())
        Assert.Equal("DL9AA", A.Cell(0, "Callsign"))
        ' The unconfirmed count follows the remaining rows, here 1.
        Assert.Equal("OK (1)", A.Ui(Function() My.Forms.form1.btnOK.Text))
        A.Reset("PurgeSpotsAfterHours", "0")
    End Sub

    <Fact>
    Public Sub PurgeHoursAreClampedWhenRead()
        ' The value is clamped when read into 0..72, so 100 gives 72 and -5 gives 0.
        A.Reset("PurgeSpotsAfterHours", "100")
        Assert.Equal(72, A.Ui(Function() My.Forms.form1.PurgeSpotsAfterHours))
        A.Reset("PurgeSpotsAfterHours", "-5")
        Assert.Equal(0, A.Ui(Function() My.Forms.form1.PurgeSpotsAfterHours))
        A.Reset("PurgeSpotsAfterHours", "0")
    End Sub
End Class

''' <summary>
''' Needs only the shared helper and not the running program, so it is outside the "App" collection.
''' </summary>
Public Class SpotTimeTests
    <Fact>
    Public Sub SpotTimeIsTheLatestSuchTimeNotMoreThanFiveMinutesAhead()
        ' A +3 minute offset stays today because it is within five minutes ahead. A +10 offset is
        ' more than five ahead and so becomes yesterday. A -10 offset is today.
        For Each offset In {-10, 3, 10}
            Dim now = DateTime.UtcNow
            Dim text = now.AddMinutes(offset).ToString("HH:mm")
            Dim result = helper.GetDateFromSpotTime(text)
            Assert.Equal(text, result.ToString("HH:mm"))
            ' The accepted range spans one day ending five minutes ahead, with six seconds of
            ' slack for the elapsed time.
            Assert.True(result <= now.AddMinutes(5.1) AndAlso result > now.AddMinutes(5).AddDays(-1), text & " -> " & result.ToString("o"))
        Next
        ' Unparseable text yields about the current UTC time, within 5 s.
        Assert.True(Math.Abs((helper.GetDateFromSpotTime("nonsense") - DateTime.UtcNow).TotalSeconds) < 5)
    End Sub
End Class
