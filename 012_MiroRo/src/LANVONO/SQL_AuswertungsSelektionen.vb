' Stores and loads evaluation selections, their per-language name and description, and the ordered
' list of filters linked to them, all in SQL Server tables. Every method runs its statements
' through the single connection and command held by the shared HISSQL object. Each method opens
' the connection only if it found it closed and closes it only in that case, so nested calls leave
' the caller's connection open. SpeichereSelektion saves the selection row, then its text, then
' replaces its filter links by deleting them all and saving each one again through
' SpeichereSelektionsFilter. HoleSelektion reverses this, and LoescheSelektionFilter removes the
' links and the filters they point to.
Option Explicit On
Option Strict On


Namespace LANVONO

    <System.CLSCompliant(False)> _
    Public Class SQL_AuswertungsSelektionen

        ''' <summary>
        ''' Source of the connection and command used by every method, so each step must set its own
        ''' CommandText and clear the parameters before adding new ones.
        ''' </summary>
        Private _HISSQL As HISSQL

        Sub New(ByRef HIS_SQL As HISSQL)
            _HISSQL = HIS_SQL
        End Sub

        ''' <summary>
        ''' Returns the selection's ID after saving, or 0 if an exception escapes the inner
        ''' handlers, for example when opening the connection fails.
        ''' </summary>
        Public Function SpeichereSelektion(ByVal Selektion As AuswertungsSelektion, Optional ByVal SpracheID As Integer = 1) As Long
            Dim IsNewEntry As Boolean = True
            ' The state is captured before anything is opened, so the Finally block closes only a
            ' connection this call opened itself.
            Dim ConnectionStatus As ConnectionState = _HISSQL.sqlConnection2.State

            Try
                If ConnectionStatus = ConnectionState.Closed Then _HISSQL.sqlConnection2.open()
                'Existst Selektion bereits?
                If Selektion.SelektionID <> -1 Then
                    ' An ID of -1 marks a selection never saved, so the existence check is skipped
                    ' and an INSERT follows.
                    _HISSQL.sqlCommand2.CommandText = "SELECT COUNT(*) FROM dbo.auswertungsselektionen " & _
                                                        " WHERE selektionid = @SelektionID"
                    _HISSQL.sqlCommand2.Parameters.Clear()
                    _HISSQL.sqlCommand2.Parameters.Add("@SelektionID", Selektion.SelektionID)
                    Try
                        If CInt(_HISSQL.sqlCommand2.ExecuteScalar) > 0 Then IsNewEntry = False
                    Catch ex As Exception
                        _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
                        ' A failed check is treated as "not found", so the selection is inserted
                        ' as a new row.
                        IsNewEntry = True
                    End Try
                End If

                If IsNewEntry Then
                    ' The trailing SELECT returns the identity created by this INSERT, so
                    ' ExecuteScalar yields the new SelektionID. A stale ID with no matching row,
                    ' such as 7, is therefore inserted again and receives a fresh identity instead
                    ' of keeping 7.
                    _HISSQL.sqlCommand2.CommandText = "INSERT INTO dbo.auswertungsselektionen " & _
                                                        " ( benutzerid, typ) " & _
                                                        " VALUES " & _
                                                        " (@BenutzerID, @Typ) " & _
                                                        " SELECT CAST(scope_identity() AS bigint);"
                Else
                    _HISSQL.sqlCommand2.CommandText = "UPDATE dbo.auswertungsselektionen " & _
                                                        " SET benutzerID = @BenutzerID," & _
                                                        "typ = @Typ " & _
                                                        " WHERE selektionid = @SelektionID"
                End If
                ' The INSERT and the UPDATE share this one parameter set. Only the UPDATE uses
                ' @SelektionID.
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@SelektionID", Selektion.SelektionID)
                _HISSQL.sqlCommand2.Parameters.Add("@BenutzerID", Selektion.BenutzerID)
                _HISSQL.sqlCommand2.Parameters.Add("@Typ", Selektion.Typ)

                Try
                    If IsNewEntry Then
                        ' The new identity is written back into the caller's object, so later
                        ' steps and the caller see the stored ID.
                        Selektion.SelektionID = CLng(_HISSQL.sqlCommand2.ExecuteScalar)
                    Else
                        _HISSQL.sqlCommand2.ExecuteNonQuery()
                    End If
                Catch ex As Exception
                    ' Errors are only reported here. After a failed INSERT, SelektionID keeps -1,
                    ' so the text and filter steps below are skipped and -1 is returned.
                    _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
                End Try

                ' Text and filters can only be linked once a positive ID exists, either the
                ' existing one or the one just inserted.
                If Selektion.SelektionID > 0 Then
                    'Existiert Bezeichnungsverweis schon?
                    IsNewEntry = True
                    ' Text rows are keyed by selection and language, so each SpracheID gets its
                    ' own name and description, with 1 as the default.
                    _HISSQL.sqlCommand2.CommandText = "SELECT COUNT(*) FROM dbo.auswertungsselektionenbezeichnung " & _
                                                        " WHERE selektionid = @SelektionID" & _
                                                        " AND spracheid = @SpracheID"
                    _HISSQL.sqlCommand2.Parameters.Clear()
                    _HISSQL.sqlCommand2.Parameters.Add("@SelektionID", Selektion.SelektionID)
                    _HISSQL.sqlCommand2.Parameters.Add("@SpracheID", SpracheID)
                    Try
                        If CInt(_HISSQL.sqlCommand2.ExecuteScalar) > 0 Then IsNewEntry = False
                    Catch ex As Exception
                        _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
                    End Try

                    If IsNewEntry Then
                        _HISSQL.sqlCommand2.CommandText = "INSERT INTO dbo.auswertungsselektionenbezeichnung " & _
                                                              "(selektionid, bezeichnung, beschreibung, spracheid) " & _
                                                              " VALUES (@SelektionID, @Bezeichnung, @Beschreibung, @SpracheID)"
                    Else
                        _HISSQL.sqlCommand2.CommandText = "UPDATE dbo.auswertungsselektionenbezeichnung " & _
                                                            " SET bezeichnung = @Bezeichnung," & _
                                                                "      beschreibung = @Beschreibung" & _
                                                            "  WHERE selektionid = @SelektionID AND spracheid = @SpracheID"

                    End If
                    _HISSQL.sqlCommand2.Parameters.Clear()
                    _HISSQL.sqlCommand2.Parameters.Add("@SelektionID", Selektion.SelektionID)
                    _HISSQL.sqlCommand2.Parameters.Add("@Bezeichnung", Selektion.Bezeichnung)
                    ' A VB string compared with Nothing by = is also equal when it is empty, so
                    ' both Nothing and "" are stored as NULL.
                    If Selektion.Beschreibung = Nothing Then
                        _HISSQL.sqlCommand2.Parameters.Add("@Beschreibung", DBNull.Value)
                    Else
                        _HISSQL.sqlCommand2.Parameters.Add("@Beschreibung", Selektion.Beschreibung)
                    End If
                    _HISSQL.sqlCommand2.Parameters.Add("@SpracheID", SpracheID)

                    Try
                        _HISSQL.sqlCommand2.ExecuteNonQuery()
                    Catch ex As Exception
                        _HISSQL.ZeigeSQLFehler(ex.Message, Nothing, "Fehler", 0)
                    End Try

                    ' The filter links are replaced rather than merged: all old rows are deleted
                    ' first, then each filter in FilterListe is saved again.
                    LoescheAlleFilterVonSelektion(Selektion.SelektionID)
                    For Each filter As AuswertungsSelektion.SelektionsFilter In Selektion.FilterListe
                        ' Since the old link rows are already gone, the existence check in
                        ' SpeichereSelektionsFilter finds no row for a filter's ID. Each filter is
                        ' therefore inserted again and gets a new ID.
                        SpeichereSelektionsFilter(filter, Selektion.SelektionID)
                    Next
                End If
                SpeichereSelektion = Selektion.SelektionID
            Catch ex As Exception
                SpeichereSelektion = 0
            Finally
                If ConnectionStatus = ConnectionState.Closed Then _HISSQL.sqlConnection2.close()
            End Try
        End Function

        ''' <summary>
        ''' The filter IDs are read before the link rows are deleted. Reading afterwards would
        ''' return an empty list, and the filters themselves would never be removed.
        ''' </summary>
        Public Sub LoescheSelektionFilter(ByVal SelektionID As Long)
            Dim FilterListe As New List(Of Long)


            'Liste Filter von Selektion auf lesen
            FilterListe = HoleAlleFilterVonSelektion(SelektionID)

            'Alle Selektionsfilter löschen
            LoescheAlleFilterVonSelektion(SelektionID)

            ' HoleAlleFilterVonSelektion returns Nothing on error, in which case only the link
            ' rows are deleted.
            If FilterListe IsNot Nothing Then
                For Each fID As Long In FilterListe
                    ' Each linked filter is removed through AuswertungsFilter, not only its link
                    ' to this selection.
                    AuswertungsFilter.LoescheFilter(fID)
                Next
            End If

        End Sub

        ''' <summary>
        ''' Returns the filterid column of every link row of the selection, an empty list if there
        ''' are none, or Nothing after an error.
        ''' </summary>
        Public Function HoleAlleFilterVonSelektion(ByVal SelektionID As Long) As List(Of Long)
            Dim FilterListe As New List(Of Long)
            Dim objReader As HisSqlLib.HisDataReader = Nothing

            Dim ConnectionStatus As ConnectionState = _HISSQL.sqlConnection2.State
            Try
                If ConnectionStatus = ConnectionState.Closed Then _HISSQL.sqlConnection2.open()

                _HISSQL.sqlCommand2.CommandText = "SELECT filterid " & _
                                                  "FROM dbo.auswertungsselektionenfilter " & _
                                                  " WHERE selektionid = @SelektionID"
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@SelektionID", SelektionID)
                ' The reader holds the shared command and connection until it is closed, so it is
                ' closed both on success and in the error handler.
                objReader = _HISSQL.sqlCommand2.ExecuteReader
                If objReader.hasRows Then
                    While objReader.read
                        ' Item("FilterID") fetches the column selected as filterid.
                        FilterListe.Add(CLng(objReader.Item("FilterID")))
                    End While
                End If
                objReader.close()

                HoleAlleFilterVonSelektion = FilterListe
            Catch ex As Exception
                If objReader IsNot Nothing Then objReader.close()
                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
                HoleAlleFilterVonSelektion = Nothing
            Finally
                If ConnectionStatus = ConnectionState.Closed Then _HISSQL.sqlConnection2.close()
            End Try
        End Function

        ''' <summary>
        ''' Deletes the link rows only. The filters they reference stay in place.
        ''' </summary>
        Public Sub LoescheAlleFilterVonSelektion(ByVal SelektionID As Long)

            Dim ConnectionStatus As ConnectionState = _HISSQL.sqlConnection2.State
            Try
                If ConnectionStatus = ConnectionState.Closed Then _HISSQL.sqlConnection2.open()

                _HISSQL.sqlCommand2.CommandText = "DELETE FROM dbo.auswertungsselektionenfilter WHERE selektionid = @SelektionID"
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@SelektionID", SelektionID)

                _HISSQL.sqlCommand2.ExecuteNonQuery()

            Catch ex As Exception
                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
            Finally
                If ConnectionStatus = ConnectionState.Closed Then _HISSQL.sqlConnection2.close()
            End Try
        End Sub

        ''' <summary>
        ''' Inserts or updates one link row between a selection and a filter. The new or existing
        ''' row ID is written into SelektionsFilter.ID and also returned, and 0 is returned if an
        ''' exception escapes the inner handlers.
        ''' </summary>
        Public Function SpeichereSelektionsFilter(ByVal SelektionsFilter As AuswertungsSelektion.SelektionsFilter, ByVal SelektionID As Long) As Long
            Dim IsNewEntry As Boolean = True

            Dim ConnectionStatus As ConnectionState = _HISSQL.sqlConnection2.State
            Try
                If ConnectionStatus = ConnectionState.Closed Then _HISSQL.sqlConnection2.open()

                ' As with selections, -1 means the link was never stored, so no lookup is made.
                If SelektionsFilter.ID <> -1 Then
                    _HISSQL.sqlCommand2.CommandText = "SELECT COUNT(*) FROM dbo.auswertungsselektionenfilter " & _
                                                            " WHERE id = @ID"
                    _HISSQL.sqlCommand2.Parameters.Clear()
                    _HISSQL.sqlCommand2.Parameters.Add("@ID", SelektionsFilter.ID)
                    Try
                        If CInt(_HISSQL.sqlCommand2.ExecuteScalar) > 0 Then IsNewEntry = False
                    Catch ex As Exception
                        _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
                        IsNewEntry = True
                    End Try
                End If

                If IsNewEntry Then
                    ' Like the selection INSERT, the appended SELECT returns the new identity as
                    ' bigint.
                    _HISSQL.sqlCommand2.CommandText = "INSERT INTO dbo.auswertungsselektionenfilter " & _
                                                            " (selektionid, filterPos, filterid, verknuepfungsart) " & _
                                                            " VALUES " & _
                                                            " (@SelektionID, @FilterPos, @FilterID, @VerknuepfungsArt) " & _
                                                            " SELECT CAST(scope_identity() AS bigint);"
                Else
                    ' The UPDATE also rewrites selektionid, so an existing link row is moved to
                    ' the SelektionID passed in.
                    _HISSQL.sqlCommand2.CommandText = "UPDATE dbo.auswertungsselektionenfilter " & _
                                                            " SET selektionid = @SelektionID," & _
                                                                "      filterpos = @FilterPos," & _
                                                                "      filterid = @FilterID," & _
                                                                "      verknuepfungsart = @VerknuepfungsArt" & _
                                                            "  WHERE id = @ID"
                End If
                _HISSQL.sqlCommand2.Parameters.Clear()
                ' @ID is added for both statements but is only referenced by the UPDATE.
                _HISSQL.sqlCommand2.Parameters.Add("@ID", SelektionsFilter.ID)
                _HISSQL.sqlCommand2.Parameters.Add("@SelektionID", SelektionID)
                _HISSQL.sqlCommand2.Parameters.Add("@FilterPos", SelektionsFilter.FilterPosition)
                ' The filter link stores only the FilterID of the attached AuswertungsFilter, so
                ' Filter must be set before this call.
                _HISSQL.sqlCommand2.Parameters.Add("@FilterID", SelektionsFilter.Filter.FilterID)
                _HISSQL.sqlCommand2.Parameters.Add("@VerknuepfungsArt", SelektionsFilter.VerknuepfungsArt)

                Try
                    If IsNewEntry Then
                        SelektionsFilter.ID = CLng(_HISSQL.sqlCommand2.ExecuteScalar)
                    Else
                        _HISSQL.sqlCommand2.ExecuteNonQuery()
                    End If
                Catch ex As Exception
                    _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
                End Try

                SpeichereSelektionsFilter = SelektionsFilter.ID
            Catch ex As Exception
                SpeichereSelektionsFilter = 0
            Finally
                If ConnectionStatus = ConnectionState.Closed Then _HISSQL.sqlConnection2.close()
            End Try
        End Function

        ''' <summary>
        ''' Loads a selection with its text in the given language and all its filter links. The
        ''' function returns Nothing after an error.
        ''' </summary>
        Public Function HoleSelektion(ByVal SelektionID As Long, ByVal SpracheID As Integer) As AuswertungsSelektion
            Dim objReader As HisSqlLib.HisDataReader = Nothing
            Dim Selektion As New AuswertungsSelektion
            Dim SelektionsFilterListe As New List(Of AuswertungsFilter.FilterElement)

            Dim ConnectionStatus As ConnectionState = _HISSQL.sqlConnection2.State
            Try
                If ConnectionStatus = ConnectionState.Closed Then _HISSQL.sqlConnection2.open()

                ' The inner JOIN requires a text row in the requested language. Without one, no
                ' row comes back, and the selection keeps the values of a freshly created
                ' AuswertungsSelektion. ISNULL turns a missing name or description into an empty
                ' string, so the CStr conversions below never receive DBNull.
                _HISSQL.sqlCommand2.CommandText = "SELECT benutzerid, Typ, ISNULL(ASB.bezeichnung, '') AS Bezeichnung, ISNULL(ASB.beschreibung, '') AS Beschreibung" & _
                                                    " FROM dbo.auswertungsselektionen AS ASE" & _
                                                    " JOIN dbo.auswertungsselektionenbezeichnung AS ASB" & _
                                                        " ON ASE.selektionid = ASB.selektionid " & _
                                                    " WHERE ASE.selektionid = @SelektionID" & _
                                                    " AND spracheid = @SpracheID"
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@SelektionID", SelektionID)
                _HISSQL.sqlCommand2.Parameters.Add("@SpracheID", SpracheID)
                objReader = _HISSQL.sqlCommand2.ExecuteReader
                If objReader.hasRows Then
                    ' If several rows matched, each one overwrites the fields, so the last row
                    ' read wins.
                    While objReader.read
                        Selektion.SelektionID = SelektionID
                        Selektion.BenutzerID = CInt(objReader.Item("BenutzerID"))
                        Selektion.Bezeichnung = CStr(objReader.Item("Bezeichnung"))
                        Selektion.Beschreibung = CStr(objReader.Item("Beschreibung"))
                        Selektion.Typ = CType(objReader.Item("Typ"), AuswertungsSelektion.SelektionTyp)
                    End While
                End If
                objReader.close()
                ' Setting the reader to Nothing keeps the error handler from closing an already
                ' closed reader.
                objReader = Nothing

                ' Filters are loaded only when a row was found above, which set SelektionID to the
                ' requested value.
                If Selektion.SelektionID > 0 Then
                    _HISSQL.sqlCommand2.CommandText = "SELECT id, filterid, filterpos, verknuepfungsart" & _
                                                        " FROM dbo.auswertungsselektionenfilter AS ASE" & _
                                                        " WHERE selektionid = @SelektionID"
                    _HISSQL.sqlCommand2.Parameters.Clear()
                    _HISSQL.sqlCommand2.Parameters.Add("@SelektionID", SelektionID)
                    objReader = _HISSQL.sqlCommand2.ExecuteReader
                    If objReader.hasRows Then
                        While objReader.read
                            Dim SFilter As New AuswertungsSelektion.SelektionsFilter
                            SFilter.ID = CLng(objReader.Item("ID"))
                            SFilter.FilterPosition = CInt(objReader.Item("FilterPos"))
                            SFilter.VerknuepfungsArt = CType(objReader.Item("VerknuepfungsArt"), AuswertungsSelektion.VerknuepfungsArt)
                            ' A placeholder filter carrying only its FilterID is created here and
                            ' replaced by the full filter in the next loop.
                            SFilter.Filter = New AuswertungsFilter
                            SFilter.Filter.FilterID = CInt(objReader.Item("FilterID"))
                            Selektion.FilterListe.Add(SFilter)

                        End While
                    End If
                    ' The reader is closed before the full filters are fetched, so the shared
                    ' command is free again.
                    objReader.close()
                    objReader = Nothing

                    For Each Filter As AuswertungsSelektion.SelektionsFilter In Selektion.FilterListe
                        ' Each full filter is loaded with language ID 1, whatever SpracheID was
                        ' passed to this method.
                        Filter.Filter = AuswertungsFilter.HoleFilter(Filter.Filter.FilterID, 1)
                    Next

                End If

                HoleSelektion = Selektion
            Catch ex As Exception
                If objReader IsNot Nothing Then objReader.close()
                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
                HoleSelektion = Nothing
            Finally
                If ConnectionStatus = ConnectionState.Closed Then _HISSQL.sqlConnection2.close()
            End Try
        End Function

    End Class

End Namespace
