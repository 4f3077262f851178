' Reads a licence string into module-wide feature flags and a readable list of licensed
' components. It also works out where the application, template and auxiliary databases live, and
' brings the application database schema up to release 131. A normal start calls setDatabasesPath
' to fill DATA_MDB, DATA_LIB and DATA_MDB_RTN, then readLicenceProperties to set the glob_ and
' variant flags, then checkDatabases, which reads the release from sysPar and runs each numbered
' convertDBto step whose number is above it. checkDatabases needs both earlier calls: it tests the
' files named in DATA_MDB and DATA_MDB_RTN, and it runs the TORLALIN step only when
' readLicenceProperties has set TORLALINVersion. Most steps trap their own errors, so running them
' again on a database that is already converted is harmless.
Imports System.IO

Module StartModul
    ''' <summary>
    ''' Holds the last German error text built by checkDatabases. Each failure path there overwrites
    ''' it, and nothing here clears it after a successful run, so it can still show an old error.
    ''' </summary>
    Friend dataBaseErrorText As String
    ''' <summary>
    ''' Result of checkLicence. That function returns only abgelaufen, ok or ungültig; demo is never
    ''' produced by the code in this module.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Friend Enum licenceState
        abgelaufen
        demo
        ok
        ungültig
    End Enum

    ''' <summary>
    ''' wird bei jedem Start als erstes aufgerufen und setzt 
    ''' Kundenspezifische Schaltern sowie allgemeine Programm
    ''' variablen ( VARS aus Standard Biliothek) und öffnet Ggf.
    ''' die Berechtiungsdatenbank
    ''' </summary>
    ''' <param name="licence"></param>
    ''' <remarks></remarks>
    Friend Sub readLicenceProperties(ByVal licence As String)
        ' The wait cursor is set before the Try, and the Finally block restores the default
        ' cursor. Because the two early Returns for a null or empty licence sit inside the Try,
        ' the cursor is reset on those paths too.
        Dim lic As New lizenz
        Cursor.Current = Cursors.WaitCursor
        Try


            ' An empty or missing licence returns before anything is reset, so every flag and
            ' lizenzierteKomponenten keep the values from any earlier call.
            If licence Is Nothing Then Return
            If licence.Length = 0 Then Return

            ' The parser works on the trimmed licence. If the licence-count conversion below
            ' throws, the outer Catch swallows the error, and every flag after that point keeps
            ' its previous value.
            lic.extract_lizinfo(licence.Trim)
            GlobalVars.customer = lic.customer
            noOfLicences = CInt(lic.NoOfLicences)
            ' The trimmed licence is stored so that prepareNurATZRollBack can later rebuild all
            ' flags by calling this method again with the same text.
            licenceString = licence.Trim
            ' This date is compared with Now when the Landesbesoldung entry is written. If it is
            ' not in the future, the entry reads "ohne Aktualisierung", but glob_haslandesabo is
            ' still True.
            buf_maxBekanntAB = handleDownGradesLandesbesoldung()

            If lic.isDemo Then
                isDemoLizenz = True
            Else
                isDemoLizenz = False
            End If
            ' Runs before the variant flags below are reset, so the reset and the customer switch
            ' that follow decide the final variant flags.
            Call ausbauStufe(lic)


            ' All variant flags are cleared before the customer switch. This matters on a re-read:
            ' a variant chosen by an earlier licence must not carry over to the new one.
            showRentnerEndalter = False
            ' PrConst.customer defaults to the raw customer code. Only three of the customer cases
            ' below replace it with a variant name.
            PrConst.customer = lic.customer
            BRIVOFENVersion = False


            LANNERENVersion = False
            TORLALINVersion = False

            lanlalixVersion = False
            ZENLEZOVersion = False
            SelreLorVersion = False
            IxvizaVersion = False
            glob_DAV2004R = False
            ' The customer code is lower-cased before matching, so "KOAG" and "koag" both set
            ' SelreLorVersion and glob_DAV2004R. A code that matches none of the cases leaves
            ' every variant flag False, and glob_DAV2004R stays False unless property 27 sets it
            ' later.
            Select Case lic.customer.ToLower
                Case "brpg"
                    IxvizaVersion = True
                    glob_DAV2004R = True
                Case "koag"
                    SelreLorVersion = True
                    glob_DAV2004R = True
                Case "bvkm"
                    LANNERENVersion = True
                    showRentnerEndalter = True
                    PrConst.customer = "LANNEREN"
                    glob_DAV2004R = True
                Case "torlalin"
                    TORLALINVersion = True
                    PrConst.customer = "TORLALIN"
                Case "imfb"
                    BRIVOFENVersion = True
                    PrConst.customer = "BRIVOFEN"
                Case "gfsm"
                    lanlalixVersion = True
                Case "zenlezo"
                    ZENLEZOVersion = True
            End Select

            ' In the development environment the TORLALIN and BRIVOFEN variants are switched off,
            ' whatever customer code the licence carries.
            If isEntwUmgebung Then
                TORLALINVersion = False
                BRIVOFENVersion = False
                If TORLALINVersion Then
                    globFrmBestand.lblDebug.Text = "TORLALIN Debug Modus"
                    globFrmBestand.lblDebug.Visible = True
                End If
                If BRIVOFENVersion Then
                    globFrmBestand.lblDebug.Text = "BRIVOFEN Debug Modus"
                    globFrmBestand.lblDebug.Visible = True
                End If
            End If
            ' Property 7 is tested after property 8, so its table name wins when both are set; in
            ' that case glob_98tafel and glob_gentafel are both True. Property 19, read further
            ' down, clears the name to empty and resets both flags.
            defaultRichttafel = "Demorichttafel"
            If lic.PropertiesAsBool(8) Then
                glob_98tafel = True
                defaultRichttafel = "Heubeck1998"
            Else
                glob_98tafel = False
            End If
            If lic.PropertiesAsBool(7) Then
                glob_gentafel = True
                defaultRichttafel = "Heubeck2005G"
            Else
                glob_gentafel = False
            End If
            If lic.PropertiesAsBool(6) Then
            End If
            ' Property 3 sets glob_KEINE_Besoldung. Unlike most modules, it adds no line to the
            ' component list.
            If lic.PropertiesAsBool(3) Then
                glob_KEINE_Besoldung = True
            Else
                glob_KEINE_Besoldung = False
            End If
            ' The component list is rebuilt from scratch. Entries here are appended with a
            ' trailing vbNewLine, while several later entries are put in front. prepareNurATZ and
            ' prepareNurJubi replace the whole list. The clean-up near the end removes the doubled
            ' and trailing line breaks this leaves behind.
            lizenzierteKomponenten = ""
            ' The data-entry client is listed only when it is licensed; there is no "Nein" line
            ' for it.
            If lic.PropertiesAsBool(17) Then
                glob_ErfassungsClient = True
                lizenzierteKomponenten &= "Erfassungsclient: Ja" & vbNewLine
            Else
                glob_ErfassungsClient = False
            End If

            ' Property 14 counts only when glob_beamt is already set, which happens outside this
            ' method. Without it, glob_haslandesabo is False and no Landesbesoldung line is
            ' written.
            If glob_beamt Then
                If lic.PropertiesAsBool(14) Then
                    glob_haslandesabo = True
                    If buf_maxBekanntAB <= Now Then
                        lizenzierteKomponenten &= "Landesbesoldung: ohne Aktualisierung " & vbNewLine
                    Else
                        lizenzierteKomponenten &= "Landesbesoldung: Ja" & vbNewLine
                    End If
                Else
                    glob_haslandesabo = False
                    lizenzierteKomponenten &= "Landesbesoldung: Nein" & vbNewLine
                End If
            Else
                glob_haslandesabo = False
            End If


            ' Beihilfe, ATZ, jubilee, e-file and Bestandshochrechnung each write a "Ja" or "Nein"
            ' line. Some of these flags are overwritten later if property 18 or 23 calls one of
            ' the prepare methods.
            If lic.PropertiesAsBool(5) Then
                glob_beih = True
                lizenzierteKomponenten &= "Beihilfe: Ja" & vbNewLine
            Else
                glob_beih = False
                lizenzierteKomponenten &= "Beihilfe: Nein" & vbNewLine
            End If

            If lic.PropertiesAsBool(13) Then
                glob_atz = True
                lizenzierteKomponenten &= "Altersteilzeit: Ja" & vbNewLine
            Else
                glob_atz = False
                lizenzierteKomponenten &= "Altersteilzeit: Nein" & vbNewLine
            End If

            If lic.PropertiesAsBool(15) Then
            End If


            If lic.PropertiesAsBool(16) Then
                glob_Jubilaeum = True
                lizenzierteKomponenten &= "Jubiläumsrückstellung: Ja" & vbNewLine
            Else
                glob_Jubilaeum = False
                lizenzierteKomponenten &= "Jubiläumsrückstellung: Nein" & vbNewLine
            End If

            If lic.PropertiesAsBool(9) Then
                option_eakte = True
                lizenzierteKomponenten &= "el. Akte: Ja" & vbNewLine
            Else
                option_eakte = False
                lizenzierteKomponenten &= "el. Akte: Nein" & vbNewLine
            End If
            ' Property 10 sets option_gutachten silently, without a list entry.
            If lic.PropertiesAsBool(10) Then
                option_gutachten = True
            Else
                option_gutachten = False
            End If

            ' User management is listed only when licensed, like the data-entry client.
            If lic.PropertiesAsBool(11) Then
                glob_BV = True
                lizenzierteKomponenten &= "Benutzerverwaltung: Ja" & vbNewLine
            Else
                glob_BV = False
            End If

            ' Property 4 sets glob_bestandsHochrechnung. Both prepare methods later force it back
            ' to False.
            If lic.PropertiesAsBool(4) Then
                glob_bestandsHochrechnung = True
                lizenzierteKomponenten &= "Bestandshochrechnung: Ja" & vbNewLine
            Else
                glob_bestandsHochrechnung = False
                lizenzierteKomponenten &= "Bestandshochrechnung: Nein" & vbNewLine
            End If


            ' Property 12 sets glob_Kostenaufteilung and lists it as Produktaufteilung.
            If lic.PropertiesAsBool(12) Then
                glob_Kostenaufteilung = True
                lizenzierteKomponenten &= "Produktaufteilung: Ja" & vbNewLine
            Else
                glob_Kostenaufteilung = False
                lizenzierteKomponenten &= "Produktaufteilung: Nein" & vbNewLine
            End If

            ' The age shift is reset here so that it is True only when the PR55 check or the
            ' LANNEREN check below sets it.
            glob_AltersVerschiebung = False

            'für die Erweiterungen
            If licence.Trim.Length > 18 Then
                ' Properties 18 to 21 are read only when the trimmed licence is longer than 18
                ' characters, and properties 22 to 25 only when it is longer than 19. Shorter
                ' licences keep the False defaults set on the else branches. Property 18 calls
                ' prepareNurATZ, which throws away the component list built so far.
                If lic.PropertiesAsBool(18) Then
                    Call prepareNurATZ()
                Else
                    glob_NurAtz = False
                End If

                ' Revision mode blanks the default mortality table and both table flags. This
                ' overrides whatever properties 7 and 8 chose above.
                If lic.PropertiesAsBool(19) Then
                    glob_Revision = True
                    defaultRichttafel = ""
                    glob_98tafel = False
                    glob_gentafel = False
                Else
                    glob_Revision = False
                End If
                If lic.PropertiesAsBool(20) Then
                    ' Bit 20 only has an effect for product PR55. LANNEREN gets the age shift
                    ' without it.
                    If lic.ProductID = "PR55" Then
                        glob_AltersVerschiebung = True
                    End If
                End If
            End If

            ' LANNEREN gets the age shift whatever properties 20 and 21 say or the licence length
            ' is.
            If LANNERENVersion Then
                glob_AltersVerschiebung = True
            End If

            glob_SQLSERVER = False
            ' Bit 21 means SQL Server for PR55 and BilMoG for every other product. LANNEREN and
            ' PR55 get BilMoG without the bit.
            If LANNERENVersion Then
                glob_BilMoG = True
            ElseIf lic.ProductID = "PR55" Then
                glob_BilMoG = True
                If glob_beamt Then
                    If licence.Trim.Length > 18 Then
                        If lic.PropertiesAsBool(21) Then
                            'MSSQL Server
                            If Not glob_standard AndAlso lic.Licencestring.Trim.ToLower <> "bibaoesh4nnswsw9qn1" Then
                                glob_SQLSERVER = True
                                lizenzierteKomponenten = "MS SQL Server: Ja" & vbNewLine & lizenzierteKomponenten
                            End If
                        End If
                    End If
                End If
            Else
                ' For any product other than PR55, property 21 means BilMoG. A short licence or an
                ' unset property puts "BilMoG: Nein" at the front of the list.
                If licence.Trim.Length > 18 Then
                    If lic.PropertiesAsBool(21) Then
                        glob_BilMoG = True
                    Else
                        lizenzierteKomponenten = "BilMoG: Nein" & vbNewLine & lizenzierteKomponenten
                        glob_BilMoG = False
                    End If
                Else
                    lizenzierteKomponenten = "BilMoG: Nein" & vbNewLine & lizenzierteKomponenten
                    glob_BilMoG = False
                End If
            End If

            ' LANNEREN always runs on SQL Server, whatever the bits say.
            If LANNERENVersion Then
                glob_SQLSERVER = True
            End If
            ' The forecast module needs glob_beamt and a licence longer than 19 characters.
            ' Property 24 can switch glob_prognose on again below, even when glob_beamt is not
            ' set.
            If glob_beamt Then
                If licence.Trim.Length > 19 Then
                    If lic.PropertiesAsBool(22) Then
                        glob_prognose = True
                        lizenzierteKomponenten = "Prognose: Ja" & vbNewLine & lizenzierteKomponenten
                    Else
                        lizenzierteKomponenten = "Prognose: Nein" & vbNewLine & lizenzierteKomponenten
                        glob_prognose = False
                    End If
                Else
                    lizenzierteKomponenten = "Prognose: Nein" & vbNewLine & lizenzierteKomponenten
                    glob_prognose = False
                End If
            Else
                glob_prognose = False
            End If

            ' Property 23 calls prepareNurJubi, which clears glob_NurAtz and replaces the list
            ' again. If properties 18 and 23 are both set, jubilee-only mode wins, because this
            ' call comes after the ATZ-only call.
            If licence.Trim.Length > 19 Then
                If lic.PropertiesAsBool(23) Then
                    prepareNurJubi()
                Else
                    glob_NurJubi = False
                End If
            Else
                glob_NurJubi = False
            End If

            ' Without property 24, a separate planning licence in licenceStringPL is checked for
            ' product PL55. The `& ""` passes an empty string when that licence is Nothing. A
            ' valid planning licence sets glob_prognose and lists the module, but it does not set
            ' glob_Planungsbaustein itself.
            If licence.Trim.Length > 19 AndAlso lic.PropertiesAsBool(24) Then
                glob_Planungsbaustein = True
                glob_prognose = True
                lizenzierteKomponenten = "Planungsbaustein: Ja" & vbNewLine & lizenzierteKomponenten
            Else
                Dim plLicence As String = licenceStringPL
                Dim plLic As New lizenz
                If plLic.CheckLicence(plLicence & "", "PL55", True) Then
                    glob_prognose = True
                    lizenzierteKomponenten = "Planungsbaustein: Ja" & vbNewLine & lizenzierteKomponenten
                Else
                    lizenzierteKomponenten = "Planungsbaustein: Nein" & vbNewLine & lizenzierteKomponenten
                    glob_Planungsbaustein = False
                End If
                plLic = Nothing
            End If

            ' Property 25 allows table changes for every customer except "STKO", compared in upper
            ' case. For that customer with the property set, glob_RTModify is not assigned here
            ' and keeps its earlier value.
            If licence.Trim.Length > 19 Then
                If lic.PropertiesAsBool(25) Then
                    If lic.customer.ToUpper <> "STKO" Then
                        glob_RTModify = True
                    End If
                Else
                    glob_RTModify = False
                End If
            Else
                glob_RTModify = False
            End If


            'Änderung 
            glob_zinsvektor = False
            ' This has its own Try, so a failure while reading property 26 leaves glob_zinsvektor
            ' False and the remaining steps still run. These entries are appended with a leading
            ' line break, unlike the earlier ones.
            Try
                If lic.PropertiesAsBool(26) Then
                    glob_zinsvektor = True
                    lizenzierteKomponenten &= vbNewLine & "Zinskurve Folgejahre: Ja"
                Else
                    lizenzierteKomponenten &= vbNewLine & "Zinskurve Folgejahre: Nein"
                End If
            Catch ex As Exception

            End Try
            ' The development environment and LANNEREN always get the interest curve, whatever bit
            ' 26 says.
            If isEntwUmgebung Or LANNERENVersion Then
                glob_zinsvektor = True
            End If

            ' Property 27 can only switch glob_DAV2004R on. It never clears the value that the
            ' customer switch may already have set.
            Try
                If lic.PropertiesAsBool(27) Then
                    glob_DAV2004R = True
                End If
            Catch ex As Exception

            End Try

            ' glob_ZeitRente is only reset in this method; nothing here sets it to True.
            glob_ZeitRente = False
            glob_7jahreZins = False
            Try
                ' With glob_beamt set, the subscription not cancelled and the Landesbesoldung
                ' subscription present, the comparison calculation is turned on without a list
                ' entry. Otherwise property 28 decides, and the result is listed.
                If glob_beamt And Not glob_abogekuendigt And glob_haslandesabo Then
                    'im IFRS-Umfeld
                    glob_7jahreZins = True
                Else
                    If lic.PropertiesAsBool(28) Then
                        glob_7jahreZins = True
                        lizenzierteKomponenten &= vbNewLine & "Vergleichsberechnung: Ja"
                    Else
                        lizenzierteKomponenten &= vbNewLine & "Vergleichsberechnung: Nein"
                    End If
                End If
            Catch ex As Exception
            End Try
            ' As with the interest curve, the development environment and LANNEREN always get the
            ' comparison calculation.
            If isEntwUmgebung Or LANNERENVersion Then
                glob_7jahreZins = True
            End If
            ' Collapses the blank lines made where an entry ending in vbNewLine meets one starting
            ' with vbNewLine. For example, "Beihilfe: Nein" & vbNewLine followed by vbNewLine &
            ' "Zinskurve Folgejahre: Ja" becomes two adjacent lines. The next line then cuts the
            ' two characters of a final carriage return and line feed.
            lizenzierteKomponenten = lizenzierteKomponenten.Replace(vbNewLine & vbNewLine, vbNewLine)
            If lizenzierteKomponenten.EndsWith(vbNewLine) Then lizenzierteKomponenten = lizenzierteKomponenten.Substring(0, lizenzierteKomponenten.Length - 2)

            ' One exact, untrimmed licence literal forces ATZ-only mode without calling
            ' prepareNurATZ, so the other module flags are left as they were read.
            If licence = "langm1s60tqgnssthn" Then
                glob_NurAtz = True
            End If
            ' interimNurATZ is True only when ATZ is licensed but ATZ-only mode is off. For
            ' example, property 13 set and property 18 unset gives True, while property 18 set
            ' gives False.
            If Not glob_NurAtz Then
                If glob_atz Then
                    interimNurATZ = True
                Else
                    interimNurATZ = False
                End If
            Else
                interimNurATZ = False
            End If
        Catch ex As Exception
        Finally
            ' Runs on every exit, including the early Returns and the swallowed exceptions, so the
            ' wait cursor never stays on.
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Switches to ATZ-only mode. It reads option_eakte and glob_Jubilaeum to build the list, so
    ''' those must already be set; in readLicenceProperties properties 9 and 16 are read before
    ''' property 18. It then forces ATZ on and clears the other calculation modules and jubilee-only
    ''' mode.
    ''' </summary>
    Friend Sub prepareNurATZ()
        lizenzierteKomponenten = "Altersteilzeit: Ja" & vbNewLine
        If option_eakte Then
            lizenzierteKomponenten &= "elektronische Akte: Ja" & vbNewLine
        Else
            lizenzierteKomponenten &= "elektronische Akte: Nein" & vbNewLine
        End If
        If glob_Jubilaeum Then
            lizenzierteKomponenten &= "Jubiläumsrückstellung: Ja" & vbNewLine
        Else
            lizenzierteKomponenten &= "Jubiläumsrückstellung: Nein" & vbNewLine
        End If
        glob_NurAtz = True
        glob_atz = True
        glob_Kostenaufteilung = False
        glob_bestandsHochrechnung = False
        option_gutachten = False
        glob_haslandesabo = False
        glob_beih = False
        glob_NurJubi = False
    End Sub

    ''' <summary>
    ''' Undoes prepareNurATZ by re-reading the stored licence. Since readLicenceProperties resets
    ''' every flag, ATZ-only mode survives only if the licence itself sets property 18 or is the
    ''' special literal.
    ''' </summary>
    Friend Sub prepareNurATZRollBack()
        Call readLicenceProperties(licenceString)
    End Sub


    ''' <summary>
    ''' Switches to jubilee-only mode, clearing ATZ-only mode and the other modules. Because
    ''' glob_Jubilaeum is set to True before the list is built, the list always reports the jubilee
    ''' provision as licensed.
    ''' </summary>
    Friend Sub prepareNurJubi()
        lizenzierteKomponenten = ""
        glob_NurAtz = False
        glob_atz = False
        glob_Kostenaufteilung = False
        glob_bestandsHochrechnung = False
        option_gutachten = False
        glob_haslandesabo = False
        glob_beih = False
        glob_NurJubi = True
        glob_Jubilaeum = True 'durch die Lizenzierung automatisch
        If option_eakte Then
            lizenzierteKomponenten &= "elektronische Akte: Ja" & vbNewLine
        Else
            lizenzierteKomponenten &= "elektronische Akte: Nein" & vbNewLine
        End If
        If glob_Jubilaeum Then
            lizenzierteKomponenten &= "Jubiläumsrückstellung: Ja" & vbNewLine
        Else
            lizenzierteKomponenten &= "Jubiläumsrückstellung: Nein" & vbNewLine
        End If
    End Sub

    ''' <summary>
    ''' dient zur Voraabprüfung, ob eine als Parameter genannte Lizenz
    ''' eine NORRERIO-5 Lizenz oder eine Entwickler-Lizenz ist
    ''' </summary>
    ''' <param name="licence"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function checkLicence(ByVal licence As String) As licenceState
        ' Tries product PR65 first and then PR55 on the same parser, so the expiry test reads the
        ' state left by whichever check succeeded. For example, a valid PR55 licence fails the
        ' first check, passes the second, and returns ok unless it has expired. Any exception
        ' falls through to ungültig.
        Try

            Dim lizOK As Boolean
            Dim lic As New lizenz
            lizOK = lic.CheckLicence(licence & "", "PR65", True)
            If Not lizOK Then
                lizOK = lic.CheckLicence(licence & "", "PR55", True)
                If Not lizOK Then Return licenceState.ungültig
            End If
            If lic.expired Then Return licenceState.abgelaufen
            If lizOK Then Return licenceState.ok

        Catch ex As Exception
        End Try
        Return licenceState.ungültig
    End Function

    ''' <summary>
    ''' Returns True only after the Access file test, the schema upgrade and both auxiliary database
    ''' checks pass. Each failure path fills dataBaseErrorText or shows its own MsgBox before
    ''' returning False. repairVN above -1 replaces the stored release so that steps above that
    ''' number run again.
    ''' </summary>
    Friend Function checkDatabases(ByVal norrerio5Conn As clsConn, ByVal hprhnConn As clsConn, ByVal repairVN As Integer) As Boolean
        ' Any error before the switch to Resume Next, including one from the server test on a null
        ' connection, jumps to the err label and is reported as a missing application database.
        On Error GoTo err

        ' Only Access databases are checked as files. For other server types, a bad connection
        ' shows up later, when sysPar is read.
        If norrerio5Conn.server = HPRDB.serverTyp.ACCESS Then
            If Not File.Exists(DATA_MDB) Then
                dataBaseErrorText = "Die Datei '" & DATA_MDB & "' wurde nicht gefunden!"
                GoTo err
            End If
        End If

        ' From here on, a failing statement is skipped and the next one runs. This lets a single
        ' conversion step fail without stopping the upgrade.
        On Error Resume Next
        ' Assumes sysPar holds a Release row, because Rows(0) is taken directly. The WHERE 1=2
        ' queries that follow return no rows, only the column layout. These layouts are loaded
        ' once, before any step runs, so a column added by a numbered step during this call is not
        ' visible in them.
        Dim multiDs As New clsMultiDS("Select * from sysPar where Code='Release'", "sysPar", norrerio5Conn, False, Nothing, True)
        Dim pRow As DataRow = multiDs.DataTable("sysPar").Rows(0)
        multiDs.Add("SELECT * FROM Person WHERE 1=2", "Person", False, Nothing, True)
        Dim personTab As DataTable = multiDs.DataTable("Person")
        multiDs.Add("SELECT * FROM PersErg WHERE 1=2", "PersErg", False, Nothing, True)
        Dim persErg As DataTable = multiDs.DataTable("PersErg")
        multiDs.Add("SELECT * FROM PersErg2 WHERE 1=2", "PersErg2", False, Nothing, True)
        Dim persErg2 As DataTable = multiDs.DataTable("PersErg2")

        multiDs.Add("SELECT * FROM PersTw WHERE 1=2", "persTW", False, Nothing, True)
        Dim persTw As DataTable = multiDs.DataTable("PersTw")


        multiDs.Add("SELECT * FROM PersDyn WHERE 1=2", "PersDyn", False, Nothing, True)
        Dim persDyn As DataTable = multiDs.DataTable("PersDyn")

        ' Overrides the release in the in-memory row only. For example, repairVN 100 reruns every
        ' guarded step from 100 up. Since the value is then below 131, the closing update writes
        ' 131 back to sysPar.
        If repairVN > -1 Then pRow("wert") = repairVN
        ' Step 51 runs only for release exactly 50. After that, every step runs when the stored
        ' release is below its number. For example, release 60 runs steps 61 through 131. Steps 80
        ' and 87 do not exist, and step 69 runs between 68 and 70 even though it sits later in the
        ' file.
        If pRow("Wert") = 50 Then Call convertDBto51(norrerio5Conn)
        If pRow("Wert") < 52 Then Call convertDBto52(norrerio5Conn)
        If pRow("Wert") < 53 Then Call convertDBto53(norrerio5Conn)
        If pRow("Wert") < 54 Then Call convertDBto54(norrerio5Conn)
        If pRow("Wert") < 55 Then Call convertDBto55(norrerio5Conn)
        If pRow("Wert") < 56 Then Call convertDBto56(norrerio5Conn)
        If pRow("Wert") < 57 Then Call convertDBto57(norrerio5Conn)
        If pRow("Wert") < 58 Then Call convertDBto58(norrerio5Conn)
        If pRow("Wert") < 59 Then Call convertDBto59(norrerio5Conn)
        If pRow("Wert") < 60 Then Call convertDBto60(norrerio5Conn)
        If pRow("Wert") < 61 Then Call convertDBto61(norrerio5Conn)
        If pRow("Wert") < 62 Then Call convertDBto62(norrerio5Conn)
        If pRow("Wert") < 63 Then Call convertDBto63(norrerio5Conn)
        If pRow("Wert") < 64 Then Call convertDBto64(norrerio5Conn)
        If pRow("Wert") < 65 Then Call convertDBto65(norrerio5Conn)
        If pRow("Wert") < 66 Then Call convertDBto66(norrerio5Conn)
        If pRow("Wert") < 67 Then Call convertDBto67(norrerio5Conn)
        If pRow("Wert") < 68 Then Call convertDBto68(norrerio5Conn)
        If pRow("Wert") < 69 Then Call convertDBto69(norrerio5Conn)
        If pRow("Wert") < 70 Then Call convertDBto70(norrerio5Conn)
        If pRow("Wert") < 71 Then Call convertDBto71(norrerio5Conn)
        If pRow("Wert") < 72 Then Call convertDBto72(norrerio5Conn)
        If pRow("Wert") < 73 Then Call convertDBto73(norrerio5Conn)
        If pRow("Wert") < 74 Then Call convertDBto74(norrerio5Conn)
        If pRow("Wert") < 75 Then Call convertDBto75(norrerio5Conn)
        If pRow("Wert") < 76 Then Call convertDBto76(norrerio5Conn)
        If pRow("Wert") < 77 Then Call convertDBto77(norrerio5Conn)
        If pRow("Wert") < 78 Then Call convertDBto78(norrerio5Conn)
        If pRow("Wert") < 79 Then Call convertDBto79(norrerio5Conn)
        If pRow("Wert") < 81 Then Call convertDBto81(norrerio5Conn)
        If pRow("Wert") < 82 Then Call convertDBto82(norrerio5Conn)
        If pRow("Wert") < 83 Then Call convertDBto83(norrerio5Conn)
        If pRow("Wert") < 84 Then Call convertDBto84(norrerio5Conn)

        ' Steps 85 and 86 share one guard, so a database at release 85 runs step 85 again. Its
        ' column-existence checks make that rerun harmless.
        If pRow("Wert") < 86 Then
            Call convertDBto85(norrerio5Conn)
            Call convertDBto86(norrerio5Conn)
        End If

        If pRow("Wert") < 88 Then Call convertDBto88(norrerio5Conn)

        ' This runs on every start for the TORLALIN variant, whatever the release. It comes before
        ' the 91 step, which adds isPlanung to bausteineTORLALIN and needs that table to exist.
        ' TORLALINVersion is set by readLicenceProperties, so the licence must be read before this
        ' function.
        If TORLALINVersion Then Call convertDBtoTORLALIN()
        If pRow("Wert") < 89 Then Call convertDBto89(norrerio5Conn)
        If pRow("Wert") < 90 Then Call convertDBto90(norrerio5Conn)

        If pRow("Wert") < 91 Then Call convertDBto91(norrerio5Conn)
        If pRow("Wert") < 92 Then Call convertDBto92(norrerio5Conn)
        If pRow("Wert") < 93 Then Call convertDBto93(norrerio5Conn)
        If pRow("Wert") < 94 Then Call convertDBto94(norrerio5Conn)
        If pRow("Wert") < 95 Then Call convertDBto95(norrerio5Conn)
        If pRow("Wert") < 96 Then Call convertDBto96(norrerio5Conn)
        If pRow("Wert") < 97 Then Call convertDBto97(norrerio5Conn)
        If pRow("Wert") < 98 Then Call convertDBto98(norrerio5Conn)
        If pRow("Wert") < 99 Then Call convertDBto99(norrerio5Conn)
        ' From step 100 on, the Call keyword is left out, which makes no difference. Steps 108 to
        ' 114 take no argument and use the module-level norrerio5Conn, so the caller must pass
        ' that same connection for all steps to reach one database.
        If pRow("Wert") < 100 Then convertDBto100(norrerio5Conn)
        If pRow("Wert") < 101 Then convertDBto101(norrerio5Conn)
        If pRow("Wert") < 102 Then convertDBto102(norrerio5Conn)
        If pRow("Wert") < 103 Then convertDBto103(norrerio5Conn)
        If pRow("Wert") < 104 Then convertDBto104(norrerio5Conn)
        If pRow("Wert") < 105 Then convertDBto105(norrerio5Conn)
        If pRow("Wert") < 106 Then convertDBto106(norrerio5Conn)
        If pRow("Wert") < 107 Then convertDBto107(norrerio5Conn)
        If pRow("Wert") < 108 Then convertDBto108()
        If pRow("Wert") < 109 Then convertDBto109()
        If pRow("Wert") < 110 Then convertDBto110()
        If pRow("Wert") < 111 Then convertDBto111()
        If pRow("Wert") < 112 Then convertDBto112()
        If pRow("Wert") < 113 Then convertDBto113()
        If pRow("Wert") < 114 Then convertDBto114()

        ' Step 115 and everything after it, except 121 and 122, run on every start whatever the
        ' release. They rely on the column checks against the layouts loaded at the top to avoid
        ' adding a column twice.
        convertDBto115(persDyn)

        ' Steps 116 to 122 use Access syntax such as memo and counter, and run only for Access
        ' databases.
        If norrerio5Conn.server = HPRDB.serverTyp.ACCESS Then
            convertDBto116()
            convertDBto117(persDyn)
            convertDBto118(persErg2)
            convertDBto119(persErg2)
            convertDBto120(persErg2)
            If pRow("Wert") < 121 Then convertDBto121()
            If pRow("Wert") < 122 Then convertDBto122()
        End If

        convertDBto123(norrerio5Conn, persErg2)
        convertDBto125(norrerio5Conn, persDyn)
        convertDBto126(norrerio5Conn, persDyn)
        convertDBto127(norrerio5Conn, persErg2)
        convertDBto128(norrerio5Conn, persTw)
        convertDBto129(norrerio5Conn, personTab)
        convertDBto130(norrerio5Conn, persErg2, persTw)
        convertDBto131(norrerio5Conn, persErg2)
        ' The release is written back only when it is lower. After that, the guarded steps are
        ' skipped on later starts, and only the unguarded steps run again.
        If pRow("wert") < 131 Then
            pRow("wert") = "131"
            multiDs.Update("sysPar")
        End If

        ' Reports missing reference values for the current year; it runs only in the development
        ' environment.
        If isEntwUmgebung Then
            Call checkAktualitaet()
        End If
        multiDs = Nothing

        ' A missing auxiliary file shows a message and returns False without setting
        ' dataBaseErrorText. Only an error during the check itself reaches err2.
        On Error GoTo err2
        If Not File.Exists(DATA_MDB_RTN) Then
            MsgBox(DATA_MDB_RTN & " nicht vorhanden", MsgBoxStyle.Critical, header)
            Return False
        End If
        On Error GoTo err3
        ' Opening an empty query on DemoRichttafel proves the auxiliary database is readable. A
        ' failure goes to err3, which reports it as damaged. When hprhnConn is Nothing, this check
        ' is skipped.
        If Not hprhnConn Is Nothing Then
            Dim multi As New clsMultiDS("Select * from DemoRichttafel where 1=2", "DemoRichttafel", hprhnConn, False, Nothing, False)
        End If

        Return True

