Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' Shows the message and stack trace of any exception left unhandled, captioned with the
        ''' shared header.
        ''' </summary>
        Private Sub MyApplication_UnhandledException(ByVal sender As Object, ByVal e As Global.Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            MsgBox("Fehler in " & sender.ToString() & ": " & e.Exception.Message & vbCrLf & e.Exception.StackTrace, MsgBoxStyle.Critical, Global.ElteTor.Baustein.header)
        End Sub

    End Class

End Namespace
