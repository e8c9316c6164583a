' Keeps the rows of dbo.auswertungsaufgaben in step with their schedule entries (Termine) and
' moves each task through its states. ErzeugeAktuelleAufgabe creates or refreshes the pending row
' for a Termin, AufgabenFreigeben moves due rows from waiting-for-start to waiting-for-worker,
' WartendeAufgabeHolen lets a worker claim one and mark it running, and BeendeAufgabe records the
' end status. Every method runs its SQL through the one sqlConnection2 and sqlCommand2 of the
' shared HISSQL object, so each clears the parameters and sets new command text before executing.
' Each opens the connection only when it found it closed and closes it only then. Failures go to
' ZeigeSQLFehler and are not rethrown; WartendeAufgabeHolen instead rolls back and returns 0
' without reporting.
Imports HisSqlLib

Namespace LANVONO

    <CLSCompliant(False)> Public Class SQL_AuswertungsAufgaben

        ''' <summary>
        ''' Shared database wrapper whose sqlConnection2 and sqlCommand2 every method reuses, so a
        ''' method must not rely on command text or parameters left by an earlier call.
        ''' </summary>
        Private _HISSQL As MiroRo.LANVONO.HISSQL
        Sub New(ByRef HIS_SQL As HISSQL)
            _HISSQL = HIS_SQL
        End Sub

        ''' <summary>
        ''' Keeps at most one pending row per Termin up to date: it looks for a row of this TerminID
        ''' that still waits (for its start time or for a worker), updates that row if found, and
        ''' otherwise inserts a new one. The resulting id is written back into Aufgabe.AufgabeID and
        ''' returned; -1 means the statement failed.
        ''' </summary>
        Public Function ErzeugeAktuelleAufgabe(Aufgabe As AuswertungsAufgabe) As Long
            ' The state is remembered before opening so that the Finally block closes the
            ' connection only if this method opened it; a caller that holds it open keeps it open.
            Dim ConnState As ConnectionState = _HISSQL.sqlConnection2.State

            Try
                If ConnState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.Open()
                End If

                ' Rows that are running or finished are ignored here, so a Termin whose task
                ' already runs gets a fresh row instead of having the running one overwritten. If
                ' several waiting rows match, ExecuteScalar yields the first one returned and only
                ' that row is updated.
                _HISSQL.sqlCommand2.CommandText = "SELECT ISNULL(aufgabeid, 0) " & _
                                                  "FROM dbo.auswertungsaufgaben " & _
                                                  " WHERE terminid = @TerminID AND ([status] = @Status1 OR [status] = @Status2)"
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@TerminID", Aufgabe.TerminID)
                _HISSQL.sqlCommand2.Parameters.Add("@Status1", AuswertungsAufgabe.AufgabenStatus.WartetAufStartzeitpunkt)
                _HISSQL.sqlCommand2.Parameters.Add("@Status2", AuswertungsAufgabe.AufgabenStatus.WartetAufWorker)
                Aufgabe.AufgabeID = _HISSQL.sqlCommand2.ExecuteScalar()
                ' A lookup that found no waiting row leaves 0 here, which selects the insert path.
                If Aufgabe.AufgabeID = 0 Then
                    ' The SELECT in the same batch returns the identity created by this INSERT, so
                    ' ExecuteScalar below yields the new aufgabeid directly.
                    _HISSQL.sqlCommand2.CommandText = "INSERT INTO dbo.auswertungsaufgaben " & _
                                                      " ( terminid, naechstertermin, prioritaet,  startzeitpunkttyp, [status]) " & _
                                                      " VALUES " & _
                                                      " (@TerminID, @NaechsterTermin, @Prioritaet, @StartzeitpunktTyp, @Status) " & _
                                                      "SELECT CAST(scope_identity() AS bigint);"
                Else
                    _HISSQL.sqlCommand2.CommandText = "UPDATE dbo.auswertungsaufgaben " & _
                                                      " SET naechstertermin = @NaechsterTermin, " & _
                                                      "     prioritaet = @Prioritaet, " & _
                                                      "     startzeitpunkttyp = @StartzeitpunktTyp, " & _
                                                      "     [status] = @Status " & _
                                                      " WHERE aufgabeid = @AufgabeID"
                End If

                ' One parameter set serves both statements; the INSERT uses every name except
                ' @AufgabeID and the UPDATE every name except @TerminID.
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@AufgabeID", Aufgabe.AufgabeID)
                _HISSQL.sqlCommand2.Parameters.Add("@TerminID", Aufgabe.TerminID)
                _HISSQL.sqlCommand2.Parameters.Add("@NaechsterTermin", Aufgabe.NaechsterTermin)
                _HISSQL.sqlCommand2.Parameters.Add("@Prioritaet", Aufgabe.Prioritaet)
                _HISSQL.sqlCommand2.Parameters.Add("@StartzeitpunktTyp", CInt(Aufgabe.StartzeitpunktTyp))
                _HISSQL.sqlCommand2.Parameters.Add("@Status", CInt(Aufgabe.Status))
                ' AufgabeID is still 0 only on the insert path, so this repeats the decision made
                ' above to pick the call that returns a value.
                If Aufgabe.AufgabeID = 0 Then
                    Aufgabe.AufgabeID = _HISSQL.sqlCommand2.ExecuteScalar
                Else
                    _HISSQL.sqlCommand2.ExecuteNonQuery()
                End If

                Return Aufgabe.AufgabeID

            Catch ex As Exception
                ' The error is shown and -1 returned; Aufgabe.AufgabeID may already hold the id
                ' found by the lookup even though the write failed.
                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
                Return (-1)
            Finally
                If ConnState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.Close()
                End If
            End Try

        End Function

        ''' <summary>
        ''' Releases every task of the given start-time type whose naechstertermin has been reached
        ''' by the database server clock. Example: a row waiting for its start time with
        ''' naechstertermin 08:00 becomes WartetAufWorker when this runs at 08:05, but stays
        ''' untouched at 07:55.
        ''' </summary>
        Public Sub AufgabenFreigeben(AufgabenArt As AuswertungsTermin.TerminStartzeitpunkt)
            Dim ConnState As ConnectionState = _HISSQL.sqlConnection2.State

            Try
                If ConnState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.Open()
                End If

                _HISSQL.sqlCommand2.CommandText = "UPDATE dbo.auswertungsaufgaben " & _
                                                  " SET [status] = @StatusWartetAufWorker " & _
                                                  " WHERE [status] = @StatusWartetAufStartzeitpunkt " & _
                                                  "AND SYSDATETIME() >= naechstertermin " & _
                                                  "AND startzeitpunkttyp = @StartzeitpunktTyp"
                _HISSQL.sqlCommand2.Parameters.Clear()
                ' Compared with the startzeitpunkttyp column, which ErzeugeAktuelleAufgabe fills
                ' from Aufgabe.StartzeitpunktTyp.
                _HISSQL.sqlCommand2.Parameters.Add("@StartzeitpunktTyp", AufgabenArt)
                _HISSQL.sqlCommand2.Parameters.Add("@StatusWartetAufWorker", AuswertungsAufgabe.AufgabenStatus.WartetAufWorker)
                _HISSQL.sqlCommand2.Parameters.Add("@StatusWartetAufStartzeitpunkt", AuswertungsAufgabe.AufgabenStatus.WartetAufStartzeitpunkt)
                _HISSQL.sqlCommand2.ExecuteNonQuery()

            Catch ex As Exception
                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
            Finally
                If ConnState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.Close()
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Removes only the rows of this Termin that are still waiting or running; rows in any
        ''' other status, such as an end status set through BeendeAufgabe, stay in the table.
        ''' </summary>
        Public Sub AufgabeVonTerminDeaktivieren(TerminID As Long)
            Dim ConnState As ConnectionState = _HISSQL.sqlConnection2.State

            Try
                If ConnState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.Open()
                End If

                _HISSQL.sqlCommand2.CommandText = "DELETE " & _
                                                      "FROM dbo.auswertungsaufgaben " & _
                                                      " WHERE [status] IN (@Status1, @Status2, @Status3) AND terminid = @TerminID"
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@TerminID", TerminID)
                _HISSQL.sqlCommand2.Parameters.Add("@Status1", AuswertungsAufgabe.AufgabenStatus.WartetAufStartzeitpunkt)
                _HISSQL.sqlCommand2.Parameters.Add("@Status2", AuswertungsAufgabe.AufgabenStatus.WartetAufWorker)
                _HISSQL.sqlCommand2.Parameters.Add("@Status3", AuswertungsAufgabe.AufgabenStatus.Laeuft)
                _HISSQL.sqlCommand2.ExecuteNonQuery()

            Catch ex As Exception
                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
            Finally
                If ConnState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.Close()
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Unlike AufgabeVonTerminDeaktivieren, this removes every row of the Termin whatever its
        ''' status.
        ''' </summary>
        Public Sub AufgabeVonTerminLoeschen(TerminID As Long)
            Dim ConnState As ConnectionState = _HISSQL.sqlConnection2.State

            Try
                If ConnState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.Open()
                End If

                _HISSQL.sqlCommand2.CommandText = "DELETE " & _
                                                  "FROM dbo.auswertungsaufgaben " & _
                                                  " WHERE terminid = @TerminID"
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@TerminID", TerminID)
                _HISSQL.sqlCommand2.ExecuteNonQuery()

            Catch ex As Exception
                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
            Finally
                If ConnState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.Close()
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Lets a worker claim the next waiting task and returns its aufgabeid, or 0 when nothing
        ''' waits, another worker claimed it first, or an error occurred. The pick is ordered by
        ''' naechstertermin, then prioritaet ascending. Example: A and B both at 09:00 with
        ''' prioritaet 5 and 1 gives B. Both statements run in one transaction that is committed
        ''' even when nothing was claimed.
        ''' </summary>
        Public Function WartendeAufgabeHolen(WorkerID As Long) As Long
            Dim AufgabeID As Long = 0
            Dim Transaktion As HisTransaction = Nothing
            Dim ConnState As ConnectionState = _HISSQL.sqlConnection2.State

            Try
                If ConnState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.Open()
                End If
                ' The transaction is attached to the shared command and detached again in Finally,
                ' so later methods using the same command do not run under a finished transaction.
                Transaktion = _HISSQL.sqlConnection2.BeginTransaction()
                _HISSQL.sqlCommand2.Transaction = Transaktion

                _HISSQL.sqlCommand2.CommandText = "SELECT TOP 1 ISNULL(aufgabeid, 0) " & _
                                                  "FROM dbo.auswertungsaufgaben " & _
                                                  " WHERE [status] = @Status " & _
                                                  " ORDER BY naechstertermin, prioritaet"
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@Status", AuswertungsAufgabe.AufgabenStatus.WartetAufWorker)
                ' With no waiting row ExecuteScalar returns Nothing, and CLng turns that into 0,
                ' which skips the claim.
                AufgabeID = CLng(_HISSQL.sqlCommand2.ExecuteScalar())

                If AufgabeID > 0 Then
                    ' The update claims the job only while it still waits: a worker that claimed it
                    ' in between has changed the status, so no row changes and 0 is returned.
                    _HISSQL.sqlCommand2.CommandText = "UPDATE dbo.auswertungsaufgaben " & _
                                                        " SET [status] = @Status, " & _
                                                        "     workerid = @WorkerID, " & _
                                                        "     gestartetum = SYSDATETIME() " & _
                                                        " WHERE aufgabeid = @AufgabeID AND [status] = @AlterStatus"
                    _HISSQL.sqlCommand2.Parameters.Clear()
                    _HISSQL.sqlCommand2.Parameters.Add("@AufgabeID", AufgabeID)
                    _HISSQL.sqlCommand2.Parameters.Add("@WorkerID", WorkerID)
                    _HISSQL.sqlCommand2.Parameters.Add("@Status", AuswertungsAufgabe.AufgabenStatus.Laeuft)
                    _HISSQL.sqlCommand2.Parameters.Add("@AlterStatus", AuswertungsAufgabe.AufgabenStatus.WartetAufWorker)
                    ' A claim that changed no row means the job is gone; returning 0 tells the
                    ' worker it got nothing.
                    If _HISSQL.sqlCommand2.ExecuteNonQuery() = 0 Then AufgabeID = 0
                End If

                Transaktion.Commit()
                Return AufgabeID

            Catch ex As Exception
                ' Transaktion stays Nothing if opening the connection or starting the transaction
                ' failed, and then there is nothing to roll back.
                If Not Transaktion Is Nothing Then
                    Transaktion.Rollback()
                End If
                Return (0)
            Finally
                _HISSQL.sqlCommand2.Transaction = Nothing
                If ConnState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.Close()
                End If
            End Try

        End Function

        ''' <summary>
        ''' Finds the evaluation plan a task belongs to by going from the task's terminid through
        ''' dbo.auswertungsplaenetermine to dbo.auswertungsplaene. Returns 0 when no plan is linked,
        ''' because ExecuteScalar then yields Nothing and CLng gives 0, and -1 when the query fails.
        ''' A Termin linked to several plans yields the first returned.
        ''' </summary>
        Public Function PlanVonAufgabeHolen(AufgabeID As Long) As Long
            Dim ConnState As ConnectionState = _HISSQL.sqlConnection2.State

            Try
                If ConnState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.Open()
                End If

                _HISSQL.sqlCommand2.CommandText = "SELECT ISNULL(AP.auswertungsplanid, 0) " & _
                                                  "FROM dbo.auswertungsplaene AS AP " & _
                                                  "JOIN dbo.auswertungsplaenetermine AS APT " & _
                                                  "ON AP.auswertungsplanid = APT.auswertungsplanid " & _
                                                  "LEFT JOIN dbo.auswertungsaufgaben AS AA " & _
                                                  "ON APT.terminid = AA.terminid " & _
                                                  "WHERE AA.aufgabeid = @AufgabeID "
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@AufgabeID", AufgabeID)
                Return CLng(_HISSQL.sqlCommand2.ExecuteScalar())

            Catch ex As Exception
                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
                Return (-1)
            Finally
                If ConnState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.Close()
                End If
            End Try

        End Function

        ''' <summary>
        ''' Returns the earliest naechstertermin among all rows of the task's Termin, not just the
        ''' given task's own date.
        ''' </summary>
        Public Function ErstesStartDatumVonAufgabeHolen(AufgabeID As Long) As Date
            Dim Startdatum As Date = Nothing
            Dim ConnState As ConnectionState = _HISSQL.sqlConnection2.State

            Try
                If ConnState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.Open()
                End If

                ' The connection is already open here, so Hole_TerminID finds it open and leaves
                ' it open for the query below. A task that is not found gives TerminID 0.
                Dim iTerminid As Long = Hole_TerminID(AufgabeID)

                _HISSQL.sqlCommand2.CommandText = "SELECT MIN(naechstertermin) FROM dbo.auswertungsaufgaben WHERE terminid = @TerminID "
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@TerminID", iTerminid)
                Startdatum = _HISSQL.sqlCommand2.ExecuteScalar

                Return Startdatum

            Catch ex As Exception
                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
            Finally
                If ConnState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.Close()
                End If
            End Try

        End Function

        ''' <summary>
        ''' Resets the start time to the server's current time; WartendeAufgabeHolen already sets it
        ''' when a worker claims the task.
        ''' </summary>
        Public Sub Setze_GestartetUm(AufgabeID As Long)
            Dim ConnState As ConnectionState = _HISSQL.sqlConnection2.State

            Try
                If ConnState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.Open()
                End If

                _HISSQL.sqlCommand2.CommandText = "UPDATE dbo.auswertungsaufgaben " & _
                                                    " SET gestartetum = SYSDATETIME() " & _
                                                    " WHERE aufgabeid = @AufgabeID"
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@AufgabeID", AufgabeID)
                _HISSQL.sqlCommand2.ExecuteNonQuery()

            Catch ex As Exception
                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
            Finally
                If ConnState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.Close()
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Ends a task by storing the server time as beendetum together with the status the caller
        ''' chooses; no check is made on the current status.
        ''' </summary>
        Public Sub BeendeAufgabe(AufgabeID As Long, NeuerStatus As AuswertungsAufgabe.AufgabenStatus)
            Dim ConnState As ConnectionState = _HISSQL.sqlConnection2.State

            Try
                If ConnState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.Open()
                End If

                _HISSQL.sqlCommand2.CommandText = "UPDATE dbo.auswertungsaufgaben " & _
                                                    " SET beendetum = SYSDATETIME(), " & _
                                                    "     [status] = @Status " & _
                                                    " WHERE aufgabeid = @AufgabeID"
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@AufgabeID", AufgabeID)
                _HISSQL.sqlCommand2.Parameters.Add("@Status", NeuerStatus)
                _HISSQL.sqlCommand2.ExecuteNonQuery()

            Catch ex As Exception
                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
            Finally
                If ConnState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.Close()
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Writes a note for the task. With bAddText it appends to the stored text, otherwise it
        ''' replaces it. Example: stored "A", new "B" gives "A", a CRLF and "B" when appending, and
        ''' just "B" when replacing. When the stored text is empty, the appended text gets no
        ''' leading line break.
        ''' </summary>
        Public Sub Setze_Hinweise(AufgabeID As Long, strHinweistext As String, bAddText As Boolean)
            Dim ConnState As ConnectionState = _HISSQL.sqlConnection2.State

            Try
                If ConnState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.Open()
                End If

                Dim strEintrag As String = ""
                If bAddText Then
                    _HISSQL.sqlCommand2.CommandText = "SELECT hinweise " & _
                                                      "FROM dbo.auswertungsaufgaben " & _
                                                      "WHERE aufgabeid = @AufgabeID"
                    _HISSQL.sqlCommand2.Parameters.Clear()
                    _HISSQL.sqlCommand2.Parameters.Add("@AufgabeID", AufgabeID)
                    ' A missing row yields Nothing and a NULL column yields DBNull; Convert.ToString
                    ' turns both into an empty string.
                    strEintrag = Convert.ToString(_HISSQL.sqlCommand2.ExecuteScalar())
                    ' The separator is added only after existing text, so the first note does not
                    ' start with an empty line.
                    If strEintrag <> String.Empty Then
                        strEintrag &= vbCrLf
                    End If
                End If

                _HISSQL.sqlCommand2.CommandText = "UPDATE dbo.auswertungsaufgaben " & _
                                                  " SET hinweise = @Hinweise" & _
                                                  " WHERE aufgabeid = @AufgabeID"
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@Hinweise", strEintrag & strHinweistext)
                _HISSQL.sqlCommand2.Parameters.Add("@AufgabeID", AufgabeID)
                _HISSQL.sqlCommand2.ExecuteNonQuery()

            Catch ex As Exception
                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
            Finally
                If ConnState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.Close()
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Changes only the status and leaves gestartetum and beendetum as they are, unlike
        ''' WartendeAufgabeHolen and BeendeAufgabe.
        ''' </summary>
        Public Sub Setze_Status(AufgabeID As Long, Status As AuswertungsAufgabe.AufgabenStatus)
            Dim ConnState As ConnectionState = _HISSQL.sqlConnection2.State

            Try
                If ConnState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.Open()
                End If

                _HISSQL.sqlCommand2.CommandText = "UPDATE dbo.auswertungsaufgaben " & _
                                                  " SET [status] = @Status " & _
                                                  " WHERE aufgabeid = @AufgabeID"
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@AufgabeID", AufgabeID)
                _HISSQL.sqlCommand2.Parameters.Add("@Status", Status)
                _HISSQL.sqlCommand2.ExecuteNonQuery()

            Catch ex As Exception
                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
            Finally
                If ConnState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.Close()
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Returns the task's naechstertermin, with DateTime.MinValue standing for "no date". It is
        ''' returned for a NULL column, for a task that does not exist and after an error.
        ''' </summary>
        Public Function Hole_NaechsterTermin(AufgabeID As Long) As Date
            Dim dTermin As DateTime = System.DateTime.MinValue
            Dim ConnState As ConnectionState = _HISSQL.sqlConnection2.State
            Dim tmpObjekt As Object

            Try
                If ConnState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.Open()
                End If

                _HISSQL.sqlCommand2.CommandText = "SELECT naechstertermin " & _
                                                    "FROM dbo.auswertungsaufgaben " & _
                                                    " WHERE aufgabeid = @AufgabeID"
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@AufgabeID", AufgabeID)
                tmpObjekt = _HISSQL.sqlCommand2.ExecuteScalar
                ' A missing row gives Nothing rather than DBNull and goes to the CDate branch,
                ' where Nothing converts to the default Date, which equals DateTime.MinValue.
                If tmpObjekt Is DBNull.Value Then
                    dTermin = System.DateTime.MinValue
                Else
                    dTermin = CDate(tmpObjekt)
                End If

                Return dTermin

            Catch ex As Exception
                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
                Return System.DateTime.MinValue
            Finally
                If ConnState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.Close()
                End If
            End Try

        End Function

        ''' <summary>
        ''' Returns the Termin of a task. The value is 0 for a NULL terminid through ISNULL, for a
        ''' missing row through CLng of Nothing, and after an error. ErstesStartDatumVonAufgabeHolen
        ''' calls this while it holds the connection open.
        ''' </summary>
        Public Function Hole_TerminID(AufgabeID As Long) As Long
            Dim ConnState As ConnectionState = _HISSQL.sqlConnection2.State

            Try
                If ConnState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.Open()
                End If

                _HISSQL.sqlCommand2.CommandText = "SELECT ISNULL(terminid, 0) " & _
                                                  "FROM dbo.auswertungsaufgaben " & _
                                                  " WHERE aufgabeid = @AufgabeID"
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@AufgabeID", AufgabeID)
                Return CLng(_HISSQL.sqlCommand2.ExecuteScalar())

            Catch ex As Exception
                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
                Return (0)
            Finally
                If ConnState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.Close()
                End If
            End Try

        End Function

    End Class
End Namespace
