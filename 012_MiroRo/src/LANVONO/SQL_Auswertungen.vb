' Loads, saves and deletes report definitions and their input parameters, each with a label and
' description per language, through the connections and commands of a shared HISSQL object.
' SQL_Auswertungen works on dbo.auswertungen joined to dbo.auswertungenbezeichnung, and
' SQL_AuswertungenParameter on dbo.auswertungenparameter joined to
' dbo.auswertungenparameterbezeichnung. Reads and deletes use sqlConnection1/sqlCommand1, while
' saves and the type lookup use sqlConnection2/sqlCommand2. Each method that touches the database
' records the connection state first, opens only a closed connection, and in Finally closes it
' only if it opened it there, so a caller can keep a connection open across several calls. The
' command objects are shared, so every call replaces the CommandText left by the previous one, and
' calls that bind values clear Parameters first.
Imports HisSqlLib
Imports System.Data.SqlClient
Imports System.Data.DataTable
Imports System.Data

Namespace LANVONO
''' <summary>
''' Reads, saves and deletes report rows together with their label in one language; the public
''' lookups all go through _HoleAuswertungen.
''' </summary>
<CLSCompliant(False)> Public Class SQL_Auswertungen

    ''' <summary>
    ''' Shared database access object; all methods here use its two connection/command pairs rather
    ''' than creating their own.
    ''' </summary>
    Private _HISSQL As HISSQL

    ''' <summary>
    ''' Keeps the caller's HISSQL instance, so this class and any other holder of the same instance
    ''' share its connections and commands.
    ''' </summary>
    Public Sub New(ByRef HIS_SQL As HISSQL)
        Me._HISSQL = HIS_SQL
    End Sub

