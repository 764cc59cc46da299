' Wraps TCP connect, read and write calls so a CancellationToken can abandon them. Each helper
' races the socket task against an endless delay bound to the token. If the token fires first, it
' throws OperationCanceledException and leaves the socket operation running unobserved.
Imports System
Imports System.IO
Imports System.Threading.Thread
Imports System.Net.Sockets
Imports System.Threading
Imports System.Text
Imports System.Runtime

Partial Public Class form1
    Inherits System.Windows.Forms.Form


    Private Async Function ConnectTcpClientAsync(client As TcpClient, host As String, port As Integer, ct As CancellationToken) As Task
        Dim cTask = client.ConnectAsync(host, port)
        Dim delay = Task.Delay(Timeout.Infinite, ct)
        Dim completedTask = Await Task.WhenAny(cTask, delay)
        ' A cancelled token completes the delay first. Otherwise, awaiting cTask rethrows any
        ' connection error.
        If completedTask Is delay Then Throw New OperationCanceledException(ct)
        Await cTask
    End Function

    Private Async Function ReadFromStreamAsync(stream As NetworkStream, buffer As Byte(), ct As CancellationToken) As Task(Of Integer)
        Dim rTask = stream.ReadAsync(buffer, 0, buffer.Length)
        Dim delay = Task.Delay(Timeout.Infinite, ct)
        Dim completedTask = Await Task.WhenAny(rTask, delay)
        If completedTask Is delay Then Throw New OperationCanceledException(ct)
        ' Returns the number of bytes read. Zero means the remote side closed the connection.
        Return Await rTask
    End Function

    Private Async Function WriteLineAsync(stream As NetworkStream, data As String, log As Boolean, ct As CancellationToken) As Task
        ' When log is False, the payload is masked in the debug output.
        If log = True Then
            helper.writeDebug("SendData: " & data, 0, False)
        Else
            helper.writeDebug("SendData: *******", 0, False)
        End If
        ' Appends CRLF as the line terminator. ASCII encoding turns any non-ASCII character into
        ' '?'.
        Dim bytes = Encoding.ASCII.GetBytes(data + vbCrLf)
        Dim wTask = stream.WriteAsync(bytes, 0, bytes.Length)
        Dim delay = Task.Delay(Timeout.Infinite, ct)
        Dim completedTask = Await Task.WhenAny(wTask, delay)
        If completedTask Is delay Then Throw New OperationCanceledException(ct)
        Await wTask

    End Function
End Class
