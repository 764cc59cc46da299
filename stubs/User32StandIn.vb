' Stand-in for user32.dll's ReleaseCapture and SendMessage, which do not exist under Mono. The
' program sends only WM_NCLBUTTONDOWN with a hit-test code, which on Windows runs the move or
' resize loop until the left mouse button is released; this does the same with the mouse position.
Module User32StandIn
    Function ReleaseCapture() As Boolean
        Return True
    End Function

    Function SendMessage(hWnd As IntPtr, msg As Integer, wParam As Integer, lParam As Integer) As Integer
        Dim frm As Form = TryCast(Control.FromHandle(hWnd), Form)
        If frm Is Nothing OrElse msg <> &HA1 Then Return 0
        Dim start As Point = Control.MousePosition
        Dim b As Rectangle = frm.Bounds
        Do While (Control.MouseButtons And MouseButtons.Left) <> 0 AndAlso Not frm.IsDisposed
            Application.DoEvents()
            Dim dx As Integer = Control.MousePosition.X - start.X
            Dim dy As Integer = Control.MousePosition.Y - start.Y
            Dim l As Integer = b.Left, t As Integer = b.Top, r As Integer = b.Right, bt As Integer = b.Bottom
            ' 2 caption; 10/11 left/right; 12/13/14 top, top-left, top-right; 15/16/17 the bottom ones.
            If wParam = 2 Then
                frm.Location = New Point(b.Left + dx, b.Top + dy)
            Else
                If wParam = 10 OrElse wParam = 13 OrElse wParam = 16 Then l += dx
                If wParam = 11 OrElse wParam = 14 OrElse wParam = 17 Then r += dx
                If wParam >= 12 AndAlso wParam <= 14 Then t += dy
                If wParam >= 15 AndAlso wParam <= 17 Then bt += dy
                frm.Bounds = Rectangle.FromLTRB(l, t, r, bt)
            End If
            Threading.Thread.Sleep(10)
        Loop
        Return 0
    End Function
End Module
