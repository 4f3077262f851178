' Imports a product distribution key from an Excel workbook or a semicolon-separated text file
' into a dsProduktaufteilung dataset, and loads person results from a password-protected Jet
' database into the same dataset type. doReadProduktSchluessel picks the reader by file extension.
' The Excel path finds the worksheet and hands its open connection to getDataSetFromExcel, while
' the text path fills the Produktverteilung table line by line. Both paths end in checkVerteilung,
' which sums the percentage shares per Persnr and mandantennummer and lets the user cancel the
' import when a sum is not 100. Progress is shown in the status strip of globFrmBestand, and
' Application.DoEvents lets the window repaint during the long steps.
Imports System.Data.SqlClient
Imports System.Data
Imports System.IO
Imports System.Text
Module import
    ''' <summary>
    ''' Running total of one person's shares; being a class, an instance fetched from the Collection
    ''' is updated in place.
    ''' </summary>
    Private Class entry
        Friend persnr As String
        Friend mandant As String
        Friend prozent As Double
    End Class
    ''' <summary>
    ''' liest den Produkt-Schlüssel
    ''' </summary>
    Friend Function doReadProduktSchluessel(ByVal impPath As String) As dsProduktaufteilung
        globFrmBestand.StatusStripInfo.Text = "Lade Schlüssel"


        ' Lets the status text repaint before the file is opened.
        Application.DoEvents()
        Dim ds As dsProduktaufteilung
        If Not File.Exists(impPath) Then
            MsgBox("Datei '" & impPath & "' ist nicht vorhanden", MsgBoxStyle.Information, header)
            Return Nothing
        End If
        Dim isExcel As Boolean
        ' The extension is lowercased first, so ".XLSX" selects the same provider as ".xlsx".
        Dim endung As String = Path.GetExtension(impPath).ToLower
        If endung.EndsWith(".xls") Or endung.EndsWith(".xlsx") Or endung.EndsWith(".xlsb") Or endung.EndsWith(".xlsm") Then
            isExcel = True
        Else
            isExcel = False
        End If
        If isExcel Then
            'Prüfen, ob die Datei das Tabellenblatt Tabelle1 hat...
            Dim arbeitsblatt As String = ""

            Dim con As OleDb.OleDbConnection
            ' The provider and Excel format follow the extension, and the Jet 8.0 format is the
            ' fallback for ".xls". HDR=No reads the first row as data; header rows are dropped
            ' later by the numeric filter.
            If endung.EndsWith(".xlsx") Then
                con = New OleDb.OleDbConnection("provider=Microsoft.ACE.OLEDB.12.0;" & _
                                        "data source=" & impPath & _
                                        ";Extended Properties=""Excel 12.0 Xml;HDR=No;"";")
            ElseIf endung.EndsWith(".xlsb") Then
                con = New OleDb.OleDbConnection("provider=Microsoft.ACE.OLEDB.12.0;" & _
                                                                     "data source=" & impPath & _
                                                                     ";Extended Properties=""Excel 12.0;HDR=No;"";")
            ElseIf endung.EndsWith(".xlsm") Then
                con = New OleDb.OleDbConnection("provider=Microsoft.ACE.OLEDB.12.0;" & _
                                        "data source=" & impPath & _
                                        ";Extended Properties=""Excel 12.0 Macro;HDR=No;"";")

            Else
                con = New OleDb.OleDbConnection("provider=Microsoft.Jet.OLEDB.4.0;" & _
                                        "data source=" & impPath & _
                                        ";Extended Properties=""Excel 8.0;HDR=No;"";")
            End If
            con.Open()

            Dim dt As DataTable
            ' The restriction to type TABLE lists the worksheets of the workbook.
            dt = con.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
            'Worksheets are tablename plus a "$"symbol, so Table1 is named "Table1$" in the data table

            Application.DoEvents()
            Dim dr As DataRow
            For Each dr In dt.Rows

                ' Either "Tabelle1$" or "Format$" is accepted, and whichever the schema lists
                ' first wins.
                Select Case dr("TABLE_NAME")
                    Case "Tabelle1$"
                        arbeitsblatt = dr("TABLE_NAME")
                        Exit For
                    Case "Format$"
                        arbeitsblatt = dr("TABLE_NAME")
                        Exit For
                End Select
            Next
            If arbeitsblatt = "" Then
                MsgBox("Das Arbeitsblatt 'Tabelle1' wurde nicht gefunden.", , Nothing)
                con.Close()
                Return Nothing
            End If
            ' The connection is still open here; getDataSetFromExcel closes it in its Finally
            ' block.
            ds = getDataSetFromExcel(impPath, arbeitsblatt, con)

            con.Close()
            If ds Is Nothing Then Return Nothing

        Else
            ds = New dsProduktaufteilung
            Dim dr As DataRow
            Dim zeile() As String
            Dim produktnummer As String
            Dim str As String
            Dim i As Integer
            Dim dt As DataTable
            dt = ds.Tables.Item("Produktverteilung")

            ' Encoding.Default reads the file in the system's ANSI code page.
            Using sr As New StreamReader(impPath, System.Text.Encoding.Default)
                Do Until sr.EndOfStream = True
                    Application.DoEvents()
                    str = sr.ReadLine
                    ' Lines without a semicolon are ignored entirely.
                    If str.IndexOf(";") > -1 Then
                        zeile = str.Split(";")
                        ' Lines with fewer than six fields, or whose sixth field is not numeric,
                        ' such as a header, are skipped.
                        produktnummer = If(zeile.Length > 5, zeile(5), "")
                        If IsNumeric(produktnummer) Then
                            ' The row joins the table before its fields are set, so a row that
                            ' throws later still stays in the table.
                            dr = dt.NewRow
                            dt.Rows.Add(dr)
                            ' An empty sixth or seventh field is filled from the tenth or eleventh
                            ' field when that one has a value.
                            If zeile.Length > 9 Then
                                If zeile(6).Trim = "" And Not zeile(9).Trim = "" Then
                                    zeile(6) = zeile(9)
                                End If
                                If zeile.Length > 10 AndAlso zeile(7).Trim = "" AndAlso Not zeile(10).Trim = "" Then
                                    zeile(7) = zeile(10)
                                End If
                            End If

                            ' Fields are copied by position into the table's columns. Index 3
                            ' needs no length check, because a numeric product number guarantees
                            ' at least six fields. It is only stored when it parses as a date.
                            For i = 0 To dt.Columns.Count - 1
                                If i = 3 Then
                                    If IsDate(zeile(i)) Then
                                        dr.Item(i) = zeile(i)
                                    End If
                                Else
                                    If zeile.Length > i Then
                                        dr.Item(i) = zeile(i)
                                    End If
                                End If
                            Next
                            ' The computed name overwrites whatever the positional copy put there.
                            ' Failures here are swallowed, and the row is kept without name or
                            ' ident.
                            Try
                                dr("name") = zeile(0).Trim & "  " & zeile(1).Trim & ", " & zeile(2).Trim
                                dr("ident") = zeile(4) & zeile(0)
                            Catch ex As Exception
                            End Try

                        End If
                    End If
                Loop
            End Using
        End If
        ' Both branches end here, so a rejected distribution returns Nothing whatever the file
        ' type.
        If checkVerteilung(ds) = False Then
            Return Nothing
        End If
        Return ds

    End Function

    ''' <summary>
    ''' Appends person results to ds from the Jet database at path and publishes them under
    ''' tableName.
    ''' </summary>
    Friend Function readVJ(ds As dsProduktaufteilung, path As String, tableName As String, isBeihilfe As Boolean) As dsProduktaufteilung
        If tableName = "personvj" Then

            globFrmBestand.StatusStripInfo.Text = "Lade Bestand aus Vorjahr"
        Else
            globFrmBestand.StatusStripInfo.Text = "Lade aktuellen Bestand"
        End If

        Application.DoEvents()
        Dim conVJ As OleDb.OleDbConnection
        ' The database password comes from hppw().
        conVJ = New OleDb.OleDbConnection("provider=Microsoft.Jet.OLEDB.4.0; data source=" & path & ";Jet OLEDB:Database Password=" & hppw())
        Dim da2 As OleDb.OleDbDataAdapter
        ' The two queries differ only in their source columns. The Vorsorge or Beihilfe results
        ' are aliased to the same tw and bw names, so callers see one shape either way.
        If isBeihilfe = False Then
            da2 = New OleDb.OleDbDataAdapter("select person.id," _
                             & "(SELECT Mitglied from mandant where mandant.id=mid)as mandantennummer," _
                             & "name,gebdat,personengruppe,ErgTeilwertVorsorge as tw,ErgBarwertVorsorge as bw,persnr,(SELECT Mitglied from mandant where mandant.id=mid) + persnr as ident " _
                             & "from Person,perserg where person.id=perserg.persid", conVJ)
        Else
            da2 = New OleDb.OleDbDataAdapter("select person.id," _
                          & "(SELECT Mitglied from mandant where mandant.id=mid)as mandantennummer," _
                          & "name,gebdat,personengruppe,ErgTeilwertBeihilfe  as tw,ErgBarwertBeihilfe as bw,persnr,(SELECT Mitglied from mandant where mandant.id=mid) + persnr as ident " _
                          & "from Person,perserg where person.id=perserg.persid", conVJ)

        End If
        da2.Fill(ds)
        conVJ.Close()
        ' The existing table of that name is moved aside as "X1" plus the name, and the freshly
        ' filled last table takes the name.
        ds.Tables(tableName).TableName = "X1" & tableName
        ds.Tables(ds.Tables.Count - 1).TableName = tableName
        Return ds
    End Function
    ''' <summary>
    ''' Reads the numeric rows of one worksheet and renames the resulting table and its columns to
    ''' match the typed Produktverteilung table.
    ''' </summary>
    Private Function getDataSetFromExcel(xlsFile As String, tabelle As String, conn As IDbConnection, Optional hdr As String = "No") As DataSet
        Try
            Dim ds As New dsProduktaufteilung()

            If (conn Is Nothing) Then
                conn = providerFactory.GetConnection(providerFactory.AdoNetProvider.JET)
                conn.ConnectionString = String.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};Extended Properties=""Excel 8.0;HDR={1};""", xlsFile, hdr)
            End If
            Dim daXls As Common.DbDataAdapter = providerFactory.GetDataAdapter(providerFactory.AdoNetProvider.JET)
            ' WHERE 1=2 returns no rows, so this fill only creates the columns. With HDR=No their
            ' names are generated, and the sixth column's name is read from them.
            daXls.SelectCommand = providerFactory.GetCommand(providerFactory.AdoNetProvider.JET, String.Format("select * from [{0}] WHERE 1=2", tabelle), conn)
            daXls.Fill(ds)
            Dim col As DataColumn = ds.Tables(ds.Tables.Count - 1).Columns(5)
            ' Only rows whose sixth column (the product number, as in the text branch) is
            ' numeric are kept. This drops the header and blank rows.
            daXls.SelectCommand = providerFactory.GetCommand(providerFactory.AdoNetProvider.JET, String.Format("select * from [{0}] WHERE isnumeric( {1})", tabelle, col.ColumnName), conn)

            daXls.Fill(ds)
            ' The first table is renamed "X", and the filled table becomes "Produktverteilung".
            ' Its column names and captions are copied from X by position, so later code can
            ' address columns such as Persnr and prozent. If the sheet has fewer columns than X,
            ' the exception is shown and Nothing is returned.
            ds.Tables(0).TableName = "X"
            ds.Tables(ds.Tables.Count - 1).TableName = "Produktverteilung"

            Dim i As Integer
            For i = 0 To ds.Tables("X").Columns.Count - 1
                ds.Tables("Produktverteilung").Columns(i).Caption = ds.Tables("x").Columns(i).Caption
                ds.Tables("Produktverteilung").Columns(i).ColumnName = ds.Tables("x").Columns(i).ColumnName
                Application.DoEvents()
            Next

            Return ds
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            ' The connection is closed on success and on failure alike, including one passed in by
            ' the caller.
            If (Not conn Is Nothing) Then conn.Close()
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Returns False only when the user presses Cancel on a sum warning. With OK the check goes on,
    ''' and the data passes.
    ''' </summary>
    Private Function checkVerteilung(ds As dsProduktaufteilung) As Boolean

        Dim dt As DataTable = ds.Tables("Produktverteilung")
        Dim col As New Collection
        Dim dr As DataRow
        Dim ent As entry
        globFrmBestand.StatusStripInfo.Text = "Prüfe Schlüssel"

        Application.DoEvents()
        For Each dr In dt.Rows
            Application.DoEvents()
            ' The "|" keeps pairs such as Persnr 1 with mandant 23 apart from Persnr 12 with
            ' mandant 3.
            Dim schluessel As String = "x" & dr.Item("Persnr") & "|" & dr.Item("mandantennummer")
            If Not col.Contains(schluessel) Then
                ent = New entry
                ent.persnr = dr.Item("Persnr")
                ent.mandant = dr.Item("mandantennummer")
                ent.prozent = dr.Item("prozent")
                col.Add(ent, schluessel)
            Else
                ' A duplicate key adds its share to the first entry. For example, rows of 50, 30
                ' and 20 for one person give 100.
                ent = col.Item(schluessel)
                ent.prozent += dr.Item("prozent")
            End If
        Next
        Dim i As Integer
        ' The Collection is indexed from 1, so the loop runs from 1 to Count.
        For i = 1 To col.Count
            ent = col.Item(i)
            ' The sum is rounded before the comparison, so fractional shares such as thirds pass.
            If Not Math.Round(ent.prozent, 6) = 100 Then
                If MsgBox("Die Summe zur Verteilung bei Person " & ent.persnr & " im Mandant " & ent.mandant & " ergibt " & ent.prozent & "%. Bitte geben Sie immer eine Summe von 100% an.", MsgBoxStyle.Information Or MsgBoxStyle.OkCancel, header) = MsgBoxResult.Cancel Then
                    Return False
                End If
            End If
        Next
        Return True

    End Function




End Module
