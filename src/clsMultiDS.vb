Imports System.Data.Common

''' <summary>
''' Ein DataSet mit benannten Tabellen, jede aus ihrem eigenen SQL (oder ihrer Prozedur) auf einer
''' clsConn gefüllt. Update schreibt die Änderungen einer Tabelle über ihren Adapter zurück.
''' Ein Fehler beim Füllen wird an den Aufrufer weitergegeben.
''' </summary>
Friend Class clsMultiDS
    Private ds As New DataSet
    Private adapters As New Collection
    Private conn As clsConn

    ''' <summary>
    ''' pArr und leaveConnOpen wie bei clsConn.CallSP.
    ''' </summary>
    Friend Sub New(ByVal sql As String, ByVal tableName As String, ByVal conn As clsConn, Optional ByVal isStoredProcedure As Boolean = False, Optional ByVal pArr As Array = Nothing, Optional ByVal leaveConnOpen As Boolean = False)
        Me.conn = conn
        Add(sql, tableName, isStoredProcedure, pArr, leaveConnOpen)
    End Sub

    Friend Sub Add(ByVal sql As String, ByVal tableName As String, Optional ByVal isStoredProcedure As Boolean = False, Optional ByVal pArr As Array = Nothing, Optional ByVal leaveConnOpen As Boolean = False)
        Dim da As DbDataAdapter = providerFactory.GetDataAdapter(conn.Provider)
        Dim cmd As IDbCommand = providerFactory.GetCommand(conn.Provider, sql, conn.Conn)
        If isStoredProcedure Then cmd.CommandType = CommandType.StoredProcedure
        conn.AddParameters(cmd, pArr)
        da.SelectCommand = cmd
        'der Befehlsgenerator hängt sich an den Adapter und liefert Insert/Update/Delete für Update
        providerFactory.GetCommandBuilder(conn.Provider, da)
        Try
            If leaveConnOpen AndAlso conn.isClosed Then conn.OpenConn()
            da.Fill(ds, tableName)
        Finally
            If Not leaveConnOpen AndAlso Not conn.isClosed Then conn.CloseConn()
        End Try
        If adapters.Contains(tableName) Then adapters.Remove(tableName)
        adapters.Add(da, tableName)
    End Sub

    Friend Function DataTable(ByVal tableName As String) As DataTable
        Return ds.Tables(tableName)
    End Function

    Friend Sub Update(ByVal tableName As String)
        Dim da As DbDataAdapter = adapters(tableName)
        da.Update(ds.Tables(tableName))
    End Sub
End Class
