Imports System.Drawing
Imports System.Globalization
Imports ElteTor

''' <summary>
''' The constructor opens a new window per test on a previous-year stock with factor 1 and a current
''' stock with factor 2, so every current value is twice the previous one; Dispose closes the
''' window, which saves the view and releases the connection.
''' </summary>
Public Class VerteilungTests
    Implements IDisposable

    Private ReadOnly verzeichnis As String = testVerzeichnis()
    Private ReadOnly fenster As frmBestand

    Public Sub New()
        fenster = startFenster(neueDatenbank(Path.Combine(verzeichnis, "norrerio5.mdb")))
        fenster.txtBestand1.Text = bestand(Path.Combine(verzeichnis, "vj.mdb"), 1)
        fenster.txtBestand2.Text = bestand(Path.Combine(verzeichnis, "akt.mdb"), 2)
        fenster.txtProduktSchluessel.Text = Path.Combine(verzeichnis, "schluessel.csv")
        ' The key file assigns Meier 50/50 to products A and B, Huber fully to A and Schulz fully
        ' to B; Schulz shares persnr 4711 with Meier but belongs to mandant 34.
        File.WriteAllLines(fenster.txtProduktSchluessel.Text, {
            "Persnr;Name;Vorname;Gebdat;Mandant;Produktnummer;Produkt;Prozent",
            "4711;Meier;Max;1960-05-01;12;1;Produkt A;50",
            "4711;Meier;Max;1960-05-01;12;2;Produkt B;50",
            "4712;Huber;Eva;1965-03-02;12;1;Produkt A;100",
            "4711;Schulz;Udo;1970-07-03;34;2;Produkt B;100"})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        fenster.Close()
    End Sub

    'je Zeile: Bezeichnung|Prozent|Vorjahr|Aktuell|Differenz
    Private Function ergebnis() As String()
        ' Doubles are rounded to two places in invariant culture, and other values are
        ' concatenated with an empty string, so an empty cell becomes "".
        Return fenster.grdErgebnis.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join("|",
            r.Cells.Cast(Of DataGridViewCell).Select(Function(c) If(TypeOf c.Value Is Double, Math.Round(CDbl(c.Value), 2).ToString(CultureInfo.InvariantCulture), c.Value & "")))).ToArray()
    End Function

    <Fact>
    Public Sub Nach_Produkt_Teilwert_fehlende_Person_zaehlt_0()
        abfrage(fenster.txtBestand1.Text, "DELETE FROM PersErg WHERE persid = 3")
        fenster.rbProdukt.Checked = True
        fenster.btnBerechnen.PerformClick()
        ' Meier has Teilwert Vorsorge 1000 and 2000, so his 50% share is 500 and 1000; product A
        ' sums 500+2000=2500 and 1000+4000=5000; product B gets 500 and 0 for the removed Schulz,
        ' then 1000+6000=7000, a difference of 6500.
        Assert.Equal({"Produkt A||2500|5000|2500", "4711  Meier, Max|50|500|1000|500", "4712  Huber, Eva|100|2000|4000|2000",
                      "Produkt B||500|7000|6500", "4711  Meier, Max|50|500|1000|500", "4711  Schulz, Udo|100|0|6000|6000"}, ergebnis())
    End Sub

    <Fact>
    Public Sub Nach_Person_Barwert_Beihilfe_Gruppen_gefaerbt()
        ' The group colour is set only for this calculation and reset straight after, so the
        ' persistent setting does not leak into other tests.
        ElteTor.My.MySettings.Default.FarbeGruppe = Color.Yellow
        fenster.rbPerson.Checked = True
        fenster.chkBarwert.Checked = True
        fenster.cboArt.SelectedItem = beihilfeText
        fenster.btnBerechnen.PerformClick()
        ElteTor.My.MySettings.Default.FarbeGruppe = Color.Empty
        ' Barwert Beihilfe is Teilwert ×1.1/10, so Meier's 1000 becomes 110 and 220, split 55/110
        ' per product; Huber's and Schulz's values are 220/440 and 330/660.
        Assert.Equal({"4711  Meier, Max||110|220|110", "Produkt A|50|55|110|55", "Produkt B|50|55|110|55", "4712  Huber, Eva||220|440|220",
                      "Produkt A|100|220|440|220", "4711  Schulz, Udo||330|660|330", "Produkt B|100|330|660|330"}, ergebnis())
        ' Only the person group row takes the group colour; its product rows keep the default
        ' background.
        Assert.Equal({Color.Yellow, Color.Empty}, {fenster.grdErgebnis.Rows(0).DefaultCellStyle.BackColor, fenster.grdErgebnis.Rows(1).DefaultCellStyle.BackColor})
    End Sub

    <Fact>
    Public Sub Lesefehler_wird_gemeldet_und_Ergebnis_bleibt()
        fenster.btnBerechnen.PerformClick()
        Dim vorher As String() = ergebnis()
        fenster.txtBestand1.Text = Path.Combine(verzeichnis, "fehlt.mdb")
        ' The missing previous-year file must produce exactly one message, and the grid from the
        ' earlier calculation must stay unchanged.
        Assert.Single(meldungen(Sub() fenster.btnBerechnen.PerformClick()))
        Assert.Equal(vorher, ergebnis())
        Assert.NotEmpty(vorher)
    End Sub
End Class
