Module HPRDB
    ''' <summary>
    ''' Art des Datenbankservers einer Verbindung (clsConn.server).
    ''' </summary>
    Friend Enum serverTyp
        ACCESS
        SQLServer9
        SQLServer10
    End Enum
End Module
