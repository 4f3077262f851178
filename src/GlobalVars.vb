''' <summary>
''' Programmweite Variablen: Verbindungen, Datenbankpfade, Lizenzangaben und die Schalter, die
''' readLicenceProperties aus der Lizenz setzt.
''' </summary>
Module GlobalVars
    'Verbindungen zur Anwendungsdatenbank, zur Richttafel-Datenbank und zur zweiten Datenbank
    Friend norrerio5Conn As clsConn
    ''' <summary>
    ''' Opened in frmBestand_Load from DATA_MDB_RTN only when that file exists, and passed to
    ''' checkDatabases together with norrerio5Conn.
    ''' </summary>
    Friend hprhnConn As clsConn
    ''' <summary>
    ''' Opened from DATA_MDB_RT under the same rule, but it is not handed to checkDatabases.
    ''' </summary>
    Friend norrerio5db2Conn As clsConn

    'Pfade, gesetzt von setDatabasesPath
    Friend DATA_MDB As String = ""
    ''' <summary>
    ''' Every path starts empty. frmBestand_Load checks File.Exists before opening a database, so an
    ''' empty or wrong path yields no connection rather than an error.
    ''' </summary>
    Friend DATA_MDB_RTN As String = ""
    Friend DATA_MDB_RT As String = ""
    Friend DATA_LIB As String = ""
    Friend CRX_LIB As String = ""

    'Lizenz
    Friend licenceString As String = ""
    Friend licenceStringPL As String = ""
    Friend customer As String = ""
    ''' <summary>
    ''' Integer here, whereas lizenz exposes NoOfLicences as a string, so a conversion is needed
    ''' wherever the value is copied over.
    ''' </summary>
    Friend noOfLicences As Integer
    Friend isDemoLizenz As Boolean
    Friend isEntwUmgebung As Boolean = False

    'Kundenvarianten
    Friend LANNERENVersion As Boolean
    ''' <summary>
    ''' Visual Basic sets Boolean fields to False, so each variant switch and each licensed option
    ''' below stays off until something sets it.
    ''' </summary>
    Friend TORLALINVersion As Boolean
    Friend BRIVOFENVersion As Boolean
    Friend lanlalixVersion As Boolean
    Friend ZENLEZOVersion As Boolean
    Friend SelreLorVersion As Boolean
    Friend IxvizaVersion As Boolean
    Friend showRentnerEndalter As Boolean

    'lizenzierte Bausteine und Optionen
    Friend glob_7jahreZins As Boolean
    Friend glob_98tafel As Boolean
    Friend glob_AltersVerschiebung As Boolean
    Friend glob_BV As Boolean
    Friend glob_BilMoG As Boolean
    Friend glob_DAV2004R As Boolean
    Friend glob_ErfassungsClient As Boolean
    Friend glob_Jubilaeum As Boolean
    Friend glob_KEINE_Besoldung As Boolean
    Friend glob_Kostenaufteilung As Boolean
    Friend glob_NurAtz As Boolean
    Friend glob_NurJubi As Boolean
    Friend glob_Planungsbaustein As Boolean
    Friend glob_RTModify As Boolean
    Friend glob_Revision As Boolean
    Friend glob_SQLSERVER As Boolean
    Friend glob_ZeitRente As Boolean
    Friend glob_abogekuendigt As Boolean
    Friend glob_atz As Boolean
    Friend glob_beamt As Boolean
    Friend glob_beih As Boolean
    Friend glob_bestandsHochrechnung As Boolean
    Friend glob_gentafel As Boolean
    Friend glob_haslandesabo As Boolean
    Friend glob_prognose As Boolean
    Friend glob_standard As Boolean
    Friend glob_zinsvektor As Boolean
    Friend option_eakte As Boolean
    Friend option_gutachten As Boolean

    ''' <summary>
    ''' Starts empty like the path fields and keeps that value until assigned.
    ''' </summary>
    Friend defaultRichttafel As String = ""
    Friend interimNurATZ As Boolean
End Module
