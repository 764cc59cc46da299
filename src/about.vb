''' <summary>
''' About dialog (btnAbout): product name and version, and the only way to reach
''' helper.EnterDonationKey, which closes this dialog itself.
''' </summary>
Public Class about
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Forty pixels tall so that the product name line and the version line both fit, with the
    ''' button row starting 8 px below at 60.
    ''' </summary>
    Friend WithEvents lblProduct As New Label With {.Location = New Point(12, 12), .Size = New Size(300, 40),
                                                    .Font = New Font("Verdana", 10.0!, FontStyle.Bold)}
    Friend WithEvents btnDonationKey As New Button With {.Text = "Enter donation key", .Location = New Point(12, 60), .Size = New Size(140, 26),
                                                      .BackColor = Color.Gray, .ForeColor = Color.LightGray}
    Friend WithEvents btnClose As New Button With {.Text = "Close", .Location = New Point(212, 60), .Size = New Size(100, 26),
                                                .BackColor = Color.Gray, .ForeColor = Color.LightGray}

    ''' <summary>
    ''' The 324 by 98 client area leaves 12 px beside the right button, which ends at 212 + 100 =
    ''' 312, and below the button row, which ends at 86.
    ''' </summary>
    Public Sub New()
        Text = "About"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        BackColor = Color.Black
        ForeColor = Color.LightGray
        ClientSize = New Size(324, 98)
        lblProduct.Text = Application.ProductName & vbCrLf & "Version " & Application.ProductVersion
        ' Only controls added here are displayed; the click handlers below are bound through
        ' WithEvents.
        Controls.AddRange(New Control() {lblProduct, btnDonationKey, btnClose})
    End Sub

    Private Sub btnDonationKey_Click(sender As Object, e As EventArgs) Handles btnDonationKey.Click
        helper.EnterDonationKey()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub
End Class
