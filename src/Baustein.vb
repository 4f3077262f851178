Imports System.IO

Module Baustein
    Friend Const productID As String = "PR65"
    Friend Const productID55 As String = "PR55"
    Friend Const productIDPL55 As String = "PL55"
    Friend Const regCompanyKey As String = "QUALELIO Information GmbH"
    Friend Const productLongName As String = "QUALELIO Pensionsrückstellung Kostenzuordnung"
    Friend Const currentUserSubKey As String = "Software\Qualelio Information GmbH\Pensionsrückstellung V.6.5\Application"
    Friend Const allUserSubKey As String = ".DEFAULT\Software\Qualelio Information GmbH\Pensionsrückstellung V.6.5\Application"
    Friend Const allLocalMachineKey As String = "Software\Qualelio Information GmbH\Pensionsrückstellung V.6.5\Application"
    Friend buf_maxBekanntAB As Date
    Friend maxNORRERIOVersion As String
    Friend Const openSystemMDB As Boolean = True
    Friend lizenzierteKomponenten As String
    Friend globFrmBestand As frmBestand
    Friend norrerio5SystemConn As clsConn
    Friend Const beihilfeText As String = "Beihilfe"
    Friend Const prText As String = "Pensionsrückstellung"
    ''' <summary>
    ''' Used as the caption of every message box from show_msg and from the unhandled-exception
    ''' handler.
    ''' </summary>
    Friend header As String = "NORRERIO Kostenzuordnung"
    Friend berechtigungSpeichern As Boolean = True
    Friend hasGlobSQLServer As Boolean = False

    Friend sqlAuthMode As String = "W"

    Friend Function handleDownGradesLandesbesoldung() As Date
    End Function

    Friend Sub ausbauStufe(ByVal LicenceClass As lizenz)
    End Sub

    '
    Public Function getRelease() As String
        Dim rel As String
        If GlobalVars.glob_BilMoG Then
            rel = "5"
        Else
            rel = "0"
        End If

        Dim V As Version = My.Application.Info.Version
        Return V.Major & "." & rel & "." & V.Build & "." & V.Revision
    End Function

    Friend Function getNORRERIOVersion() As String
        '
        Dim fvi As FileVersionInfo
        Dim norrerioApplicationFile As String
        '
        '
        norrerioApplicationFile = General.norrerio5ApplicationPath & "\" & "NORRERIO6.exe"
        'nur ausführen, falls die Datei existiert
        If File.Exists(norrerioApplicationFile) Then
            '
            'VersionNummer ermitteln
            fvi = FileVersionInfo.GetVersionInfo(norrerioApplicationFile)
            maxNORRERIOVersion = fvi.FileVersion

        End If
        ' When the file is missing, the value from an earlier successful call is returned, or
        ' Nothing if there was none.
        Return maxNORRERIOVersion
    End Function

    'Funktion holt die letzte aktuell gewählte Systemmapper Vorlage
    Friend Function getSysParRG(ByVal name As String, ByVal defaultWert As String, ByVal vorlageName As String) As String
        Return ""
    End Function

    Friend Function getAktVorlage() As String
        Return ""
    End Function

    'Funktion um Anwender Meldungen zentral abzusetzen / Fehlermeldungen kontrolliert zu versenden
    'ctlErr fehlerbehaftetes Control, z.B. Text in das der Focus bei Fehler zurückspringt
    'Anzeige erfolgt standardmässig als Warnung
    ' showMe erlaubt es, die Fehlermeldung nicht anzuzeigen. Trotzdem wird in der Statusleiste der Text angezeigt
    Friend Function show_msg(ByVal fehlerText As String, Optional ByVal ctl As Object = Nothing, Optional ByVal showMe As Boolean = True, Optional ByVal icon As MsgBoxStyle = MsgBoxStyle.Exclamation) As Boolean
        'Auf Fehlermelden der VB-Laufzeit reagieren
        On Error Resume Next
        'wenn control da ist, dann reinspringen
        If Not ctl Is Nothing Then
            ' ctl is late-bound, so under On Error Resume Next a control lacking Focus or
            ' SelectAll does not stop the message.
            ctl.Focus()
            If TypeOf ctl Is TextBox Then
                CType(ctl, TextBox).SelectAll()
            End If
        End If
        'Wenn Meldung angezeigt werden darf und eine Meldung gesetzt ist - Anzeigen
        'Anzeigen Box Exclamation
        If showMe Then
            If fehlerText.Length > 0 Then
                MsgBox(fehlerText, icon, header)
            End If
        End If

        'Statusleiste
        If fehlerText.IndexOf(ChrW(13) + ChrW(10)) = -1 Then
            If Not globFrmBestand Is Nothing Then
                globFrmBestand.StatusStripInfo.Text = fehlerText
            End If
        End If

        ' Always returns False, whether or not anything was shown.
        Return False
    End Function

End Module
