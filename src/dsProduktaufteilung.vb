''' <summary>
''' Der Produktschlüssel (Tables(0) "Produktverteilung", die Spalten in der Reihenfolge der Felder
''' der Schlüsseldatei) und die Bestände "personvj" und "person", die readVJ füllt.
''' </summary>
Friend Class dsProduktaufteilung
    Inherits DataSet

    Friend Sub New()
        With Tables.Add("Produktverteilung").Columns
            .Add("Persnr", GetType(String))
            .Add("Name", GetType(String))
            .Add("Vorname", GetType(String))
            .Add("Gebdat", GetType(Date))
            .Add("mandantennummer", GetType(String))
            .Add("Produktnummer", GetType(String))
            .Add("Produkt", GetType(String))
            .Add("prozent", GetType(Double))
            .Add("name", GetType(String))
            .Add("ident", GetType(String))
        End With
        Tables.Add("personvj")
        Tables.Add("person")
    End Sub
End Class
