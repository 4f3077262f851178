Imports ElteTor

''' <summary>
''' Each test gets a new instance from xUnit, so both fields give it its own temporary directory and
''' a new norrerio5.mdb; test parallelization is switched off for the assembly, which keeps tests
''' from clashing over shared globals such as DATA_MDB and My.Settings.
''' </summary>
Public Class StartTests
    Private ReadOnly verzeichnis As String = testVerzeichnis()
    Private ReadOnly mdb As String = neueDatenbank(Path.Combine(verzeichnis, "norrerio5.mdb"))

    <Fact>
    Public Sub Ohne_gueltige_Lizenz_kein_Start()
        ' The empty string and an arbitrary 21-character string are both expected to give
        ' licenceState.ungültig.
        Assert.Equal(licenceState.ungültig, checkLicence(""))
        Assert.Equal(licenceState.ungültig, checkLicence("abcdefghijklmnopqrstu"))
    End Sub

    <Fact>
    Public Sub Lizenz_wird_unter_licenceString_gemerkt()
        ' Spaces around the value are expected to be trimmed before it is stored in licenceString.
        readLicenceProperties(" abc ")
        Assert.Equal("abc", licenceString)
    End Sub

    <Fact>
    Public Sub Datenbankpfad_aus_dem_Aufruf()
        ' setDatabasesPath is expected to write the status strip of globFrmBestand, so that form
        ' has to exist first.
        globFrmBestand = New frmBestand
        ' The path arrives wrapped in double quotes; the test expects the quotes stripped,
        ' DATA_LIB set to the containing directory, and the remembered setting and the status
        ' strip both updated.
        setDatabasesPath("""" & mdb & """")
        Assert.Equal({mdb, verzeichnis, mdb, mdb}, {DATA_MDB, DATA_LIB, ElteTor.My.MySettings.Default.LetzteDatenbank, globFrmBestand.StatusStripDatenbank.Text})
        ' The ANWDB= form names a directory, so norrerio5.mdb is expected to be appended to it;
        ' the trailing slash of APPATH is expected to be dropped in CRX_LIB.
        setDatabasesPath("ANWDB=" & verzeichnis & "  APPATH=/opt/prog/")
        Assert.Equal({verzeichnis & "\norrerio5.mdb", "/opt/prog"}, {DATA_MDB, CRX_LIB})
        Assert.True(File.Exists(DATA_MDB))
        Assert.Equal(getProgramData() & "\Daten\hprhn.mdb", DATA_MDB_RTN)
        ' With Release set to 40 the database is expected to be rejected with exactly one message
        ' naming NORRERIO-4.
        Dim alt As String = neueDatenbank(Path.Combine(verzeichnis, "alt.mdb"), "UPDATE Syspar SET Wert = '40'")
        Assert.Contains("NORRERIO-4", meldungen(Sub() setDatabasesPath(alt)).Single())
        ' After the rejection DATA_LIB falls back to the program data Daten directory, while
        ' DATA_MDB and LetzteDatenbank keep the previously accepted mdb.
        Assert.Equal({getProgramData() & "\Daten", mdb, mdb}, {DATA_LIB, DATA_MDB, ElteTor.My.MySettings.Default.LetzteDatenbank})
    End Sub

    <Fact>
    Public Sub Datenbank_erkennen()
        Dim alt As String = neueDatenbank(Path.Combine(verzeichnis, "alt.mdb"), "UPDATE Syspar SET Wert = '49'")
        Dim text As String = Path.Combine(verzeichnis, "text.mdb")
        File.WriteAllText(text, "keine Datenbank")
        ' Expected codes are 0 for a current database, 1 for release 49 and 2 for a file that is
        ' not a database at all.
        Assert.Equal({0, 1, 2}, {isNORRERIO5ValidDB(mdb)("ret"), isNORRERIO5ValidDB(alt)("ret"), isNORRERIO5ValidDB(text)("ret")})
        Assert.NotEmpty(isNORRERIO5ValidDB(text)("message"))
    End Sub

    <Fact>
    Public Sub Alte_Datenbank_wird_beim_Start_aktualisiert_und_beim_Schliessen_die_Ansicht_gespeichert()
        ' Release 50 plus two Benutzer rows dated today and yesterday set up the update run.
        abfrage(mdb, "UPDATE Syspar SET Wert = '50'; INSERT INTO Benutzer (Datum) VALUES ('" & Format(Today, "yyyy-MM-dd") & "'), ('" & Format(Today.AddDays(-1), "yyyy-MM-dd") & "')")
        DATA_MDB = Path.Combine(verzeichnis, "fehlt.mdb")
        ' DATA_MDB points to a missing file, so exactly one message about the application database
        ' is expected and the release must stay at 50.
        Assert.Contains("Anwendungsdatenbank", meldungen(Sub() checkDatabases(getJetConn(mdb), Nothing, -1)).Single())
        Assert.Equal("50", abfrage(mdb, "SELECT Wert FROM Syspar WHERE Code = 'Release'"))
        Dim fenster As frmBestand = startFenster(mdb)
        Assert.Equal(mdb, fenster.StatusStripDatenbank.Text)
        Assert.Equal("131", abfrage(mdb, "SELECT Wert FROM Syspar WHERE Code = 'Release'"))
        ' Each of the three counts is 0 or 1, so 3 means both new columns and the PersJub table
        ' exist.
        Assert.Equal(3L, abfrage(mdb, "SELECT (SELECT count(*) FROM pragma_table_info('Person') WHERE name = 'ATZBerArt') + (SELECT count(*) FROM pragma_table_info('PersErg2') WHERE name = 'beihPrognose') + (SELECT count(*) FROM sqlite_master WHERE name = 'PersJub')"))
        ' Of the two Benutzer rows, exactly one is expected to remain after the start.
        Assert.Equal(1L, abfrage(mdb, "SELECT count(*) FROM Benutzer"))
        fenster.Close()
        ' Closing is expected to write the grid view into Syspar and to release norrerio5Conn.
        Assert.Equal("Bezeichnung,280,True", abfrage(mdb, "SELECT Wert FROM Syspar WHERE Code = 'grdErg0'"))
        Assert.Null(norrerio5Conn)
    End Sub

    <Fact>
    Public Sub Ohne_hprhn_Meldung_und_kein_Fenster()
        Dim fenster As frmBestand = startFenster(mdb)
        fenster.Close()
        File.Delete(Path.Combine(getProgramData().Replace("\", "/"), "Daten", "hprhn.mdb"))
        fenster = New frmBestand
        ' Without hprhn.mdb, Show is expected to give one message, leave the window hidden and
        ' open no connection.
        Assert.Contains("hprhn.mdb nicht vorhanden", meldungen(Sub() fenster.Show()).Single())
        Assert.False(fenster.Visible)
        Assert.Null(norrerio5Conn)
    End Sub

    <Fact>
    Public Sub Einstellungen_bleiben_zwischen_Laeufen()
        Dim fenster As frmBestand = startFenster(mdb)
        fenster.txtBestand1.Text = "vorjahr.mdb"
        fenster.chkBarwert.Checked = True
        fenster.rbPerson.Checked = True
        fenster.Width = 700
        fenster.Close()
        fenster = startFenster(mdb)
        Assert.Equal({"vorjahr.mdb", "True", "True", "700"}, {fenster.txtBestand1.Text, fenster.chkBarwert.Checked.ToString, fenster.rbPerson.Checked.ToString, fenster.Width.ToString})
        ' Both options are flipped back before closing, because saved settings carry over into
        ' windows that later tests open.
        fenster.chkBarwert.Checked = False
        fenster.rbProdukt.Checked = True
        fenster.Close()
    End Sub
End Class
