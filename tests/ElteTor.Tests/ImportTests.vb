Imports ElteTor

Public Class ImportTests
    Private ReadOnly verzeichnis As String = testVerzeichnis()

    Public Sub New()
        ' The import routines find a form in globFrmBestand, just as after frmBestand_Load.
        globFrmBestand = New frmBestand
    End Sub

    Private Function csvSchluessel(ByVal ParamArray zeilen() As String) As String
        Dim pfad As String = Path.Combine(verzeichnis, "schluessel.csv")
        ' Written in the system's default code page, the encoding the CSV reader is expected to
        ' handle.
        File.WriteAllLines(pfad, zeilen, System.Text.Encoding.Default)
        Return pfad
    End Function

    <Fact>
    Public Sub readVJ_liest_Vorsorge_und_Beihilfe_mit_Ident()
        Dim ds As New dsProduktaufteilung
        ' The first holding is read as non-Beihilfe into "personvj" and the second as Beihilfe
        ' into "person". The test then checks tw and bw of one person in each.
        readVJ(ds, bestand(Path.Combine(verzeichnis, "vj.mdb"), 1), "personvj", False)
        readVJ(ds, bestand(Path.Combine(verzeichnis, "akt.mdb"), 2), "person", True)
        Dim vj As DataRow = ds.Tables("personvj").Select("ident='124712'").Single()
        Assert.Equal({2000.0, 2200.0}, {CDbl(vj("tw")), CDbl(vj("bw"))})
        Dim akt As DataRow = ds.Tables("person").Select("ident='344711'").Single()
        Assert.Equal({600.0, 660.0}, {Math.Round(CDbl(akt("tw")), 6), Math.Round(CDbl(akt("bw")), 6)})
        Assert.Equal(3, ds.Tables("person").Rows.Count)
    End Sub

    <Theory>
    <InlineData("schluessel.xlsx")>
    <InlineData("schluessel.xls")>
    <InlineData("schluessel.xlsb")>
    Public Sub Excel_Schluessel_aus_Tabelle1(ByVal datei As String)
        ' Runs once per Excel format. Each file must produce the same columns as a new
        ' dsProduktaufteilung, with four rows whose fourth row is checked field by field.
        Dim ds As dsProduktaufteilung = doReadProduktSchluessel(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Daten", datei))
        Dim dt As DataTable = ds.Tables("Produktverteilung")
        Assert.Equal(New dsProduktaufteilung().Tables(0).Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName),
                     dt.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        Assert.Equal(4, dt.Rows.Count)
        Assert.Equal({"4711", "Schulz", "Produkt B", "100", "344711"},
                     {dt.Rows(3)("Persnr") & "", dt.Rows(3)("Name") & "", dt.Rows(3)("Produkt") & "", dt.Rows(3)("prozent") & "", dt.Rows(3)("ident") & ""})
    End Sub

    <Fact>
    Public Sub Excel_Lesefehler_wird_gemeldet()
        Dim ds As New dsProduktaufteilung
        ' meldungen collects the messages shown while the action runs. A five-column workbook must
        ' give exactly one message and leave ds as Nothing.
        Assert.Single(meldungen(Sub() ds = doReadProduktSchluessel(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Daten", "fuenf_spalten.xlsx"))))
        Assert.Null(ds)
    End Sub

    <Fact>
    Public Sub CSV_Kopf_ueberspringen_Felder_9_10_und_Datum()
        ' The header and the line without separators are skipped. An unreadable date becomes
        ' DBNull. Where field 7 is blank, the product comes from field 10 and the percentage from
        ' field 8, or from field 11 when field 8 is blank too.
        Dim ds As dsProduktaufteilung = doReadProduktSchluessel(csvSchluessel(
            "Persnr;Name;Vorname;Gebdat;Mandant;Produktnummer;Produkt;Prozent",
            "Hinweis ohne Trenner",
            "4711;Meier;Max;1960-05-01;12;1;Produkt A;50",
            "4711;Meier;Max;unbekannt;12;2; ; ;x;Produkt B;50",
            "4712;Huber;Eva;1965-03-02;12;1; ;100;x;Produkt A"))
        Dim dt As DataTable = ds.Tables("Produktverteilung")
        Assert.Equal(3, dt.Rows.Count)
        Assert.Equal({"Produkt A", "100"}, {dt.Rows(2)("Produkt"), dt.Rows(2)("prozent") & ""})
        Assert.Equal(#5/1/1960#, dt.Rows(0)("Gebdat"))
        Assert.Equal(DBNull.Value, dt.Rows(1)("Gebdat"))
        ' The name is built as Persnr, two spaces, then "Name, Vorname". The ident 124711 is
        ' Mandant 12 followed by Persnr 4711.
        Assert.Equal({"Produkt B", "50", "4711  Meier, Max", "124711"},
                     {dt.Rows(1)("Produkt"), dt.Rows(1)("prozent") & "", dt.Rows(1)("name"), dt.Rows(1)("ident")})
    End Sub

    <Fact>
    Public Sub Summe_ungleich_100_OK_weiter_Abbrechen_bricht_ab()
        ' Each person sums to less than 100 (80 and 90). By default each produces a message and a
        ' key is still returned; with Cancel, the first message stops the import with Nothing.
        Dim pfad As String = csvSchluessel("4711;Meier;Max;01.05.1960;12;1;Produkt A;80", "4712;Huber;Eva;01.05.1960;12;1;Produkt A;90")
        Dim ds As dsProduktaufteilung = Nothing
        Dim texte As List(Of String) = meldungen(Sub() ds = doReadProduktSchluessel(pfad))
        Assert.Equal(2, texte.Count)
        Assert.Contains("Person 4711 im Mandant 12 ergibt 80%", texte(0))
        Assert.NotNull(ds)
        texte = meldungen(Sub() ds = doReadProduktSchluessel(pfad), DialogResult.Cancel)
        Assert.Equal(1, texte.Count)
        Assert.Null(ds)
    End Sub
End Class
