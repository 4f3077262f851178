''' <summary>
''' Wraps one ADO.NET connection, created through providerFactory for the chosen provider, and runs
''' text SQL and stored procedures on it. Provider must be set before SetConn, which creates the
''' connection and classifies the server. Every other member that touches the connection needs
''' SetConn to have run first. Each command method opens the connection if it is closed and closes
''' it again in Finally, unless leaveConnOpen is passed. Command failures are returned rather than
''' thrown: CallSQL and CallSP return the exception object, the lock helpers return False and
''' GetNextSeq returns 0.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> Public Class clsConn
    Private privUser As String
    Private privPW As String
    Private privSource As String
    Private privDB As String
    ''' <summary>
    ''' Stays Nothing until SetConn, so isClosed, Conn, ConnStr and every command method fail if
    ''' called earlier.
    ''' </summary>
    Private privCN As IDbConnection
    Private privConnStr As String
    Private privProvider As providerFactory.AdoNetProvider

    ''' <summary>
    ''' Set by SetConn; getAnmeldeName reads it to decide between the stored userid and a server
    ''' query.
    ''' </summary>
    Friend server As HPRDB.serverTyp

    Public Property Provider() As providerFactory.AdoNetProvider
        Get
            Return privProvider
        End Get
        Set(ByVal Value As providerFactory.AdoNetProvider)
            privProvider = Value
        End Set
    End Property

    Public ReadOnly Property isClosed() As Boolean
        Get
            Return privCN.State = ConnectionState.Closed
        End Get
    End Property

    Public ReadOnly Property Conn() As IDbConnection
        Get
            Return privCN
        End Get
    End Property

    Public ReadOnly Property ConnStr() As String
        Get
            ' Reads the live connection object, which can differ from GetConnStr's copy if the
            ' provider rewrites ConnectionString after opening.
            Return privCN.ConnectionString
        End Get
    End Property

    Friend Property userid() As String
        Get
            Return privUser
        End Get
        Set(ByVal Value As String)
            privUser = Value
        End Set
    End Property

    Friend Property pw() As String
        Get
            Return privPW
        End Get
        Set(ByVal Value As String)
            privPW = Value
        End Set
    End Property

    Friend Property source() As String
        Get
            Return privSource
        End Get
        Set(ByVal Value As String)
            privSource = Value
        End Set
    End Property

    Friend Property db() As String
        Get
            Return privDB
        End Get
        Set(ByVal Value As String)
            privDB = Value
        End Set
    End Property

    'Connection Objekt zuweisen
    Public Function SetConn(ByVal connString As String) As Boolean
        'Connection auf Basis des Providers holen
        privCN = providerFactory.GetConnection(privProvider)
        '
        privCN.ConnectionString = connString
        privConnStr = connString
        '
        Select Case privProvider
            Case providerFactory.AdoNetProvider.JET
                server = HPRDB.serverTyp.ACCESS
            Case providerFactory.AdoNetProvider.SQLClient
                ' getSQLServer queries through this same instance, so the connection string must
                ' already be assigned above.
                server = getSQLServer(Me)
            Case providerFactory.AdoNetProvider.OLEDB
                server = HPRDB.serverTyp.ACCESS
            Case Else
                ' Every provider other than SqlClient, including unknown ones, is treated as
                ' Access.
                server = HPRDB.serverTyp.ACCESS
        End Select
        ' Success is read from the VB Err object; there is no handler here, so an exception raised
        ' above propagates to the caller.
        Return Err.Number = 0
    End Function

    'hier die installierte Version des MS SQL Server ermitteln
    'Version 8 und 9 gehören zur Klasse SQLServer9
    'Version 10 gehört zur Klasse SQLServer10
    'Versionsermittlung erfolgt bei Anmeldung und wird dann durchgereicht
    Friend Function getSQLServer(ByVal conn As clsConn) As HPRDB.serverTyp
        Dim serverVersion As String

        ' Every path that does not recognise a version, including a failed query, ends at
        ' SQLServer9.
        Try

            'Versionsnummer aus Datenbank ermitteln
            'Systemversion setzen
            Dim multi As New clsMultiDS("SELECT SERVERPROPERTY('productversion') as productversion, SERVERPROPERTY ('productlevel') as productlevel, SERVERPROPERTY ('edition') as edition", "X", conn)
            '
            Dim dt As DataTable = multi.DataTable("X")

            If dt.Rows.Count > 0 Then
                ' The major number is the text before the first dot, e.g. "10.50.1600.1" gives 10
                ' and SQLServer10, while "9.00.5000.00" gives 9 and SQLServer9. A version without
                ' a dot makes Substring throw, which also ends at SQLServer9.
                serverVersion = dt.Rows(0)("productversion").ToString

                'gefundene Nummer aufsplitten
                Select Case CInt(serverVersion.Substring(0, serverVersion.IndexOf(".")))
                    Case Is <= 9
                        'SQL Server 2005,2008
                        Return HPRDB.serverTyp.SQLServer9
                    Case Is >= 10
                        'SQL Server 2008R2                       
                        Return HPRDB.serverTyp.SQLServer10
                End Select
            End If

            'wenn kein Eintrag, dann Fehler weil kein SQL Server
            Return HPRDB.serverTyp.SQLServer9

        Catch ex As Exception

        End Try
        '
        Return HPRDB.serverTyp.SQLServer9
        '
    End Function

    Friend Function CallSQL(ByVal SQL As String, ByVal isQuery As Boolean, Optional ByVal leaveConnOpen As Boolean = False) As Object
        '
        Dim cmd As IDbCommand = providerFactory.GetCommand(privProvider, SQL, privCN)
        Dim o As Object
        '

        Try

            ' The command is bound to privCN, so opening .Connection opens the shared connection.
            With cmd
                '
                If .Connection.State = ConnectionState.Closed Then .Connection.Open()
                .CommandType = CommandType.Text
                '
                'Hier comandtimeout verlängern
                .CommandTimeout = 600
                '
                If isQuery Then
                    ' A query yields the first column of the first row; a non-query yields the
                    ' affected row count.
                    o = .ExecuteScalar()
                Else
                    o = .ExecuteNonQuery()
                End If


            End With

            ' Callers detect failure by testing whether the result is an Exception, since the
            ' catch blocks return it.
            Return o

        Catch ex As AccessViolationException
            Console.WriteLine(ex.Message)
            Return ex
        Catch ex As Exception
            Return ex
        Finally
            ' Runs after Return as well, so the connection closes on success too. With
            ' leaveConnOpen the caller must close it, e.g. with CloseConn.
            If Not leaveConnOpen AndAlso cmd.Connection.State = ConnectionState.Open Then cmd.Connection.Close()
        End Try
    End Function

    Friend Sub OpenConn()
        ' No state check here, unlike the command methods; opening an already open connection
        ' throws.
        privCN.Open()
    End Sub

    Friend Sub CloseConn()
        privCN.Close()
    End Sub

    ''' <summary>
    ''' Calls x_getLocks with the table and row. True means the procedure returned a count above 0.
    ''' Any error also yields False, so failure looks like "not locked".
    ''' </summary>
    Friend Function AlreadyLocked(ByVal tableName As String, ByVal rowID As Long) As Boolean
        '
        Dim cmd As IDbCommand = providerFactory.GetCommand(privProvider, "x_getLocks", privCN)
        Dim pr1 As IDataParameter = providerFactory.GetParameter(privProvider, "@table", SqlDbType.NVarChar, tableName)
        Dim pr2 As IDataParameter = providerFactory.GetParameter(privProvider, "@row", SqlDbType.BigInt, rowID)
        '
        cmd.Parameters.Add(pr1)
        cmd.Parameters.Add(pr2)
        '
        Dim lngRowCount As Long
        Try
            With cmd

                If .Connection.State = ConnectionState.Closed Then .Connection.Open()

                .CommandType = CommandType.StoredProcedure
                ' The scalar is converted implicitly to Long; a DBNull result throws and is caught
                ' as False.
                lngRowCount = .ExecuteScalar()

            End With

            If lngRowCount > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        Finally
            ' Closes unconditionally, even if an earlier call left the connection open on purpose.
            If cmd.Connection.State = ConnectionState.Open Then cmd.Connection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as AlreadyLocked, using x_removeLock; True only when the procedure returns a
    ''' value above 0.
    ''' </summary>
    Friend Function RemoveLock(ByVal tableName As String, ByVal rowID As Long) As Boolean
        '
        Dim cmd As IDbCommand = providerFactory.GetCommand(privProvider, "x_removeLock", privCN)
        Dim pr1 As IDataParameter = providerFactory.GetParameter(privProvider, "@table", SqlDbType.NVarChar, tableName)
        Dim pr2 As IDataParameter = providerFactory.GetParameter(privProvider, "@row", SqlDbType.BigInt, rowID)
        Dim lngRowCount As Long

        cmd.Parameters.Add(pr1)
        cmd.Parameters.Add(pr2)

        Try

            With cmd
                '
                If .Connection.State = ConnectionState.Closed Then .Connection.Open()

                .CommandType = CommandType.StoredProcedure
                lngRowCount = .ExecuteScalar()
                '
            End With

            If lngRowCount > 0 Then
                Return True
            Else
                Return False
            End If


        Catch ex As Exception
            Return False
        Finally
            If cmd.Connection.State = ConnectionState.Open Then cmd.Connection.Close()
        End Try
        '
    End Function

    'Prozedur um die nächste ID zu holen
    'ist unabhängig von der Frage ob es sich
    'um eine user oder eine system mdb handelt
    Friend Function GetNextSeq(ByVal tName As String, Optional ByVal leaveConnOpen As Boolean = False) As Long

        Dim cmd As IDbCommand = providerFactory.GetCommand(privProvider, "x_nextval", privCN)
        Dim pr1 As IDataParameter = providerFactory.GetParameter(privProvider, "@sequence", SqlDbType.NVarChar, tName)
        Dim pr2 As IDataParameter = providerFactory.GetParameter(privProvider, "@sequence_id", SqlDbType.BigInt)
        ' The new id comes back in this output parameter after ExecuteNonQuery, not as a result
        ' set.
        pr2.Direction = ParameterDirection.Output

        cmd.Parameters.Add(pr1)
        cmd.Parameters.Add(pr2)

        Try

            With cmd
                '
                If .Connection.State = ConnectionState.Closed Then .Connection.Open()

                .CommandType = CommandType.StoredProcedure
                .ExecuteNonQuery()

            End With

            Return CLng(pr2.Value)

        Catch ex As Exception
            ' 0 is the failure value, so callers cannot tell it apart from a sequence that yielded
            ' 0.
            Return 0
        Finally
            If Not leaveConnOpen AndAlso cmd.Connection.State = ConnectionState.Open Then cmd.Connection.Close()
        End Try

    End Function


    '
    Friend Function CallSP(ByVal SPName As String, Optional ByVal pArr As Array = Nothing, Optional ByVal leaveConnOpen As Boolean = False) As Object
        '
        Dim cmd As IDbCommand = providerFactory.GetCommand(privProvider, SPName, privCN)
        ' Built before the Try, so a bad parameter row throws to the caller instead of being
        ' returned.
        AddParameters(cmd, pArr)

        Try

            With cmd
                '
                If .Connection.State = ConnectionState.Closed Then .Connection.Open()

                .CommandType = CommandType.StoredProcedure
                'Zeitraum geht manchmal über mehr als 30 Sekunden
                .CommandTimeout = 300
                ' Assigning to the function name sets the result; the timeout is 300 seconds here
                ' against 600 in CallSQL.
                CallSP = .ExecuteScalar()
            End With


        Catch ex As Exception
            CallSP = ex
        Finally
            If Not leaveConnOpen AndAlso cmd.Connection.State = ConnectionState.Open Then cmd.Connection.Close()
        End Try
        '
    End Function

    'Parameter aus pArr (je Zeile Name, Wert, Typ, Richtung) an den Befehl hängen
    Friend Sub AddParameters(ByVal cmd As IDbCommand, ByVal pArr As Array)
        ' pArr must be two-dimensional, and row i holds name, value, type code and direction. Note
        ' that GetParameter takes them as name, type, value. Rows with no name are skipped, and a
        ' Nothing array adds no parameters. The direction is cast to ParameterDirection, e.g. 1
        ' Input, 2 Output.
        Dim pr As IDbDataParameter
        Dim i As Integer
        '
        If Not pArr Is Nothing Then
            'Länge des Array ermitteln und Parameter aufbauen
            For i = 0 To UBound(pArr, 1)
                If Not pArr(i, 0) Is Nothing Then
                    pr = providerFactory.GetParameter(privProvider _
                        , CStr(pArr(i, 0)) _
                        , CInt(pArr(i, 2)) _
                        , pArr(i, 1))
                    '
                    pr.Direction = CInt(pArr(i, 3))
                    '
                    cmd.Parameters.Add(pr)
                End If
                '
            Next
        End If
    End Sub
    '
    Friend Function GetConnStr() As String
        ' Returns the string as passed to SetConn, not the live ConnectionString.
        GetConnStr = privConnStr
    End Function

    Friend Function getAnmeldeName() As String
        ' For Access the locally stored userid is returned without any database call.
        If server = HPRDB.serverTyp.ACCESS Then
            Return userid
        Else
            ' Asks the server through GlobalVars.norrerio5Conn, not this instance, so it returns the
            ' login of that connection.
            Return CStr(GlobalVars.norrerio5Conn.CallSQL("SELECT Current_User", True))
        End If
    End Function

End Class
