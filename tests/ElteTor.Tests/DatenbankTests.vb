Imports ElteTor

''' <summary>
''' Works on a new database from neueDatenbank for each test, since xUnit creates a fresh class
''' instance per test.
''' </summary>
Public Class DatenbankTests
    Private ReadOnly mdb As String = neueDatenbank(Path.Combine(testVerzeichnis(), "norrerio5.mdb"))

    <Fact>
    Public Sub CallSQL_liefert_Wert_Anzahl_oder_Fehler()
        Dim conn As clsConn = getJetConn(mdb)
        ' With True, CallSQL returns the single value as text; with False, it returns the count of
        ' changed rows. A bad statement returns the exception instead of throwing, and the
        ' connection ends closed either way.
        Assert.Equal("131", conn.CallSQL("Select Wert from Syspar where Code='Release'", True))
        Assert.Equal(1, conn.CallSQL("Update Syspar set Wert='132'", False))
        Assert.IsAssignableFrom(Of Exception)(conn.CallSQL("Select * from Fehlt", True))
        Assert.True(conn.isClosed)
    End Sub

    <Fact>
    Public Sub MultiDS_Update_schreibt_Einfuegen_Aendern_Loeschen()
        abfrage(mdb, "INSERT INTO Mandant (Mitglied) VALUES ('1'), ('2')")
        Dim multi As New clsMultiDS("select * from Mandant", "Mandant", getJetConn(mdb))
        Dim dt As DataTable = multi.DataTable("Mandant")
        ' Editing row 0, deleting row 1 and adding Mitglied 3 use the update, delete and insert
        ' commands. The expected "neu|1;3" shows all three reached the file.
        dt.Rows(0)("Ansicht") = "neu"
        dt.Rows(1).Delete()
        dt.Rows.Add(Nothing, "3", "x")
        multi.Update("Mandant")
        Assert.Equal("neu|1;3", abfrage(mdb, "select (select Ansicht from Mandant where Mitglied='1') || '|' || group_concat(Mitglied, ';') from Mandant"))
    End Sub

    <Fact>
    Public Sub SysPar_setzen_speichern_und_neu_laden()
        norrerio5Conn = getJetConn(mdb)
        ' With no loaded table, setSysPar writes straight to the database. After initSysPar, the
        ' values are checked only after closeSysPar and a fresh initSysPar.
        dtSysPar = Nothing
        setSysPar("direkt", "ohne geladene Tabelle")
        Assert.Equal("ohne geladene Tabelle", abfrage(mdb, "select Wert from Syspar where Code='direkt'"))
        initSysPar()
        setSysPar("Release", "132")
        Dim namen As New Collection From {"grdErg0"}
        Dim werte As New Collection
        werte.Add("Name,120,True", "grdErg0")
        setSysPar(namen, werte)
        closeSysPar()
        initSysPar()
        Assert.Equal({"132", "Name,120,True", "ohne geladene Tabelle"}, {getSysPar("Release"), getSysPar("grdErg0"), getSysPar("direkt")})
        closeSysPar()
        ' Reset because norrerio5Conn is shared program-wide.
        norrerio5Conn = Nothing
    End Sub
End Class
