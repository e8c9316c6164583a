' Loads, deletes and saves report targets (rows of dbo.auswertungsziele) and their links to plans
' (dbo.auswertungsplaeneziele), all through one shared HISSQL object. Reading and saving go
' through sqlConnection2 and sqlCommand2, deleting through sqlConnection1 and sqlCommand1. Each
' query method remembers whether the connection was closed, opens it only in that case and closes
' it again only then, so a caller that already holds it open keeps it open. Since the commands are
' shared, every statement overwrites CommandText and clears Parameters before adding its own.
' Database errors are reported through ZeigeSQLFehler instead of being thrown to the caller.
Imports HisSqlLib

Namespace LANVONO
<CLSCompliant(False)> Public Class SQL_AuswertungsZiele

    ''' <summary>
    ''' Shared HISSQL instance whose connections and commands this class reuses; other classes work
    ''' on the same command objects, so no state may be assumed to survive between calls.
    ''' </summary>
    Private _HISSQL As HISSQL

    Sub New(ByRef HIS_SQL As HISSQL)
        _HISSQL = HIS_SQL
    End Sub

#Region "Auswertungsziel abfragen"

    ''' <summary>
    ''' Holt Daten für ein bestimmtes Ziel aus der DB und legt sie in einem Ziel Objekt ab.
    ''' Wenn das Ziel in der DB nicht existiert, wird NULL zurückgegeben.
    ''' </summary>
    ''' <param name="ZielID">ID des Ziels</param>
    ''' <returns>Klassenobjekt, oder NULL, wenn das Ziel in der DB nicht existiert.</returns>
    Public Function HoleZiel(ZielID As Long) As AuswertungsZiel
        Dim Liste As New List(Of AuswertungsZiel)
        ' PlanID -1 makes _HoleZiele filter by the target ID alone; it returns Nothing on a query
        ' error, hence the check for both Nothing and an empty list.
        Liste = _HoleZiele(-1, ZielID)
        If Liste IsNot Nothing AndAlso Liste.Count > 0 Then
            Return Liste(0)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Holt die Ziele aus der DB, die einem bestimmten Auswertungsplan zugeordnet sind.
    ''' Gibt immer eine (leere) Liste zurück.
    ''' </summary>
    ''' <param name="PlanID">ID des Auswertungsplans.</param>
    ''' <returns>Liste mit Klassenobjekten.</returns>
    Public Function HoleAlleZieleVonPlan(PlanID As Long) As List(Of AuswertungsZiel)
        ' ZielID -1 selects the join over the plan's link rows; a plan without targets yields an
        ' empty list, but a failed query yields Nothing.
        Return _HoleZiele(PlanID, -1)
    End Function

    ''' <summary>
    ''' The filter is chosen by priority: a ZielID other than -1 wins over PlanID, and with both at
    ''' -1 every target is read, e.g. _HoleZiele(5, 7) queries only target 7 and ignores plan 5.
    ''' </summary>
    Private Function _HoleZiele(Optional PlanID As Long = -1, Optional ZielID As Long = -1) As List(Of AuswertungsZiel)
        Dim Liste As New List(Of AuswertungsZiel), Reader As HisDataReader = Nothing, Status As ConnectionState
        ' The initial state decides in Finally whether this method must close the connection
        ' again.
        Status = _HISSQL.sqlConnection2.State
        Try
            If Status = ConnectionState.Closed Then
                _HISSQL.sqlConnection2.open()
            End If
            ' ISNULL turns NULL text columns into '' so the string assignments below never receive
            ' DBNull.
            _HISSQL.sqlCommand2.CommandText = "SELECT AZ.zielid, AZ.zielformat, AZ.zieltyp, ISNULL(AZ.zielpfad, '') AS ZielPfad," & _
                                               "ISNULL(AZ.zieldateiname, '') AS ZielDateiName, ISNULL(AZ.zielbetreff, '') AS ZielBetreff," & _
                                               " ISNULL(AZ.zielinfo, '') AS ZielInfo,AZ.overwrite"
            If ZielID <> -1 Then
                _HISSQL.sqlCommand2.CommandText &= " FROM dbo.auswertungsziele AS AZ" & _
                                                   " WHERE AZ.zielid = @ZielID"
            ElseIf PlanID <> -1 Then
                _HISSQL.sqlCommand2.CommandText &= " FROM dbo.auswertungsplaene AS AP" & _
                                                   " JOIN dbo.auswertungsplaeneziele AS APZ ON AP.auswertungsplanid = APZ.auswertungsplanid" & _
                                                   " JOIN dbo.auswertungsziele AS AZ ON APZ.zielid = AZ.zielid " & _
                                                   " WHERE AP.auswertungsplanid = @AuswertungsPlanID"
            Else
                _HISSQL.sqlCommand2.CommandText &= " FROM dbo.auswertungsziele AS AZ"
            End If
            ' Clearing removes parameters left by earlier use of the shared command; both
            ' parameters are always added, even when the chosen SQL references only one or
            ' neither.
            _HISSQL.sqlCommand2.Parameters.Clear()
            _HISSQL.sqlCommand2.Parameters.Add("@AuswertungsPlanID", PlanID)
            _HISSQL.sqlCommand2.Parameters.Add("@ZielID", ZielID)
            Reader = _HISSQL.sqlCommand2.ExecuteReader
            If Reader.hasRows Then
                While Reader.read
                    Dim Ziel As New AuswertungsZiel
                    ' Per-row error handling: a row that cannot be converted is reported and
                    ' skipped, and the remaining rows are still read.
                    Try
                        Ziel.ZielID = Reader.item("ZielID")
                        Ziel.Typ = Reader.item("ZielTyp")
                        Ziel.Format = Reader.item("ZielFormat")
                        Ziel.Pfad = Reader.item("ZielPfad")
                        Ziel.DateiName = Reader.item("ZielDateiName")
                        ' A file name that is exactly ".pdf" is treated as having no file name and
                        ' stored as "".
                        If (Ziel.DateiName = ".pdf") Then
                            Ziel.DateiName = ""
                        End If
                        Ziel.Betreff = Reader.item("ZielBetreff")
                        Ziel.Info = Reader.item("ZielInfo")
                        ' Only the value 1 means overwrite; any other number gives False, and a
                        ' NULL column makes Convert throw, so that row is skipped by the inner
                        ' Catch.
                        If Convert.ToInt16(Reader.item("overwrite")) = 1 Then
                            Ziel.Überschreiben = True
                        Else
                            Ziel.Überschreiben = False
                        End If
                        Liste.Add(Ziel)
                    Catch ex As Exception
                        Ereignisprotokoll.ZeigeFehler(0, "Ein Fehler beim Laden der Ziele ist aufgetreten.", ex, "Fehler")
                    End Try
                End While
            End If
            ' The reader is closed on both the success and the error path before Finally may close
            ' the connection.
            Reader.close()
            Return Liste
        Catch ex As Exception
            _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2)
            If Reader IsNot Nothing Then Reader.close()
            Return Nothing
        Finally
            ' Closes only a connection that this method opened itself.
            If Status = ConnectionState.Closed Then
                _HISSQL.sqlConnection2.close()
            End If
        End Try
    End Function

