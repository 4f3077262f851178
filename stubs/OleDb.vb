' Stand-in for the Jet/ACE OLE DB provider (System.Data.OleDb), which Mono does not implement.
' An "Access database" (.mdb/.accdb) is an SQLite file at the same path, opened through
' Microsoft.Data.Sqlite; the file must exist, the password is ignored. An Excel workbook
' (.xls/.xlsx/.xlsm/.xlsb with "Excel" in Extended Properties) is read with ExcelDataReader into an
' in-memory SQLite database: one table per sheet named "<sheet>$", columns F1..Fn (HDR=No), each typed by
' most of its cells as Jet does (a cell of another type reads as Null).
' Mapped from Jet: text joined with "+" (the project's SQL uses "+" on text only), the functions
' isnumeric and Day, backslashes in the file path.
Imports System.Data.Common
Imports System.IO
Imports ExcelDataReader
Imports Microsoft.Data.Sqlite

Namespace OleDb

    Public Class OleDbConnection
        Inherits SqliteConnection

        Private jetConnStr As String = ""
        Private excelFile As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Overrides Property ConnectionString As String
            Get
                Return jetConnStr
            End Get
            Set(ByVal value As String)
                jetConnStr = If(value, "")
                Dim b As New DbConnectionStringBuilder With {.ConnectionString = jetConnStr}
                Dim file As String = If(b.ContainsKey("data source"), CStr(b("data source")).Trim.Replace("\", "/"), "")
                Dim props As String = If(b.ContainsKey("extended properties"), CStr(b("extended properties")), "")
                If props.IndexOf("Excel", StringComparison.OrdinalIgnoreCase) > -1 Then
                    excelFile = file
                    MyBase.ConnectionString = "Data Source=:memory:;Pooling=False"
                Else
                    excelFile = Nothing
                    MyBase.ConnectionString = New SqliteConnectionStringBuilder With {.DataSource = file, .Mode = SqliteOpenMode.ReadWrite, .Pooling = False}.ToString
                End If
            End Set
        End Property

        Public Overrides Sub Open()
            MyBase.Open()
            CreateFunction(Of Object, Boolean)("isnumeric", Function(v) Not IsDBNull(v) AndAlso IsNumeric(v), True)
            CreateFunction(Of Object, Object)("Day", Function(v) If(IsDate(v), CObj(CDate(v).Day), DBNull.Value), True)
            If excelFile IsNot Nothing Then ladeArbeitsmappe()
        End Sub

        Public Overrides Function CreateCommand() As SqliteCommand
            Return New OleDbCommand("", Me)
        End Function

        'jedes Blatt wird eine Tabelle "<Blatt>$" mit den Spalten F1..Fn; wie bei Jet hat eine Spalte
        'den Typ der meisten ihrer Zellen, und eine Zelle anderen Typs bleibt leer
        Private Sub ladeArbeitsmappe()
            Using stream As FileStream = File.Open(excelFile, FileMode.Open, FileAccess.Read)
                Using reader As IExcelDataReader = ExcelReaderFactory.CreateReader(stream)
                    Do
                        Dim zeilen As New List(Of Object())
                        While reader.Read()
                            zeilen.Add(Enumerable.Range(0, reader.FieldCount).Select(Function(i) reader.GetValue(i)).ToArray())
                        End While
                        Dim n As Integer = Math.Max(reader.FieldCount, 1)
                        Dim typen(n - 1) As String
                        Dim spalten(n - 1) As String
                        For i As Integer = 0 To n - 1
                            Dim j As Integer = i
                            typen(i) = zeilen.Where(Function(z) j < z.Length AndAlso z(j) IsNot Nothing).GroupBy(Function(z) typ(z(j))) _
                                .OrderByDescending(Function(g) g.Count()).Select(Function(g) g.Key).DefaultIfEmpty("TEXT").First()
                            spalten(i) = "F" & (i + 1) & " " & typen(i)
                        Next
                        Dim tabelle As String = "[" & reader.Name & "$]"
                        Using cmd As New SqliteCommand("CREATE TABLE " & tabelle & " (" & String.Join(",", spalten) & ")", Me)
                            cmd.ExecuteNonQuery()
                            cmd.CommandText = "INSERT INTO " & tabelle & " VALUES (" & String.Join(",", Enumerable.Range(1, n).Select(Function(i) "@F" & i)) & ")"
                            For Each zeile As Object() In zeilen
                                cmd.Parameters.Clear()
                                For i As Integer = 0 To n - 1
                                    Dim passt As Boolean = i < zeile.Length AndAlso zeile(i) IsNot Nothing AndAlso typ(zeile(i)) = typen(i)
                                    cmd.Parameters.AddWithValue("@F" & (i + 1), If(passt, zeile(i), DBNull.Value))
                                Next
                                cmd.ExecuteNonQuery()
                            Next
                        End Using
                    Loop While reader.NextResult()
                End Using
            End Using
        End Sub

        Private Shared Function typ(ByVal wert As Object) As String
            If TypeOf wert Is Double Then Return "REAL"
            If TypeOf wert Is Date Then Return "DATETIME"
            Return "TEXT"
        End Function

        ''' <summary>
        ''' Only the table list (a row with TABLE_NAME per table or sheet) is served.
        ''' </summary>
        Public Function GetOleDbSchemaTable(ByVal schema As Guid, ByVal restrictions As Object()) As DataTable
            Dim dt As New DataTable("Tables")
            Using cmd As New SqliteCommand("SELECT name AS TABLE_NAME, 'TABLE' AS TABLE_TYPE FROM sqlite_master WHERE type='table' ORDER BY name", Me)
                Using reader As SqliteDataReader = cmd.ExecuteReader()
                    dt.Load(reader)
                End Using
            End Using
            Return dt
        End Function
    End Class

    Public Class OleDbCommand
        Inherits SqliteCommand

        Public Sub New()
        End Sub

        Public Sub New(ByVal commandText As String, ByVal connection As SqliteConnection)
            MyBase.New(commandText, connection)
        End Sub

        'Jet verbindet Text mit "+", SQLite mit "||" (außerhalb von Zeichenketten)
        Public Overrides Property CommandText As String
            Get
                Return MyBase.CommandText
            End Get
            Set(ByVal value As String)
                Dim teile() As String = If(value, "").Split("'"c)
                For i As Integer = 0 To teile.Length - 1 Step 2
                    teile(i) = teile(i).Replace("+", "||")
                Next
                MyBase.CommandText = String.Join("'", teile)
            End Set
        End Property

        Public Overrides Function CreateParameter() As SqliteParameter
            Return New OleDbParameter
        End Function
    End Class

    Public Class OleDbParameter
        Inherits SqliteParameter

        Private version As DataRowVersion = DataRowVersion.Current

        Public Sub New()
        End Sub

        Public Sub New(ByVal name As String, ByVal value As Object)
            MyBase.New(name, If(value, DBNull.Value))
        End Sub

        'der Befehlsgenerator vergleicht mit den ursprünglichen Werten einer Zeile
        Public Overrides Property SourceVersion As DataRowVersion
            Get
                Return version
            End Get
            Set(ByVal value As DataRowVersion)
                version = value
            End Set
        End Property
    End Class

    Public Class OleDbDataAdapter
        Inherits DbDataAdapter

        Public Event RowUpdating As EventHandler(Of RowUpdatingEventArgs)

        Public Sub New()
        End Sub

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            SelectCommand = New OleDbCommand(selectCommandText, selectConnection)
        End Sub

        Protected Overrides Sub OnRowUpdating(ByVal value As RowUpdatingEventArgs)
            RaiseEvent RowUpdating(Me, value)
        End Sub
    End Class

    ''' <summary>
    ''' Builds the insert, update and delete commands of an OleDbDataAdapter from its select command.
    ''' </summary>
    Public Class OleDbCommandBuilder
        Inherits DbCommandBuilder

        Public Sub New(ByVal adapter As OleDbDataAdapter)
            DataAdapter = adapter
        End Sub

        Protected Overrides Sub SetRowUpdatingHandler(ByVal adapter As DbDataAdapter)
            AddHandler CType(adapter, OleDbDataAdapter).RowUpdating, Sub(sender, e) RowUpdatingHandler(e)
        End Sub

        'der Generator setzt Size 0 (ohne Grenze); SQLite würde Text darauf kürzen
        Protected Overrides Sub ApplyParameterInfo(ByVal parameter As DbParameter, ByVal datarow As DataRow, ByVal statementType As StatementType, ByVal whereClause As Boolean)
            parameter.Size = -1
        End Sub

        Protected Overrides Function GetParameterName(ByVal parameterOrdinal As Integer) As String
            Return "@p" & parameterOrdinal
        End Function

        Protected Overrides Function GetParameterName(ByVal parameterName As String) As String
            Return "@" & parameterName
        End Function

        Protected Overrides Function GetParameterPlaceholder(ByVal parameterOrdinal As Integer) As String
            Return "@p" & parameterOrdinal
        End Function
    End Class

    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As Guid = Guid.NewGuid()
    End Class

End Namespace
