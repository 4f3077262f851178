Imports System.Data.Common
Imports System.Data.SqlClient

''' <summary>
''' Liefert die ADO.NET-Klassen des gewählten Providers. JET und OLEDB verwenden die OleDb-Klassen,
''' SQLClient die des SQL Servers.
''' </summary>
Public Module providerFactory
    ''' <summary>
    ''' JET and OLEDB are never told apart by the functions below: only SQLClient selects SqlClient
    ''' classes, and every other value gets the OleDb ones.
    ''' </summary>
    Public Enum AdoNetProvider
        JET
        SQLClient
        OLEDB
    End Enum

    Friend Function GetConnection(ByVal provider As AdoNetProvider) As IDbConnection
        If provider = AdoNetProvider.SQLClient Then Return New SqlConnection
        Return New OleDb.OleDbConnection
    End Function

    Friend Function GetCommand(ByVal provider As AdoNetProvider, ByVal sql As String, ByVal conn As IDbConnection) As IDbCommand
        If provider = AdoNetProvider.SQLClient Then Return New SqlCommand(sql, conn)
        Return New OleDb.OleDbCommand(sql, conn)
    End Function

    Friend Function GetParameter(ByVal provider As AdoNetProvider, ByVal name As String, ByVal type As SqlDbType, Optional ByVal value As Object = Nothing) As IDbDataParameter
        If provider = AdoNetProvider.SQLClient Then Return New SqlParameter(name, type) With {.Value = value}
        ' The OleDb branch passes only name and value, so the type argument has no effect there.
        Return New OleDb.OleDbParameter(name, value)
    End Function

    Friend Function GetDataAdapter(ByVal provider As AdoNetProvider) As DbDataAdapter
        If provider = AdoNetProvider.SQLClient Then Return New SqlDataAdapter
        Return New OleDb.OleDbDataAdapter
    End Function

    'Befehlsgenerator für clsMultiDS.Update
    Friend Function GetCommandBuilder(ByVal provider As AdoNetProvider, ByVal adapter As DbDataAdapter) As DbCommandBuilder
        ' Constructing the builder with the adapter is what matters. clsMultiDS.Add ignores the
        ' returned object and relies on the builder supplying the adapter's write commands when
        ' Update runs.
        If provider = AdoNetProvider.SQLClient Then Return New SqlCommandBuilder(adapter)
        Return New OleDb.OleDbCommandBuilder(adapter)
    End Function
End Module