' The file name is the part after the last backslash. For example, C:\Daten\norrerio5.mdb gives
' norrerio5.mdb. This message replaces any text set before the jump and always names the
' program-data folder, not the folder of DATA_MDB.
err:    Dim s As String = DATA_MDB.Substring(DATA_MDB.LastIndexOf("\") + 1)
        dataBaseErrorText = "Die Anwendungsdatenbank '" & s & "' ist im Verzeichnis" & vbNewLine & vbNewLine _
        & getProgramData()
        dataBaseErrorText &= vbNewLine & vbNewLine & "nicht vorhanden. Bitte in das Verzeichnis einkopieren"
        dataBaseErrorText &= vbNewLine & "bzw. im Aufrufparameter (ANWDB=) richtig eingeben."

        show_msg(dataBaseErrorText, Nothing, True, MsgBoxStyle.Exclamation)
        Return False
' Reached only by an error while testing DATA_MDB_RTN. The text gives the full path of the
' auxiliary database.
err2:   dataBaseErrorText = "Die Datenbank '" & DATA_MDB_RTN & "' "
        dataBaseErrorText &= vbNewLine & vbNewLine & "nicht vorhanden. Bitte in das Verzeichnis einkopieren"
        dataBaseErrorText &= vbNewLine & "bzw. im Aufrufparameter (ANWDB=) richtig eingeben."

        show_msg(dataBaseErrorText, Nothing, True, MsgBoxStyle.Exclamation)
        Return False
err3:
        ' Reached when the DemoRichttafel query fails. The text asks for the database to be
        ' restored from a backup or the ANWDB= argument to be corrected.
        dataBaseErrorText = "Die Datenbank '" & DATA_MDB_RTN & "' "
        dataBaseErrorText &= vbNewLine & vbNewLine & "ist ungültig oder beschädigt. Bitte aus Sicherungs-"
        dataBaseErrorText &= vbNewLine & "Kopie wiederherstellen oder im Aufrufparameter"
        dataBaseErrorText &= vbNewLine & "(ANWDB=) richtig eingeben."

        show_msg(dataBaseErrorText, Nothing, True, MsgBoxStyle.Exclamation)
        Return False
    End Function
    ''' <summary>
    ''' DATA_MDB is resolved in this order: an explicit .mdb or .accdb argument, then the ANWDB=
    ''' directory plus norrerio5.mdb, then the last database in the user settings, then the database
    ''' entry of NORRERIOConfig.xml, and finally a copy of norrerio5.mdb above the all-users data folder.
    ''' </summary>
    Friend Function setDatabasesPath(ByVal commandString As String) As Boolean
        ' ret is the Collection from isNORRERIO5ValidDB. Its "ret" item gives the database kind
        ' and its "message" item the reason shown for a non-NORRERIO-5 file.
        Dim ret As Collection
        Dim mdbIstAngegeben As Boolean
        Dim pfad As String = ""
        Dim pfadAnwDB As String = ""
        Dim hprhn, norrerio5db2, norrerio5mdb As String
        Dim ret1 As Short
        hprhn = "hprhn"
        norrerio5db2 = "norrerio5db2"
        norrerio5mdb = "norrerio5.mdb"

        Cursor.Current = Cursors.WaitCursor
        ' Strips one surrounding quote from each end. For example, "C:\a b\x.mdb" in quotes
        ' becomes C:\a b\x.mdb, so a quoted path with spaces still ends in .mdb.
        If commandString.StartsWith("""") Then commandString = Mid(commandString, 2)
        If commandString.EndsWith("""") Then commandString = Mid(commandString, 1, commandString.Length - 1)

        ' An empty command string skips both branches, so CRX_LIB and DATA_LIB fall back to the
        ' program-data folder.
        If commandString.Length > 0 Then
            ' The whole argument is treated as a database path only when its extension is .mdb or
            ' .accdb. Any other argument is searched for the ANWDB= and APPATH= keywords.
            Select Case Path.GetExtension(commandString).ToUpper
                Case ".MDB", ".ACCDB"
                    ' If the validity check throws, Err_out resumes at the next statement. ret1
                    ' then keeps its default 0, and the given file is accepted as the database.
                    On Error GoTo Err_out
                    '.mdb wie folgt angegeben:
                    mdbIstAngegeben = True
                    pfadAnwDB = Path.GetDirectoryName(commandString)
                    ret = isNORRERIO5ValidDB(commandString)
                    ' The messages below show that 1 marks an NORRERIO-4 database and 2 any other
                    ' non-NORRERIO-5 file. For 0 the path is kept.
                    ret1 = CShort(ret("ret"))
                    Select Case ret1
                        Case 0
                        Case 1
                            MsgBox("Die Datei '" & commandString &
                                   "' ist eine NORRERIO-4 Datenbank! Sie kann nur mit NORRERIO Version 4 geöffnet werden." & vbNewLine &
                                   "Benutzen Sie ggf. das Menü 'Bestand->Import/Export->Daten aus NORRERIO4 importieren' um " &
                                   "die Daten zu übernehmen.", MsgBoxStyle.Exclamation, header)
                            pfadAnwDB = ""
                            mdbIstAngegeben = False
                        Case 2
                            MsgBox("Die Datei '" & commandString & "' ist" & _
                                   " KEINE NORRERIO 5 Datenbank!" & vbNewLine & vbNewLine & ret("message"), MsgBoxStyle.Exclamation, header)
                            pfadAnwDB = ""
                            mdbIstAngegeben = False
                    End Select
                    ' Switches the local error handler off again, so later errors in this function
                    ' are no longer skipped through Err_out.
                    On Error GoTo 0
                Case Else
                    ' Both keywords are read from the same string. A missing keyword gives an
                    ' empty string, which leads to the defaults below.
                    pfadAnwDB = parsecommand(commandString, "ANWDB")
                    pfad = parsecommand(commandString, "APPATH")
            End Select
        End If
        ' A non-zero length counts as True. A trailing slash or backslash is dropped, so
        ' APPATH=C:\Prog\ gives CRX_LIB C:\Prog.
        If pfad.Length Then
            If pfad.EndsWith("\") Or pfad.EndsWith("/") Then
                CRX_LIB = pfad.Substring(0, pfad.Length - 1)
            Else
                CRX_LIB = pfad
            End If
        Else
            CRX_LIB = getProgramData()
        End If
        ' ANWDB sets the data folder. Without it, the data folder is the Daten subfolder of the
        ' program-data folder.
        If pfadAnwDB.Length > 0 Then
            If pfadAnwDB.Trim.EndsWith("\") Then pfadAnwDB = Microsoft.VisualBasic.Left(pfadAnwDB, pfadAnwDB.Length - 1)
            DATA_LIB = pfadAnwDB.Trim
        Else
            DATA_LIB = getProgramData() & "\Daten"
        End If
        ' An explicitly given database file is also saved as LetzteDatenbank, so the next start
        ' without an argument opens it again.
        If mdbIstAngegeben Then
            DATA_MDB = commandString ' (ggf. z Schluss als MDB_Name)"
            My.Settings.LetzteDatenbank = DATA_MDB
        Else
            If pfadAnwDB.Length > 0 Then
                DATA_MDB = DATA_LIB & "\" & norrerio5mdb
            Else
                ' The last used database wins over the config file. In that case DATA_LIB goes
                ' back to the default folder, whatever folder the remembered file is in.
                If My.Settings.LetzteDatenbank.Length > 0 Then
                    DATA_MDB = My.Settings.LetzteDatenbank
                    DATA_LIB = getProgramData() & "\Daten"
                Else
                    'Hauptpfad nach Default
                    If File.Exists(norrerio5ApplicationPath & "\NORRERIOConfig.xml") Then
                        DATA_MDB = readConfigFile(norrerio5ApplicationPath & "\NORRERIOConfig.xml", "database").Trim
                    End If
                    If DATA_MDB = "" Then
                        ' The target is the parent of the all-users application data folder, with
                        ' a separator added so file names can be appended directly.
                        Dim dataDirectory = Directory.GetParent(My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData).FullName _
                        & Path.DirectorySeparatorChar
                        ' The template file in DATA_LIB is copied only when no copy exists yet,
                        ' and the group named Benutzer is granted full control over it. An error
                        ' while setting that rule jumps to err, which skips the rest of the rule
                        ' setup.
                        If Not File.Exists(dataDirectory & norrerio5mdb) Then
                            FileCopy(DATA_LIB & Path.DirectorySeparatorChar & norrerio5mdb, dataDirectory & norrerio5mdb)
                            On Error GoTo err
                            Dim fSecurity As System.Security.AccessControl.FileSecurity
                            fSecurity = File.GetAccessControl(dataDirectory & norrerio5mdb)
                            Dim fSystemR As New System.Security.AccessControl.FileSystemAccessRule("Benutzer",
                                                                                               System.Security.AccessControl.FileSystemRights.FullControl,
                                                                                               System.Security.AccessControl.AccessControlType.Allow)
                            fSecurity.AddAccessRule(fSystemR)
                            File.SetAccessControl(dataDirectory & norrerio5mdb, fSecurity)
err:
                        End If

                        ' DATA_MDB is set to the copy's path whether or not the copy and the rule
                        ' change succeeded.
                        On Error Resume Next
                        DATA_MDB = dataDirectory & norrerio5mdb
                    End If
                End If
            End If
        End If
        ' Both auxiliary databases are always expected in the Daten subfolder of the program-data
        ' folder, independent of ANWDB.
        DATA_MDB_RTN = getProgramData() & "\Daten\" & hprhn & ".mdb"
        DATA_MDB_RT = getProgramData() & "\Daten\" & norrerio5db2 & ".mdb"
        ' Requires the main form to exist already, because the chosen path is shown in its status
        ' strip.
        globFrmBestand.StatusStripDatenbank.Text = DATA_MDB
        Cursor.Current = Cursors.Default
        Return True
' Used only by the .mdb branch: each error there continues with the following statement.
Err_out:
        Resume Next
    End Function
    ''' <summary>
    ''' Returns the text after the keyword, skipping exactly one separator character, and cut at the
    ''' first double space. For example, with "ANWDB=C:\Daten  APPATH=C:\P" it returns "C:\Daten "
    ''' with one trailing space, which callers trim. With only single spaces, the whole rest of the
    ''' string is returned.
    ''' </summary>
    Private Function parsecommand(ByVal cmdstr As String, ByVal srchstr As String) As String
        Dim pos As Integer = InStr(cmdstr, srchstr)
        If pos > 0 Then
            parsecommand = Mid(cmdstr, pos + srchstr.Length + 1)
            Dim p1 As Integer = InStr(parsecommand, "  ")
            If p1 > 0 Then
                parsecommand = Left(parsecommand, p1)
            End If
        Else
            parsecommand = ""
        End If
    End Function

    ''' <summary>
    ''' Stores the column layout of the result grid either per database in sysPar or per client in
    ''' Mandant.Ansicht. The sysPar setting AnsichtJeDB chooses which. It is read before the Try, so
    ''' an error there is not caught by this Catch.
    ''' </summary>
    Friend Sub saveAnsicht(ByVal mandantID As String, ByVal grdErgebnis As DataGridView)

        Dim ansichtJeDB As Boolean
        Dim ret As String
        Dim headerarr() As String
        Dim mandantRow As DataRow = Nothing

        ret = ""
        ansichtJeDB = CBool(sysparFNC.getSysPar("AnsichtJeDB", True))

        Try

            If grdErgebnis.Columns.Count > 0 Then
                ' Each column is written at its DisplayIndex as "header,width,visible", so the
                ' saved order is the order on screen. For example, hidden column Nr of width 40
                ' shown first and column Name of width 120 shown second give
                ' "Nr,40,False;Name,120,True".
                ReDim headerarr(grdErgebnis.Columns.Count - 1)
                For i As Integer = 0 To grdErgebnis.Columns.Count - 1
                    headerarr(grdErgebnis.Columns(i).DisplayIndex) = grdErgebnis.Columns(i).HeaderText & "," & grdErgebnis.Columns(i).Width _
                                                                     & "," & grdErgebnis.Columns(i).Visible
                Next
                ret = Join(headerarr, ";")
                If Err.Number = 0 Then

                    If ansichtJeDB Then
                        Dim SysParFelder As New Collection
                        Dim SysParWerte As New Collection
                        For i As Integer = 0 To headerarr.Length - 1
                            ' Names are added without keys, and values are keyed by the same
                            ' names, so setSysPar can look up each value through its field name
                            ' grdErg0, grdErg1 and so on.
                            SysParFelder.Add("grdErg" & i.ToString, Nothing, Nothing, Nothing)
                            SysParWerte.Add(headerarr(i), "grdErg" & i.ToString, Nothing, Nothing)
                        Next
                        Call sysparFNC.setSysPar(SysParFelder, SysParWerte)
                    End If

                End If
            End If

            If Not ansichtJeDB Then


                ' The IsNumeric test keeps the ID fit for direct insertion into the SQL text. An
                ' empty layout is never saved to the client row.
                If IsNumeric(mandantID) And ret <> "" Then
                    Dim sqlStr As String
                    Dim multiDs As clsMultiDS
                    Dim mandantDt As DataTable
                    sqlStr = "select id, Ansicht from Mandant where id = " & mandantID
                    multiDs = New clsMultiDS(sqlStr, "Mandant", norrerio5Conn, False, Nothing, False)

                    mandantDt = multiDs.DataTable("Mandant")
                    ' Only a single matching client row is updated. The `& ""` turns a null
                    ' Ansicht into an empty string, so the row is written only when the layout has
                    ' changed.
                    If mandantDt.Rows.Count = 1 Then
                        mandantRow = mandantDt.Rows(0)
                        If mandantRow("Ansicht") & "" <> ret Then
                            mandantRow("Ansicht") = ret
                            multiDs.Update("Mandant")
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MsgBox("Fehler in Zeile 1117: " & ex.Message, MsgBoxStyle.Critical, header)
        End Try
    End Sub

    Friend Sub closeDatabases(ByVal changeDB As Boolean)
        ' When changeDB is True, only norrerio5Conn is closed, and hprhnConn and norrerio5db2Conn stay open.
        ' All errors are ignored and closed references are set to Nothing.
        On Error Resume Next
        ' Each connection is closed only if it is still open, then released, so calling this again
        ' finds Nothing and does nothing.
        If Not norrerio5Conn Is Nothing Then
            If Not norrerio5Conn.isClosed Then norrerio5Conn.CloseConn()
            norrerio5Conn = Nothing
        End If
        If Not changeDB Then

            If Not hprhnConn Is Nothing Then
                If Not hprhnConn.isClosed Then hprhnConn.CloseConn()
                hprhnConn = Nothing
            End If

            If Not norrerio5db2Conn Is Nothing Then
                If Not norrerio5db2Conn.isClosed Then norrerio5db2Conn.CloseConn()
                norrerio5db2Conn = Nothing
            End If
        End If
    End Sub
    Friend Function addMyDbAccount() As Boolean
        Try
            ' Returns True on every path. The Finally block closes norrerio5Conn whenever it is
            ' not Nothing, including after the early Return when saving permissions is off.
            If norrerio5Conn Is Nothing Then Return True
            If Not berechtigungSpeichern Then Return True

            ' Keeps only rows whose day of the month equals today's. A row from the same day
            ' number in another month survives; for example, a row dated on the 15th survives when
            ' the cleanup also runs on a 15th.
            norrerio5Conn.CallSQL("Delete from Benutzer where Day(Datum ) <>  " & Date.Today.Day & " ", True, True)
            norrerio5Conn.CallSQL("Delete from Sperren where Day(Datum ) <>  " & Date.Today.Day & " ", True, True)

        Catch ex As Exception
        Finally
            If Not norrerio5Conn Is Nothing Then
                If Not norrerio5Conn.isClosed Then norrerio5Conn.CloseConn()
            End If
        End Try
        Return True

    End Function
    Friend Sub removeMyDbAccount()
        Try
            ' Only the null test runs here, so the Catch can report nothing but an error from that
            ' test.
            If norrerio5Conn Is Nothing Then Exit Sub

        Catch ex As Exception
            show_msg(ex.Message, Nothing, False, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Has no error trap of its own. A failing ALTER goes back to checkDatabases, whose Resume Next
    ''' skips to the next step, so the remaining statements here do not run.
    ''' </summary>
    Friend Sub convertDBto51(ByVal norrerio5Conn As clsConn)
        norrerio5Conn.CallSQL("ALTER table Mandant ALTER COLUMN MandantStrasse nvarchar(50)", True, True)
        norrerio5Conn.CallSQL("ALTER table Mandant ALTER COLUMN MandantOrt nvarchar(50)", True, True)
        norrerio5Conn.CallSQL("ALTER table Mandant ALTER COLUMN Orgeinheit nvarchar(50)", True, True)
    End Sub
    'wird bei debugVN 109 gespeichert
    'zur Verhütung von Laufzeitfehlern werden alle Hilfstabellen und Spalten gebildet
    Friend Sub convertDBto52(ByVal norrerio5Conn As clsConn)
        ' Resume Next lets a rerun skip the ALTER when the column already exists.
        On Error Resume Next
        norrerio5Conn.CallSQL("ALTER table Person ADD COLUMN ATZBerArt nvarchar(1)", True, True)
    End Sub
    Friend Sub convertDBto53(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        norrerio5Conn.CallSQL("ALTER table PersErg ADD COLUMN ErgBundesland nvarchar(50)", True, True)
        norrerio5Conn.CallSQL("ALTER TABLE elakte ALTER COLUMN Pfad TEXT(200)", True, True)
        norrerio5Conn.CallSQL("ALTER TABLE elakte ALTER COLUMN Inhalt TEXT(200)", True, True)
        norrerio5Conn.CallSQL("ALTER TABLE elakte ALTER COLUMN Datei TEXT(200)", True, True)
    End Sub
    Friend Sub convertDBto54(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        norrerio5Conn.CallSQL("ALTER TABLE Benutzer ADD COLUMN Lizenz nvarchar(200)", True, True)
    End Sub
    Friend Sub convertDBto55(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        norrerio5Conn.CallSQL("ALTER TABLE FldInfo ADD COLUMN lfdnr integer", True, True)
        norrerio5Conn.CallSQL("Update FldInfo set lfdnr =id ", True, True)
    End Sub
    Friend Sub convertDBto56(ByVal norrerio5Conn As clsConn)
        'In Erweiterungsversionen
        On Error Resume Next
        ' Adding the unique constraint fails while duplicate (mid, persnr) pairs exist. That error
        ' is skipped and the remaining statements still run.
        norrerio5Conn.CallSQL("alter table person add constraint conuni unique (mid, persnr)", True, True)
        norrerio5Conn.CallSQL("ALTER TABLE IESchemas ALTER COLUMN schSQL Memo", True, True)
        norrerio5Conn.CallSQL("ALTER TABLE IESchemas ALTER COLUMN schTextdatei Memo", True, True)
        norrerio5Conn.CallSQL("update FldInfo set FldExcluded= false where Fldname='RenteAb'", True, True)
        Dim DBret As Integer
        ' The rate stored under RechnungsZins for the current template becomes the starting value
        ' for the pension, ATZ and Beihilfe rates. The Mandant columns are copied the same way by
        ' the two updates below.
        Dim sysParwert As String = getSysParRG("RechnungsZins", "", getAktVorlage())
        Call sysparFNC.setSysPar("RechnungsZinsVers", sysParwert)
        Call sysparFNC.setSysPar("RechnungsZinsATZ", sysParwert)
        Call sysparFNC.setSysPar("RechnungsZinsBH", sysParwert)
        norrerio5Conn.CallSQL("alter table mandant alter column RechnungsZins single", True, True)
        norrerio5Conn.CallSQL("alter table mandant add column RechnungsZinsATZ single", True, True)
        norrerio5Conn.CallSQL("alter table mandant add column RechnungsZinsBH single", True, True)

        norrerio5Conn.CallSQL("update mandant set RechnungszinsATZ=rechnungszins", True, True)
        norrerio5Conn.CallSQL("update mandant set RechnungszinsBH=rechnungszins", True, True)
        'wichtig diession aufrufen: Neu bei initialisierung von FldInfo
        On Error GoTo ende
        DBret = CInt(norrerio5Conn.CallSQL("Select count(*) from fldinfo where fldName='ATZBerArt'", True, True))
        If DBret = 0 Then
            ' Adds the field description for ATZBerArt with sequence number 159, but only when
            ' none exists yet.
            norrerio5Conn.CallSQL("insert into fldInfo (FldName,FldDescription,TableName,lfdnr) " _
                             & "values('ATZBerArt','ATZ Berechnungsvariante','Person',159)", True, True)
        End If
        'wenn zur obigen Tabelle ein neuer Eintrag gemacht wird, dann die Anzahl ändern.
ende:
    End Sub

    Friend Sub convertDBto57(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        norrerio5Conn.CallSQL("alter table persvek add column Datum date", True, True)
    End Sub

    Friend Sub convertDBto58(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        norrerio5Conn.CallSQL("alter table Person Alter Column Zulage Text(40)", True, True)
        norrerio5Conn.CallSQL("alter table Person Add Column EndeAmtszeit Date", True, True)
    End Sub

    Friend Sub convertDBto59(ByVal norrerio5Conn As clsConn)
        'Laufzeitfehler in bestehende Prognosen
        On Error Resume Next
        'wenn zusätzlich zu den vorherigen DB-Object-Spalten weitere aufgenommen werden, dann die Anzahl ändern 
        norrerio5Conn.CallSQL("alter table PersDyn Add Column ArStartDatum Date", True, True)
        norrerio5Conn.CallSQL("alter table PersDyn Add Column ArhStartDatum Date", True, True)
        norrerio5Conn.CallSQL("alter table PersDyn Add Column IrStartDatum Date", True, True)
        norrerio5Conn.CallSQL("alter table PersDyn Add Column IrhStartDatum Date", True, True)
        norrerio5Conn.CallSQL("alter table PersDyn Add Column HrStartDatum Date", True, True)
        norrerio5Conn.CallSQL("alter table PersDyn Add Column StgStartDatum Date", True, True)
    End Sub
    Friend Sub convertDBto60(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        Dim multids As New clsMultiDS("select * from PersTw where 1=2", "PersTw", norrerio5Conn, False, Nothing, False)
        Dim TWTab As DataTable = multids.DataTable("PersTw")
        ' The twj column is the marker for the whole step. If it exists, none of the four
        ' statements run.
        If Not TWTab.Columns.Contains("twj") Then
            norrerio5Conn.CallSQL("CREATE table PersJub (id counter primary key not null,PersId long not null,Jahr integer,Betrag single)", True, True)
            norrerio5Conn.CallSQL("alter table PersErg Add Column ErgTeilwertJub Single", True, True)
            norrerio5Conn.CallSQL("alter table PersErg Add Column ErgTeilwertJubFJ Single", True, True)
            norrerio5Conn.CallSQL("alter table PersTw Add Column twj Single", True, True)
        End If
    End Sub
    Friend Sub convertDBto61(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        Dim multids As New clsMultiDS("select * from Person where 1=2", "Person", norrerio5Conn, False, Nothing, False)
        Dim ps As DataTable = multids.DataTable("Person")
        ' ATZRentenEintritt on Person is the marker for both columns, on PersErg and on Person.
        If Not ps.Columns.Contains("ATZRentenEintritt") Then
            norrerio5Conn.CallSQL("alter table PersErg Add Column ErgATZRentenEintritt Date", True, True)
            norrerio5Conn.CallSQL("alter table Person Add Column ATZRentenEintritt Date", True, True)
        End If
    End Sub

    Friend Sub convertDBto62(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        Dim multids As New clsMultiDS("select * from PersErg where 1=2", "PersErg", norrerio5Conn, False, Nothing, False)
        Dim pErg As DataTable = multids.DataTable("PersErg")
        ' ErgBarwertATZEinmalAufw is the marker for all six statements, including widening
        ' ATZBerArt to five characters.
        If Not pErg.Columns.Contains("ErgBarwertATZEinmalAufw") Then
            norrerio5Conn.CallSQL("Alter Table Person Alter Column ATZBerArt Text(5)", True, True)
            norrerio5Conn.CallSQL("alter table PersTw Add Column atzerfrckstd Single", True, True)
            norrerio5Conn.CallSQL("alter table PersTw Add Column atzaufstck Single", True, True)
            norrerio5Conn.CallSQL("alter table PersTw Add Column atzeinmalaufw Single", True, True)
            norrerio5Conn.CallSQL("alter table PersErg Add Column ErgBarwertATZErfRckStd Single", True, True)
            norrerio5Conn.CallSQL("alter table PersErg Add Column ErgBarwertATZAufStck Single", True, True)
            norrerio5Conn.CallSQL("alter table PersErg Add Column ErgBarwertATZEinmalAufw Single", True, True)
        End If
    End Sub

    Friend Sub convertDBto63(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        Dim multids As New clsMultiDS("select * from PersErg where 1=2", "PersErg", norrerio5Conn, False, Nothing, False)
        Dim pErg As DataTable = multids.DataTable("PersErg")
        If Not pErg.Columns.Contains("ErgJubBerArt") Then
            norrerio5Conn.CallSQL("alter table PersErg Add Column ErgJubBerArt text(100)", True, True)
        End If
    End Sub

    Friend Sub convertDBto64(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        Dim multids As New clsMultiDS("select * from Person where 1=2", "Person", norrerio5Conn, False, Nothing, False)
        Dim ps As DataTable = multids.DataTable("Person")
        If Not ps.Columns.Contains("Beteiligung") Then
            norrerio5Conn.CallSQL("alter table Person Add Column Beteiligung Single", True, True)
        End If
    End Sub

    Friend Sub convertDBto65(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        Dim multids As New clsMultiDS("select * from PersErg where 1=2", "PersErg", norrerio5Conn, False, Nothing, False)
        Dim ps As DataTable = multids.DataTable("PersErg")
        If Not ps.Columns.Contains("ErgATZBerArt") Then
            norrerio5Conn.CallSQL("alter table PersErg Add Column ErgATZBerArt text(5)", True, True)
        End If
    End Sub

    Friend Sub convertDBto66(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        ' SysPar.Wert is widened before the list-view row is inserted.
        norrerio5Conn.CallSQL("alter table SysPar Alter Column Wert Text(100)", True, True)
        Dim ps As DataTable
        Dim ptsRow As DataRow
        Dim multids2 As New clsMultiDS("Select * from ListViewProperties where Feld='Personengruppe'", "ListViewProperties", norrerio5Conn, False, Nothing, False)
        ps = multids2.DataTable("ListViewProperties")
        ' Inserts the Personengruppe column for the Person list at width 100 only when no row for
        ' that field exists.
        If ps.Rows.Count = 0 Then
            ptsRow = ps.NewRow
            ptsRow("Tabelle") = "Person"
            ptsRow("Feld") = "Personengruppe"
            ptsRow("Beschriftung") = "Personengruppe"
            ptsRow("Breite") = 100
            ps.Rows.Add(ptsRow)
            multids2.Update("ListViewProperties")
        End If
    End Sub

    Friend Sub convertDBto67(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        Dim multids As New clsMultiDS("select * from mandant where 1=2", "mandant", norrerio5Conn, False, Nothing, False)
        Dim mand As DataTable = multids.DataTable("mandant")
        ' RenteAb is changed to text in Person and Mandant only when Mandant already has that
        ' column.
        If mand.Columns.Contains("RenteAb") Then
            norrerio5Conn.CallSQL("alter table Person Alter Column RenteAb Text(10)", True, True)
            norrerio5Conn.CallSQL("alter table Mandant Alter Column RenteAb Text(10)", True, True)
        End If
    End Sub

    Friend Sub convertDBto68(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        Dim multids As New clsMultiDS("select * from mandant where 1=2", "mandant", norrerio5Conn, False, Nothing, False)
        Dim mand As DataTable = multids.DataTable("mandant")
        If Not mand.Columns.Contains("Hinweis") Then
            norrerio5Conn.CallSQL("alter table Mandant add Column Hinweis Memo", True, True)
        End If
    End Sub

    Friend Sub convertDBto70(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
    End Sub
    Friend Sub convertDBto71(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        Dim multids As New clsMultiDS("select * from perserg where 1=2", "perserg", norrerio5Conn, False, Nothing, False)
        Dim perserg As DataTable = multids.DataTable("perserg")
        If Not perserg.Columns.Contains("Gehaltstrent") Then
            ' Gehaltstrent is the marker that creates RGVorlagen and the three perserg columns
            ' together.
            norrerio5Conn.CallSQL("CREATE table RGVorlagen (id counter primary key not null,Code Text(50) not null,Wert Text(100),Vorlage Text(20))", True, True)
            norrerio5Conn.CallSQL("alter table perserg add berechnungsvariante text(20)", True, True)
            norrerio5Conn.CallSQL("alter table perserg add Rententrent text(10)", True, True)
            norrerio5Conn.CallSQL("alter table perserg add Gehaltstrent text(10)", True, True)
            Windows.Forms.Application.DoEvents()
        End If
    End Sub
    Friend Sub convertDBto72(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        Dim multids As New clsMultiDS("select * from perserg where 1=2", "perserg", norrerio5Conn, False, Nothing, False)
        Dim perserg As DataTable = multids.DataTable("perserg")
        If Not perserg.Columns.Contains("ErgZinsJub") Then
            norrerio5Conn.CallSQL("alter table perserg add ErgZinsJub single", True, True)
        End If
    End Sub
    Friend Sub convertDBto73(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        norrerio5Conn.CallSQL("CREATE table Prognose (id counter primary key not null,Stichtag smalldatetime not null,Wert double)", True, True)
    End Sub

    Friend Sub convertDBto69(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        Dim multids As New clsMultiDS("select * from PersErg where 1=2", "PersErg", norrerio5Conn, False, Nothing, False)
        Dim ps As DataTable = multids.DataTable("PersErg")
        If Not ps.Columns.Contains("ErgTZfaktor") Then
            norrerio5Conn.CallSQL("alter table PersErg add Column ErgTZfaktor single", True, True)
        End If
    End Sub

    Friend Sub convertDBto74(ByVal norrerio5Conn As clsConn)
        'nicht mehr rückgängig machbar
        On Error Resume Next
        Dim multids As New clsMultiDS("select * from PersErg where 1=2", "PersErg", norrerio5Conn, False, Nothing, False)
        Dim ps As DataTable = multids.DataTable("PersErg")
        If ps.Columns.Contains("berechnungsvariante") Then
            norrerio5Conn.CallSQL("alter table PersErg alter Column berechnungsvariante Text(40)", True, True)
        End If
    End Sub
    Friend Sub convertDBto75(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        Dim wert As String
        Dim multids As New clsMultiDS("select * from syspar where code='RGVorlage'", "syspar", norrerio5Conn, False, Nothing, False)
        Dim pt As DataTable = multids.DataTable("syspar")
        ' Widens RGVorlagen.vorlage before reading the stored RGVorlage value.
        norrerio5Conn.CallSQL("alter table RGVorlagen alter column vorlage text(50)", True, False)


        If pt.Rows.Count > 0 Then
            wert = CStr(pt.Rows(0)("wert"))
        Else
            wert = ""
        End If

        ' Maps the old short names to full template names and saves the result as aktVorlage.
        ' "bilmog" becomes "HGB Anwartschaftsbarwertverfahren", "teilwertverfahren" becomes "EStG
        ' Teilwertverfahren", and any other value is saved as it is. An empty value writes
        ' nothing.
        If wert <> "" Then
            Select Case wert.ToLower
                Case "bilmog"
                    wert = "HGB Anwartschaftsbarwertverfahren"
                Case "teilwertverfahren"
                    wert = "EStG Teilwertverfahren"
            End Select
            Call sysparFNC.setSysPar("aktVorlage", wert)
        End If
    End Sub
    Friend Sub convertDBto76(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        Dim ps As DataTable
        Dim multids As New clsMultiDS("select * from perserg where 1=2", "perserg", norrerio5Conn, False, Nothing, False)
        ps = multids.DataTable("perserg")
        If Not ps.Columns.Contains("ErgArNurAktiver") Then
            ' Before the result column is added, every person with the Kapitalzusage pension type
            ' gets arnuraktiver set to 1.
            norrerio5Conn.CallSQL("update persdyn set arnuraktiver=1 where persid in(select id from person where versorgungsart='Kapitalzusage')", True, False)
            norrerio5Conn.CallSQL("alter table perserg add Column ErgArNurAktiver bit", True, False)
        End If
    End Sub
    Friend Sub convertDBto77(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        Dim ps As DataTable
        Dim multids As New clsMultiDS("select * from perstw where 1=2", "perstw", norrerio5Conn, False, Nothing, False)
        ps = multids.DataTable("perstw")
        If Not ps.Columns.Contains("pfaktor") Then
            norrerio5Conn.CallSQL("alter table perstw add Column pfaktor single", True, False)
            '77
        End If
    End Sub
    Friend Sub convertDBto78(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        Dim ps As DataTable
        Dim multids As New clsMultiDS("select * from mandant where 1=2", "mandant", norrerio5Conn, False, Nothing, False)
        ps = multids.DataTable("mandant")
        If Not ps.Columns.Contains("Ansicht") Then
            norrerio5Conn.CallSQL("alter table mandant add Column Ansicht memo", True, False)

        End If
    End Sub
    Friend Sub convertDBto79(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        Dim ps As DataTable
        Dim multids As New clsMultiDS("select * from perserg where 1=2", "perserg", norrerio5Conn, False, Nothing, False)
        ps = multids.DataTable("perserg")
        If Not ps.Columns.Contains("mitprognose") Then
            norrerio5Conn.CallSQL("alter table perserg add Column mitprognose bit", True, False)

        End If
    End Sub
    Friend Sub convertDBto81(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        Dim ps As DataTable
        Dim multids As New clsMultiDS("select * from perserg where 1=2", "perserg", norrerio5Conn, False, Nothing, False)
        ps = multids.DataTable("perserg")
        If Not ps.Columns.Contains("jubiMitGD") Then
            norrerio5Conn.CallSQL("alter table perserg add Column jubiMitGD bit", True, False)
        End If
    End Sub

    Friend Sub convertDBto82(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        Dim ps As DataTable
        Dim multids As New clsMultiDS("select * from PersJub where 1=2", "PersJub", norrerio5Conn, False, Nothing, False)
        ps = multids.DataTable("PersJub")
        If Not ps.Columns.Contains("Zins") Then
            ' The Zins column on PersJub is the marker for this step, which also adds the two rate
            ' columns on Person.
            norrerio5Conn.CallSQL("alter table Person add Column ZinsVorsorge single", True, False)
            norrerio5Conn.CallSQL("alter table Person add Column ZinsATZ single", True, False)
            norrerio5Conn.CallSQL("alter table PersJub add Column Zins single", True, False)
        End If
    End Sub
    Friend Sub convertDBto83(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        ' Clears any earlier error, because a non-zero Err.Number after the query below is taken
        ' to mean the table is missing.
        Err.Clear()
        Dim multids As New clsMultiDS("Select * from persErgZinsen where 1=2", "persErgZinsen", norrerio5Conn, False, Nothing, False)
        If Err.Number <> 0 Then
            ' The table is created without zusage, and that column is added right after. An
            ' existing table gets zusage only if it lacks it.
            norrerio5Conn.CallSQL("Create Table persErgZinsen (id counter primary key not null,persId long, restlaufzeit int,zins double,jahr int,twJub double)", True, True)
            norrerio5Conn.CallSQL("Alter Table persErgZinsen add column zusage double", True, True)
        Else
            Dim ps As DataTable = multids.DataTable("persErgZinsen")
            If Not ps.Columns.Contains("zusage") Then
                norrerio5Conn.CallSQL("Alter Table persErgZinsen add column zusage double", True, True)
            End If
        End If
    End Sub
    Friend Sub convertDBto84(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        Err.Clear()
        Dim multids As New clsMultiDS("Select * from zinsen where 1=2", "zinsen", norrerio5Conn, False, Nothing, False)
        If Err.Number <> 0 Then
            ' A missing zinsen table also adds ErgIsEStG. The check on persErg below adds the
            ' column if the table existed but the column did not.
            norrerio5Conn.CallSQL("Create Table zinsen (id counter primary key not null, restlaufzeit int,zins double)", True, False)
            norrerio5Conn.CallSQL("Alter Table persErg add column ErgIsEStG bit", True, False)
        End If

        multids = New clsMultiDS("Select * from persErg where 1=2", "persErg", norrerio5Conn, False, Nothing, False)
        Dim perserg As DataTable = multids.DataTable("persErg")
        If Not perserg.Columns.Contains("ErgIsEStG") Then
            norrerio5Conn.CallSQL("Alter Table persErg add column ErgIsEStG bit", True, False)

        End If
    End Sub
    Friend Sub convertDBto85(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        Dim multids As New clsMultiDS("Select * from perserg where 1=2", "perserg", norrerio5Conn, False, Nothing, False)
        Dim perserg As DataTable = multids.DataTable("perserg")
        ' Each of the five columns is checked on its own, so a partly converted database is
        ' completed.
        If Not perserg.Columns.Contains("ErgBilMoGRatierlich") Then
            norrerio5Conn.CallSQL("Alter Table persErg add column ErgBilMoGRatierlich bit", True, False)
        End If
        If Not perserg.Columns.Contains("ErgDegrMntel") Then
            norrerio5Conn.CallSQL("Alter Table persErg add column ErgDegrMntel bit", True, False)
        End If
        If Not perserg.Columns.Contains("ATZPrognose") Then
            norrerio5Conn.CallSQL("Alter Table persErg add column ATZPrognose bit", True, False)
        End If
        If Not perserg.Columns.Contains("JubiPrognose") Then
            norrerio5Conn.CallSQL("Alter Table persErg add column JubiPrognose bit", True, False)
        End If


        Dim person As DataTable

        multids.Add("select * from person where 1=2", "person", False, Nothing, False)
        person = multids.DataTable("person")
        If Not person.Columns.Contains("zinsVorsLeistung") Then
            norrerio5Conn.CallSQL("Alter Table person add column zinsVorsLeistung single", True, False)
        End If

    End Sub
    Friend Sub convertDBto86(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        Dim persErgZinsen As DataTable
        Dim multids As New clsMultiDS("select * from persergzinsen where 1=2", "persergzinsen", norrerio5Conn, False, Nothing, False)
        persErgZinsen = multids.DataTable("persergzinsen")
        If Not persErgZinsen.Columns.Contains("tw92") Then
            norrerio5Conn.CallSQL("alter table persergzinsen add tw92 single", True, False)
        End If
    End Sub
    Friend Sub convertDBto88(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        Dim prognose As DataTable
        Dim multids As New clsMultiDS("select * from prognose where 1=2", "prognose", norrerio5Conn, False, Nothing, False)
        prognose = multids.DataTable("prognose")
        ' betrag on prognose is the marker that also adds the two perserg flags.
        If Not prognose.Columns.Contains("betrag") Then
            norrerio5Conn.CallSQL("alter table perserg add ATZMitGD bit", True, False)
            norrerio5Conn.CallSQL("alter table perserg add beihMitGD bit", True, False)

            norrerio5Conn.CallSQL("alter table prognose add betrag single", True, False)
        End If
    End Sub
    Friend Sub convertDBto89(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        Dim perserg As DataTable
        Dim multids As New clsMultiDS("select * from perserg where 1=2", "perserg", norrerio5Conn, False, Nothing, False)
        perserg = multids.DataTable("perserg")
        ' ergFluktAbweichung is the marker for both fluctuation columns. Step 105 checks each of
        ' them again on its own.
        If Not perserg.Columns.Contains("ergFluktAbweichung") Then
            norrerio5Conn.CallSQL("alter table perserg add ergFluktuation bit", True, False)
            norrerio5Conn.CallSQL("alter table perserg add ergFluktAbweichung single", True, False)
        End If
    End Sub
    Friend Sub convertDBto90(ByVal norrerio5Conn As clsConn)
        'nicht aktiv
        On Error Resume Next
    End Sub
    Friend Sub convertDBto91(ByVal norrerio5Conn As clsConn)
        ' There is no error trap here, so errors go back to the caller. The TORLALIN column is
        ' added only when the Mandant column was missing, and it needs bausteineTORLALIN to exist.
        Dim mandant As DataTable
        Dim multids As New clsMultiDS("select * from mandant where 1=2", "mandant", norrerio5Conn, False, Nothing, False)
        mandant = multids.DataTable("mandant")
        If Not mandant.Columns.Contains("isPlanungsMandant") Then
            ' Any error here goes back to the caller, because this step has no error handler.
            norrerio5Conn.CallSQL("alter table mandant add isPlanungsMandant bit", True, False)
            If TORLALINVersion Then
                norrerio5Conn.CallSQL("alter table bausteineTORLALIN add isPlanung bit", True, False)
            End If
        End If
    End Sub
    Friend Sub convertDBto92(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        norrerio5Conn.CallSQL("alter table perserg add mntelBH bit", True, False)
        norrerio5Conn.CallSQL("alter table perserg add trendMitDynamik bit", True, False)
    End Sub
    Friend Sub convertDBto93(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        norrerio5Conn.CallSQL("alter table perserg add jubiRatierlich bit", True, False)
    End Sub
    Friend Sub convertDBto94(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        Dim persErg As DataTable

        Dim multids As New clsMultiDS("Select * from perserg where 1=2", "perserg", norrerio5Conn, False, Nothing, False)
        persErg = multids.DataTable("perserg")

        ' VersionGerechnet is the marker here. Step 107 later drops it from perserg, and step 108
        ' adds it to perserg2.
        If Not persErg.Columns.Contains("VersionGerechnet") Then

            norrerio5Conn.CallSQL("alter table perserg add ErgAnrGRVVerfahren char(36)", True, False)
            norrerio5Conn.CallSQL("alter table perserg add VersionGerechnet varchar(10)", True, False)
        End If
    End Sub
    Friend Sub convertDBto95(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        Dim persErg As DataTable
        Dim multids As New clsMultiDS("Select * from perserg where 1=2", "perserg", norrerio5Conn, False, Nothing, False)
        persErg = multids.DataTable("perserg")
        If Not persErg.Columns.Contains("ATZAbfindungInRente") Then
            ' ATZAbfindungInRente is the marker for the three forecast start dates and the
            ' settlement flag.
            norrerio5Conn.CallSQL("alter table perserg add mitPrognoseAbFJ smalldatetime", True, False)
            norrerio5Conn.CallSQL("alter table perserg add ATZPrognoseAbFJ smalldatetime", True, False)
            norrerio5Conn.CallSQL("alter table perserg add JubiPrognoseAbFJ smalldatetime", True, False)
            norrerio5Conn.CallSQL("alter table perserg add ATZAbfindungInRente bit", True, False)
        End If
    End Sub
    Friend Sub convertDBto96(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        Dim persErg As DataTable
        Dim multids As New clsMultiDS("Select * from perserg where 1=2", "perserg", norrerio5Conn, False, Nothing, False)
        persErg = multids.DataTable("perserg")
        If Not persErg.Columns.Contains("ghTrendKap") Then
            norrerio5Conn.CallSQL("alter table perserg add ghTrendKap bit", True, False)
        End If
    End Sub
    Friend Sub convertDBto97(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        Dim persTw As DataTable
        Dim multids As New clsMultiDS("Select * from perstw where 1=2", "perstw", norrerio5Conn, False, Nothing, False)
        persTw = multids.DataTable("perstw")
        If Not persTw.Columns.Contains("zufTw") Then
            norrerio5Conn.CallSQL("alter table perstw add zufTw single", True, False)
            norrerio5Conn.CallSQL("alter table perstw add zufBw single", True, False)
        End If
    End Sub
    Friend Sub convertDBto98(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        Dim persErg As DataTable
        Dim multids As New clsMultiDS("Select * from perserg where 1=2", "perserg", norrerio5Conn, False, Nothing, False)
        persErg = multids.DataTable("perserg")
        ' ergFlukEndalter is the marker for both age bounds. Step 105 fills in either one if it is
        ' missing.
        If Not persErg.Columns.Contains("ergFlukEndalter") Then
            norrerio5Conn.CallSQL("alter table perserg add ergFlukBegAlter integer", True, False)
            norrerio5Conn.CallSQL("alter table perserg add ergFlukEndAlter integer", True, False)
        End If
    End Sub
    Friend Sub convertDBto99(ByVal norrerio5Conn As clsConn)
        'modifizert sowieso massiv, deshalb gleich hier
        On Error Resume Next
        norrerio5Conn.CallSQL("alter table perserg alter Column ergbundesland varchar(255)", True, False)
    End Sub
    Friend Sub convertDBto100(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        norrerio5Conn.CallSQL("alter table perserg add Column ErgAnspGewErstJ varchar(10)", True, False)
    End Sub
    Friend Sub convertDBto101(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        Dim persErg As DataTable
        Dim multids As New clsMultiDS("Select * from perserg where 1=2", "perserg", norrerio5Conn, False, Nothing, False)
        persErg = multids.DataTable("perserg")
        If Not persErg.Columns.Contains("berechnetMit") Then
            norrerio5Conn.CallSQL("alter table perserg add berechnetMit varchar(30)", True, False)
        End If
    End Sub
    Friend Sub convertDBto102(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        Dim persErg As DataTable
        Dim multids As New clsMultiDS("Select * from perserg where 1=2", "perserg", norrerio5Conn, False, Nothing, False)
        persErg = multids.DataTable("perserg")
        If Not persErg.Columns.Contains("modifiziert") Then
            norrerio5Conn.CallSQL("alter table perserg add modifiziert bit", True, False)
        End If
    End Sub
    Friend Sub convertDBto103(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        Dim persTw As DataTable
        Dim multids As New clsMultiDS("Select * from perstw where 1=2", "perstw", norrerio5Conn, False, Nothing, False)
        persTw = multids.DataTable("perstw")
        If Not persTw.Columns.Contains("isANW") Then
            norrerio5Conn.CallSQL("alter table perstw add isANW bit", True, False)
        End If
    End Sub
    Friend Sub convertDBto104(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        norrerio5Conn.CallSQL("alter table perserg alter Column ErgATZBerArt varchar(50)", True, False)
    End Sub
    Friend Sub convertDBto105(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        Dim persErg As DataTable
        Dim multids As New clsMultiDS("Select * from perserg where 1=2", "perserg", norrerio5Conn, False, Nothing, False)
        persErg = multids.DataTable("perserg")
        ' Each column is checked separately, so databases where steps 89 or 98 stopped halfway get
        ' the missing columns.
        If Not persErg.Columns.Contains("ergFluktuation") Then
            norrerio5Conn.CallSQL("alter table perserg add ergFluktuation bit", True, False)
        End If
        If Not persErg.Columns.Contains("ergFluktAbweichung") Then
            norrerio5Conn.CallSQL("alter table perserg add ergFluktAbweichung single", True, False)
        End If
        If Not persErg.Columns.Contains("ergFlukBegAlter") Then
            norrerio5Conn.CallSQL("alter table perserg add ergFlukBegAlter integer", True, False)
        End If
        If Not persErg.Columns.Contains("ergFlukEndalter") Then
            norrerio5Conn.CallSQL("alter table perserg add ergFlukEndalter integer", True, False)
        End If
        If Not persErg.Columns.Contains("ergPrognoseText") Then
            norrerio5Conn.CallSQL("alter table perserg add ergPrognoseText varchar(255)", True, False)
        End If
        If Not persErg.Columns.Contains("ergPrognoseHandling") Then
            norrerio5Conn.CallSQL("alter table perserg add ergPrognoseHandling varchar(255)", True, False)
        End If
    End Sub
    Friend Sub convertDBto106(ByVal norrerio5Conn As clsConn)
        On Error Resume Next
        '106 ist ohne SK
    End Sub
    Friend Sub convertDBto107(ByVal norrerio5Conn As clsConn)
        'in der Lizenz K
        On Error Resume Next
        Dim persErg As DataTable
        Dim multids As New clsMultiDS("Select * from perserg where 1=2", "perserg", norrerio5Conn, False, Nothing, False)
        persErg = multids.DataTable("perserg")
        ' Drops the project, fluctuation and version columns from perserg wherever they exist.
        ' Their values are not copied. The CREATE then sets up PersErg2 for the project and
        ' fluctuation fields; if the table already exists, the error is skipped.
        If persErg.Columns.Contains("ergProjektText") Then
            norrerio5Conn.CallSQL("alter table perserg drop ergProjektText ", True, False)
        End If
        If persErg.Columns.Contains("ergProjektHead") Then
            norrerio5Conn.CallSQL("alter table perserg drop ergProjektHead", True, False)
        End If
        If persErg.Columns.Contains("ergFlukPension") Then
            norrerio5Conn.CallSQL("alter table perserg drop ergFlukPension", True, False)
        End If
        If persErg.Columns.Contains("ergFlukBeih") Then
            norrerio5Conn.CallSQL("alter table perserg drop ergFlukBeih", True, False)
        End If
        If persErg.Columns.Contains("ergFlukJubi") Then
            norrerio5Conn.CallSQL("alter table perserg drop ergFlukJubi", True, False)
        End If
        If persErg.Columns.Contains("restlaufzeit") Then
            norrerio5Conn.CallSQL("alter table perserg drop restlaufzeit", True, False)
        End If
        If persErg.Columns.Contains("berechnetMit") Then
            norrerio5Conn.CallSQL("alter table perserg drop berechnetMit", True, False)
        End If
        If persErg.Columns.Contains("VersionGerechnet") Then
            norrerio5Conn.CallSQL("alter table perserg drop VersionGerechnet", True, False)
        End If

        norrerio5Conn.CallSQL("Create Table PersErg2 (id counter primary key not null,persid long,ergProjektHead varchar(255), ergProjektText varchar(255),ergFlukPension bit, ergFlukBeih bit,ergFlukJubi bit)", True, False)
    End Sub
    Friend Sub convertDBto108()
        On Error Resume Next
        'hier Spalte für oberen und unteren Bereich für GuV pro Jahr im BHReport 
        Dim persErg As DataTable
        Dim multids As New clsMultiDS("Select * from perserg2 where 1=2", "perserg2", norrerio5Conn, False, Nothing, False)
        persErg = multids.DataTable("perserg2")
        ' When altersVerschiebung already exists the step returns, so VersionGerechnet is added
        ' only together with it.
        If Not persErg.Columns.Contains("altersVerschiebung") Then
            norrerio5Conn.CallSQL("alter table perserg2 add altersVerschiebung integer", True, False)
        Else
            Return
        End If
        If Not persErg.Columns.Contains("VersionGerechnet") Then
            norrerio5Conn.CallSQL("alter table perserg2 add VersionGerechnet varchar(30)", True, False)
        End If

    End Sub
    Friend Sub convertDBto109()
        On Error Resume Next
        Dim multids As New clsMultiDS("Select * from prognose where 1=2", "prognose", norrerio5Conn, False, Nothing, True)
        Dim prognose As DataTable = multids.DataTable("prognose")
        Dim fldInfoRow As DataRow
        Dim fldInfo As DataTable

        ' One multids collects every table checked in this step, and each later Add brings in one
        ' more layout.
        If Not prognose.Columns.Contains("aktive") Then
            norrerio5Conn.CallSQL("alter table prognose add aktive byte", True, True)
            norrerio5Conn.CallSQL("alter table prognose add la byte", True, True)
        End If
        multids.Add("Select * from BhTarif", "BhTarif", False, Nothing, True)
        Dim bhtarif As DataTable = multids.DataTable("BhTarif")

        If Not bhtarif.Columns.Contains("wam") Then
            norrerio5Conn.CallSQL("alter table BhTarif add WaM single", True, False)
            norrerio5Conn.CallSQL("alter table BhTarif add WaW single", True, True)
            norrerio5Conn.CallSQL("alter table BhTarif add IrM single", True, True)
            norrerio5Conn.CallSQL("alter table BhTarif add IrW single", True, True)
        End If
        multids.Add("Select * from IESchemas where 1=2", "IESchemas", False, Nothing, True)
        Dim IESchemas As DataTable = multids.DataTable("IESchemas")

        If Not IESchemas.Columns.Contains("schPersAnlegen") Then
            norrerio5Conn.CallSQL("alter table IESchemas add schPersAnlegen bit", True, True)
        End If

        'Achtung Versionsnummer beachten
        multids.Add("Select * from FldInfo where FldNAme='VersionGerechnet'", "FldInfo", False, Nothing, False)
        fldInfo = multids.DataTable("FldInfo")
        If fldInfo.Rows.Count = 1 Then
            fldInfoRow = fldInfo.Rows(0)
            fldInfoRow("tablename") = "PersErg2"
            fldInfoRow("FldExcluded") = True
            multids.Update("FldInfo")
        End If

    End Sub
    Friend Sub convertDBto110()
        On Error Resume Next
        'finBegin in Mandant ---------DB version -110
        Dim multids As New clsMultiDS("Select * from mandant where 1=2", "mandant", norrerio5Conn, False, Nothing, True)
        Dim mandant As DataTable = multids.DataTable("mandant")
        ' finBeg on Mandant and ergMNTELText on perserg2 are checked and added independently.
        If Not mandant.Columns.Contains("finBeg") Then
            norrerio5Conn.CallSQL("alter table mandant add finBeg varchar(20)", True, True)
        End If
        multids.Add("Select * from perserg2 where 1=2", "perserg2", False, Nothing, False)
        If Not multids.DataTable("perserg2").Columns.Contains("ergMNTELText") Then
            norrerio5Conn.CallSQL("alter table perserg2 add ergMNTELText varchar(50)", True, False)
        End If
    End Sub
    Friend Sub convertDBto111()
        On Error Resume Next
        'ergGRVBBG,ergGRVGD,ergGRVRentenwert---------DB version -111
        Dim multids As New clsMultiDS("Select * from perserg2 where 1=2", "perserg2", norrerio5Conn, False, Nothing, True)
        Dim perserg2 As DataTable = multids.DataTable("perserg2")
        ' ergGRVBBG is the marker for all three statutory pension columns.
        If Not perserg2.Columns.Contains("ergGRVBBG") Then
            norrerio5Conn.CallSQL("alter table perserg2 add ergGRVBBG single", True, True)
            norrerio5Conn.CallSQL("alter table perserg2 add ergGRVGD single", True, True)
            norrerio5Conn.CallSQL("alter table perserg2 add ergGRVRentenwert single", True, False)
        End If
    End Sub

    Friend Sub convertDBto112()
        On Error Resume Next
        'mindesVersorgung---------DB version -112
        Dim multids As New clsMultiDS("Select * from perserg2 where 1=2", "perserg2", norrerio5Conn, False, Nothing, True)
        Dim perserg2 As DataTable = multids.DataTable("perserg2")
        If Not perserg2.Columns.Contains("mindesVersorgung") Then
            norrerio5Conn.CallSQL("alter table perserg2 add mindesVersorgung varchar(250)", True, False)
        End If
    End Sub

    Friend Sub convertDBto113()
        On Error Resume Next
        'atzAnzZahlungen
        Dim multids As New clsMultiDS("Select * from person where 1=2", "person", norrerio5Conn, False, Nothing, True)
        Dim psPerson As DataTable = multids.DataTable("person")

        ' bruttoGehaltEinmal is the marker for five columns across three tables. atzAnzZahlungen
        ' separately triggers its two columns and hides bruttoGehaltEinmal in the field list.
        If Not psPerson.Columns.Contains("bruttoGehaltEinmal") Then
            norrerio5Conn.CallSQL("alter table person add bruttoGehaltEinmal single", True, False)
            norrerio5Conn.CallSQL("alter table persErgZinsen add faktor integer", True, False)
            norrerio5Conn.CallSQL("alter table persErgZinsen add dienstJahr byte", True, False)

            norrerio5Conn.CallSQL("alter table perserg2 add ergAtzBwf_L byte", True, False)
            norrerio5Conn.CallSQL("alter table perserg2 add ergAtzBwf_E byte", True, False)

        End If
        If Not psPerson.Columns.Contains("atzAnzZahlungen") Then
            norrerio5Conn.CallSQL("alter table person add atzAnzZahlungen single", True, False)
            norrerio5Conn.CallSQL("update fldinfo set FldExcluded=1 where fldName='bruttoGehaltEinmal'", True, True)
            norrerio5Conn.CallSQL("alter table perserg2 add ergAtzAnzZahlungen single", True, False)
        End If
    End Sub
    Friend Sub convertDBto114()
        On Error Resume Next
        ' Widens ergMNTELText, added with 50 characters in step 110, to 100.
        norrerio5Conn.CallSQL("alter table perserg2 alter Column ergMNTELText varchar(100)", True, False)
    End Sub
    Friend Sub convertDBto115(ByVal dtPersDyn As DataTable)
        'Alter column Code 
        On Error Resume Next
        ' Works on the PersDyn layout loaded once in checkDatabases and runs on every start. VwJN
        ' is the marker for all four columns.
        If Not dtPersDyn.Columns.Contains("VwJN") Then
            norrerio5Conn.CallSQL("alter table persDyn add VwJN bit", True, False)
            norrerio5Conn.CallSQL("alter table persDyn add VwWert single", True, False)
            norrerio5Conn.CallSQL("alter table persErg2 add ergVwJN bit", True, False)
            norrerio5Conn.CallSQL("alter table persErg2 add ergVwWert single", True, False)
        End If
    End Sub
    Friend Sub convertDBto116()
        On Error Resume Next
        norrerio5Conn.CallSQL("alter table perserg alter Column ergPrognoseText memo", True, False)
    End Sub
    Friend Sub convertDBto117(ByVal dtPersDyn As DataTable)
        'Alter column Code 
        On Error Resume Next
        ' SockelBetragPROZ is added only once, checked against the PersDyn layout loaded at the
        ' start of checkDatabases.
        If Not dtPersDyn.Columns.Contains("SockelBetragPROZ") Then
            norrerio5Conn.CallSQL("alter table persdyn add SockelBetragPROZ Single", True, False)
        End If
    End Sub
    Friend Sub convertDBto118(ByVal dtPersErg2 As DataTable)
        'Alter column Code 
        On Error Resume Next
        ' The ehemAktKZ marker also adds bewertungsverfahren to mandant.
        If Not dtPersErg2.Columns.Contains("ehemAktKZ") Then
            norrerio5Conn.CallSQL("alter table persErg2 add ehemAktSchonRatierlich varchar(120)", True, False)
            norrerio5Conn.CallSQL("alter table persErg2 add ehemAktKZ single", True, False)
            norrerio5Conn.CallSQL("alter table mandant add bewertungsverfahren varchar(100)", True, False)
        End If
    End Sub
    Friend Sub convertDBto119(ByVal dtPersErg2 As DataTable)
        'Alter column Code 
        On Error Resume Next
        ' RTanzJahrTrend is the marker for the eight table-modification factors and the trend-year
        ' count.
        If Not dtPersErg2.Columns.Contains("RTanzJahrTrend") Then
            norrerio5Conn.CallSQL("alter table persErg2 add RTmodqxaa single", True, False)
            norrerio5Conn.CallSQL("alter table persErg2 add RTmodIX single", True, False)
            norrerio5Conn.CallSQL("alter table persErg2 add RTmodqxi single", True, False)
            norrerio5Conn.CallSQL("alter table persErg2 add RTmodqxr single", True, False)
            norrerio5Conn.CallSQL("alter table persErg2 add RTmodqxw single", True, False)
            norrerio5Conn.CallSQL("alter table persErg2 add RTmodsx single", True, False)
            norrerio5Conn.CallSQL("alter table persErg2 add RTmodhx single", True, False)
            norrerio5Conn.CallSQL("alter table persErg2 add RTmodyx single", True, False)
            norrerio5Conn.CallSQL("alter table persErg2 add RTanzJahrTrend smallint", True, False)

        End If
    End Sub
    Friend Sub convertDBto120(ByVal dtPersErg2 As DataTable)
        'Alter column Code 
        On Error Resume Next
        ' The ProjektionsEnde column is the marker; the other two columns are added together with
        ' it.
        If Not dtPersErg2.Columns.Contains("ProjektionsEnde") Then
            norrerio5Conn.CallSQL("alter table persErg2 add RTProjektionsEnde smallint", True, False)
            norrerio5Conn.CallSQL("alter table persErg2 add RTisModified bit", True, False)
            norrerio5Conn.CallSQL("alter table persErg2 add ProjektionsEnde bit", True, False)
        End If
    End Sub
    Friend Sub convertDBto121()
        'Alter column Code 
        On Error Resume Next
        Dim sqlStr As String
        ' Creates PersAnrGRV with Access types. The caller runs this step only for Access and only
        ' below release 121.
        If norrerio5Conn.server = serverTyp.ACCESS Then
            sqlStr = "CREATE table PersAnrGRV (id counter primary key not null,PersId long not null," _
                                     & "EPx single,ZFx single,monGRV single,Gehalt single,Vektor single, bt single," _
                                     & "ergGRVRentenwert single,ergGRVBBG single,ergGRVGD single, x smallint,meldung varchar(250), zusagewert single)"
            norrerio5Conn.CallSQL(sqlStr, True, True)
        End If
    End Sub
    Friend Sub convertDBto122()
        'Alter column Code 
        Try
            ' Unique indexes go on PersErg and PersErg2, plain ones on the other four tables. A
            ' duplicate PersId makes the unique index fail, and that error is skipped inside the
            ' helper.
            If norrerio5Conn.server = serverTyp.ACCESS Then
                Call createUniqueIndex("PersErg")
                Call createUniqueIndex("PersErg2")
                Call createIndex("PersJub")
                Call createIndex("persErgZinsen")
                Call createIndex("PersAnrGRV")
                Call createIndex("PersTW")
            End If
        Catch ex As Exception
        End Try
    End Sub
    Friend Sub convertDBto123(ByVal norrerio5Conn As clsConn, ByVal dtPersErg2 As DataTable)
        'Alter column Code 
        On Error Resume Next
        ' The rente45DJ column is checked against the PersErg2 layout loaded at the start of
        ' checkDatabases, so it is added only once.
        If Not dtPersErg2.Columns.Contains("rente45DJ") Then
            norrerio5Conn.CallSQL("alter table perserg2 Add rente45DJ bit", True, True)
        End If
    End Sub
    Friend Sub convertDBto124()
        On Error Resume Next

    End Sub

    Friend Sub convertDBto125(ByVal norrerio5Conn As clsConn, ByVal dtPersDyn As DataTable)
        'In AccessDB sind mehrere 'MemoFelder' nicht zulässig möglich
        On Error Resume Next
        Dim sqlStr As String
        ' In Access, the step returns once IrStgWertArt exists, so PersjubAllgemein is created
        ' only in the same run as the Ir columns. On SQL Server, the CREATE is tried on every
        ' start and fails harmlessly once the table exists.
        If norrerio5Conn.server = serverTyp.ACCESS Then
            If Not dtPersDyn.Columns.Contains("ArStgWertArt") Then
                sqlStr = "ALTER TABLE PersDYN ADD ArStg single,ArStgJN bit, ArStgWertArt varchar(3)"
                norrerio5Conn.CallSQL(sqlStr, True, False)
            End If

            If Not dtPersDyn.Columns.Contains("IrStgWertArt") Then
                sqlStr = "ALTER TABLE PersDYN ADD IrStg single,IrStgJN bit, IrStgWertArt varchar(3)"
                norrerio5Conn.CallSQL(sqlStr, True, False)
            Else
                Return
            End If
            sqlStr = "CREATE TABLE PersjubAllgemein ([id] counter primary key NOT NULL,[Jahr] smallint NULL,[Betrag] single NULL" _
                        & ",[Zins] single NULL )"
            norrerio5Conn.CallSQL(sqlStr, True, False)
        Else
            ' SQL Server uses real for the value columns where Access uses single, and identity
            ' for the key where Access uses counter.
            sqlStr = "CREATE TABLE [dbo].[PersjubAllgemein]([id] [bigint] IDENTITY(1,1) NOT NULL,[Jahr] [tinyint] NULL,[Betrag] [real] NULL" _
                       & ",[Zins] [real] NULL,CONSTRAINT [PK_PersjubAllgemein] PRIMARY KEY CLUSTERED   " _
                       & " (        [id] Asc   )) ON [PRIMARY]"

            norrerio5Conn.CallSQL(sqlStr, True, False)

            If Not dtPersDyn.Columns.Contains("ArStgWertArt") Then
                sqlStr = "ALTER TABLE PersDYN ADD ArStg real,ArStgJN bit, ArStgWertArt varchar(3)"
                norrerio5Conn.CallSQL(sqlStr, True, False)
            End If
            If Not dtPersDyn.Columns.Contains("IrStgWertArt") Then
                sqlStr = "ALTER TABLE PersDYN ADD IrStg real,IrStgJN bit, IrStgWertArt varchar(3)"
                norrerio5Conn.CallSQL(sqlStr, True, False)
            End If
        End If
    End Sub
    Friend Sub convertDBto126(ByVal norrerio5Conn As clsConn, ByVal dtpersDyn As DataTable)
        'In AccessDB sind mehrere 'MemoFelder' nicht zulässig möglich
        On Error Resume Next

        ' IrStgStartDatum is the marker for both groups of six columns. Amounts are single in
        ' Access and smallmoney on SQL Server.
        If Not dtpersDyn.Columns.Contains("IrStgStartDatum") Then

            Dim sqlStr As String
            If norrerio5Conn.server = serverTyp.ACCESS Then
                sqlStr = "ALTER TABLE PersDYN ADD ArStgAnwDynArt varchar(30),ArStgAnwDynBetrag single, " _
                & "ArStgBegrArt varchar(30),ArStgBegrWert single,ArStgWartezeit smallint, ArStgStartDatum smalldatetime"
                norrerio5Conn.CallSQL(sqlStr, True, False)
                sqlStr = "ALTER TABLE PersDYN ADD IrStgAnwDynArt varchar(30),IrStgAnwDynBetrag single, " _
                    & "IrStgBegrArt varchar(30),IrStgBegrWert single,IrStgWartezeit smallint, IrStgStartDatum smalldatetime"
                norrerio5Conn.CallSQL(sqlStr, True, False)
            Else
                sqlStr = "ALTER TABLE PersDYN ADD ArStgAnwDynArt varchar(30),ArStgAnwDynBetrag smallmoney, " _
                           & "ArStgBegrArt varchar(30),ArStgBegrWert smallmoney,ArStgWartezeit smallint, ArStgStartDatum smalldatetime"
                norrerio5Conn.CallSQL(sqlStr, True, False)
                sqlStr = "ALTER TABLE PersDYN ADD IrStgAnwDynArt varchar(30),IrStgAnwDynBetrag smallmoney, " _
                    & "IrStgBegrArt varchar(30),IrStgBegrWert smallmoney,IrStgWartezeit smallint, IrStgStartDatum smalldatetime"
                norrerio5Conn.CallSQL(sqlStr, True, False)
            End If
        End If
    End Sub


    Friend Sub convertDBto127(ByVal norrerio5Conn As clsConn, ByVal dtPersErg2 As DataTable)
        'In AccessDB sind mehrere 'MemoFelder' nicht zulässig möglich
        On Error Resume Next
        Dim sqlStr As String
        ' The ergPrognoseVorStichtag flag is added only when the PersErg2 layout loaded at the
        ' start lacks it.
        If Not dtPersErg2.Columns.Contains("ergPrognoseVorStichtag") Then
            sqlStr = "Alter table PersErg2 ADD ergPrognoseVorStichtag bit"
            norrerio5Conn.CallSQL(sqlStr, True, False)
        End If
    End Sub
    Friend Sub convertDBto128(ByVal norrerio5Conn As clsConn, ByVal dtPersTw As DataTable)
        'In AccessDB sind mehrere 'MemoFelder' nicht zulässig möglich
        On Error Resume Next
        Dim sqlStr As String
        If norrerio5Conn.server = serverTyp.ACCESS Then


            ' In Access, Rechenzins is added on its own. The existing besfaktor column is the
            ' marker for dropping it and creating zinsVektor with a unique index on jahr. Once
            ' besfaktor is gone, later runs return before the CREATE.
            If Not dtPersTw.Columns.Contains("Rechenzins") Then

                norrerio5Conn.CallSQL("ALTER TABLE persTW ADD Rechenzins single", True, False)
            End If
            If dtPersTw.Columns.Contains("besfaktor") Then
                norrerio5Conn.CallSQL("alter table perstw drop Column besfaktor", True, False)
            Else
                Return
            End If
            norrerio5Conn.CallSQL("CREATE table zinsVektor (id counter primary key not null,jahr smallint not null, wert single)", True, True)
            sqlStr = "CREATE UNIQUE INDEX [IX_zinsVektor] ON zinsVektor([jahr] Asc)WITH DISALLOW NULL"
            norrerio5Conn.CallSQL(sqlStr, True, False)
        Else
            ' On SQL Server, the table and key statements are tried on every start, and Resume
            ' Next skips whichever fails.
            sqlStr = "CREATE TABLE [dbo].[zinsvektor](" _
                          & "[id] [bigint] IDENTITY(1,1) NOT NULL,[jahr] [smallint] NOT NULL,[wert] [float] NULL,CONSTRAINT [PK_Zinsvektor] PRIMARY KEY NONCLUSTERED " _
                            & "(   [id] Asc) " _
                            & ") ON [PRIMARY]"
            norrerio5Conn.CallSQL(sqlStr, True, False)
            sqlStr = "ALTER TABLE [dbo].[zinsvektor] ADD CONSTRAINT [PK_Zinsvektor] PRIMARY KEY NONCLUSTERED " _
                        & " ( [id] Asc" _
                        & ")"
            norrerio5Conn.CallSQL(sqlStr, True, False)

            If Not dtPersTw.Columns.Contains("Rechenzins") Then
                norrerio5Conn.CallSQL("ALTER TABLE persTW add Rechenzins real", True, False)
            End If
        End If
    End Sub
    Friend Sub convertDBto129(ByVal norrerio5Conn As clsConn, ByVal dtPerson As DataTable)
        'In AccessDB sind mehrere 'MemoFelder' nicht zulässig möglich
        On Error Resume Next
        Dim sqlStr As String
        ' The altersgeld flag on Person is added only when the Person layout loaded at the start
        ' lacks it.
        If Not dtPerson.Columns.Contains("altersgeld") Then
            sqlStr = "ALTER TABLE Person ADD altersgeld bit"
            norrerio5Conn.CallSQL(sqlStr, True, False)
        End If
    End Sub

    Friend Sub convertDBto130(ByVal norrerio5Conn As clsConn, ByVal dtPersErg2 As DataTable, ByVal dtPersTw As DataTable)
        'In AccessDB sind mehrere 'MemoFelder' nicht zulässig möglich
        Try

            ' Uses Try instead of Resume Next. The first failing ALTER stops the rest until the
            ' next start, where the column checks let the missing columns be added.
            Dim sqlStr As String
            If Not dtPersErg2.Columns.Contains("ErgZins2") Then
                sqlStr = "ALTER TABLE persErg2 ADD ErgZins2 varchar(5)"
                norrerio5Conn.CallSQL(sqlStr, True, False)
            End If
            If Not dtPersTw.Columns.Contains("twg2") Then
                sqlStr = "ALTER TABLE perstw ADD twg2 integer"
                norrerio5Conn.CallSQL(sqlStr, True, False)
            End If
            If Not dtPersTw.Columns.Contains("bwg2") Then
                sqlStr = "ALTER TABLE perstw ADD bwg2 integer"
                norrerio5Conn.CallSQL(sqlStr, True, False)
            End If
            If Not dtPersErg2.Columns.Contains("twg2") Then
                sqlStr = "ALTER TABLE perserg2 ADD twg2 integer"
                norrerio5Conn.CallSQL(sqlStr, True, False)
            End If
            If Not dtPersErg2.Columns.Contains("bwg2") Then
                sqlStr = "ALTER TABLE perserg2 ADD bwg2 integer"
                norrerio5Conn.CallSQL(sqlStr, True, False)
            End If
            '130 geht zusammen mit 110 nach Debug ev zu zurück , siehe Version 650
        Catch ex As Exception

        End Try
    End Sub

    Friend Sub convertDBto131(ByVal norrerio5Conn As clsConn, ByVal dtPersErg2 As DataTable)
        'In AccessDB sind mehrere 'MemoFelder' nicht zulässig möglich
        On Error Resume Next
        Dim sqlStr As String
        ' beihilfe on prognose is added only in the same run as ergPrognoseTextBeih.
        If Not dtPersErg2.Columns.Contains("beihPrognose") Then
            sqlStr = "ALTER TABLE perserg2 ADD beihPrognose bit"
            norrerio5Conn.CallSQL(sqlStr, True, False)
        End If
        If Not dtPersErg2.Columns.Contains("ergPrognoseTextBeih") Then
            sqlStr = "ALTER TABLE perserg2 ADD ergPrognoseTextBeih varchar(250)"
            norrerio5Conn.CallSQL(sqlStr, True, False)
            norrerio5Conn.CallSQL("alter table prognose add beihilfe bit", True, False)

        End If
    End Sub

    ''' <summary>
    ''' Builds a statement such as CREATE UNIQUE INDEX [IX_PersErg] ON PersErg([PersId] Asc)WITH
    ''' DISALLOW NULL. Both helpers use the name IX_ plus the table name, so a table gets at most
    ''' one of the two kinds.
    ''' </summary>
    Private Sub createUniqueIndex(ByVal tableName As String)
        'zur Erklärung: es sollte für den Ändefall und den Fehler bei der Installationsbeschleunigung (nicht korrekter IIni-Datei) vorhanden sein
        On Error Resume Next
        Dim sqlstr As String
        sqlstr = "CREATE UNIQUE  INDEX [IX_" & tableName & "] ON " & tableName _
        & "([PersId] Asc)WITH DISALLOW NULL"
        norrerio5Conn.CallSQL(sqlstr, True, False)
    End Sub
    ''' <summary>
    ''' Same as createUniqueIndex without UNIQUE, so several rows may share one PersId. Errors, such
    ''' as an index that already exists, are skipped.
    ''' </summary>
    Private Sub createIndex(ByVal tableName As String)
        'zur Erklärung: es sollte für den Ändefall und den Fehler bei der Installationsbeschleunigung (nicht korrekter IIni-Datei) vorhanden sein
        On Error Resume Next
        Dim sqlstr As String
        sqlstr = "CREATE INDEX [IX_" & tableName & "] ON " & tableName _
        & "([PersId] Asc)WITH DISALLOW NULL"
        norrerio5Conn.CallSQL(sqlstr, True, False)
    End Sub

    Friend Sub convertDBtoTORLALIN()
        'nur bei Bedarf aufrufen, 
        'dataTab isMatching
        'dataTab isEntgelt
        'Person gehalt

        On Error Resume Next
        ' Cleared first, so that only a failure of the query below is read as a missing table.
        Err.Clear()
        Dim multids As New clsMultiDS("Select * from bausteineTORLALIN where 1=2", "bausteineTORLALIN", norrerio5Conn, False, Nothing, False)

        If Err.Number <> 0 Then
            ' After creating the table, it is queried again so the column checks below have a
            ' layout to work on.
            norrerio5Conn.CallSQL("Create Table bausteineTORLALIN (id counter primary key not null,persid long, datum varchar(10),baustein single,isMon bit)", True, False)
            multids = New clsMultiDS("select * from bausteineTORLALIN", "bausteineTORLALIN", norrerio5Conn, False, Nothing, False)
        End If
        Dim bausteineTORLALIN As DataTable = multids.DataTable("bausteineTORLALIN")

        ' isMatching is the marker for both flags. isPlanung is checked separately, because step
        ' 91 may already have added it.
        If Not bausteineTORLALIN.Columns.Contains("isMatching") Then
            norrerio5Conn.CallSQL("alter table bausteineTORLALIN add isMatching bit", True, False)
            norrerio5Conn.CallSQL("alter table bausteineTORLALIN add isEntgelt bit", True, False)
        End If
        If Not bausteineTORLALIN.Columns.Contains("isPlanung") Then
            norrerio5Conn.CallSQL("alter table bausteineTORLALIN add isPlanung bit", True, False)
        End If


        Dim persTab As DataTable
        multids.Add("select * from person where 1=2", "Person", False, Nothing, False)
        persTab = multids.DataTable("Person")
        ' The gehalt column on Person is added in the same TORLALIN-only pass.
        If Not persTab.Columns.Contains("gehalt") Then
            norrerio5Conn.CallSQL("alter table Person add gehalt single", True, False)
        End If
    End Sub

    ''' <summary>
    ''' Adds any of the eight forecast-related PersErg columns that are missing from the row's
    ''' table. The DataTable passed in is not reloaded, so the caller must query again to see the
    ''' new columns.
    ''' </summary>
    Friend Sub repairERGPrognose(ByVal dr As DataRow)
        Dim dt As DataTable
        dt = dr.Table
        On Error Resume Next
        If Not dt.Columns.Contains("ErgBundesland") Then
            norrerio5Conn.CallSQL("ALTER table PersErg ADD COLUMN ErgBundesland nvarchar(50)", True, True)
        End If
        If Not dt.Columns.Contains("mitPrognose") Then
            norrerio5Conn.CallSQL("alter table perserg add Column mitprognose bit", True, False)
        End If
        If Not dt.Columns.Contains("ATZPrognose") Then
            norrerio5Conn.CallSQL("Alter Table persErg add column ATZPrognose bit", True, False)
        End If
        If Not dt.Columns.Contains("JubiPrognose") Then
            norrerio5Conn.CallSQL("Alter Table persErg add column JubiPrognose bit", True, False)
        End If

        If Not dt.Columns.Contains("mitPrognoseAbFJ") Then
            norrerio5Conn.CallSQL("alter table perserg add mitPrognoseAbFJ smalldatetime", True, False)
        End If
        If Not dt.Columns.Contains("ATZPrognoseAbFJ") Then
            norrerio5Conn.CallSQL("alter table perserg add ATZPrognoseAbFJ smalldatetime", True, False)
        End If
        If Not dt.Columns.Contains("JubiPrognoseAbFJ") Then
            norrerio5Conn.CallSQL("alter table perserg add JubiPrognoseAbFJ smalldatetime", True, False)
        End If
        If Not dt.Columns.Contains("ATZAbfindungInRente") Then
            norrerio5Conn.CallSQL("alter table perserg add ATZAbfindungInRente bit", True, False)
        End If
    End Sub

    Friend Sub checkAktualitaet()
        Err.Clear()
        Dim dt As DataTable
        Dim multids As clsMultiDS
        ' In July or later, looks for a Rentenwert row dated today in yyyyMMdd form; an empty
        ' result shows no message. All three lookups use norrerio5SystemConn, not the application
        ' connection.
        If Now.Month > 6 Then
            multids = New clsMultiDS("Select * from Rentenwert where stichtag=" & Format(Now, "yyyyMMdd"), "Rentenwert", norrerio5SystemConn, False, Nothing, True)
            dt = multids.DataTable("Rentenwert")
            If dt.Rows.Count = 0 Then
            End If
        End If
        ' Shows an information message when the average earnings value for the current year is
        ' missing.
        multids = New clsMultiDS("Select * from Durchschnittsentgelt where Jahr=" & Now.Year, "Durchschnittsentgelt", norrerio5SystemConn, False, Nothing, True)
        dt = multids.DataTable("Durchschnittsentgelt")
        If dt.Rows.Count = 0 Then
            MsgBox("Durchschnittsentgelt für " & Now.Year & " fehlt", MsgBoxStyle.Information)
        End If

        ' Shows an information message when the contribution ceiling for the current year is
        ' missing.
        multids = New clsMultiDS("Select * from Bemessungsgrenze where Jahr=" & Now.Year, "Bemessungsgrenze", norrerio5SystemConn, False, Nothing, True)
        dt = multids.DataTable("Bemessungsgrenze")
        If dt.Rows.Count = 0 Then
            MsgBox("Bemessungsgrenze für " & Now.Year & " fehlt", MsgBoxStyle.Information)
        End If
    End Sub
End Module
