' Reads, writes and deletes season rows in the attributedefinitionsaisons table through a shared
' HISSQL object, and also reads an evaluation type from the auswertungen table. The public lookups
' all funnel into _HoleSaisons, which builds one filtered SELECT on sqlCommand1 and maps each row
' to a Saison. SpeichereSaison uses sqlCommand2 to count matching rows first, then chooses INSERT
' or UPDATE. The zero Date value stands for a missing date in both directions: NULL columns are
' read as zero, and zero dates are written back as NULL.
Imports Newtonsoft.Json
Imports HisSqlLib


Namespace LANVONO
<CLSCompliant(False)> Public Class SQL_Saisons
#Region "Felder"
    ''' <summary>
    ''' Supplies the connection and the two reusable commands for every method, so each method
    ''' overwrites the command text and parameters left by the previous call.
    ''' </summary>
    Private _HISSQL As HISSQL
#End Region


    Public Sub New(ByRef HIS_SQL As HISSQL)
        ' übergebene Parameter speichern
        _HISSQL = HIS_SQL
    End Sub


    ''' <summary>
    ''' Passing -99 and the zero date turns off both optional filters, so only the language filter
    ''' applies.
    ''' </summary>
    Public Function HoleAlleSaisons(Optional SpracheID As Integer = 1) As List(Of Saison)
        Return _HoleSaisons(-99, #00:00#, SpracheID)
    End Function

    ''' <summary>
    ''' Returns Nothing when no row matches; otherwise it returns the first row read, with no ORDER
    ''' BY deciding which row comes first.
    ''' </summary>
    Public Function HoleSaison(SaisonNr As Int64, Optional SpracheID As Integer = 1) As Saison
        Dim liste As New List(Of Saison)
        liste = _HoleSaisons(SaisonNr, #00:00#, SpracheID)

        If liste.Count > 0 Then
            Return liste(0)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Finds the season whose von/bis range contains the given day, or Nothing if none does.
    ''' </summary>
    Public Function HoleSaisonZuDatum(Datum As Date, Optional SpracheID As Integer = 1) As Saison
        Dim liste As New List(Of Saison)
        liste = _HoleSaisons(-99L, Datum, SpracheID)

        If liste.Count > 0 Then
            Return liste(0)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' SaisonNr -99 and the zero date are "no filter" markers; any other value adds an AND
    ''' condition, so both filters can combine with the language filter.
    ''' </summary>
    Private Function _HoleSaisons(Optional ByVal SaisonNr As Int64 = -99, Optional Datum As Date = #00:00:00#, Optional SpracheID As Integer = 1) As List(Of Saison)
        Dim drSaisons As HisDataReader = Nothing
        Dim liste As New List(Of Saison)

        ' The connection is opened only if it was closed and is closed again in Finally only in
        ' that case, so a caller's already-open connection stays open.
        Dim alterZustand As ConnectionState = _HISSQL.sqlConnection1.State
        Try
            If alterZustand = ConnectionState.Closed Then _HISSQL.sqlConnection1.open()

            _HISSQL.sqlCommand1.CommandText = "SELECT saison,bezeichnung,vondatum,bisdatum,neuwarevondatum,neuwarebisdatum,typ"
            ' Parameters are cleared before any are added, because sqlCommand1 still holds those
            ' of its last use.
            _HISSQL.sqlCommand1.Parameters.Clear()
            _HISSQL.sqlCommand1.CommandText &= " FROM dbo.attributedefinitionsaisons"
            _HISSQL.sqlCommand1.CommandText &= " WHERE spracheid = @SpracheID"
            _HISSQL.sqlCommand1.Parameters.Add("@SpracheID", SpracheID)
            If SaisonNr <> -99 Then
                _HISSQL.sqlCommand1.CommandText &= " AND saison = @SaisonNr"
                _HISSQL.sqlCommand1.Parameters.Add("@SaisonNr", SaisonNr)
            End If
            If Datum <> #00:00:00# Then
                ' BETWEEN includes both ends, and Datum.Date drops the time part, so a 15:30
                ' timestamp on the last day of a season is compared as midnight and still matches
                ' a midnight bisdatum.
                _HISSQL.sqlCommand1.CommandText &= " AND @Datum BETWEEN vondatum AND bisdatum "
                _HISSQL.sqlCommand1.Parameters.Add("@Datum", Datum.Date)
            End If

            Try
                drSaisons = _HISSQL.sqlCommand1.executeReader
            Catch ex As Exception
                _HISSQL.ZeigeSQLFehler("Datum: " & Datum.ToString, Nothing, "Fehler", 0)
                _HISSQL.ZeigeSQLFehler("Command: " & _HISSQL.sqlCommand1.CommandText, Nothing, "Fehler", 0)
                _HISSQL.ZeigeSQLFehler(ex.Message, Nothing, "Fehler", 0)
                ' On a failed query the date, the SQL text and the error message are each
                ' reported, and an empty list is returned instead of throwing.
                Return liste
            End Try

            Try
                ' A failure while mapping rows is logged, and the seasons read before the failing
                ' row are still returned.
                If drSaisons.hasRows Then
                    While drSaisons.read
                        Dim Saison As New Saison
                        ' Each NULL date column below becomes the zero date, which SpeichereSaison
                        ' turns back into NULL when saving.
                        Saison.SaisonNr = CType(drSaisons("Saison"), Int32)
                        Saison.Bezeichnung = CType(drSaisons("Bezeichnung"), String)
                        If drSaisons("VonDatum") Is DBNull.Value Then
                            Saison.VonDatum = #00:00:00#
                        Else
                            Saison.VonDatum = CType(drSaisons("VonDatum"), Date)
                        End If
                        If drSaisons("BisDatum") Is DBNull.Value Then
                            Saison.BisDatum = #00:00:00#
                        Else
                            Saison.BisDatum = CType(drSaisons("BisDatum"), Date)
                        End If
                        If drSaisons("NeuwareVonDatum") Is DBNull.Value Then
                            Saison.NeuwareVonDatum = #00:00:00#
                        Else
                            Saison.NeuwareVonDatum = CType(drSaisons("NeuwareVonDatum"), Date)
                        End If
                        If drSaisons("NeuwareBisDatum") Is DBNull.Value Then
                            Saison.NeuwareBisDatum = #00:00:00#
                        Else
                            Saison.NeuwareBisDatum = CType(drSaisons("NeuwareBisDatum"), Date)
                        End If
                        ' The stored integer is cast directly to SaisonTyp.
                        Saison.Typ = CType(drSaisons("Typ"), Saison.SaisonTyp)
                        liste.Add(Saison)
                    End While
                End If
            Catch ex As Exception
                Ereignisprotokoll.ZeigeFehler(0, "Ein Fehler beim Laden der Saisons ist aufgetreten.", ex, "Fehler")
            End Try

            drSaisons.close()

            Return liste


        Catch ex As Exception
            _HISSQL.ZeigeSQLFehler(ex.Message, Nothing, "Fehler", 0)
            Return liste
        Finally
            If alterZustand = ConnectionState.Closed Then _HISSQL.sqlConnection1.close()
        End Try
    End Function

    Public Sub SpeichereSaison(ByVal Saison As Saison, Optional SpracheID As Integer = 1)
        ' istNeu starts False, so the COUNT query always runs and alone decides between INSERT and
        ' UPDATE.
        Dim istNeu As Boolean = False
        Dim anzahl As Integer = 0
        If istNeu = False Then
            _HISSQL.sqlCommand2.CommandText = "SELECT COUNT(*) FROM dbo.attributedefinitionsaisons WHERE saison = @SaisonNr AND spracheid = @SpracheID"
            _HISSQL.sqlCommand2.Parameters.Clear()
            _HISSQL.sqlCommand2.Parameters.Add("@SaisonNr", Saison.SaisonNr)
            _HISSQL.sqlCommand2.Parameters.Add("@SpracheID", SpracheID)
            Try
                ' If the count query fails, anzahl stays 0 and the code goes on to attempt an
                ' INSERT.
                anzahl = CInt(_HISSQL.sqlCommand2.ExecuteScalar)
            Catch ex As Exception
                _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
            End Try

            If anzahl = 0 Then
                istNeu = True
            End If
        End If

        If istNeu = True Then
            _HISSQL.sqlCommand2.CommandText = "INSERT INTO dbo.attributedefinitionsaisons "
            _HISSQL.sqlCommand2.CommandText &= " (saison, bezeichnung, vondatum, bisdatum, neuwarevondatum, neuwarebisdatum, typ, spracheid)"
            _HISSQL.sqlCommand2.CommandText &= " VALUES "
            _HISSQL.sqlCommand2.CommandText &= "(@SaisonNr, @Bezeichnung, @VonDatum, @BisDatum, @NeuwareVonDatum, @NeuwareBisDatum, @Typ, @SpracheID)"
        Else
            _HISSQL.sqlCommand2.CommandText = "UPDATE dbo.attributedefinitionsaisons"
            _HISSQL.sqlCommand2.CommandText &= " SET bezeichnung = @Bezeichnung"
            _HISSQL.sqlCommand2.CommandText &= ",vondatum = @VonDatum"
            _HISSQL.sqlCommand2.CommandText &= ",bisdatum = @BisDatum"
            _HISSQL.sqlCommand2.CommandText &= ",neuwarevondatum = @NeuwareVonDatum"
            _HISSQL.sqlCommand2.CommandText &= ",neuwarebisdatum = @NeuwareBisDatum"
            _HISSQL.sqlCommand2.CommandText &= ",typ = @Typ"
            _HISSQL.sqlCommand2.CommandText &= " WHERE saison = @SaisonNr AND spracheid = @SpracheID"
        End If

        ' Cleared again because the count query left @SaisonNr and @SpracheID on the same command.
        _HISSQL.sqlCommand2.Parameters.Clear()
        _HISSQL.sqlCommand2.Parameters.Add("@SaisonNr", Saison.SaisonNr)
        _HISSQL.sqlCommand2.Parameters.Add("@Bezeichnung", Saison.Bezeichnung)
        ' The zero date marks a missing date and is stored as NULL, matching how _HoleSaisons
        ' reads NULL back.
        If Saison.VonDatum = #00:00:00# Then
            _HISSQL.sqlCommand2.Parameters.Add("@VonDatum", DBNull.Value)
        Else
            _HISSQL.sqlCommand2.Parameters.Add("@VonDatum", Saison.VonDatum)
        End If
        If Saison.BisDatum = #00:00:00# Then
            _HISSQL.sqlCommand2.Parameters.Add("@BisDatum", DBNull.Value)
        Else
            _HISSQL.sqlCommand2.Parameters.Add("@BisDatum", Saison.BisDatum)
        End If
        If Saison.NeuwareVonDatum = #00:00:00# Then
            _HISSQL.sqlCommand2.Parameters.Add("@NeuwareVonDatum", DBNull.Value)
        Else
            _HISSQL.sqlCommand2.Parameters.Add("@NeuwareVonDatum", Saison.NeuwareVonDatum)
        End If
        If Saison.NeuwareBisDatum = #00:00:00# Then
            _HISSQL.sqlCommand2.Parameters.Add("@NeuwareBisDatum", DBNull.Value)
        Else
            _HISSQL.sqlCommand2.Parameters.Add("@NeuwareBisDatum", Saison.NeuwareBisDatum)
        End If
        _HISSQL.sqlCommand2.Parameters.Add("@Typ", Saison.Typ)
        _HISSQL.sqlCommand2.Parameters.Add("@SpracheID", SpracheID)

        Try
            ' Errors are only reported, so the caller gets no signal whether the row was written.
            _HISSQL.sqlCommand2.executeNonQuery()
        Catch ex As Exception
            _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
        End Try

    End Sub

    ''' <summary>
    ''' Löscht alle vorhandenen Saisons aus der Datenbank.
    ''' </summary>
    Public Sub LoescheAlleSaisons()
        ' Deletes every row in every language, and this command has no WHERE clause or parameters.
        _HISSQL.sqlCommand1.CommandText = "DELETE FROM dbo.attributedefinitionsaisons"
        Try
            _HISSQL.sqlCommand1.executeNonQuery()
        Catch ex As Exception
            _HISSQL.ZeigeSQLFehler(ex.Message, Nothing, "Fehler", 0)
        End Try
    End Sub


    ''' <summary>
    ''' ISNULL maps a NULL type to 0; if the query fails, the error is reported and the function
    ''' falls through, returning the enum's default value 0.
    ''' </summary>
    Public Function Hole_Typ(ByVal AuswertungID As Int64) As Auswertung.AuswertungsTyp
        _HISSQL.sqlCommand2.CommandText = "SELECT ISNULL(typ, 0) FROM dbo.auswertungen WHERE auswertungsid = @AuswertungsID"
        _HISSQL.sqlCommand2.Parameters.Clear()
        _HISSQL.sqlCommand2.Parameters.Add("@AuswertungsID", AuswertungID)
        Try
            Return CType(_HISSQL.sqlCommand2.ExecuteScalar, Auswertung.AuswertungsTyp)
        Catch ex As Exception
            _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2, "Fehler", 0)
        End Try
    End Function

End Class

End Namespace
