' Reads, saves and deletes schedule rows in dbo.auswertungstermine and their links to plans in
' dbo.auswertungsplaenetermine, using the connection and command held by the HISSQL object passed
' to the constructor. Each database method records the connection state first, opens the
' connection only if it was closed, and closes it in Finally only in that case, so a caller that
' already holds the connection open keeps it open. All statements share one sqlCommand2 and clear
' its parameters before each use, so calls on the same HISSQL object must not overlap. The three
' public getters all go through one private query that filters by schedule ID, by plan ID through
' the link table, or not at all. Errors are passed to ZeigeSQLFehler and turned into Nothing, 0 or
' a plain return rather than thrown.
Namespace LANVONO
<CLSCompliant(False)>
Public Class SQL_AuswertungsTermine

    ''' <summary> Eine Referenz zur Datenbank </summary>
    Private _HISSQL As HISSQL

#Region "Initialisieren"

    ''' <summary> Initialisiere diese Klasse </summary>
    ''' <param name="HIS_SQL"> Das im Programm persistent instantiierte HISSQL Objekt. </param>
    Public Sub New(ByRef HIS_SQL As HISSQL)
        ' Only the reference is stored; every later statement in this class runs through this
        ' object's sqlConnection2 and sqlCommand2.
        _HISSQL = HIS_SQL
    End Sub

#End Region

#Region "Holen"

    ''' <summary> Hole eine Liste aller Termine </summary>
    ''' <returns> Die Liste aller Termine </returns>
    Public Function HoleAlleTermine() As List(Of AuswertungsTermin)
        ' -1 for both IDs means no filter, so _HoleTermine appends the FROM clause without a
        ' WHERE.
        Return _HoleTermine(PlanID:=-1, TerminID:=-1)
    End Function

    ''' <summary> Hole einen bestimmten Termin </summary>
    ''' <param name="TerminID"> Die Eindeutige ID des Termins </param>
    ''' <returns> Das Termin Objekt. Nothing, falls der Termin nicht existiert. </returns>
    Public Function HoleTermin(TerminID As Long) As AuswertungsTermin

        Dim Ergebnis As List(Of AuswertungsTermin) = New Generic.List(Of AuswertungsTermin)
        ' _HoleTermine returns Nothing after a query error and an empty list when no row matches;
        ' the check below turns both cases into Nothing.
        Ergebnis = _HoleTermine(PlanID:=-1, TerminID:=TerminID)

        If (Ergebnis IsNot Nothing AndAlso Ergebnis.Count > 0) Then
            ' The query filters on terminid, so at most the first matching row is returned.
            Return Ergebnis(0)
        Else
            Return Nothing
        End If

    End Function

    ''' <summary> Hole eine Liste aller Termine eines Plans </summary>
    ''' <param name="PlanID"> Die Eindeutige ID des Plans </param>
    ''' <returns> Die Liste aller Termine </returns>
    Public Function HoleAlleTermineVonPlan(PlanID As Long) As List(Of AuswertungsTermin)
        ' TerminID stays -1 so the plan branch is chosen; passing PlanID -1 here would return all
        ' schedules instead.
        Return _HoleTermine(PlanID:=PlanID, TerminID:=-1)
    End Function

    ''' <summary> Hole eine Liste von Terminen </summary>
    ''' <returns> Die Liste aller Termine </returns>
    Private Function _HoleTermine(Optional PlanID As Long = -1, Optional TerminID As Long = -1) As List(Of AuswertungsTermin)

        Dim Ergebnis As List(Of AuswertungsTermin) = New Generic.List(Of AuswertungsTermin)

        Dim Reader As HisSqlLib.HisDataReader = Nothing

        ' The state is recorded before opening so that Finally closes only a connection this call
        ' opened.
        Dim vorigerStatus As ConnectionState = _HISSQL.sqlConnection2.State

        Try

            If vorigerStatus = ConnectionState.Closed Then
                _HISSQL.sqlConnection2.open()
            End If

            ' The column list is shared by all three branches, and the FROM clause is appended
            ' below depending on the filter.
            _HISSQL.sqlCommand2.CommandText = "SELECT AT.prioritaet, AT.startzeitpunkttyp, AT.datum, AT.uhrzeit, " & _
                                              "AT.montag, AT.dienstag, AT.mittwoch, AT.donnerstag, AT.freitag, " & _
                                              "AT.samstag, AT.sonntag, AT.wiederholungtage, AT.wiederholungwochen, " & _
                                              "AT.wiederholungmonate, AT.wiederholungjahre, AT.wiederholenbis, AT.monatstage, " & _
                                              "AT.letzteausfuehrung, AT.terminid "

            ' TerminID takes precedence: with PlanID 5 and TerminID 7, only the row with terminid
            ' 7 is read and the plan is ignored.
            If (TerminID <> -1) Then

                _HISSQL.sqlCommand2.CommandText &= "FROM dbo.auswertungstermine AS AT " & _
                                                   " WHERE AT.terminid = @TerminID"

            ElseIf (PlanID <> -1) Then

                ' Plan schedules are found through the link table, so only schedules with a link
                ' row for this plan are returned.
                _HISSQL.sqlCommand2.CommandText &= "FROM dbo.auswertungsplaene AS AP " & _
                                                   " JOIN dbo.auswertungsplaenetermine AS APT ON AP.auswertungsplanid = APT.auswertungsplanid " & _
                                                   " JOIN dbo.auswertungstermine AS AT ON APT.terminid = AT.terminid " & _
                                                   " WHERE AP.auswertungsplanid = @AuswertungsPlanID"

            Else

                _HISSQL.sqlCommand2.CommandText &= "FROM dbo.auswertungstermine AS AT "

            End If

            ' The shared command still holds parameters from the previous statement, so it is
            ' cleared first; both parameters are then added whichever branch was built.
            _HISSQL.sqlCommand2.Parameters.Clear()
            _HISSQL.sqlCommand2.Parameters.Add("@AuswertungsPlanID", PlanID)
            _HISSQL.sqlCommand2.Parameters.Add("@TerminID", TerminID)

            Reader = _HISSQL.sqlCommand2.ExecuteReader()

            If (Reader.hasRows) Then
                While Reader.read = True

                    ' Each row is converted inside its own Try, so a row that fails conversion is
                    ' reported and skipped while later rows still load.
                    Try

                        Dim Termin As AuswertungsTermin = New AuswertungsTermin

                        Termin.TerminID = CLng(Reader.Item("TerminID"))
                        Termin.Prioritaet = CInt(Reader.Item("Prioritaet"))
                        ' The stored integer is cast to the enum without a range check; a value
                        ' outside the defined members still becomes an enum value.
                        Termin.Startzeitpunkt = CType(CInt(Reader.Item("StartzeitpunktTyp")), AuswertungsTermin.TerminStartzeitpunkt)

                        ' A NULL date becomes Nothing; SpeichereTermin tests the same property
                        ' against Nothing to decide whether to write NULL back.
                        If (Reader.Item("Datum") Is DBNull.Value) Then
                            Termin.Datum = Nothing
                        Else
                            Termin.Datum = CDate(Reader.Item("Datum"))
                        End If

                        If (Reader.Item("Uhrzeit") Is DBNull.Value) Then
                            Termin.Uhrzeit = Nothing
                        Else
                            Termin.Uhrzeit = CType(Reader.Item("Uhrzeit"), TimeSpan)
                        End If

                        ' A NULL repetition count becomes 0, not Nothing, and SpeichereTermin then
                        ' writes 0 rather than NULL.
                        If (Reader.Item("WiederholungTage") Is DBNull.Value) Then
                            Termin.WiederholungTage = 0
                        Else
                            Termin.WiederholungTage = CInt(Reader.Item("WiederholungTage"))
                        End If

                        If (Reader.Item("WiederholungWochen") Is DBNull.Value) Then
                            Termin.WiederholungWochen = 0
                        Else
                            Termin.WiederholungWochen = CInt(Reader.Item("WiederholungWochen"))
                        End If

                        If (Reader.Item("WiederholungMonate") Is DBNull.Value) Then
                            Termin.WiederholungMonate = 0
                        Else
                            Termin.WiederholungMonate = CInt(Reader.Item("WiederholungMonate"))
                        End If

                        If (Reader.Item("WiederholungJahre") Is DBNull.Value) Then
                            Termin.WiederholungJahre = 0
                        Else
                            Termin.WiederholungJahre = CInt(Reader.Item("WiederholungJahre"))
                        End If

                        If (Reader.Item("WiederholenBis") Is DBNull.Value) Then
                            Termin.WiederholenBis = Nothing
                        Else
                            Termin.WiederholenBis = CDate(Reader.Item("WiederholenBis"))
                        End If

                        ' The day-of-month text is kept as stored, with no parsing here.
                        If (Reader.Item("MonatsTage") Is DBNull.Value) Then
                            Termin.Monatstage = Nothing
                        Else
                            Termin.Monatstage = CType(Reader.Item("Monatstage"), String)
                        End If

                        ' LetzteAusfuehrung is only read here; SpeichereTermin does not write it,
                        ' and Setze_LetzteAusfuehrung is the method that changes it.
                        If (Reader.Item("LetzteAusfuehrung") Is DBNull.Value) Then
                            Termin.LetzteAusfuehrung = Nothing
                        Else
                            Termin.LetzteAusfuehrung = CDate(Reader.Item("LetzteAusfuehrung"))
                        End If

                        ' The weekday flags are converted without a NULL check, so a NULL in any
                        ' of them throws and the row is dropped by the per-row Catch.
                        Termin.Montag = CBool(Reader.Item("Montag"))
                        Termin.Dienstag = CBool(Reader.Item("Dienstag"))
                        Termin.Mittwoch = CBool(Reader.Item("Mittwoch"))
                        Termin.Donnerstag = CBool(Reader.Item("Donnerstag"))
                        Termin.Freitag = CBool(Reader.Item("Freitag"))
                        Termin.Samstag = CBool(Reader.Item("Samstag"))
                        Termin.Sonntag = CBool(Reader.Item("Sonntag"))

                        Ergebnis.Add(Termin)

                    Catch ex As Exception

                        ' The row is reported and the loop continues with the next row.
                        Ereignisprotokoll.ZeigeFehler(0, "Ein Fehler beim Laden der Termine ist aufgetreten.", ex, "Fehler")

                    End Try

                End While
            End If

            ' Closing the reader here and setting it to Nothing stops the Finally block from
            ' closing it a second time.
            Reader.close()
            Reader = Nothing

            Return Ergebnis

        Catch ex As Exception

            ' Any error outside the row loop, such as failing to open or run the query, is
            ' reported and yields Nothing instead of a list.
            _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)

            Return Nothing

        Finally

            ' This reaches the reader only when an exception occurred after ExecuteReader and
            ' before the normal close.
            If Reader IsNot Nothing Then
                Reader.close()
            End If

            ' The connection is closed only if it was closed on entry.
            If vorigerStatus = ConnectionState.Closed Then
                _HISSQL.sqlConnection2.close()
            End If

        End Try

    End Function

#End Region

#Region "Speichern"

    ''' <summary> Speichere einen Termin </summary>
    ''' <param name="Termin"> Der zu speichernde Termin </param>
    ''' <param name="PlanID"> Die Eindeutige ID des Plans, zu dem dieser Termin gehört </param>
    ''' <returns> Die ID des Termins, oder 0 bei fehlerhafter Erstellung </returns>
    Public Function SpeichereTermin(Termin As AuswertungsTermin, PlanID As Long) As Long

        ' As in the other methods, the entry state decides whether Finally closes the connection.
        Dim vorigerStatus As ConnectionState = _HISSQL.sqlConnection2.State

        Try

            If vorigerStatus = ConnectionState.Closed Then
                _HISSQL.sqlConnection2.open()
            End If

            Dim dbTerminID As Long

            ' Prüfen ob der Eintrag bereits existiert
            _HISSQL.sqlCommand2.CommandText = "SELECT ISNULL(terminid, 0) FROM dbo.auswertungstermine WHERE terminid = @TerminID"
            _HISSQL.sqlCommand2.Parameters.Clear()
            _HISSQL.sqlCommand2.Parameters.Add("@TerminID", Termin.TerminID)

            ' ExecuteScalar returns Nothing when no row matches, and CLng(Nothing) is 0, so a new
            ' schedule with TerminID 0 and an ID no longer in the table both lead to an insert.
            dbTerminID = CLng(_HISSQL.sqlCommand2.ExecuteScalar)

            ' The insert omits terminid and the database assigns it; a schedule whose ID 42 was
            ' deleted meanwhile is inserted again under whatever new ID is generated.
            If (dbTerminID = 0) Then
                ' Einfügen
                _HISSQL.sqlCommand2.CommandText = "INSERT INTO dbo.auswertungstermine ( prioritaet, startzeitpunkttyp, datum, uhrzeit," & _
                                                  "montag, dienstag, mittwoch, donnerstag, freitag, samstag, sonntag," & _
                                                  "wiederholungtage, wiederholungwochen, wiederholungmonate, wiederholungjahre, wiederholenbis, monatstage ) " & _
                                                  " VALUES " & _
                                                  " (@Prioritaet, @StartzeitpunktTyp, @Datum, @Uhrzeit, " & _
                                                  "  @Montag, @Dienstag, @Mittwoch, @Donnerstag, @Freitag, @Samstag, @Sonntag, " & _
                                                  "  @WiederholungTage, @WiederholungWochen, @WiederholungMonate, @WiederholungJahre, @WiederholenBis, @MonatsTage ) " & _
                                                  " SELECT CAST(scope_identity() AS bigint);"
            Else
                ' Updaten
                _HISSQL.sqlCommand2.CommandText = "UPDATE dbo.auswertungstermine SET " & _
                                                  "prioritaet = @Prioritaet, " & _
                                                  " startzeitpunkttyp = @StartzeitpunktTyp, " & _
                                                  " datum = @Datum, " & _
                                                  " uhrzeit = @Uhrzeit, " & _
                                                  " montag = @Montag, " & _
                                                  " dienstag = @Dienstag, " & _
                                                  " mittwoch = @Mittwoch, " & _
                                                  " donnerstag = @Donnerstag, " & _
                                                  " freitag = @Freitag, " & _
                                                  " samstag = @Samstag, " & _
                                                  " sonntag = @Sonntag, " & _
                                                  " wiederholungtage = @WiederholungTage, " & _
                                                  " wiederholungwochen = @WiederholungWochen, " & _
                                                  " wiederholungmonate = @WiederholungMonate, " & _
                                                  " wiederholungjahre = @WiederholungJahre, " & _
                                                  " wiederholenbis = @WiederholenBis, " & _
                                                  " monatstage = @MonatsTage " & _
                                                  " WHERE terminid = @TerminID"
            End If

            ' A single parameter set serves both the INSERT and the UPDATE, so it is built after
            ' the branch is chosen.
            _HISSQL.sqlCommand2.Parameters.Clear()
            _HISSQL.sqlCommand2.Parameters.Add("@TerminID", Termin.TerminID)
            _HISSQL.sqlCommand2.Parameters.Add("@AuswertungsPlanID", PlanID)
            _HISSQL.sqlCommand2.Parameters.Add("@Prioritaet", Termin.Prioritaet)
            _HISSQL.sqlCommand2.Parameters.Add("@StartzeitpunktTyp", CInt(Termin.Startzeitpunkt))
            ' A date equal to Nothing is written as NULL, matching how _HoleTermine reads a NULL
            ' date.
            If (Termin.Datum = Nothing) Then
                _HISSQL.sqlCommand2.Parameters.Add("@Datum", DBNull.Value)
            Else
                _HISSQL.sqlCommand2.Parameters.Add("@Datum", Termin.Datum)
            End If
            If (Termin.Uhrzeit = Nothing) Then
                _HISSQL.sqlCommand2.Parameters.Add("@Uhrzeit", DBNull.Value)
            Else
                _HISSQL.sqlCommand2.Parameters.Add("@Uhrzeit", Termin.Uhrzeit)
            End If

            _HISSQL.sqlCommand2.Parameters.Add("@Montag", Termin.Montag)
            _HISSQL.sqlCommand2.Parameters.Add("@Dienstag", Termin.Dienstag)
            _HISSQL.sqlCommand2.Parameters.Add("@Mittwoch", Termin.Mittwoch)
            _HISSQL.sqlCommand2.Parameters.Add("@Donnerstag", Termin.Donnerstag)
            _HISSQL.sqlCommand2.Parameters.Add("@Freitag", Termin.Freitag)
            _HISSQL.sqlCommand2.Parameters.Add("@Samstag", Termin.Samstag)
            _HISSQL.sqlCommand2.Parameters.Add("@Sonntag", Termin.Sonntag)
            _HISSQL.sqlCommand2.Parameters.Add("@WiederholungTage", Termin.WiederholungTage)
            _HISSQL.sqlCommand2.Parameters.Add("@WiederholungWochen", Termin.WiederholungWochen)
            _HISSQL.sqlCommand2.Parameters.Add("@WiederholungMonate", Termin.WiederholungMonate)
            _HISSQL.sqlCommand2.Parameters.Add("@WiederholungJahre", Termin.WiederholungJahre)
            If (Termin.WiederholenBis = Nothing) Then
                _HISSQL.sqlCommand2.Parameters.Add("@WiederholenBis", DBNull.Value)
            Else
                _HISSQL.sqlCommand2.Parameters.Add("@WiederholenBis", Termin.WiederholenBis)
            End If

            ' A Monatstage value that compares equal to Nothing is saved as NULL.
            If (Termin.Monatstage = Nothing) Then
                _HISSQL.sqlCommand2.Parameters.Add("@MonatsTage", DBNull.Value)
            Else
                _HISSQL.sqlCommand2.Parameters.Add("@MonatsTage", Termin.Monatstage)
            End If


            If (dbTerminID = 0) Then
                ' The trailing SELECT CAST(scope_identity() AS bigint) returns the new identity
                ' from the same statement, and it is stored in Termin.TerminID so the link step
                ' and the return value use it.
                Termin.TerminID = CLng(_HISSQL.sqlCommand2.ExecuteScalar)
            Else
                _HISSQL.sqlCommand2.ExecuteNonQuery()
            End If

            ' Verbindungseinträge eintragen

            If Termin.TerminID <> 0 Then

                ' Linking happens only when a nonzero ID is present after the save.
                Dim dbVerbindungID As Long = 0

                ' Ist die Verbindung bereits eingetragen?
                _HISSQL.sqlCommand2.CommandText = "SELECT ISNULL(id, 0)" & _
                                                  " FROM dbo.auswertungsplaenetermine " & _
                                                  " WHERE terminid = @TerminID AND auswertungsplanid = @AuswertungsPlanID"
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@AuswertungsPlanID", PlanID)
                _HISSQL.sqlCommand2.Parameters.Add("@TerminID", Termin.TerminID)

                Try
                    ' A missing link row gives Nothing, which CLng turns into 0; if this lookup
                    ' fails, the error is reported and the value stays 0, so an insert is still
                    ' tried.
                    dbVerbindungID = CLng(_HISSQL.sqlCommand2.ExecuteScalar)
                Catch ex As Exception
                    _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
                End Try

                ' The existing link is checked first, so saving the same schedule for the same
                ' plan again adds no duplicate link; saving it for another plan adds a second link
                ' instead of moving it.
                If dbVerbindungID = 0 Then
                    _HISSQL.sqlCommand2.CommandText = "INSERT INTO dbo.auswertungsplaenetermine " & _
                                                      " ( auswertungsplanid, terminid) " & _
                                                      " VALUES " & _
                                                      " (@AuswertungsPlanID, @TerminID)"
                    _HISSQL.sqlCommand2.Parameters.Clear()
                    _HISSQL.sqlCommand2.Parameters.Add("@AuswertungsPlanID", PlanID)
                    _HISSQL.sqlCommand2.Parameters.Add("@TerminID", Termin.TerminID)

                    Try
                        ' An error inserting the link is reported here, and the method still
                        ' returns the schedule ID.
                        _HISSQL.sqlCommand2.ExecuteNonQuery()
                    Catch ex As Exception
                        _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
                    End Try
                End If

            End If

            ' A nonzero return means the schedule row was saved, whether or not the link step
            ' succeeded.
            Return Termin.TerminID

        Catch ex As Exception

            _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)

            ' 0 signals failure to the caller, as stated in the return description.
            Return 0

        Finally

            If vorigerStatus = ConnectionState.Closed Then
                _HISSQL.sqlConnection2.close()
            End If

        End Try

    End Function

#End Region

#Region "Löschen"

    ''' <summary> Lösche den Termin </summary>
    ''' <param name="TerminID"> Die Eindeutige ID des Termins </param>
    Public Sub LoescheTermin(TerminID As Long)

        ' The connection is handled the same way as in the other methods.
        Dim vorigerStatus As ConnectionState = _HISSQL.sqlConnection2.State

        Try

            If vorigerStatus = ConnectionState.Closed Then
                _HISSQL.sqlConnection2.open()
            End If

            ' The call on AuswertungsAufgabe runs before either DELETE, and an exception from it
            ' skips both deletes and goes to ZeigeSQLFehler.
            AuswertungsAufgabe.AufgabeVonTerminLoeschen(TerminID)

            ' Löschen der Verbindung
            _HISSQL.sqlCommand2.CommandText = "DELETE FROM dbo.auswertungsplaenetermine WHERE terminid = @TerminID"
            _HISSQL.sqlCommand2.Parameters.Clear()
            _HISSQL.sqlCommand2.Parameters.Add("@TerminID", TerminID)
            ' Link rows for this schedule are removed for every plan before the schedule row
            ' itself is deleted.
            _HISSQL.sqlCommand2.ExecuteNonQuery()

            ' Löschen
            _HISSQL.sqlCommand2.CommandText = "DELETE FROM dbo.auswertungstermine WHERE terminid = @TerminID"
            _HISSQL.sqlCommand2.Parameters.Clear()
            _HISSQL.sqlCommand2.Parameters.Add("@TerminID", TerminID)
            ' An ID with no matching row affects no rows and raises no error.
            _HISSQL.sqlCommand2.ExecuteNonQuery()

        Catch ex As Exception

            _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)

        Finally

            If vorigerStatus = ConnectionState.Closed Then
                _HISSQL.sqlConnection2.close()
            End If

        End Try

    End Sub

#End Region

#Region "Termin speziell"

    ''' <summary> Setze den Zeitpunkt der letzten Ausführung des Termins </summary>
    ''' <param name="TerminID"> Die Eindeutige ID des Termins </param>
    ''' <param name="LetzteAusfuehrung"> Datum/Zeit der letzten Ausführung </param>
    Public Sub Setze_LetzteAusfuehrung(TerminID As Long, LetzteAusfuehrung As DateTime)

        Dim vorigerStatus As ConnectionState = _HISSQL.sqlConnection2.State

        Try

            If vorigerStatus = ConnectionState.Closed Then
                _HISSQL.sqlConnection2.open()
            End If

            _HISSQL.sqlCommand2.CommandText = "UPDATE dbo.auswertungstermine " & _
                                              " SET letzteausfuehrung = @LetzteAusfuehrung " & _
                                              " WHERE terminid = @TerminID"
            _HISSQL.sqlCommand2.Parameters.Clear()
            _HISSQL.sqlCommand2.Parameters.Add("@TerminID", TerminID)
            ' LetzteAusfuehrung is a DateTime, so Nothing here is its default value, and passing
            ' it clears the column to NULL; Hole_LetzteAusfuehrung then returns Nothing again.
            If LetzteAusfuehrung = Nothing Then
                _HISSQL.sqlCommand2.Parameters.Add("@LetzteAusfuehrung", DBNull.Value)
            Else
                _HISSQL.sqlCommand2.Parameters.Add("@LetzteAusfuehrung", LetzteAusfuehrung)
            End If

            ' An unknown TerminID updates no rows and does not raise an error.
            _HISSQL.sqlCommand2.ExecuteNonQuery()

        Catch ex As Exception

            _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)

        Finally

            If vorigerStatus = ConnectionState.Closed Then
                _HISSQL.sqlConnection2.close()
            End If

        End Try

    End Sub

    ''' <summary> Hole den Zeitpunkt der letzten Ausführung des Termins </summary>
    ''' <param name="TerminID"> Die Eindeutige ID des Termins </param>
    ''' <returns> Datum/Zeit der letzten Ausführung </returns>
    Public Function Hole_LetzteAusfuehrung(TerminID As Long) As DateTime

        Dim Daten As DateTime = Nothing
        Dim rval As Object = Nothing

        Dim vorigerStatus As ConnectionState = _HISSQL.sqlConnection2.State

        ' Open runs before the Try, so an error while opening reaches the caller instead of
        ' ZeigeSQLFehler, although Finally is not reached in that case.
        If vorigerStatus = ConnectionState.Closed Then
            _HISSQL.sqlConnection2.open()
        End If

        Try

            _HISSQL.sqlCommand2.CommandText = "SELECT letzteausfuehrung" & _
                                              " FROM dbo.auswertungstermine" & _
                                              " WHERE terminid = @TerminID"
            _HISSQL.sqlCommand2.Parameters.Clear()
            _HISSQL.sqlCommand2.Parameters.Add("@TerminID", TerminID)
            ' ExecuteScalar gives DBNull.Value when the column is NULL and Nothing when no row
            ' matches.
            rval = _HISSQL.sqlCommand2.ExecuteScalar

            If rval Is DBNull.Value Then
                Daten = Nothing
            Else
                ' For a missing row rval is Nothing, and CDate(Nothing) is the default DateTime,
                ' so an unknown ID and a NULL value both give the same result.
                Daten = CDate(rval)
            End If

            Return Daten

        Catch ex As Exception

            ' After the error is reported the function reaches End Function without a Return and
            ' yields the default DateTime, the same value as when no time is stored.
            _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)

        Finally

            ' The connection is closed only if this call opened it.
            If vorigerStatus = ConnectionState.Closed Then
                _HISSQL.sqlConnection2.close()
            End If

        End Try

    End Function

#End Region

End Class
End Namespace
