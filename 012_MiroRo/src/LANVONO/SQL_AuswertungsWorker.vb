' Keeps rows for evaluation worker processes in a database table: it registers a worker, tracks
' its status and current task, refreshes its heartbeat, and moves stale rows to a new status.
' Every method runs its statement through the second connection and command of the HISSQL object
' given to the constructor, clearing the command's parameters before each statement. A worker row
' goes from WarteAufAufgabe to BearbeiteAufgabe through StarteAufgabe, back through BeendeAufgabe,
' and to NormalBeendet through BeendeWorker. The catch blocks pass the message to ZeigeSQLFehler
' and then return a neutral value (0, an empty string or Nothing).
Imports HisSqlLib

Namespace LANVONO
    <CLSCompliant(False)>
    Public Class SQL_AuswertungsWorker
        ''' <summary>
        ''' Every method rewrites the text and parameters of this object's sqlCommand2, so calls on
        ''' one instance must not run at the same time or they would overwrite each other's
        ''' statement.
        ''' </summary>
        Private _HISSQL As HISSQL

        ''' <summary>
        ''' Only the reference is stored, so this worker shares connection state with any other code
        ''' that uses the same HISSQL object.
        ''' </summary>
        Public Sub New(ByRef HIS_SQL As HISSQL)
            _HISSQL = HIS_SQL

        End Sub

        ''' <summary>
        '''   erzeugt einen Worker Eintrag und liefert die Worker Id zurück, 0 bei Fehler
        ''' </summary>
        ''' <param name="Worker">Worker</param>
        ''' <returns>WorkerID</returns>
        Public Function ErzeugeWorkerEintrag(ByVal Worker As AuswertungsWorker) As Long
            ' The state is read before Try so that Finally closes the connection only if this
            ' method opened it. A caller that already holds the connection open keeps it open
            ' after the call.
            Dim _ConState As ConnectionState = _HISSQL.sqlConnection2.State

            Try

                If _ConState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.open()
                End If

                Dim LfdNr As Integer

                ' The next sequence number is the highest lfdnr among this machine's and user's
                ' active rows (waiting or working), plus one. With active rows numbered 1 and 3,
                ' MAX gives 3 and the new row gets 4. With no active rows, ISNULL turns the NULL
                ' maximum into 0 and the new row gets 1. Ended rows are ignored, so their numbers
                ' can be handed out again.
                _HISSQL.sqlCommand2.CommandText =
                    "SELECT ISNULL(MAX(lfdnr), 0) FROM dbo.auswertungsworker WHERE machinename = @MachineName AND username = @UserName AND [status] IN (@Status1, @Status2)"
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@MachineName", Worker.MachineName)
                _HISSQL.sqlCommand2.Parameters.Add("@UserName", Worker.UserName)
                _HISSQL.sqlCommand2.Parameters.Add("@Status1", AuswertungsWorker.WorkerStatus.WarteAufAufgabe)
                _HISSQL.sqlCommand2.Parameters.Add("@Status2", AuswertungsWorker.WorkerStatus.BearbeiteAufgabe)
                ' ExecuteScalar returns an Object, which is converted to Integer on assignment.
                LfdNr = _HISSQL.sqlCommand2.ExecuteScalar()

                ' The INSERT and the SELECT run as one batch, so scope_identity() gives the ID
                ' created by this insert in this scope. The cast to bigint matches the method's
                ' Long return type.
                _HISSQL.sqlCommand2.CommandText =
                    "INSERT INTO dbo.auswertungsworker  (machinename, username, lfdnr, workername)  VALUES  (@MachineName, @UserName, @LfdNr, @WorkerName) SELECT CAST(scope_identity() AS bigint);"
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@MachineName", Worker.MachineName)
                _HISSQL.sqlCommand2.Parameters.Add("@UserName", Worker.UserName)
                _HISSQL.sqlCommand2.Parameters.Add("@LfdNr", LfdNr + 1)
                ' The name joins machine name, user name and the new number formatted by
                ' ToStringZero(4). For example, PC1, user1 and number 4 give PC1_user1_ followed
                ' by that formatted number.
                _HISSQL.sqlCommand2.Parameters.Add("@WorkerName", Worker.MachineName + "_" + Worker.UserName + "_" + (LfdNr + 1).ToStringZero(4))

                ' The returned workerid is the key that every other method of this class expects.
                Return _HISSQL.sqlCommand2.ExecuteScalar()

            Catch ex As Exception
                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
                ' 0 stands for failure, so callers must not use it as a worker ID.
                Return 0
            Finally

                ' Finally also runs after the Return inside Try, so the connection is closed only
                ' after the scalar has been read.
                If _ConState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.close()
                End If
            End Try
        End Function

        ''' <summary>
        ''' liefert die Anzahl der Worker            (AuswertungsWorker)
        ''' </summary>
        ''' <returns>Integer</returns>
        Public Function HoleAnzahlWorker() As Integer
            Dim _ConState As ConnectionState = _HISSQL.sqlConnection2.State

            Try

                If _ConState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.open()
                End If

                ' This counts active workers on all machines and for all users, unlike the
                ' per-machine and per-user filter used when a worker is registered.
                _HISSQL.sqlCommand2.CommandText =
                        "SELECT COUNT(*) FROM dbo.auswertungsworker WHERE [status] IN (@Status1, @Status2)"
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@Status1", AuswertungsWorker.WorkerStatus.WarteAufAufgabe)
                _HISSQL.sqlCommand2.Parameters.Add("@Status2", AuswertungsWorker.WorkerStatus.BearbeiteAufgabe)
                Return _HISSQL.sqlCommand2.ExecuteScalar()

            Catch ex As Exception
                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
                ' On an error the result is 0, which looks the same as having no active workers.
                Return 0

            Finally

                If _ConState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.close()
                End If
            End Try
        End Function

        ''' <summary>
        ''' setzt die abgestürzten Worker, die im Warte Modus sind, auf Beendet
        ''' </summary>
        ''' <param name="AlterStatus">AlterStatus (normalerweise WorkerStatus.WarteAufAufgabe)</param>
        ''' <param name="NeuerStatus">NeuerStatus (normalerweise WorkerStatus.NormalBeendet)</param>
        ''' <param name="Minuten">Minuten</param>
        ''' <returns>Liste aller Workerids die abgestürzt sind</returns>
        Public Function AbgestuerzteWorkerImWartemodusBeenden(ByVal AlterStatus As AuswertungsWorker.WorkerStatus,
                                                              ByVal NeuerStatus As AuswertungsWorker.WorkerStatus,
                                                              ByVal Minuten As Integer) As List(Of Long)
            ' The connection state is captured here for the same reason as in the other methods.
            ' The list starts empty, so a run with no matching rows returns an empty list rather
            ' than Nothing.
            Dim _ConState As ConnectionState = _HISSQL.sqlConnection2.State
            Dim _Reader As HisDataReader = Nothing
            Dim _lst As New List(Of Long)

            Try

                If _ConState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.open()
                End If
                ' The cutoff is the server's time minus Minuten. At 12:30:00 with Minuten
                ' = 10 it is 12:20:00. Heartbeats are written with the server's SYSDATETIME(),
                ' so both sides use the same clock.
                _HISSQL.sqlCommand2.CommandText = "SELECT SYSDATETIME();"
                _HISSQL.sqlCommand2.Parameters.Clear()
                ' Minuten is negated and added, which moves the server time back. With Minuten = 0
                ' the cutoff equals the current server time. A negative value moves the cutoff
                ' into the future, so every row with the old status and an earlier heartbeat
                ' matches.
                Dim Jetzt As Date = DateAdd(DateInterval.Minute, Minuten * -1, CDate(_HISSQL.sqlCommand2.ExecuteScalar()))

                ' Rows whose heartbeat is NULL do not satisfy the < comparison in SQL, so a worker
                ' that has never sent a heartbeat is neither listed nor updated.
                _HISSQL.sqlCommand2.CommandText = "SELECT workerid FROM dbo.auswertungsworker " &
                                                  " WHERE [status] = @AlterStatus AND heartbeat < @Grenze;"

                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@AlterStatus", AlterStatus)
                _HISSQL.sqlCommand2.Parameters.Add("@Grenze", Jetzt)

                ' The rows are read before the UPDATE so that the IDs of the affected workers can
                ' be returned to the caller.
                _Reader = _HISSQL.sqlCommand2.ExecuteReader()
                If _Reader.hasRows = True Then
                    Do While _Reader.read() = True
                        ' Each ID is added as a Long. Order follows whatever order the server
                        ' returns, since the query has no ORDER BY.
                        _lst.Add(_Reader.item("WorkerID"))
                    Loop
                End If
                ' The reader is closed before the same command and connection are reused for the
                ' UPDATE.
                _Reader.close()

                ' The UPDATE uses the same status and the same cutoff value as the SELECT, so it
                ' targets the rows whose IDs were just collected.
                _HISSQL.sqlCommand2.CommandText =
                    " UPDATE dbo.auswertungsworker SET [status] = @NeuerStatus " &
                    " WHERE [status] = @AlterStatus AND heartbeat < @Grenze;"

                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@AlterStatus", AlterStatus)
                _HISSQL.sqlCommand2.Parameters.Add("@NeuerStatus", NeuerStatus)
                _HISSQL.sqlCommand2.Parameters.Add("@Grenze", Jetzt)
                _HISSQL.sqlCommand2.ExecuteNonQuery()

                Return _lst

            Catch ex As Exception
                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
                ' On an error the result is Nothing rather than an empty list, so callers must
                ' check for Nothing before looping over it.
                Return Nothing

            Finally

                If _ConState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.close()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Setzt den Heartbeat des Workers auf die aktuelle Zeit
        ''' </summary>
        ''' <param name="WorkerID">WorkerID</param>
        Public Sub Setze_Heartbeat(ByVal WorkerID As Long)
            Dim _ConState As ConnectionState = _HISSQL.sqlConnection2.State

            Try

                If _ConState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.open()
                End If

                ' The timestamp comes from the server clock, which is the same clock the
                ' stale-worker cutoff is computed from. A worker that calls this more often than
                ' the Minuten passed to AbgestuerzteWorkerImWartemodusBeenden stays out of that
                ' method's result.
                _HISSQL.sqlCommand2.CommandText =
                    "UPDATE dbo.auswertungsworker SET heartbeat = SYSDATETIME() WHERE workerid = @WorkerID"
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@WorkerID", WorkerID)
                _HISSQL.sqlCommand2.ExecuteNonQuery()

            Catch ex As Exception
                ' Failures are reported only through ZeigeSQLFehler. This Sub returns nothing, so
                ' the caller cannot tell whether the heartbeat was written.
                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)

            Finally

                If _ConState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.close()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Der Worker nimmt eine Aufgabe an
        ''' </summary>
        ''' <param name="WorkerID">WorkerID</param>
        ''' <param name="AufgabeID">AufgabeID</param>
        Public Sub StarteAufgabe(ByVal WorkerID As Long, ByVal AufgabeID As Long)
            Dim _ConState As ConnectionState = _HISSQL.sqlConnection2.State

            Try

                If _ConState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.open()
                End If

                ' The task ID and the working status are set in one statement, so the row never
                ' carries the new task together with the old status. An unknown WorkerID updates
                ' no row and raises no error.
                _HISSQL.sqlCommand2.CommandText =
                    "UPDATE dbo.auswertungsworker " &
                    " SET aufgabeid = @AufgabeID, " &
                    "     [status] = @Status " &
                    " WHERE workerid = @WorkerID"
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@WorkerID", WorkerID)
                _HISSQL.sqlCommand2.Parameters.Add("@AufgabeID", AufgabeID)
                _HISSQL.sqlCommand2.Parameters.Add("@Status", AuswertungsWorker.WorkerStatus.BearbeiteAufgabe)
                _HISSQL.sqlCommand2.ExecuteNonQuery()

            Catch ex As Exception
                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)

            Finally

                If _ConState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.close()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Der Worker ist mit seiner Aufgabe fertig
        ''' </summary>
        ''' <param name="WorkerID">WorkerID</param>
        Public Sub BeendeAufgabe(ByVal WorkerID As Long)
            Dim _ConState As ConnectionState = _HISSQL.sqlConnection2.State

            Try

                If _ConState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.open()
                End If

                ' Setting aufgabeid to 0 marks that no task is assigned, which Hole_AufgabeID then
                ' returns. The status goes back to WarteAufAufgabe, so the row again counts as
                ' active and waiting.
                _HISSQL.sqlCommand2.CommandText =
                    "UPDATE dbo.auswertungsworker " &
                    " SET aufgabeid = 0, " &
                    "     [status] = @Status " &
                    " WHERE workerid = @WorkerID"
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@WorkerID", WorkerID)
                _HISSQL.sqlCommand2.Parameters.Add("@Status", AuswertungsWorker.WorkerStatus.WarteAufAufgabe)
                _HISSQL.sqlCommand2.ExecuteNonQuery()

            Catch ex As Exception
                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)

            Finally

                If _ConState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.close()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Der Worker beendet sich normal
        ''' </summary>
        ''' <param name="WorkerID">WorkerID</param>
        Public Sub BeendeWorker(ByVal WorkerID As Long)
            Dim _ConState As ConnectionState = _HISSQL.sqlConnection2.State

            Try

                If _ConState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.open()
                End If

                ' This is the same update as in BeendeAufgabe except for the status. NormalBeendet
                ' removes the row from the active set used by HoleAnzahlWorker and by the lfdnr
                ' maximum in ErzeugeWorkerEintrag.
                _HISSQL.sqlCommand2.CommandText =
                    "UPDATE dbo.auswertungsworker " &
                    " SET aufgabeid = 0, " &
                    "     [status] = @Status " &
                    " WHERE workerid = @WorkerID"
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@WorkerID", WorkerID)
                _HISSQL.sqlCommand2.Parameters.Add("@Status", AuswertungsWorker.WorkerStatus.NormalBeendet)
                _HISSQL.sqlCommand2.ExecuteNonQuery()

            Catch ex As Exception
                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)

            Finally

                If _ConState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.close()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' liefert die LfdNummer des Workers
        ''' </summary>
        ''' <param name="WorkerID">WorkerID</param>
        ''' <returns>Integer</returns>
        Public Function Hole_LaufendeNummer(ByVal WorkerID As Long) As Integer
            Dim _ConState As ConnectionState = _HISSQL.sqlConnection2.State

            Try

                If _ConState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.open()
                End If

                ' ISNULL covers a row whose lfdnr is NULL. If no row has this ID, ExecuteScalar
                ' returns Nothing, which becomes 0 when converted to Integer.
                _HISSQL.sqlCommand2.CommandText =
                    "SELECT ISNULL(lfdnr, 0) FROM dbo.auswertungsworker WHERE workerid = @WorkerID"
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@WorkerID", WorkerID)
                Return _HISSQL.sqlCommand2.ExecuteScalar()

            Catch ex As Exception
                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
                Return 0

            Finally

                If _ConState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.close()
                End If
            End Try
        End Function

        ''' <summary>
        ''' liefert den WorkerName des Workers
        ''' </summary>
        ''' <param name="WorkerID">WorkerID</param>
        ''' <returns>String</returns>
        Public Function Hole_WorkerName(ByVal WorkerID As Long) As String
            Dim _ConState As ConnectionState = _HISSQL.sqlConnection2.State

            Try

                If _ConState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.open()
                End If

                ' ISNULL turns a NULL name into an empty string. If no row has this ID,
                ' ExecuteScalar returns Nothing and the method returns Nothing rather than an
                ' empty string.
                _HISSQL.sqlCommand2.CommandText =
                    "SELECT ISNULL(workername, '') FROM dbo.auswertungsworker WHERE workerid = @WorkerID"
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@WorkerID", WorkerID)
                Return _HISSQL.sqlCommand2.ExecuteScalar()

            Catch ex As Exception
                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
                Return ""

            Finally

                If _ConState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.close()
                End If
            End Try
        End Function

        ''' <summary>
        ''' liefert die ID der aktuellen Aufgabe des Workers
        ''' </summary>
        ''' <param name="WorkerID">WorkerID</param>
        ''' <returns>Long</returns>
        Public Function Hole_AufgabeID(ByVal WorkerID As Long) As Long
            Dim _ConState As ConnectionState = _HISSQL.sqlConnection2.State

            Try

                If _ConState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.open()
                End If

                ' There is no ISNULL here. A NULL aufgabeid arrives as DBNull, its conversion to
                ' Long fails, and the catch block returns 0. An ID with no matching row returns
                ' Nothing, which converts to 0.
                _HISSQL.sqlCommand2.CommandText =
                    "SELECT aufgabeid FROM dbo.auswertungsworker WHERE workerid = @WorkerID"
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@WorkerID", WorkerID)
                Return _HISSQL.sqlCommand2.ExecuteScalar()

            Catch ex As Exception
                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
                Return 0

            Finally

                If _ConState = ConnectionState.Closed Then
                    _HISSQL.sqlConnection2.close()
                End If
            End Try
        End Function
    End Class
End Namespace