#Region "Auswertungen Allgemein"

    ''' <summary>
    ''' Passes no ID, so the -1 default of _HoleAuswertungen removes the ID filter. The result is
    ''' every report that has a label in the language, or Nothing if the query failed.
    ''' </summary>
    Public Function HoleAlleAuswertungen(Optional ByVal SpracheID As Integer = 1) As List(Of Auswertung)
        Return _HoleAuswertungen(, SpracheID)
    End Function

    ''' <summary>
    ''' Reuses the list query with an ID filter and returns its first row. Returns Nothing both when
    ''' the query failed and when no report with that ID has a label in the language.
    ''' </summary>
    Public Function HoleAuswertung(ByVal AuswertungsID As Long, Optional ByVal SpracheID As Integer = 1) As Auswertung
        Dim Auswertungen As New List(Of Auswertung)
        Auswertungen = _HoleAuswertungen(AuswertungsID, SpracheID)

        If Auswertungen IsNot Nothing AndAlso Auswertungen.Count > 0 Then
            Return Auswertungen.Item(0)
        Else
            Return Nothing
        End If
    End Function

    Private Function _HoleAuswertungen(Optional ByVal AuswertungsID As Long = -1, Optional ByVal SpracheID As Integer = 1) As List(Of Auswertung)

        Dim lDr As HisDataReader = Nothing
        Dim AuswertungsListe As New List(Of Auswertung)
        Dim vormZust As System.Data.ConnectionState

        ' Remembered so that Finally closes the connection only when this method was the one that
        ' opened it.
        vormZust = Me._HISSQL.sqlConnection1.State
        '+++ Verbindung zur Datenbank aufbauen
        Try
            If vormZust = System.Data.ConnectionState.Closed Then
                Me._HISSQL.sqlConnection1.open()
            End If

            ' ISNULL turns a missing description into an empty string; it is the only selected
            ' column protected against NULL before the mapping below.
            Me._HISSQL.sqlCommand1.CommandText = "SELECT A.auswertungsid, AB.bezeichnung, ISNULL(AB.beschreibung, '') AS Beschreibung, A.pfad, A.typ" & _
                                                 " FROM dbo.auswertungen AS A " & _
                                                 " JOIN dbo.auswertungenbezeichnung AS AB ON A.auswertungsid = AB.auswertungsid " & _
                                                 " WHERE spracheid = @SpracheID"
            ' The ID condition goes before ORDER BY, which must stay the last clause appended.
            If AuswertungsID <> -1 Then
                Me._HISSQL.sqlCommand1.CommandText &= " AND A.auswertungsid = @AuswertungsID "
            End If

            Me._HISSQL.sqlCommand1.CommandText &= " ORDER BY AB.bezeichnung"

            ' Removes values left on the shared command by earlier calls before this query's
            ' values are bound.
            Me._HISSQL.sqlCommand1.Parameters.Clear()
            Me._HISSQL.sqlCommand1.Parameters.Add("@SpracheID", SpracheID)
            ' Bound under the same condition that added the placeholder, so the SQL text and the
            ' parameter list stay in step.
            If AuswertungsID <> -1 Then
                Me._HISSQL.sqlCommand1.Parameters.Add("@AuswertungsID", AuswertungsID)
            End If

            '+++ Ausführen der Abfrage auf die DB
            lDr = Me._HISSQL.sqlCommand1.ExecuteReader()

            ' When no rows match, the loop is skipped and the empty list created above is
            ' returned.
            If lDr.hasRows = True Then
                While lDr.read()
                    Dim neueAuswertung As New Auswertung
                    neueAuswertung.AuswertungID = lDr.Item("AuswertungsID")
                    neueAuswertung.Bezeichnung = lDr.Item("Bezeichnung")
                    neueAuswertung.Beschreibung = lDr.Item("Beschreibung")
                    neueAuswertung.Pfad = lDr.Item("Pfad")
                    neueAuswertung.Typ = lDr.Item("Typ")
                    AuswertungsListe.Add(neueAuswertung)
                End While
            End If     '+ lDr.hasRows = True
            lDr.close()
            Return AuswertungsListe

        Catch fb As Exception
            ' Shows the error and returns Nothing, so callers must check for Nothing, as
            ' HoleAuswertung does.
            Ereignisprotokoll.ZeigeFehler(0, "Ein Fehler beim Laden der Auswertungen ist aufgetreten.", fb, "Fehler")
            Return Nothing
        Finally
            ' Also closes the reader on the error path; on the normal path it was already closed
            ' once above.
            If lDr IsNot Nothing Then lDr.close()
            If vormZust = System.Data.ConnectionState.Closed Then
                Me._HISSQL.sqlConnection1.close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Writes the report row first and then its label for SpracheID, choosing insert or update for
    ''' each one separately. Returns the report's ID, or -1 after an error. An AuswertungID of -1
    ''' forces the insert path. The INSERT supplies auswertungsid from the object, so the stored key
    ''' is exactly the object's AuswertungID value.
    ''' </summary>
    Public Function SpeichereAuswertung(ByVal Auswertung As Auswertung, _
                                        Optional ByVal SpracheID As Integer = 1) As Long
        Dim RowsAff As Integer = 0
        Dim NewRecord As Boolean
        Dim vormZust As System.Data.ConnectionState

        If Auswertung.AuswertungID = -1 Then
            NewRecord = True
        Else
            NewRecord = False
        End If

        '+++ Verbindung zur Datenbank aufbauen
        vormZust = Me._HISSQL.sqlConnection2.State
        Try
            If vormZust = System.Data.ConnectionState.Closed Then
                Me._HISSQL.sqlConnection2.open()
            End If

            '+++ Save Auswertung
            '//////////////////////////////////////////////////////////////////////////////
            If NewRecord = False Then
                ' An ID other than -1 may still be missing from the table. A COUNT(*) of 0
                ' switches to the insert path, so saving under an ID that is not yet stored
                ' creates the row.
                Me._HISSQL.sqlCommand2.CommandText = "SELECT COUNT(*) FROM dbo.auswertungen " & _
                                                     " WHERE auswertungsid = @AuswertungsID"

                Me._HISSQL.sqlCommand2.Parameters.Clear()
                Me._HISSQL.sqlCommand2.Parameters.Add("@AuswertungsID", Auswertung.AuswertungID)
                RowsAff = Me._HISSQL.sqlCommand2.ExecuteScalar

                If RowsAff = 0 Then NewRecord = True
            End If

            If NewRecord = True Then
                Me._HISSQL.sqlCommand2.CommandText = "INSERT INTO dbo.auswertungen " & _
                                                     " ( auswertungsid, " & _
                                                     " pfad, " & _
                                                     " typ) " & _
                                                     " VALUES " & _
                                                     " (@AuswertungsID, @Pfad, @Typ)"
            Else
                Me._HISSQL.sqlCommand2.CommandText = "UPDATE dbo.auswertungen " & _
                                                     " SET pfad = @Pfad, " & _
                                                     "     typ = @Typ " & _
                                                     " WHERE auswertungsid = @AuswertungsID"
            End If

            Me._HISSQL.sqlCommand2.Parameters.Clear()
            Me._HISSQL.sqlCommand2.Parameters.Add("@AuswertungsID", Auswertung.AuswertungID)
            Me._HISSQL.sqlCommand2.Parameters.Add("@Pfad", Auswertung.Pfad)
            Me._HISSQL.sqlCommand2.Parameters.Add("@Typ", Auswertung.Typ)

            ' For an insert, the affected-row count decides whether the label is saved. An update
            ' sets RowsAff to 1 instead, because the count above already proved that the row
            ' exists.
            If NewRecord = True Then
                RowsAff = Me._HISSQL.sqlCommand2.ExecuteNonQuery()
            Else
                Me._HISSQL.sqlCommand2.ExecuteNonQuery()
                RowsAff = 1
            End If
            '\\\\\\\\\\\\\\\\\\\\End: Save Auswertung
            '//////////////////////////////////////////////////////////////////////////////


            If RowsAff > 0 Then  '+ RowsAff > 0

                '+++ Save Auswertung-Bezeichnung
                '//////////////////////////////////////////////////////////////////////////////
                If NewRecord = False Then
                    ' A report that already existed may still lack a label in this language, and a
                    ' count of 0 then switches the label to an insert. After a report insert,
                    ' NewRecord is still True, so the label is inserted without this check.
                    Me._HISSQL.sqlCommand2.CommandText = "SELECT COUNT(*) FROM dbo.auswertungenbezeichnung " & _
                                                         " WHERE auswertungsid = @AuswertungsID" & _
                                                         " AND spracheid = @SpracheID"

                    Me._HISSQL.sqlCommand2.Parameters.Clear()
                    Me._HISSQL.sqlCommand2.Parameters.Add("@AuswertungsID", Auswertung.AuswertungID)
                    Me._HISSQL.sqlCommand2.Parameters.Add("@SpracheID", SpracheID)

                    ' If this count fails, the error is shown and RowsAff keeps its value of 1
                    ' from the report step, so the label is then updated rather than inserted.
                    Try
                        RowsAff = Me._HISSQL.sqlCommand2.ExecuteScalar
                    Catch ex As Exception
                        Me._HISSQL.ZeigeSQLFehler(ex.Message, Me._HISSQL.sqlCommand2, "Fehler", 0)
                    End Try

                    If RowsAff = 0 Then NewRecord = True
                End If

                If NewRecord = True Then
                    Me._HISSQL.sqlCommand2.CommandText = "INSERT INTO dbo.auswertungenbezeichnung" & _
                                                         " (auswertungsid, bezeichnung, beschreibung, spracheid) " & _
                                                         " VALUES (@AuswertungsID, @Bezeichnung, @Beschreibung, @SpracheID)"
                Else
                    Me._HISSQL.sqlCommand2.CommandText = "UPDATE dbo.auswertungenbezeichnung " & _
                                                         " SET bezeichnung = @Bezeichnung, " & _
                                                         "     beschreibung = @Beschreibung " & _
                                                         " WHERE auswertungsid = @AuswertungsID" & _
                                                         " AND spracheid = @SpracheID"
                End If


                Me._HISSQL.sqlCommand2.Parameters.Clear()
                Me._HISSQL.sqlCommand2.Parameters.Add("@AuswertungsID", Auswertung.AuswertungID)
                Me._HISSQL.sqlCommand2.Parameters.Add("@Bezeichnung", Auswertung.Bezeichnung)
                ' In Visual Basic, a string compares equal to Nothing when it is empty as well, so
                ' both an empty and a missing description are stored as NULL. Reading turns NULL
                ' back into an empty string through ISNULL.
                If Auswertung.Beschreibung = Nothing Then
                    Me._HISSQL.sqlCommand2.Parameters.Add("@Beschreibung", DBNull.Value)
                Else
                    Me._HISSQL.sqlCommand2.Parameters.Add("@Beschreibung", Auswertung.Beschreibung)
                End If
                Me._HISSQL.sqlCommand2.Parameters.Add("@SpracheID", SpracheID)
                Me._HISSQL.sqlCommand2.ExecuteNonQuery()
                '\\\\\\\\\\\\\\\\\\\\End: Save Auswertung-Bezeichnung
                '//////////////////////////////////////////////////////////////////////////////

            End If  '\ RowsAff > 0

            ' Returns the ID the caller supplied; this method never asks the database for a
            ' generated key.
            Return Auswertung.AuswertungID

        Catch sqlex As Exception
            ' Catches any error outside the inner count check. This method issues no rollback, so
            ' the report row can already be written while its label is not.
            Me._HISSQL.ZeigeSQLFehler(sqlex.Message, Me._HISSQL.sqlCommand2, "Fehler", 0)
            Return -1
        Finally
            ' Closes sqlConnection2 only if this method opened it, leaving a connection the caller
            ' opened as it was.
            If vormZust = System.Data.ConnectionState.Closed Then
                Me._HISSQL.sqlConnection2.close()
            End If
        End Try

    End Function

    '+++ Löscht alle Auswertungen aus der Datenbank
    Public Sub LoescheAlleAuswertungen()
        ' Runs an unfiltered DELETE on dbo.auswertungen only, so this statement leaves label rows
        ' in dbo.auswertungenbezeichnung untouched. No values are bound, and errors are shown
        ' without the command and then swallowed.
        Dim vormZust As System.Data.ConnectionState

        '+++ Verbindung zur Datenbank aufbauen
        vormZust = Me._HISSQL.sqlConnection1.State
        Try
            If vormZust = System.Data.ConnectionState.Closed Then
                Me._HISSQL.sqlConnection1.open()
            End If

            Me._HISSQL.sqlCommand1.CommandText = "DELETE FROM dbo.auswertungen"
            Me._HISSQL.sqlCommand1.ExecuteNonQuery()

        Catch sqlex As Exception
            Me._HISSQL.ZeigeSQLFehler(sqlex.Message, Nothing, "Fehler", 0)
        Finally
            If vormZust = System.Data.ConnectionState.Closed Then
                Me._HISSQL.sqlConnection1.close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads only the type column of one report, and ISNULL maps NULL to 0. On an error, the type
    ''' Allgemein is returned. The Return inside Try still runs Finally, so the connection is closed
    ''' afterwards if it was opened here.
    ''' </summary>
    Public Function Hole_Typ(ByVal AuswertungID As Long) As Auswertung.AuswertungsTyp

        Dim vormZust As System.Data.ConnectionState

        vormZust = Me._HISSQL.sqlConnection2.State
        Try
            If vormZust = System.Data.ConnectionState.Closed Then
                Me._HISSQL.sqlConnection2.open()
            End If

            Me._HISSQL.sqlCommand2.CommandText = "SELECT ISNULL(typ, 0)" & _
                                                 " FROM dbo.auswertungen" & _
                                                 " WHERE auswertungsid = @AuswertungsID"
            Me._HISSQL.sqlCommand2.Parameters.Clear()
            Me._HISSQL.sqlCommand2.Parameters.Add("@AuswertungsID", AuswertungID)

            Return Me._HISSQL.sqlCommand2.ExecuteScalar

        Catch sqlex As Exception
            Me._HISSQL.ZeigeSQLFehler(sqlex.Message, Me._HISSQL.sqlCommand2, "Fehler", 0)
            ' Used as the fallback type whenever the lookup throws.
            Return Auswertung.AuswertungsTyp.Allgemein
        Finally
            If vormZust = System.Data.ConnectionState.Closed Then
                Me._HISSQL.sqlConnection2.close()
            End If
        End Try

    End Function

#End Region
End Class

''' <summary>
''' Reads, saves and deletes report parameters and their label per language; every read goes through
''' _HoleAuswertungenParameter.
''' </summary>
<CLSCompliant(False)> Public Class SQL_AuswertungenParameter

    ''' <summary>
    ''' Same shared access object as in SQL_Auswertungen; the reads here use pair 1 and the saves
    ''' use pair 2.
    ''' </summary>
    Private _HISSQL As HISSQL

    ''' <summary>
    ''' Keeps the caller's HISSQL instance for all queries of this class.
    ''' </summary>
    Public Sub New(ByRef HIS_SQL As HISSQL)
        Me._HISSQL = HIS_SQL
    End Sub

