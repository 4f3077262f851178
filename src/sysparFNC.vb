''' <summary>
''' Keeps the settings table Syspar, rows of Code and Wert, in a DataTable loaded through
''' clsMultiDS, and offers reading, writing, importing and saving of those settings. initSysPar must
''' run first to fill dtSysPar and mdsSyspar, or reads return only defaults. The two setSysPar
''' overloads and importFromAccess change only the cached rows, and saveSysPar, called by
''' closeSysPar, writes them back with Update. When no table is cached, the single-value setSysPar
''' reads and writes that one code straight in the database. The cache's DefaultView is shared, so
''' every writer sets RowFilter to find a code and then clears it.
''' </summary>
Module sysparFNC
    Friend dtSysPar As DataTable

    Private mdsSyspar As clsMultiDS

    Friend Sub initSysPar()
        Try
            ' Without an open connection nothing is loaded and dtSysPar stays Nothing, so later
            ' getSysPar calls fall through to their default values.
            If norrerio5Conn Is Nothing Then
                MsgBox("Noch keine Datenbank geöffnet", MsgBoxStyle.Information, header)
                Exit Sub
            End If
            mdsSyspar = New clsMultiDS("Select * from Syspar", "Syspar", norrerio5Conn, False, Nothing, False)
            dtSysPar = mdsSyspar.DataTable("Syspar")
        Catch ex As Exception
            MsgBox("Fehler in Zeile 65: " & ex.Message, MsgBoxStyle.Information, header)
        End Try
    End Sub
    ''' <summary>
    ''' Takes a snapshot of all cached settings as a Collection keyed by Code, for the getSysPar
    ''' overload that takes a collection. If dtSysPar is Nothing, or a Code is already a key so that
    ''' Add throws, the error is swallowed and the collection comes back empty or only partly
    ''' filled.
    ''' </summary>
    Friend Function getSysParAllItems() As Collection
        Dim dr As DataRow
        Dim sysparColl As New Collection
        Try
            For Each dr In dtSysPar.Rows
                ' Appending an empty string turns a DBNull Code into a string key.
                sysparColl.Add(dr("Wert"), dr("Code") & "")
            Next
        Catch ex As Exception
        End Try
        Return sysparColl
    End Function
    ''' <summary>
    ''' Reads from a snapshot made by getSysParAllItems when one is given, which avoids a table
    ''' filter per lookup. A Nothing collection falls back to the table lookup below.
    ''' </summary>
    Friend Function getSysPar(ByVal name As String, ByVal col As Collection, Optional ByVal defaultWert As String = "") As String
        If col Is Nothing Then
            Return getSysPar(name, defaultWert)
        Else
            If col.Contains(name) Then
                Return col(name) & ""
            Else
                Return defaultWert
            End If
        End If

    End Function
    ''' <summary>
    ''' Finds the first cached row whose Code matches name. No match returns defaultWert, and so
    ''' does any exception, for example when dtSysPar is Nothing.
    ''' </summary>
    Friend Function getSysPar(ByVal name As String, Optional ByVal defaultWert As String = "") As String
        Dim drs() As DataRow
        Try
            drs = dtSysPar.Select("code='" & name & "'")

            If drs.Length = 0 Then
                Return defaultWert
            Else
                ' Only the first match is used. A DBNull Wert cannot be converted to String, so
                ' the exception is caught and defaultWert is returned.
                Return drs(0)("Wert")
            End If

        Catch ex As Exception
        End Try
        Return defaultWert
    End Function

    ''' <summary>
    ''' Writes many settings into the cache only. Each non-empty entry of names is also the key of
    ''' its value in params. The database is updated later by saveSysPar.
    ''' </summary>
    Friend Sub setSysPar(ByVal names As Collection, ByVal params As Collection)
        Dim i As Integer
        Dim name As String
        Dim drSyspar As DataRow
        Dim dvsyspar As DataView
        Dim param As String


        Try
            dvsyspar = dtSysPar.DefaultView
            ' Collections are 1-based, so the loop runs from 1 to Count.
            For i = 1 To names.Count
                name = names(i)
                ' Empty names are skipped and never used as a key into params.
                If name <> "" Then
                    ' A missing key throws here. The Catch ends the loop quietly, and the entries
                    ' already written stay changed.
                    param = params(name)
                    ' This overload cuts values to 100 characters whatever LANNERENVersion is.
                    ' Trimming comes after the cut, so a stored value can be shorter.
                    If param.Length > 100 Then
                        param = param.Substring(0, 100)
                    End If
                    dvsyspar.RowFilter = "Code='" & name & "'"
                    If dvsyspar.Count = 0 Then
                        drSyspar = dtSysPar.NewRow
                        drSyspar("Wert") = param.Trim
                        drSyspar("Code") = name.Trim
                        dtSysPar.Rows.Add(drSyspar)
                    Else
                        drSyspar = dvsyspar.Item(0).Row
                        drSyspar("Wert") = param.Trim
                    End If

                End If
            Next
            ' Clears the filter so other users of DefaultView again see every row.
            dvsyspar.RowFilter = ""


        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Sets one setting. With a loaded cache the change stays in memory until saveSysPar. With no
    ''' cache it is written to the database at once.
    ''' </summary>
    Friend Sub setSysPar(ByVal name As String, ByVal param As String)
        Dim drSyspar As DataRow
        Dim dtSysparTemp As DataTable
        Dim dvsyspar As DataView

        Dim mDSUp As clsMultiDS

        Try
            If dtSysPar Is Nothing Then

                If norrerio5Conn Is Nothing Then
                    MsgBox("Noch keine Datenbank geöffnet", MsgBoxStyle.Information, header)
                    Exit Sub
                End If
                ' The query fetches only this code's row. Apostrophes are doubled so the name
                ' stays a valid SQL literal.
                mDSUp = New clsMultiDS("Select * from Syspar where Code='" & Replace(name, "'", "''") & "'", "Syspar", norrerio5Conn, False, Nothing, True)
                ' Unless LANNERENVersion is set, values are cut to 50 characters, e.g. a
                ' 60-character value keeps its first 50.
                If Not LANNERENVersion Then
                    If param.Length > 50 Then
                        param = param.Substring(0, 50)
                    End If
                End If


                dtSysparTemp = mDSUp.DataTable("Syspar")
                ' An existing row gets the new value. Otherwise a new row with the trimmed code is
                ' inserted, and Update saves either case.
                If dtSysparTemp.Rows.Count > 0 Then
                    drSyspar = dtSysparTemp.Rows(0)
                    drSyspar("Wert") = param.Trim
                Else
                    drSyspar = dtSysparTemp.NewRow()
                    drSyspar("Wert") = param.Trim
                    drSyspar("Code") = name.Trim
                    dtSysparTemp.Rows.Add(drSyspar)
                End If
                mDSUp.Update("Syspar")
                Exit Sub

            End If
            ' Same 50-character cut as the direct path, before the value is trimmed, so "  abc "
            ' is stored as "abc".
            If Not LANNERENVersion Then
                If param.Length > 50 Then
                    param = param.Substring(0, 50)
                End If
            End If
            dvsyspar = dtSysPar.DefaultView
            dvsyspar.RowFilter = "Code='" & name & "'"
            ' If several rows share the code, only the first one in the view is changed.
            If dvsyspar.Count > 0 Then
                drSyspar = dvsyspar.Item(0).Row
                drSyspar("Wert") = param.Trim
            Else
                drSyspar = dtSysPar.NewRow
                drSyspar("Wert") = param.Trim
                drSyspar("Code") = name.Trim
                dtSysPar.Rows.Add(drSyspar)
            End If
            dvsyspar.RowFilter = ""
            Exit Sub

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Saves pending changes and then drops the cache. Afterwards getSysPar returns defaults and
    ''' setSysPar(name, param) writes directly to the database.
    ''' </summary>
    Friend Sub closeSysPar()
        saveSysPar()
        mdsSyspar = Nothing
        dtSysPar = Nothing
    End Sub

    ''' <summary>
    ''' Copies the settings that belong to one group, chosen by typ, from another connection's
    ''' syspar table into the cache. For example, typ "BEIH" copies "Beihilfeausgaben" but skips
    ''' "RUFaktor". Other codes are ignored, and the copied values reach the database only through
    ''' saveSysPar.
    ''' </summary>
    Friend Function importFromAccess(ByVal norrerio5ConnAccess As clsConn, ByVal typ As String) As Boolean
        Dim dtSysparAccess As DataTable
        Dim mDSSysparAccess As clsMultiDS
        Dim drSysparAccess As DataRow
        Dim drSyspar As DataRow
        Dim dvsyspar As DataView
        ' This runs outside the Try, so the cache must already be loaded by initSysPar.
        dvsyspar = dtSysPar.DefaultView
        Dim flagSavecodemitTyp As Boolean
        Try
            mDSSysparAccess = New clsMultiDS("SELECT * FROM syspar", "syspar", norrerio5ConnAccess, False, Nothing, False)
            dtSysparAccess = mDSSysparAccess.DataTable("syspar")

            For Each drSysparAccess In dtSysparAccess.Rows
                flagSavecodemitTyp = False
                If drSysparAccess("Code") IsNot DBNull.Value Then
                    Select Case drSysparAccess("Code") & ""
                        Case "PrognoseHinweis", "prognoseSttagHandling", "prognoseBeiJubi", "prognoseBeiATZ", "prognoseBeiLa", "prognosebeiAkt",
                            "prognoseVorStichtag", "", ""
                            If typ = "PROGNOSE" Then
                                flagSavecodemitTyp = True
                            End If
                        Case "Beih-TarifBearb", "Beihilfeausgaben", "BeihAllgemein", "TarifWABeihM", "TarifWABeihW"
                            If typ = "BEIH" Then
                                flagSavecodemitTyp = True
                            End If
                        Case "RTmodqxaa", "RTmodIX", "RTmodsx", "RTmodhx", "RTmodqxr", "RTmodqxw", "RTmodyx", "RTmodqxi", "RTmodTrendJahre", "RTEndeProjektion"
                            If typ = "RG" Then
                                flagSavecodemitTyp = True
                            End If
                        Case "zinsKurveAnwenden", "FluktuationVariante", "ghTrendEhAktive", "flukPension", "flukBeih", "flukJubi", "altersVerschiebung", "MindestVersbeachten",
                            "45Dienstjahre", "RentenEinIR", "HGBFinBegDatum", "mitFluktuation", "Richttafel", "ghTrendJubi", "ghTrendATZ", "ghTrendBeih", "TrendMitDynamik", "mntelBeih", "aktVorlage",
                             "mntelVerfahren", "ATZAbfindung", "ghTrendKap", "flEndAlter", "flWert", "ATZVariante", "VarianteJubi", "ErmittlungGRV", "DomiAnr", "DomiZus", "ratierlich", "Stichtag", "RenteAb",
                             "RenteAbFWB", "WaisenEndAlter", "RDynZeitpunkt", "AnspGewErstJ", "FBeginn", "Altersgenauigkeit", "Beih-Tarif", "ZinsGrundlage", "FBegGrundlage",
                            "bundesLand", "anrSVProzent", "AnzZahlungen", "HrWert", "RechnungsZinsVers", "RechnungsZinsATZ", "RechnungsZinsBH", "Bilmon", "SVAnrechDM", "SVAnrechProz",
                            "SVAnrechEUR", "BundesLand", "anrSVProzent"
                            If typ = "RG" Then
                                flagSavecodemitTyp = True
                            End If
                        Case "RUFaktor"
                            If typ = "EAKTE" Then
                                flagSavecodemitTyp = True
                            End If
                    End Select
                End If
                ' Shows the code being copied in the status strip, and DoEvents lets the window
                ' repaint during a long import.
                If flagSavecodemitTyp Then
                    globFrmBestand.StatusStripInfo.Text = drSysparAccess("Code")
                    Application.DoEvents()
                    dvsyspar.RowFilter = "Code='" & drSysparAccess("Code") & "'"
                    If dvsyspar.Count = 0 Then
                        drSyspar = dtSysPar.NewRow
                        drSyspar("code") = drSysparAccess("code")
                    Else
                        drSyspar = dvsyspar.Item(0).Row
                    End If
                    drSyspar("Wert") = drSysparAccess("Wert")
                    ' A new row is still detached while Wert is set, so Count is still 0 and the
                    ' row is added only now, once it is complete.
                    If dvsyspar.Count = 0 Then
                        dtSysPar.Rows.Add(drSyspar)
                    End If

                End If
            Next
            ' True means every source row was checked. Any exception returns False, and the rows
            ' copied so far stay in the cache.
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Writes the cache back through mdsSyspar and does nothing if initSysPar never loaded it. If
    ''' Update fails, the table is read fresh from the database and the cached values are merged
    ''' into it row by row. Errors in that second pass are not caught and reach the caller.
    ''' </summary>
    Friend Sub saveSysPar()
        Dim drSpar As DataRow
        Dim dtSparAccess As DataTable
        Dim dvSparAccess As DataView
        Dim drSparAccess As DataRow

        If Not mdsSyspar Is Nothing Then
            Try
                mdsSyspar.Update("Syspar")
            Catch ex As Exception

                'ab 5.4 mehrere Arbeitsplätze: es kann sein, dass der update nicht über alle Spaltennamen des Datatables gehtm 
                'weil z.B. Syspar.Code und Syspar.Wert im Filterausdruck nicht eindeutig sind
                'in dem Fall wird der Rahmen gesprengt und nur der Wert aktualisiert, falls möglich
                'Es ist ein massiver Hack!!! Endnutzer darf nicht unerwartet Fehlermeldungen bekommen

                Dim mds As New clsMultiDS("select * from syspar", "syspar", norrerio5Conn, False, Nothing, False)
                dtSparAccess = mds.DataTable("syspar")
                dvSparAccess = dtSparAccess.DefaultView
                For Each drSpar In dtSysPar.Rows
                    dvSparAccess.RowFilter = "code='" & drSpar("code") & "'"
                    ' Codes missing in the database get a new row.
                    If dvSparAccess.Count = 0 Then
                        drSparAccess = dtSparAccess.NewRow()
                        drSparAccess("code") = drSpar("code")
                        dtSparAccess.Rows.Add(drSparAccess)
                    Else
                        drSparAccess = dvSparAccess.Item(0).Row
                    End If

                    Select Case drSpar("code").ToString
                        Case "Release"
                            ' Release is only raised, never lowered, comparing numbers with Val. A
                            ' cached "5.4" replaces a stored "5.3", but a stored "6" is kept.
                            If Val(drSpar("wert") & "") > Val(drSparAccess("wert") & "") Then
                                drSparAccess("wert") = drSpar("wert")
                            End If
                        Case Else
                            drSparAccess("wert") = drSpar("wert")
                            drSparAccess("code") = drSpar("code")
                    End Select

                Next
                ' Saves the merged copy, while mdsSyspar itself keeps its unsaved changes.
                mds.Update("syspar")
            End Try
        End If
    End Sub

End Module
