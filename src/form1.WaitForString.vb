' Reads from a network stream until the accumulated ASCII text contains a target string, and
' throws if the peer closes first.
#Disable Warning IDE1006
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading


Partial Public Class form1
    Inherits System.Windows.Forms.Form

    Private Async Function WaitForStringAsync(stream As NetworkStream, ct As CancellationToken, targetString As String) As Task

        Dim buffer(4095) As Byte
        Dim totalString As String = ""

        ' Cancellation ends the loop and returns normally without throwing, so the caller has to
        ' check the token itself.
        Do While Not totalString.Contains(targetString) And Not ct.IsCancellationRequested

            Dim bytesRead As Integer = Await ReadFromStreamAsync(stream, buffer, ct)
            If bytesRead = 0 Then
                Throw New IOException("Remote host closed the connection during handshake.")
            End If

            ' Because matching runs on all text received so far, a target split across two reads
            ' is still found.
            totalString &= Encoding.ASCII.GetString(buffer, 0, bytesRead)
        Loop
    End Function

End Class
