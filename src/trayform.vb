''' <summary>
''' Options for the tray icon's right click: form1 shows this 1x1 form, which opens a menu at the
''' cursor with Open (what the left click does) and Exit (what btnExit does), and hides again when
''' the menu closes.
''' </summary>
Public Class trayform
    Inherits System.Windows.Forms.Form

    Friend WithEvents trayMenu As New ContextMenuStrip
    Friend WithEvents mnuOpen As ToolStripItem = trayMenu.Items.Add("Open")
    Friend WithEvents mnuExit As ToolStripItem = trayMenu.Items.Add("Exit")

    Public Sub New()
        FormBorderStyle = FormBorderStyle.None
        ShowInTaskbar = False
        StartPosition = FormStartPosition.Manual
        Location = Cursor.Position
        Size = New Size(1, 1)
    End Sub

    Private Sub trayform_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Visible Then trayMenu.Show(Cursor.Position)
    End Sub

    Private Sub trayMenu_Closed(sender As Object, e As ToolStripDropDownClosedEventArgs) Handles trayMenu.Closed
        Hide()
    End Sub

    Private Sub mnuOpen_Click(sender As Object, e As EventArgs) Handles mnuOpen.Click
        form1.tray_DoubleClick(sender, e)
    End Sub

    Private Sub mnuExit_Click(sender As Object, e As EventArgs) Handles mnuExit.Click
        form1.btnExit_Click(sender, e)
    End Sub
End Class