#Region "Auswertungen-Parameter"

    '+++ Gibt den Parameter zurück
    Public Function HoleParameter(ByVal ParameterID As Long, _
                                  Optional ByVal SpracheID As Integer = 1) As AuswertungenParameter
        ' The list helper never returns Nothing, so Count can be read without a null check. An ID
        ' that does not exist, or that has no label in the language, yields Nothing.
        Dim Parameter As New List(Of AuswertungenParameter)
        Parameter = _HoleAuswertungenParameter(ParameterID, , , SpracheID)

        If Parameter.Count > 0 Then
            Return Parameter.Item(0)
        Else
            Return Nothing
        End If
    End Function

    '+++ Gibt den Parameter mit der Nummer zu einer Auswertung zurück
    Public Function HoleParameterNrVonAuswertung(ByVal AuswertungID As Long, _
                                                 ByVal ParameterNr As Long, _
                                                 Optional ByVal SpracheID As Integer = 1) As AuswertungenParameter
        Dim Parameter As New List(Of AuswertungenParameter)
        ' Filters by report and position number together. When several rows share that pair, the
        ' first one in nummer order is returned.
        Parameter = _HoleAuswertungenParameter(, AuswertungID, ParameterNr, SpracheID)

        If Parameter IsNot Nothing Then
            If Parameter.Count > 0 Then
                Return Parameter.Item(0)
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function

    '+++ Gibt alle Parameter zurück
    Public Function HoleAlleParameter(Optional ByVal SpracheID As Integer = 1) As List(Of AuswertungenParameter)
        ' All parameters of all reports that have a label in the language, ordered by nummer only,
        ' so positions from different reports are mixed together.
        Return _HoleAuswertungenParameter(, , , SpracheID)
    End Function

    '+++ Gibt alle Parameter zu einer Auswertung zurück
    Public Function HoleAlleParameterVonAuswertung(ByVal AuswertungID As Long, _
                                                   Optional ByVal SpracheID As Integer = 1) As List(Of AuswertungenParameter)
        ' All parameters of one report, in ascending position order.
        Return _HoleAuswertungenParameter(, AuswertungID, , SpracheID)
    End Function

    Private Function _HoleAuswertungenParameter(Optional ByVal ParameterID As Long = -1, _
                                                Optional ByVal AuswertungID As Long = -1, _
                                                Optional ByVal ParameterNr As Long = -1, _
                                                Optional ByVal SpracheID As Integer = 1) As List(Of AuswertungenParameter)

        Dim lDr As HisDataReader = Nothing
        Dim AuswertungParameterListe As New List(Of AuswertungenParameter)
        Dim vormZust As System.Data.ConnectionState

        vormZust = Me._HISSQL.sqlConnection1.State
        '+++ Verbindung zur Datenbank aufbauen
        Try
            If vormZust = System.Data.ConnectionState.Closed Then
                Me._HISSQL.sqlConnection1.open()
            End If

            ' mandantenversion and anzeigeposition are written by SpeichereParameter but not
            ' selected here, so objects built by this method leave those two fields at whatever
            ' AuswertungenParameter starts them with.
            Me._HISSQL.sqlCommand1.CommandText = "SELECT AP.parameterid, AP.auswertungid, AP.nummer, AP.typ," & _
                                                 " AP.untertyp, AP.wert, AP.minimum, AP.maximum," & _
                                                 " AP.laenge, AP.fedaseas, APB.bezeichnung," & _
                                                 " ISNULL(APB.beschreibung, '') AS Beschreibung" & _
                                                 " FROM dbo.auswertungenparameter AS AP" & _
                                                 " JOIN dbo.auswertungenparameterbezeichnung AS APB ON AP.parameterid = APB.parameterid " & _
                                                 " WHERE spracheid = @SpracheID "

            ' The parameters are cleared right after the base text is set, because the optional
            ' filters below each append their own text and bind their own value.
            Me._HISSQL.sqlCommand1.Parameters.Clear()
            Me._HISSQL.sqlCommand1.Parameters.Add("@SpracheID", SpracheID)

            If AuswertungID <> -1 Then
                Me._HISSQL.sqlCommand1.CommandText &= " AND AP.auswertungid = @AuswertungID"
                Me._HISSQL.sqlCommand1.Parameters.Add("@AuswertungID", AuswertungID)
            End If

            If ParameterID <> -1 Then
                Me._HISSQL.sqlCommand1.CommandText &= " AND AP.parameterid = @ParameterID"
                Me._HISSQL.sqlCommand1.Parameters.Add("@ParameterID", ParameterID)
            End If

            If ParameterNr <> -1 Then
                Me._HISSQL.sqlCommand1.CommandText &= " AND AP.nummer = @Nummer"
                Me._HISSQL.sqlCommand1.Parameters.Add("@Nummer", ParameterNr)
            End If

            ' Appended last so that it follows every WHERE condition added above.
            Me._HISSQL.sqlCommand1.CommandText &= " ORDER BY nummer"

            '+++ Ausführen der Abfrage auf die DB
            lDr = Me._HISSQL.sqlCommand1.ExecuteReader()

            If lDr.hasRows = True Then
                While lDr.read()
                    Dim neueAuswertungParameter As New AuswertungenParameter
                    neueAuswertungParameter.ParameterID = lDr.Item("ParameterID")
                    neueAuswertungParameter.AuswertungID = lDr.Item("AuswertungID")
                    neueAuswertungParameter.Nummer = lDr.Item("Nummer")
                    neueAuswertungParameter.Typ = lDr.Item("Typ")
                    neueAuswertungParameter.UnterTyp = lDr.Item("UnterTyp")
                    neueAuswertungParameter.Wert = lDr.Item("Wert")
                    neueAuswertungParameter.Minimum = lDr.Item("Minimum")
                    neueAuswertungParameter.Maximum = lDr.Item("Maximum")
                    neueAuswertungParameter.Laenge = lDr.Item("Laenge")
                    neueAuswertungParameter.FedasEAS = lDr.Item("FedasEAS")
                    neueAuswertungParameter.Bezeichnung = lDr.Item("Bezeichnung")
                    neueAuswertungParameter.Beschreibung = lDr.Item("Beschreibung")
                    AuswertungParameterListe.Add(neueAuswertungParameter)

                End While
            End If    '+ lDr.hasRows = True
            lDr.close()

            If AuswertungParameterListe IsNot Nothing Then
                Return AuswertungParameterListe
            Else
                Return New List(Of AuswertungenParameter)
            End If
        Catch fb As Exception
            ' The error is reported twice, once through the event log helper and once through the
            ' SQL error display. An empty list is returned instead of Nothing, so the callers'
            ' Count checks still hold.
            Ereignisprotokoll.ZeigeFehler(0, "Ein Fehler beim Laden der Auswertungsparameter (1) ist aufgetreten.", fb, "Fehler")
            Me._HISSQL.ZeigeSQLFehler(fb.Message, Nothing, "Fehler", 0)
            Return New List(Of AuswertungenParameter)
        Finally
            If lDr IsNot Nothing Then lDr.close()
            If vormZust = System.Data.ConnectionState.Closed Then
                Me._HISSQL.sqlConnection1.close()
            End If
        End Try
    End Function

    '+++ Löscht einen Parameter aus der Datenbank
    Public Function LöscheParameter(ByRef Parameter As AuswertungenParameter) As Boolean
        ' Deletes only the parameter row with this ID, which is written into the SQL text as a
        ' number. Label rows in dbo.auswertungenparameterbezeichnung are not removed by this
        ' statement. Errors are shown and then swallowed.
        Dim vormZust As System.Data.ConnectionState

        '+++ Verbindung zur Datenbank aufbauen
        vormZust = Me._HISSQL.sqlConnection1.State
        Try
            If vormZust = System.Data.ConnectionState.Closed Then
                Me._HISSQL.sqlConnection1.open()
            End If

            Me._HISSQL.sqlCommand1.CommandText = "DELETE FROM dbo.auswertungenparameter"
            Me._HISSQL.sqlCommand1.CommandText += " where parameterid = " & Parameter.ParameterID.ToString()
            Me._HISSQL.sqlCommand1.ExecuteNonQuery()

        Catch sqlex As Exception
            Me._HISSQL.ZeigeSQLFehler(sqlex.Message, Nothing, "Fehler", 0)
        Finally
            If vormZust = System.Data.ConnectionState.Closed Then
                Me._HISSQL.sqlConnection1.close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Saves a parameter row and then its label for SpracheID. Returns the stored parameter ID, or
    ''' -1 when an error reaches the outer Catch. A ParameterID of -1 forces an insert. Any other
    ''' value triggers a lookup by AuswertungID and Nummer, and that lookup, not the given ID,
    ''' decides between insert and update.
    ''' </summary>
    Public Function SpeichereParameter(ByVal Parameter As AuswertungenParameter, _
                                       Optional ByVal SpracheID As Integer = 1) As Long

        Dim NewRecord As Boolean
        Dim vormZust As System.Data.ConnectionState

        If Parameter.ParameterID = -1 Then
            NewRecord = True
        Else
            NewRecord = False
        End If

        '+++ Verbindung zur Datenbank aufbauen
        vormZust = Me._HISSQL.sqlConnection2.State
        Try

            '+++ Speichern des Parameters
            If vormZust = System.Data.ConnectionState.Closed Then
                Me._HISSQL.sqlConnection2.open()
            End If

            If NewRecord = False Then
                Dim ParameterIDtemp As Long = 0

                ' The existing row is found by report and position, so an object whose ParameterID
                ' differs from the stored one takes over the stored ID. Example: ID 12 with
                ' AuswertungID 3 and Nummer 1, where the stored row has ID 40, ends up updating
                ' row 40. If no row matches, ExecuteScalar returns Nothing, CInt turns that into
                ' 0, and the save becomes an insert.
                Me._HISSQL.sqlCommand2.CommandText = "SELECT ISNULL(parameterid, 0) FROM dbo.auswertungenparameter" & _
                                                     " WHERE auswertungid = @AuswertungID AND nummer = @Nummer"
                Me._HISSQL.sqlCommand2.Parameters.Clear()
                Me._HISSQL.sqlCommand2.Parameters.Add("@AuswertungID", Parameter.AuswertungID)
                Me._HISSQL.sqlCommand2.Parameters.Add("@Nummer", Parameter.Nummer)

                ' If the lookup fails, the error is shown and ParameterIDtemp stays 0, so the save
                ' carries on as an insert.
                Try
                    ParameterIDtemp = CInt(Me._HISSQL.sqlCommand2.ExecuteScalar)
                Catch ex As Exception
                    Me._HISSQL.ZeigeSQLFehler(ex.Message, Me._HISSQL.sqlCommand2, "Fehler", 0)
                End Try

                If ParameterIDtemp = 0 Then
                    NewRecord = True
                Else
                    NewRecord = False
                    Parameter.ParameterID = ParameterIDtemp
                End If
            End If

            If NewRecord = True Then
                ' The batch ends with SELECT scope_identity(), but it is run with ExecuteNonQuery
                ' below. The new ID is therefore fetched by a separate lookup on report and
                ' position.
                Me._HISSQL.sqlCommand2.CommandText = "INSERT INTO dbo.auswertungenparameter" & _
                                                     " (auswertungid, " & _
                                                     " nummer, " & _
                                                     " typ, " & _
                                                     " untertyp, " & _
                                                     " wert, " & _
                                                     " minimum, " & _
                                                     " maximum, " & _
                                                     " laenge, " & _
                                                     " fedaseas, " & _
                                                     "mandantenversion, " & _
                                                     "anzeigeposition)" & _
                                                     " VALUES " & _
                                                     " (@AuswertungID, @Nummer, @Typ, @UnterTyp, @Wert, @Minimum, @Maximum, @Laenge, @FedasEAS,@Mandantenversion, @AnzeigePosition)" & _
                                                     " SELECT CAST(scope_identity() AS bigint);"
            Else
                Me._HISSQL.sqlCommand2.CommandText = "UPDATE dbo.auswertungenparameter " & _
                                                     " SET auswertungID = @AuswertungID," & _
                                                     " nummer = @Nummer," & _
                                                     " typ = @Typ," & _
                                                     " untertyp = @UnterTyp," & _
                                                     " wert = @Wert," & _
                                                     " minimum = @Minimum," & _
                                                     " maximum = @Maximum," & _
                                                     " laenge = @Laenge," & _
                                                     " fedaseas = @FedasEAS," & _
                                                     " mandantenversion = @Mandantenversion," & _
                                                     " anzeigeposition = @AnzeigePosition" & _
                                                     " WHERE parameterid = @ParameterID"
            End If

            ' The same full set of values is bound for both statements; the INSERT simply does not
            ' reference @ParameterID.
            Me._HISSQL.sqlCommand2.Parameters.Clear()
            Me._HISSQL.sqlCommand2.Parameters.Add("@ParameterID", Parameter.ParameterID)
            Me._HISSQL.sqlCommand2.Parameters.Add("@AuswertungID", Parameter.AuswertungID)
            Me._HISSQL.sqlCommand2.Parameters.Add("@Nummer", Parameter.Nummer)
            Me._HISSQL.sqlCommand2.Parameters.Add("@Typ", Parameter.Typ)
            Me._HISSQL.sqlCommand2.Parameters.Add("@UnterTyp", Parameter.UnterTyp)
            Me._HISSQL.sqlCommand2.Parameters.Add("@Wert", Parameter.Wert)
            Me._HISSQL.sqlCommand2.Parameters.Add("@Minimum", Parameter.Minimum)
            Me._HISSQL.sqlCommand2.Parameters.Add("@Maximum", Parameter.Maximum)
            Me._HISSQL.sqlCommand2.Parameters.Add("@Laenge", Parameter.Laenge)
            Me._HISSQL.sqlCommand2.Parameters.Add("@FedasEAS", Parameter.FedasEAS)
            Me._HISSQL.sqlCommand2.Parameters.Add("@Mandantenversion", Parameter.Mandantenversion)
            Me._HISSQL.sqlCommand2.Parameters.Add("@Anzeigeposition", Parameter.AnzeigePosition)

            ' Errors in this block are shown but not rethrown, and the label step then depends on
            ' whatever value ParameterID holds.
            Try
                If NewRecord = True Then
                    ' After a successful insert, the new row is read back by report and position.
                    ' If no row was written, the ID becomes -1 and the label step is skipped.
                    If Me._HISSQL.sqlCommand2.ExecuteNonQuery > 0 Then
                        Me._HISSQL.sqlCommand2.Parameters.Clear()
                        Me._HISSQL.sqlCommand2.CommandText = "SELECT ISNULL(parameterid, 0) FROM dbo.auswertungenparameter" & _
                                                             " WHERE auswertungid = @AuswertungID AND nummer = @Nummer"
                        Me._HISSQL.sqlCommand2.Parameters.Add("@AuswertungID", Parameter.AuswertungID)
                        Me._HISSQL.sqlCommand2.Parameters.Add("@Nummer", Parameter.Nummer)
                        Parameter.ParameterID = Me._HISSQL.sqlCommand2.ExecuteScalar
                    Else
                        Parameter.ParameterID = -1
                    End If
                Else
                    Me._HISSQL.sqlCommand2.ExecuteNonQuery()
                End If

            Catch ex As Exception
                Me._HISSQL.ZeigeSQLFehler(ex.Message, Me._HISSQL.sqlCommand2, "Fehler", 0)
            End Try

            ' Labels are saved only for a positive ID, which skips them after a failed insert of a
            ' new parameter.
            If Parameter.ParameterID > 0 Then

                '+++ Speichern der Bezeichnung zum Parameter
                If NewRecord = False Then
                    ' An updated parameter may lack a label in this language, and a count of 0
                    ' then switches the label to an insert. After a parameter insert, NewRecord is
                    ' still True and this check is skipped.
                    Me._HISSQL.sqlCommand2.CommandText = "SELECT COUNT(*) FROM dbo.auswertungenparameterbezeichnung" & _
                                                         " WHERE parameterid = @ParameterID AND spracheid = @SpracheID"

                    Me._HISSQL.sqlCommand2.Parameters.Clear()
                    Me._HISSQL.sqlCommand2.Parameters.Add("@ParameterID", Parameter.ParameterID)
                    Me._HISSQL.sqlCommand2.Parameters.Add("@SpracheID", SpracheID)

                    If CInt(Me._HISSQL.sqlCommand2.ExecuteScalar) = 0 Then NewRecord = True
                End If

                If NewRecord = True Then
                    Me._HISSQL.sqlCommand2.CommandText = "INSERT INTO dbo.auswertungenparameterbezeichnung" & _
                                                         " (parameterid, bezeichnung, beschreibung, spracheid) " & _
                                                         " VALUES (@ParameterID, @Bezeichnung, @Beschreibung, @SpracheID)"
                Else
                    Me._HISSQL.sqlCommand2.CommandText = "UPDATE dbo.auswertungenparameterbezeichnung" & _
                                                         " SET bezeichnung = @Bezeichnung," & _
                                                         " beschreibung = @Beschreibung" & _
                                                         " WHERE parameterid = @ParameterID AND spracheid = @SpracheID"
                End If

                Me._HISSQL.sqlCommand2.Parameters.Clear()
                Me._HISSQL.sqlCommand2.Parameters.Add("@ParameterID", Parameter.ParameterID)
                Me._HISSQL.sqlCommand2.Parameters.Add("@Bezeichnung", Parameter.Bezeichnung)
                ' Empty and missing descriptions are both stored as NULL, following the same
                ' Visual Basic comparison rule as in SpeichereAuswertung.
                If Parameter.Beschreibung = Nothing Then
                    Me._HISSQL.sqlCommand2.Parameters.Add("@Beschreibung", DBNull.Value)
                Else
                    Me._HISSQL.sqlCommand2.Parameters.Add("@Beschreibung", Parameter.Beschreibung)
                End If
                Me._HISSQL.sqlCommand2.Parameters.Add("@SpracheID", SpracheID)
                Me._HISSQL.sqlCommand2.ExecuteNonQuery()

            End If

            ' On the update path, this is the ID found by the report/position lookup, which may
            ' differ from the one passed in.
            Return Parameter.ParameterID

        Catch ex As Exception
            ' Catches errors that the inner blocks do not, such as a failing label count or label
            ' write. It returns -1 even when the parameter row has already been saved.
            Me._HISSQL.ZeigeSQLFehler(ex.Message, Me._HISSQL.sqlCommand2, "Fehler", 0)
            Return -1
        Finally
            ' Closes sqlConnection2 only if this method opened it.
            If vormZust = System.Data.ConnectionState.Closed Then
                Me._HISSQL.sqlConnection2.close()
            End If
        End Try

    End Function

#End Region

End Class
End Namespace
