''' <summary>
''' Popup alert form that restores its saved position from form1 on load, sets a fixed size, shows
''' the upper-cased call sign in its header and flashes its title, then saves its position back on
''' closing. Clicking the picture confirms through form1 and closes the popup, clicking the content
''' label brings form1 back, and pbMove drags the window.
''' </summary>
Public Class notification

    ''' <summary>
    ''' Sent together, these values make Windows treat a press on pbMove as a press on the title
    ''' bar, so the window drags natively.
    ''' </summary>
    Public Const WM_NCLBUTTONDOWN As Integer = &HA1
    Public Const HT_CAPTION As Integer = &H2

    Private Sub notification_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            My.Forms.form1.RestorePosition(Me, My.Forms.form1.appname)

            Me.Width = 370
            Me.Height = 150
            Me.lblHeader.Text = "HamAlert for " & UCase(My.Forms.form1.mycall)

            Flash()
        Catch ex As Exception
            helper.writeDebug("ERROR-notification onLoad ex=" & ex.Message, 0, False)
            helper.writeDebug("ERROR-notification onLoad ex=" & ex.StackTrace, 0, False)
        End Try

    End Sub


    Private Sub notification_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        My.Forms.form1.SavePosition(Me, My.Forms.form1.appname)

    End Sub

    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click
        My.Forms.form1.confirmOK()

        Me.Close()
    End Sub

    Private Sub pbMove_MouseDown(sender As Object, e As MouseEventArgs) Handles pbMove.MouseDown
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            ' Releasing capture first stops pbMove from keeping the mouse, which would block the
            ' move.
            ReleaseCapture()
            SendMessage(Me.Handle, WM_NCLBUTTONDOWN, HT_CAPTION, 0)
        End If
    End Sub
    Private Sub notification_Shown(sender As Object, e As EventArgs) Handles Me.Shown

    End Sub

    Private Sub rtContent_LinkClicked(sender As Object, e As LinkClickedEventArgs)
        Process.Start(e.LinkText)
    End Sub

    Private Sub lblContent_Click(sender As Object, e As EventArgs) Handles lblContent.Click
        My.Forms.form1.form1visibility = True

        My.Forms.form1.Visible = True
        My.Forms.form1.WindowState = FormWindowState.Normal
        My.Forms.form1.BringToFront()
    End Sub
    Private Async Sub Flash()
        Try
            ' 21 half-second steps, about 10.5 seconds, toggle the title colour without blocking
            ' the UI thread.
            For ii As Integer = 0 To 20
                Await Task.Delay(500)
                If Me.lblTitle.ForeColor = Color.Yellow Then
                    Me.lblTitle.ForeColor = Color.DarkSalmon
                Else
                    Me.lblTitle.ForeColor = Color.Yellow
                End If
            Next ii
        Catch ex As Exception
            helper.writeDebug("ERROR-notification flash() ex=" & ex.Message, 0, False)
            helper.writeDebug("ERROR-notification flash() ex=" & ex.StackTrace, 0, False)
        End Try
        ' The title ends on dark salmon after the loop finishes or fails.
        Me.lblTitle.ForeColor = Color.DarkSalmon
    End Sub
End Class
