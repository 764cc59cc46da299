''' <summary>
''' My.Application's splash screen while form1 loads: product name and version.
''' </summary>
Public Class SplashScreen1
    Inherits System.Windows.Forms.Form

    Public Sub New()
        ' Borderless and kept off the taskbar, so only the centered 380 by 120 panel appears.
        FormBorderStyle = FormBorderStyle.None
        StartPosition = FormStartPosition.CenterScreen
        ShowInTaskbar = False
        BackColor = Color.Black
        ForeColor = Color.LightGray
        Size = New Size(380, 120)
        ' The label fills the whole form, so its two lines stay centered.
        Controls.Add(New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter,
                     .Font = New Font("Verdana", 14.0!, FontStyle.Bold),
                     .Text = Application.ProductName & vbCrLf & "Version " & Application.ProductVersion})
    End Sub
End Class
