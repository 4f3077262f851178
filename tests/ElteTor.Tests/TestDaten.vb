Imports System.Globalization
Imports System.Reflection
Imports ElteTor
Imports Microsoft.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Dateien und Hilfen der Tests: Datenbanken aus stubs/*.sql, Bestände, Meldungsfenster.
''' </summary>
Friend Module TestDaten
    Friend Function testVerzeichnis() As String
        Dim verzeichnis As String = Path.Combine(Path.GetTempPath(), "ElteTorTests", Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(verzeichnis)
        Return verzeichnis
    End Function

    ''' <summary>
    ''' Legt eine Datenbank aus stubs/norrerio5.sql (hprhn.sql für hprhn.mdb) an und führt sql aus.
    ''' </summary>
    Friend Function neueDatenbank(ByVal pfad As String, Optional ByVal sql As String = "") As String
        Directory.CreateDirectory(Path.GetDirectoryName(pfad))
        File.Delete(pfad)
        Dim schema As String = If(Path.GetFileName(pfad) = "hprhn.mdb", "hprhn.sql", "norrerio5.sql")
        abfrage(pfad, File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, schema)) & sql)
        Return pfad
    End Function

    ''' <summary>
    ''' Zwei Mandanten (12, 34), drei Personen: 12/4711, 12/4712, 34/4711 mit den Teilwerten
    ''' Vorsorge 1000, 2000, 3000 mal faktor (Barwert +10 %, Beihilfe ein Zehntel davon).
    ''' </summary>
    Friend Function bestand(ByVal pfad As String, ByVal faktor As Double) As String
        Dim sql As String = "INSERT INTO Mandant (id, Mitglied) VALUES (1, '12'), (2, '34');" &
            "INSERT INTO Person (id, mid, persnr, name) VALUES (1, 1, '4711', 'Meier'), (2, 1, '4712', 'Huber'), (3, 2, '4711', 'Schulz');"
        For persid As Integer = 1 To 3
            Dim tw As Double = persid * 1000 * faktor
            sql &= String.Format(CultureInfo.InvariantCulture, "INSERT INTO PersErg (persid, ErgTeilwertVorsorge, ErgBarwertVorsorge, ErgTeilwertBeihilfe, ErgBarwertBeihilfe) VALUES ({0}, {1}, {2}, {3}, {4});",
                                 persid, tw, tw * 1.1, tw / 10, tw * 1.1 / 10)
        Next
        Return neueDatenbank(pfad, sql)
    End Function

    Friend Function abfrage(ByVal pfad As String, ByVal sql As String) As Object
        Using conn As New SqliteConnection("Data Source=" & pfad & ";Pooling=False")
            conn.Open()
            Using cmd As SqliteCommand = conn.CreateCommand()
                cmd.CommandText = sql
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Legt hprhn.mdb im Daten-Verzeichnis von getProgramData an, nimmt mdb als zuletzt benutzte
    ''' Datenbank und zeigt das Hauptfenster.
    ''' </summary>
    Friend Function startFenster(ByVal mdb As String) As frmBestand
        neueDatenbank(Path.Combine(getProgramData().Replace("\", "/"), "Daten", "hprhn.mdb"))
        ElteTor.My.MySettings.Default.SettingsUpgraded = "True"
        ElteTor.My.MySettings.Default.LetzteDatenbank = mdb
        Dim fenster As New frmBestand
        fenster.Show()
        Return fenster
    End Function

    ''' <summary>
    ''' Führt aktion aus, beantwortet jedes Meldungsfenster darin mit antwort und liefert ihre Texte.
    ''' </summary>
    Friend Function meldungen(ByVal aktion As Action, Optional ByVal antwort As DialogResult = DialogResult.OK) As List(Of String)
        Dim texte As New List(Of String)
        Using uhr As New Timer With {.Interval = 50}
            AddHandler uhr.Tick, Sub()
                                     For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                         If f.GetType.Name = "MessageBoxForm" AndAlso f.Visible Then
                                             texte.Add(CStr(f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                                             f.DialogResult = antwort
                                         End If
                                     Next
                                 End Sub
            uhr.Start()
            aktion()
        End Using
        Return texte
    End Function
End Module