#End Region

#Region "Auswertungsziel löschen"

    ''' <summary>
    ''' Löscht das angegebene Ziel.
    ''' </summary>
    ''' <param name="ZielID">ID des Ziels.</param>
    Public Sub LoescheZiel(ZielID As Long)
        Dim Status As ConnectionState
        ' Deletion uses connection 1, unlike reading and saving.
        Status = _HISSQL.sqlConnection1.State
        Try
            If Status = ConnectionState.Closed Then
                _HISSQL.sqlConnection1.open()
            End If
            ' Link rows are removed first and the target row afterwards, so no link to plans is
            ' left pointing at a deleted target.
            _HISSQL.sqlCommand1.CommandText = "DELETE FROM dbo.auswertungsplaeneziele " & _
                                              " WHERE zielid = @ZielID"
            _HISSQL.sqlCommand1.Parameters.Clear()
            _HISSQL.sqlCommand1.Parameters.Add("@ZielID", ZielID)
            _HISSQL.sqlCommand1.ExecuteNonQuery()
            _HISSQL.sqlCommand1.CommandText = "DELETE FROM dbo.auswertungsziele " & _
                                              " WHERE zielid = @ZielID"
            _HISSQL.sqlCommand1.Parameters.Clear()
            _HISSQL.sqlCommand1.Parameters.Add("@ZielID", ZielID)
            _HISSQL.sqlCommand1.ExecuteNonQuery()
        Catch ex As Exception
            ' If the first DELETE fails, the second is not run; the error is shown but not passed
            ' to the caller.
            _HISSQL.ZeigeSQLFehler(ex.Message)
        Finally
            If Status = ConnectionState.Closed Then
                _HISSQL.sqlConnection1.close()
            End If
        End Try
    End Sub

