' Records any exception that escapes the application by passing its full text, including the stack
' trace, to the debug helper.
Namespace My

    Partial Friend Class MyApplication

        Private Sub MyApplication_UnhandledException(sender As Object, e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            ' An empty Catch stops a failure while logging from raising a new exception inside
            ' this handler.
            Try
                helper.writeDebug("UNHANDLED EXCEPTION: " & e.Exception.ToString(), 0, True)
            Catch ex As Exception
            End Try
        End Sub

    End Class
End Namespace
