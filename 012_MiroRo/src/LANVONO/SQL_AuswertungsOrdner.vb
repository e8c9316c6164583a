' Reads, creates, renames and deletes report folders and their per-language name and description
' rows, using the connection and command of the HISSQL object given to the constructor. Each
' method sets CommandText and Parameters on sqlCommand1 from scratch, so calls may come in any
' order but must not overlap on one HISSQL. The connection is opened only if it was closed on
' entry and is then closed in Finally, so a caller that already holds it open keeps it open.
' Errors are shown through ZeigeSQLFehler and returned as Nothing, an empty string or False
' instead of being thrown.
Option Explicit On

Namespace LANVONO

    <CLSCompliant(False)> _
    Public Class SQL_AuswertungsOrdner

        ''' <summary>
        ''' Supplies sqlConnection1, sqlCommand1 and the error display; all queries of this class
        ''' run on that single command.
        ''' </summary>
        Dim _HISSQL As HISSQL


        Public Sub New(ByRef HIS_SQL As HISSQL)

            _HISSQL = HIS_SQL

        End Sub


        ''' <summary>
        ''' Passes no folder ID, so _HoleOrdner keeps its -1 default and returns every folder in the
        ''' given language sorted by name, or Nothing if the query failed.
        ''' </summary>
        Public Function HoleAlleOrdner(Optional SpracheID As Integer = 1) As List(Of AuswertungsOrdner)
            Return _HoleOrdner(SpracheID:=SpracheID)
        End Function


        ''' <summary>
        ''' Nothing covers both an unknown ID and a failed query, so callers cannot tell these cases
        ''' apart.
        ''' </summary>
        Public Function HoleOrdner(OrdnerID As Integer, Optional SpracheID As Integer = 1) As AuswertungsOrdner

            Dim OrdnerList As New List(Of AuswertungsOrdner)
            OrdnerList = _HoleOrdner(OrdnerID, SpracheID)

            If OrdnerList IsNot Nothing AndAlso OrdnerList.Count > 0 Then Return OrdnerList(0)

            Return Nothing

        End Function

        Private Function _HoleOrdner(Optional OrdnerID As Integer = -1, Optional SpracheID As Integer = 1) As List(Of AuswertungsOrdner)

            Dim DataReader As HisSqlLib.HisDataReader = Nothing
            Dim OrdnerListe As New List(Of AuswertungsOrdner)
            ' Remembered so that Finally closes the connection only if this call opened it.
            Dim OldState As ConnectionState = _HISSQL.sqlConnection1.State

            Try

                If OldState = ConnectionState.Closed Then _HISSQL.sqlConnection1.open()

                ' A missing name becomes 'unbenannt' and a missing description becomes an empty
                ' string, so the reader values read below are never DBNull.
                _HISSQL.sqlCommand1.CommandText = "SELECT AO.ordnerid, " _
                                                    & "ISNULL(AOB.bezeichnung, 'unbenannt') AS Bezeichnung, " _
                                                    & "ISNULL(AOB.beschreibung, '') AS Beschreibung " _
                                                & "FROM dbo.auswertungsordner AS AO " _
                                                & " left JOIN dbo.auswertungsordnerbezeichnung AS AOB ON AO.ordnerid = AOB.ordnerid " _
                                                & " WHERE spracheid = @SpracheID"


                ' The ID condition has to be appended before the ORDER BY clause, which is why the
                ' sort is added in a separate step.
                If OrdnerID <> -1 Then _HISSQL.sqlCommand1.CommandText += " AND AO.ordnerid = @OrdnerID"


                _HISSQL.sqlCommand1.CommandText += " ORDER BY bezeichnung"


                ' The command object is shared, so parameters left over from an earlier call must
                ' be removed first.
                _HISSQL.sqlCommand1.Parameters.Clear()

                _HISSQL.sqlCommand1.Parameters.Add("@SpracheID", SpracheID)

                If OrdnerID <> -1 Then _HISSQL.sqlCommand1.Parameters.Add("@OrdnerID", OrdnerID)

                DataReader = _HISSQL.sqlCommand1.ExecuteReader()

                If DataReader.hasRows Then

                    While DataReader.read()

                        Dim NeuerOrdner As New AuswertungsOrdner

                        NeuerOrdner.OrdnerID = DataReader("OrdnerID")
                        NeuerOrdner.Bezeichnung = DataReader("Bezeichnung")
                        NeuerOrdner.Beschreibung = DataReader("Beschreibung")

                        OrdnerListe.Add(NeuerOrdner)

                    End While

                End If

                DataReader.close()

                Return OrdnerListe

            Catch ex As Exception

                ' The exception is also logged, and Nothing tells callers that loading failed, as
                ' opposed to an empty list when no folder matches.
                _HISSQL.ZeigeSQLFehler(ex.Message)

                Ereignisprotokoll.ZeigeFehler(0, "Ein Fehler beim Laden der Ordner ist aufgetreten.", ex, "Fehler")

                Return Nothing

            Finally

                ' Closes the reader when an exception skipped the Close call in the Try block.
                If DataReader IsNot Nothing Then DataReader.close()

                If OldState = ConnectionState.Closed Then _HISSQL.sqlConnection1.close()

            End Try

        End Function


        ''' <summary>
        ''' Uses an inner join, so a folder with no description row for this language gives no row,
        ''' ExecuteScalar returns Nothing, and the function passes that on. A failed query returns
        ''' an empty string instead.
        ''' </summary>
        Public Function Hole_Beschreibung(OrdnerID As Integer, Optional SpracheID As Integer = 1) As String

            Dim OldState As ConnectionState = _HISSQL.sqlConnection1.State

            Try

                If OldState = ConnectionState.Closed Then _HISSQL.sqlConnection1.open()

                _HISSQL.sqlCommand1.CommandText = "SELECT ISNULL(AOB.beschreibung, '') AS Beschreibung " _
                                                & "from dbo.auswertungsordner AS AO " _
                                                & " JOIN dbo.auswertungsordnerbezeichnung AS AOB ON AO.ordnerid = AOB.ordnerid " _
                                                & " WHERE spracheid = @SpracheID" _
                                                & " AND AO.ordnerid = @OrdnerID"

                _HISSQL.sqlCommand1.Parameters.Clear()

                _HISSQL.sqlCommand1.Parameters.Add("@OrdnerID", OrdnerID)
                _HISSQL.sqlCommand1.Parameters.Add("@SpracheID", SpracheID)

                Return _HISSQL.sqlCommand1.ExecuteScalar()


            Catch ex As Exception

                _HISSQL.ZeigeSQLFehler(ex.Message)

                Return ""

            Finally

                If OldState = ConnectionState.Closed Then _HISSQL.sqlConnection1.close()

            End Try

        End Function


        ''' <summary>
        ''' OrdnerID -1 marks a new folder: a folder row is inserted, its generated key is read back
        ''' with scope_identity into Ordner, and a name row is then inserted for SpracheID. Any
        ''' other ID only updates the existing name row for that language. Return Nothing in the
        ''' Catch gives False for this Boolean function.
        ''' </summary>
        Public Function SpeichereOrdner(Ordner As AuswertungsOrdner, Optional SpracheID As Integer = 1) As Boolean

            Dim ErfolgreichGespeichert As Boolean = True
            Dim OldState As ConnectionState = _HISSQL.sqlConnection1.State

            Try

                If OldState = ConnectionState.Closed Then _HISSQL.sqlConnection1.open()

                If Ordner.OrdnerID = -1 Then

                    ' Ordner speichern

                    _HISSQL.sqlCommand1.CommandText = "INSERT INTO dbo.auswertungsordner (erfassungsdatum)" _
                                                    & " VALUES (sysutcdatetime()) " _
                                                    & " SELECT CAST(scope_identity() AS bigint);"

                    Try
                        ' If this query fails, the error is only shown and OrdnerID stays -1. The
                        ' next check turns that into a False result, and no name row is inserted.
                        Ordner.OrdnerID = _HISSQL.sqlCommand1.ExecuteScalar()

                    Catch ex As Exception

                        _HISSQL.ZeigeSQLFehler(ex.Message)

                    End Try


                    If Ordner.OrdnerID <> -1 Then

                        ' Ordnerbezeichnungen speichern

                        _HISSQL.sqlCommand1.CommandText = "INSERT INTO dbo.auswertungsordnerbezeichnung (ordnerid, bezeichnung, beschreibung, spracheid) " _
                                                        & " VALUES (@OrdnerID, @Bezeichnung, @Beschreibung, @SpracheID)"

                        _HISSQL.sqlCommand1.Parameters.Clear()

                        _HISSQL.sqlCommand1.Parameters.Add("@OrdnerID", Ordner.OrdnerID)
                        _HISSQL.sqlCommand1.Parameters.Add("@Bezeichnung", Ordner.Bezeichnung)
                        ' A String equal to Nothing also matches an empty string, so both are
                        ' stored as NULL.
                        If Ordner.Beschreibung = Nothing Then
                            _HISSQL.sqlCommand1.Parameters.Add("@Beschreibung", DBNull.Value)
                        Else
                            _HISSQL.sqlCommand1.Parameters.Add("@Beschreibung", Ordner.Beschreibung)
                        End If
                        _HISSQL.sqlCommand1.Parameters.Add("@SpracheID", SpracheID)

                        _HISSQL.sqlCommand1.ExecuteNonQuery()

                    Else

                        ' Fehler beim Speichern des Ordners

                        ErfolgreichGespeichert = False

                    End If

                Else

                    ' Ordnerbezeichnungen updaten

                    _HISSQL.sqlCommand1.CommandText = "UPDATE dbo.auswertungsordnerbezeichnung " _
                                                    & " SET bezeichnung = @Bezeichnung," _
                                                    & "      beschreibung = @Beschreibung " _
                                                    & " WHERE ordnerid = @OrdnerID" _
                                                    & " AND spracheid = @SpracheID"

                    _HISSQL.sqlCommand1.Parameters.Clear()

                    _HISSQL.sqlCommand1.Parameters.Add("@OrdnerID", Ordner.OrdnerID)
                    _HISSQL.sqlCommand1.Parameters.Add("@Bezeichnung", Ordner.Bezeichnung)
                    If Ordner.Beschreibung = Nothing Then
                        _HISSQL.sqlCommand1.Parameters.Add("@Beschreibung", DBNull.Value)
                    Else
                        _HISSQL.sqlCommand1.Parameters.Add("@Beschreibung", Ordner.Beschreibung)
                    End If

                    _HISSQL.sqlCommand1.Parameters.Add("@SpracheID", SpracheID)

                    _HISSQL.sqlCommand1.ExecuteNonQuery()

                End If

                Return ErfolgreichGespeichert

            Catch ex As Exception

                _HISSQL.ZeigeSQLFehler(ex.Message)

                Return Nothing

            Finally

                If OldState = ConnectionState.Closed Then _HISSQL.sqlConnection1.close()

            End Try

        End Function


        ''' <summary>
        ''' The statement touches only auswertungsordner. Errors are shown but not returned, so the
        ''' caller gets no sign of failure.
        ''' </summary>
        Public Sub LoescheOrdner(OrdnerID As Integer)

            Dim OldState As ConnectionState = _HISSQL.sqlConnection1.State

            Try

                If OldState = ConnectionState.Closed Then _HISSQL.sqlConnection1.open()

                _HISSQL.sqlCommand1.CommandText = "DELETE FROM dbo.auswertungsordner " _
                                                & " WHERE ordnerid = @OrdnerID"

                _HISSQL.sqlCommand1.Parameters.Clear()
                _HISSQL.sqlCommand1.Parameters.Add("@OrdnerID", OrdnerID)

                _HISSQL.sqlCommand1.ExecuteNonQuery()


            Catch ex As Exception

                _HISSQL.ZeigeSQLFehler(ex.Message)

            Finally

                If OldState = ConnectionState.Closed Then _HISSQL.sqlConnection1.close()

            End Try

        End Sub

    End Class

End Namespace