#End Region

#Region "Auswertungsziel hinzufügen oder ändern"

    ''' <summary>
    ''' Speichert das angegebene Ziel und ordnet es dem Auswertungsplan zu.
    ''' </summary>
    ''' <param name="Ziel">Objekt in dem die Daten abgelegt sind.</param>
    ''' <param name="PlanID">ID des Auswertungsplans.</param>
    ''' <returns>Immer 0; die neue ID wird in Ziel.ZielID abgelegt.</returns>
    Public Function SpeichereZiel(Ziel As AuswertungsZiel, PlanID As Long) As Long
        Dim Status As ConnectionState
        Dim DBZielID As Long
        Dim DBPlanID As Long

        Status = _HISSQL.sqlConnection2.State
        Try
            If Status = ConnectionState.Closed Then
                _HISSQL.sqlConnection2.open()
            End If
            ' Existence check: DBZielID stays 0 when no row with this ID is found (for example a
            ' new target with ZielID 0), which selects the INSERT branch below.
            _HISSQL.sqlCommand2.CommandText = "SELECT ISNULL(zielid, 0) FROM dbo.auswertungsziele" & _
                                              " WHERE zielid = @ZielID"
            _HISSQL.sqlCommand2.Parameters.Clear()
            _HISSQL.sqlCommand2.Parameters.Add("@ZielID", Ziel.ZielID)
            Try
                DBZielID = _HISSQL.sqlCommand2.ExecuteScalar
            Catch ex As Exception
                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2)
                ' Returning here still runs Finally, so the connection is closed if it was opened
                ' here.
                Return 0
            End Try
            If DBZielID = 0 Then
                ' The INSERT and the SELECT of scope_identity() run as one batch, so the
                ' ExecuteScalar call below gets the new ID and writes it into Ziel.ZielID.
                _HISSQL.sqlCommand2.CommandText = "INSERT INTO dbo.auswertungsziele" & _
                                                  " (zieltyp, zielformat, zielpfad, zieldateiname, zielbetreff, zielinfo,overwrite) " & _
                                                  " VALUES " & _
                                                  " (@ZielTyp, @ZielFormat, @ZielPfad, @ZielDateiName, @ZielBetreff, @ZielInfo,@overwrite) " & _
                                                  " SELECT CAST(scope_identity() AS bigint);"
            Else
                _HISSQL.sqlCommand2.CommandText = "UPDATE dbo.auswertungsziele " & _
                                                  " SET zieltyp = @ZielTyp," & _
                                                       "zielformat = @ZielFormat," & _
                                                       "zielpfad = @ZielPfad," & _
                                                       "zieldateiname = @ZielDateiName," & _
                                                       "zielbetreff = @ZielBetreff," & _
                                                       "zielinfo = @ZielInfo ," & _
                                                       "overwrite = @overwrite" & _
                                                  " WHERE zielid = @ZielID"
            End If
            _HISSQL.sqlCommand2.Parameters.Clear()
            ' @ZielID is added for both statements; only the UPDATE uses it.
            _HISSQL.sqlCommand2.Parameters.Add("@ZielID", Ziel.ZielID)
            _HISSQL.sqlCommand2.Parameters.Add("@ZielTyp", Ziel.Typ)
            _HISSQL.sqlCommand2.Parameters.Add("@ZielFormat", Ziel.Format)
            _HISSQL.sqlCommand2.Parameters.Add("@ZielPfad", Ziel.Pfad)
            _HISSQL.sqlCommand2.Parameters.Add("@ZielDateiName", Ziel.DateiName)
            _HISSQL.sqlCommand2.Parameters.Add("@ZielBetreff", Ziel.Betreff)
            _HISSQL.sqlCommand2.Parameters.Add("@ZielInfo", Ziel.Info)
            ' The Boolean is stored as 1 or 0, matching how _HoleZiele reads the overwrite column
            ' back.
            If Ziel.Überschreiben Then
                _HISSQL.sqlCommand2.Parameters.Add("@overwrite", 1)
            Else
                _HISSQL.sqlCommand2.Parameters.Add("@overwrite", 0)
            End If
            Try
                If DBZielID = 0 Then
                    Ziel.ZielID = _HISSQL.sqlCommand2.ExecuteScalar
                Else
                    _HISSQL.sqlCommand2.ExecuteNonQuery()
                End If
            Catch ex As Exception
                ' A failed INSERT or UPDATE is shown but processing continues; after a failed
                ' INSERT of a new target ZielID is still 0, so no link is created.
                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2)
            End Try
            If Ziel.ZielID <> 0 Then
                ' Looks for an existing link of this target to this plan so that saving the same
                ' target twice does not add a second link row.
                _HISSQL.sqlCommand2.CommandText = "SELECT ISNULL(id, 0) FROM dbo.auswertungsplaeneziele " & _
                                                   " WHERE zielid = @ZielID AND auswertungsplanid = @AuswertungsPlanID"
                _HISSQL.sqlCommand2.Parameters.Clear()
                _HISSQL.sqlCommand2.Parameters.Add("@AuswertungsPlanID", PlanID)
                _HISSQL.sqlCommand2.Parameters.Add("@ZielID", Ziel.ZielID)
                Try
                    DBPlanID = _HISSQL.sqlCommand2.ExecuteScalar
                Catch ex As Exception
                    _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2)
                    Return 0
                End Try

                ' DBPlanID is 0 when no link exists yet; only then is the target linked to PlanID.
                If DBPlanID = 0 Then
                    _HISSQL.sqlCommand2.CommandText = "INSERT INTO dbo.auswertungsplaeneziele" & _
                                                      " (auswertungsplanid, zielid) " & _
                                                      " VALUES " & _
                                                      " (@AuswertungsPlanID, @ZielID)"
                    _HISSQL.sqlCommand2.Parameters.Clear()
                    _HISSQL.sqlCommand2.Parameters.Add("@AuswertungsPlanID", PlanID)
                    _HISSQL.sqlCommand2.Parameters.Add("@ZielID", Ziel.ZielID)
                    Try
                        _HISSQL.sqlCommand2.ExecuteNonQuery()
                    Catch ex As Exception
                        _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2)
                    End Try
                End If
            End If
            Return 0
        Catch ex As Exception
            _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2)
            Return 0
        Finally
            ' Closes only a connection that this method opened itself.
            If Status = ConnectionState.Closed Then
                _HISSQL.sqlConnection2.close()
            End If
        End Try
    End Function

#End Region

End Class
End Namespace
