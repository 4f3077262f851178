Imports System.IO
Imports System.Xml

Module General
    ''' <summary>
    ''' Verzeichnis des Programms.
    ''' </summary>
    Friend Function norrerio5ApplicationPath() As String
        Return My.Application.Info.DirectoryPath
    End Function

    ''' <summary>
    ''' Datenverzeichnis für alle Benutzer; darunter liegen in "\Daten" die Datenbanken.
    ''' </summary>
    Friend Function getProgramData() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & regCompanyKey
    End Function

    ''' <summary>
    ''' Text des Elements key in der Konfigurationsdatei, "" wenn es fehlt.
    ''' </summary>
    Friend Function readConfigFile(ByVal configFile As String, ByVal key As String) As String
        Dim doc As New XmlDocument
        doc.Load(configFile)
        Dim nodes As XmlNodeList = doc.GetElementsByTagName(key)
        If nodes.Count = 0 Then Return ""
        Return nodes(0).InnerText
    End Function

    ''' <summary>
    ''' "ret" 0: Anwendungsdatenbank dieser Generation (Syspar mit Release ab 50),
    ''' 1: Datenbank der Generation davor (Syspar mit kleinerem Release),
    ''' 2: keine solche Datenbank; "message" sagt warum.
    ''' </summary>
    Friend Function isNORRERIO5ValidDB(ByVal dbPath As String) As Collection
        Dim ret As New Collection
        Dim release As Object = getJetConn(dbPath).CallSQL("Select Wert from Syspar where Code='Release'", True)
        If TypeOf release Is Exception Then
            ret.Add(2, "ret")
            ret.Add(CType(release, Exception).Message, "message")
        Else
            ret.Add(If(Val(release & "") >= 50, 0, 1), "ret")
            ret.Add("", "message")
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Verbindung zu einer Access-Datenbank über den Jet-Provider.
    ''' </summary>
    Friend Function getJetConn(ByVal dbPath As String) As clsConn
        Dim conn As New clsConn
        conn.Provider = providerFactory.AdoNetProvider.JET
        conn.SetConn("provider=Microsoft.Jet.OLEDB.4.0; data source=" & dbPath & ";Jet OLEDB:Database Password=" & hppw())
        Return conn
    End Function

    ''' <summary>
    ''' Kennwort der Datenbanken. Der Wert ist im Produkt verborgen und steht hier nicht.
    ''' </summary>
    Friend Function hppw() As String
        Return ""
    End Function
End Module
