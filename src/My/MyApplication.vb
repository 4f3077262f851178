' Handles two application events. At startup the licence is looked up in three registry locations
' in turn and checked. A valid licence has its properties read. Otherwise a message is shown and
' startup is cancelled, so the main window never opens. Any exception that reaches the framework
' unhandled is shown in a critical message box with its message and stack trace.
Namespace My

    Partial Friend Class MyApplication

        Private Sub MyApplication_UnhandledException(ByVal sender As Object, ByVal e As Global.Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            MsgBox("Fehler in " & sender.ToString() & ": " & e.Exception.Message & vbCrLf & e.Exception.StackTrace, MsgBoxStyle.Critical, Global.ElteTor.Baustein.header)
        End Sub

        ''' <summary>
        ''' Licence gate: reads the licence from the registry (current user, else all users, else the
        ''' machine) and opens the main window only for a valid one.
        ''' </summary>
        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Global.Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            Dim lic As Object = Global.Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\" & currentUserSubKey, "Lizenz", Nothing)
            If lic Is Nothing Then lic = Global.Microsoft.Win32.Registry.GetValue("HKEY_USERS\" & allUserSubKey, "Lizenz", Nothing)
            If lic Is Nothing Then lic = Global.Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\" & allLocalMachineKey, "Lizenz", Nothing)
            ' Appending an empty string turns Nothing into "" when all three lookups miss, so
            ' checkLicence always gets a string.
            licenceString = lic & ""
            Dim state As licenceState = checkLicence(licenceString)
            If state = licenceState.ok Then
                readLicenceProperties(licenceString)
            Else
                show_msg("Es wurde keine gültige Lizenz gefunden (Lizenz " & state.ToString & ").")
                ' Setting Cancel ends the application after the message instead of continuing to
                ' the main form.
                e.Cancel = True
            End If
        End Sub

    End Class

End Namespace
