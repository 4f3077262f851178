Imports System.IO

''' <summary>
''' Main window. Browse-button paths and options are stored in My.Settings, and the databases are
''' opened on load. Berechnen reads the product key and two holdings from those settings, then fills
''' grdErgebnis with the distribution.
''' </summary>
Public Class frmBestand

    Private Sub frmBestand_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Stored in globFrmBestand first. ImportTests sets the same variable before it calls
        ' doReadProduktSchluessel and readVJ.
        globFrmBestand = Me
        'Einstellungen einer früheren Version einmal übernehmen
        If My.Settings.SettingsUpgraded <> "True" Then
            ' Upgrade copies the values of the earlier version over the current ones, so the flag
            ' is written only after it has run.
            My.Settings.Upgrade()
            My.Settings.SettingsUpgraded = "True"
        End If
        Text = productLongName & " " & getRelease()
        txtBestand1.Text = My.Settings.Bestand1
        txtBestand2.Text = My.Settings.Bestand2
        txtProduktSchluessel.Text = My.Settings.ProduktSchluessel
        ' Any stored value other than beihilfeText selects prText, so the combo box always shows
        ' one of its two entries.
        cboArt.SelectedItem = If(My.Settings.Beihilfe = beihilfeText, beihilfeText, prText)
        chkBarwert.Checked = My.Settings.useBW
        rbProdukt.Checked = My.Settings.VerteilungNachProdukt
        rbPerson.Checked = My.Settings.VerteilungNachPerson
        ' Saved bounds are used only when both width and height are positive; otherwise the
        ' designer size and position stay.
        If My.Settings.frmBestandWidth > 0 AndAlso My.Settings.frmBestandHeight > 0 Then
            Bounds = New Rectangle(My.Settings.frmBestandLeft, My.Settings.frmBestandTop, My.Settings.frmBestandWidth, My.Settings.frmBestandHeight)
        End If
        If Not My.Settings.FarbeHintergrund.IsEmpty Then grdErgebnis.BackgroundColor = My.Settings.FarbeHintergrund

        'Datenbanken öffnen und auf den aktuellen Stand bringen
        setDatabasesPath(Command())
        ' Each connection is created only when its file exists, so a missing file leaves the
        ' variable unset. checkDatabases then decides whether the program may go on.
        If File.Exists(DATA_MDB) Then norrerio5Conn = getJetConn(DATA_MDB)
        If File.Exists(DATA_MDB_RTN) Then hprhnConn = getJetConn(DATA_MDB_RTN)
        If File.Exists(DATA_MDB_RT) Then norrerio5db2Conn = getJetConn(DATA_MDB_RT)
        'die Meldung hat checkDatabases schon gezeigt
        If Not checkDatabases(norrerio5Conn, hprhnConn, -1) Then
            Close()
            Return
        End If
        ' initSysPar works through norrerio5Conn, so it has to follow the connection set-up above.
        initSysPar()
        addMyDbAccount()
    End Sub

    Private Sub frmBestand_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        speichereEinstellungen()
        ' While minimized or maximized, RestoreBounds gives the normal-state rectangle, so Load
        ' always restores a normal window size and position.
        Dim fenster As Rectangle = If(WindowState = FormWindowState.Normal, Bounds, RestoreBounds)
        My.Settings.frmBestandTop = fenster.Top
        My.Settings.frmBestandLeft = fenster.Left
        My.Settings.frmBestandWidth = fenster.Width
        My.Settings.frmBestandHeight = fenster.Height
        saveAnsicht("", grdErgebnis)
        closeSysPar()
        removeMyDbAccount()
        closeDatabases(False)
    End Sub

    'Felder und Optionen in My.Settings
    Private Sub speichereEinstellungen()
        My.Settings.Bestand1 = txtBestand1.Text
        My.Settings.Bestand2 = txtBestand2.Text
        My.Settings.ProduktSchluessel = txtProduktSchluessel.Text
        My.Settings.Beihilfe = CStr(cboArt.SelectedItem)
        My.Settings.useBW = chkBarwert.Checked
        My.Settings.VerteilungNachProdukt = rbProdukt.Checked
        My.Settings.VerteilungNachPerson = rbPerson.Checked
    End Sub

    ''' <summary>
    ''' One handler serves three buttons. It defaults to the product-key box with a spreadsheet and
    ''' text filter, and switches to the matching holding box and a database filter for either
    ''' holding button.
    ''' </summary>
    Private Sub btnDatei_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBestand1.Click, btnBestand2.Click, btnProduktSchluessel.Click
        Dim txt As TextBox = txtProduktSchluessel
        OpenFileDialog1.Filter = "Produktschlüssel (*.csv;*.txt;*.xls;*.xlsx;*.xlsm;*.xlsb)|*.csv;*.txt;*.xls;*.xlsx;*.xlsm;*.xlsb|Alle Dateien (*.*)|*.*"
        If sender Is btnBestand1 Or sender Is btnBestand2 Then
            txt = If(sender Is btnBestand1, txtBestand1, txtBestand2)
            OpenFileDialog1.Filter = "Datenbank (*.mdb;*.accdb)|*.mdb;*.accdb|Alle Dateien (*.*)|*.*"
        End If
        ' The current text seeds the dialog so it opens at the chosen file; Cancel leaves the box
        ' unchanged.
        OpenFileDialog1.FileName = txt.Text
        If OpenFileDialog1.ShowDialog(Me) = DialogResult.OK Then txt.Text = OpenFileDialog1.FileName
    End Sub

    Private Sub btnBerechnen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBerechnen.Click
        ' Saved first because everything below reads paths and options from My.Settings, not from
        ' the controls.
        speichereEinstellungen()
        Dim isBeihilfe As Boolean = My.Settings.Beihilfe = beihilfeText
        Try
            Dim ds As dsProduktaufteilung = doReadProduktSchluessel(My.Settings.ProduktSchluessel)
            ' Nothing means doReadProduktSchluessel has already shown its message, as ImportTests
            ' shows for a read error and for Cancel on a wrong percentage sum.
            If ds Is Nothing Then Return
            ' The previous-year holding fills "personvj" and the current one fills "person". Both
            ' use the same isBeihilfe flag.
            readVJ(ds, My.Settings.Bestand1, "personvj", isBeihilfe)
            readVJ(ds, My.Settings.Bestand2, "person", isBeihilfe)
            zeigeVerteilung(ds)
            StatusStripInfo.Text = "Verteilung berechnet"
        Catch ex As Exception
            ' Any exception from reading or display ends in one message box, and the status text
            ' is then not set.
            show_msg(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Verteilt den Wert jeder Person (Teilwert, mit useBW Barwert) aus Vorjahr und aktuellem
    ''' Bestand nach den Prozenten des Schlüssels; eine fehlende Person zählt 0. Nach Produkt: je
    ''' Produkt eine Gruppenzeile mit den Summen, darunter seine Personen; nach Person umgekehrt.
    ''' </summary>
    Private Sub zeigeVerteilung(ByVal ds As dsProduktaufteilung)
        Dim feld As String = If(My.Settings.useBW, "bw", "tw")
        Dim vj As Dictionary(Of String, Double) = werteJePerson(ds.Tables("personvj"), feld)
        Dim akt As Dictionary(Of String, Double) = werteJePerson(ds.Tables("person"), feld)
        Dim nachProdukt As Boolean = My.Settings.VerteilungNachProdukt
        Dim zeilen As New List(Of Object())
        ' GroupBy keeps the order in which each key first appears in the key file. By person the
        ' key is ident, and the label comes from the name of the group's first row.
        Dim gruppen = ds.Tables("Produktverteilung").Rows.Cast(Of DataRow).GroupBy(Function(r) r(If(nachProdukt, "Produkt", "ident")) & "")
        For Each gruppe In gruppen
            'Bezeichnung, Prozent (leer in der Gruppenzeile), Vorjahr, Aktuell, Differenz
            Dim summe() As Object = {gruppe.First()(If(nachProdukt, "Produkt", "name")), Nothing, 0.0, 0.0, 0.0}
            zeilen.Add(summe)
            For Each dr As DataRow In gruppe
                Dim wertVJ, wertAkt As Double
                ' TryGetValue writes 0 when the ident is missing. This matters because a Dim
                ' without initializer inside a loop would otherwise keep the previous row's value.
                vj.TryGetValue(dr("ident") & "", wertVJ)
                akt.TryGetValue(dr("ident") & "", wertAkt)
                ' Example: prozent 50 with tw 2000 in the previous year and 2400 now gives 1000,
                ' 1200 and a difference of 200.
                Dim anteil As Double = CDbl(dr("prozent")) / 100
                Dim zeile() As Object = {dr(If(nachProdukt, "name", "Produkt")), dr("prozent"), wertVJ * anteil, wertAkt * anteil, (wertAkt - wertVJ) * anteil}
                zeilen.Add(zeile)
                ' Columns 2 to 4 are previous year, current and difference. Because summe holds
                ' Objects, += adds the Doubles late-bound.
                For i As Integer = 2 To 4
                    summe(i) += zeile(i)
                Next
            Next
        Next
        grdErgebnis.Rows.Clear()
        For Each zeile() As Object In zeilen
            Dim row As DataGridViewRow = grdErgebnis.Rows(grdErgebnis.Rows.Add(zeile))
            ' Colours apply only to group rows, and only when the setting is not empty; otherwise
            ' the grid defaults stay.
            If zeile(1) Is Nothing Then
                If Not My.Settings.FarbeGruppe.IsEmpty Then row.DefaultCellStyle.BackColor = My.Settings.FarbeGruppe
                If Not My.Settings.FarbeBezeichner.IsEmpty Then row.DefaultCellStyle.ForeColor = My.Settings.FarbeBezeichner
            End If
        Next
    End Sub

    ''' <summary>
    ''' Maps ident to the chosen value for one holding. A later row with the same ident overwrites
    ''' an earlier one, and DBNull counts as 0.
    ''' </summary>
    Private Function werteJePerson(ByVal dt As DataTable, ByVal feld As String) As Dictionary(Of String, Double)
        Dim werte As New Dictionary(Of String, Double)
        For Each dr As DataRow In dt.Rows
            werte(dr("ident") & "") = If(IsDBNull(dr(feld)), 0, CDbl(dr(feld)))
        Next
        Return werte
    End Function
End Class
