' Loads, saves, moves and deletes evaluation plans in the database, using a shared HISSQL object
' that holds two connections and two commands. _HolePlaene is the single loader behind
' HoleAllePlaene, HoleAllePlaeneAusOrdner and HolePlan; it reads plan rows on connection 1 and,
' for each row, pulls schedules, targets, parameters and the next run time. The next-run, status,
' save, folder-change and name-search queries run on connection 2. Each method opens its
' connection only if the connection was closed on entry, and closes it only in that case. This
' leaves a connection that a caller opened still open.
Imports HisSqlLib
Imports System.Data
Imports System.Data.SqlClient

Namespace LANVONO
''' <summary>
''' Data access for evaluation plans. It has no state of its own beyond the HISSQL object it was
''' given.
''' </summary>
<CLSCompliant(False)>
Public Class SQL_AuswertungsPlaene

#Region "Privates"
  ''' <summary>
  ''' Shared connection and command holder. Its commands are reused by every method, so each method
  ''' replaces CommandText and clears Parameters before it adds its own.
  ''' </summary>
  Private _HISSQL As HISSQL
#End Region

  ''' <summary>
  ''' Only keeps the reference; no connection is opened here.
  ''' </summary>
  Public Sub New(ByRef HIS_SQL As HISSQL)
    _HISSQL = HIS_SQL
  End Sub


  ''' <summary>
  ''' Passing -1 for plan and folder turns both filters off, so only the language restricts the
  ''' result.
  ''' </summary>
  Public Function HoleAllePlaene(Optional ByVal SpracheID As Integer = 1) As List(Of AuswertungsPlan)
    Return _HolePlaene(-1, -1, SpracheID)
  End Function

  ''' <summary>
  ''' Plan filter off (-1), folder filter on.
  ''' </summary>
  Public Function HoleAllePlaeneAusOrdner(ByVal OrdnerID As Long, Optional ByVal SpracheID As Integer = 1) As List(Of AuswertungsPlan)
    Return _HolePlaene(-1, OrdnerID, SpracheID)
  End Function

  ''' <summary>
  ''' Folder filter off. A plan ID matches at most the name rows for one language, so the first
  ''' element is taken. Nothing is returned both when no row matched and when _HolePlaene failed and
  ''' returned Nothing.
  ''' </summary>
  Public Function HolePlan(ByVal PlanID As Long, Optional ByVal SpracheID As Integer = 1) As AuswertungsPlan
    Dim PlanListe As List(Of AuswertungsPlan)

    PlanListe = _HolePlaene(PlanID, -1, SpracheID)

    If PlanListe IsNot Nothing AndAlso PlanListe.Count > 0 Then
      Return PlanListe(0)
    Else
      Return Nothing
    End If
  End Function

  ''' <summary>
  ''' -1 in PlanID or OrdnerID means no filter on that column. Returns a list sorted by plan name,
  ''' an empty list when nothing matches, or Nothing after an error, which has already been shown to
  ''' the user and logged.
  ''' </summary>
  Private Function _HolePlaene(Optional ByVal PlanID As Long = -1, Optional ByVal OrdnerID As Long = -1, Optional ByVal SpracheID As Integer = 1) As List(Of AuswertungsPlan)
    Dim sqlReader As HisDataReader = Nothing
    Dim PlanListe As New List(Of AuswertungsPlan)

    ' The state is captured before opening so that the Finally block closes the connection only if
    ' this method opened it.
    Dim ConState As ConnectionState = _HISSQL.sqlConnection1.State
    Try
      If ConState = ConnectionState.Closed Then _HISSQL.sqlConnection1.open()

      ' The inner JOIN on the name table drops plans that have no name in the requested language.
      ' The LEFT JOIN keeps plans whose list has no name, and yields NULL for ListeBezeichnung in
      ' that case. @SpracheID is used twice but bound once.
      _HISSQL.sqlCommand1.CommandText = "SELECT AP.auswertungsplanid, AP.ordnerid, APB.bezeichnung, ISNULL(APB.beschreibung, '') AS Beschreibung, AP.aktiv, AP.listenr, AP.benutzerid, AB.bezeichnung AS ListeBezeichnung, AP.layoutname, AP.drucker, AP.ausrichtung, AP.selektionid, AP.filteraktualisieren, AP.einzelstatistikprofiliale, isnull(AP.listenbenutzerid,0) as ListenBenutzerID " & _
      "FROM dbo.auswertungsplaene AS AP " & _
      " JOIN dbo.auswertungsplaenebezeichnung AS APB ON AP.auswertungsplanid = APB.auswertungsplanid " & _
      " LEFT JOIN dbo.auswertungenbezeichnung AS AB ON AP.listenr = AB.auswertungsid AND AB.spracheid = @SpracheID " & _
      " WHERE APB.spracheid = @SpracheID"

      ' The filter clauses are appended here and their parameters are added further down under the
      ' same -1 checks. Both places must stay in step, or the command references a parameter that
      ' was never added.
      If PlanID <> -1 Then
        _HISSQL.sqlCommand1.CommandText &= " AND AP.auswertungsplanid = @AuswertungsPlanID "
      End If

      If OrdnerID <> -1 Then
        _HISSQL.sqlCommand1.CommandText &= " AND AP.ordnerid = @OrdnerID "
      End If

      _HISSQL.sqlCommand1.CommandText &= " ORDER BY bezeichnung"

      _HISSQL.sqlCommand1.Parameters.Clear()
      _HISSQL.sqlCommand1.Parameters.Add("@SpracheID", SpracheID)

      If PlanID <> -1 Then
        _HISSQL.sqlCommand1.Parameters.Add("@AuswertungsPlanID", PlanID)
      End If

      If OrdnerID <> -1 Then
        _HISSQL.sqlCommand1.Parameters.Add("@OrdnerID", OrdnerID)
      End If

      ' The reader stays open on connection 1 while the loop runs. HoleNaechsteAusfuehrung uses
      ' connection 2 and command 2, so its query does not run against this open reader.
      sqlReader = _HISSQL.sqlCommand1.ExecuteReader

      If sqlReader.hasRows Then
        While sqlReader.read
          Dim NeuerPlan As New AuswertungsPlan

          With NeuerPlan
            .PlanID = CLng(sqlReader("AuswertungsPlanID"))
            .OrdnerID = CLng(sqlReader("OrdnerID"))
            .Bezeichnung = CStr(sqlReader("Bezeichnung"))
            .Beschreibung = CStr(sqlReader("Beschreibung"))
            .Aktiv = CBool(sqlReader("Aktiv"))
            .ListeNr = CInt(sqlReader("ListeNr"))
            .BenutzerID = CInt(sqlReader("BenutzerID"))
            .ListenBenutzerID = CInt(sqlReader("ListenBenutzerID"))

            ' A plan whose list number has no match in the list-name table gets an empty list name
            ' instead of DBNull.
            If sqlReader("ListeBezeichnung") Is DBNull.Value Then
              .ListeBezeichnung = ""
            Else
              .ListeBezeichnung = CStr(sqlReader("ListeBezeichnung"))
            End If

            .LayoutName = CStr(sqlReader("LayoutName"))
            .Drucker = CStr(sqlReader("Drucker"))
            .Ausrichtung = CInt(sqlReader("Ausrichtung"))

            .SelektionID = CLng(sqlReader("SelektionID"))
            .FilterAktualisieren = CBool(sqlReader("FilterAktualisieren"))
            .EinzelstatistikProFiliale = CBool(sqlReader("einzelstatistikprofiliale"))

            ' Each plan triggers further loads for its schedules, targets and parameters, plus one
            ' query for its next run. Loading n plans therefore costs several round trips per
            ' plan.
            .Termine = AuswertungsTermin.HoleAlleTermineVonPlan(.PlanID)
            .Ziele = AuswertungsZiel.HoleAlleZieleVonPlan(.PlanID)
            .Parameter = AuswertungsParameter.HoleAlleParameterVonPlan(.PlanID)

            ._NaechsteAusfuehrung = Me.HoleNaechsteAusfuehrung(.PlanID)
          End With

          PlanListe.Add(NeuerPlan)
        End While
      End If
      ' Setting the reader to Nothing after closing it keeps the Finally block from closing it a
      ' second time.
      sqlReader.close()
      sqlReader = Nothing

      Return PlanListe

    Catch ex As Exception
      ' The error is reported twice: once through HISSQL and once in the event log.
      _HISSQL.ZeigeSQLFehler(ex.Message)
      Call Ereignisprotokoll.ZeigeFehler(0, "Ein Fehler beim Laden der AuswertungsPläne ist aufgetreten.", ex)
      Return Nothing
    Finally
      If sqlReader IsNot Nothing Then sqlReader.close()
      If ConState = ConnectionState.Closed Then _HISSQL.sqlConnection1.close()
    End Try
  End Function

  ''' <summary>
  ''' Returns the latest last-run time across all schedules of the plan. With two schedules, the
  ''' later of their two last-run times wins. With no schedules, or a Nothing list that is replaced
  ''' by an empty one, the start value remains and Date.MinValue is returned.
  ''' </summary>
  Public Function HoleLetzteAusfuehrungAllerTermine(ByVal PlanID As Long) As Date
    Dim LetzteAusfuehrung As Date = New Date(1, 1, 1)

    For Each Termin As AuswertungsTermin In If(AuswertungsTermin.HoleAlleTermineVonPlan(PlanID), New List(Of AuswertungsTermin))
      Dim TerminLetzteAusfuehrung As Date = AuswertungsTermin.Hole_LetzteAusfuehrung(Termin.TerminID)

      If TerminLetzteAusfuehrung > LetzteAusfuehrung Then
        LetzteAusfuehrung = TerminLetzteAusfuehrung
      End If
    Next

    ' New Date(1, 1, 1) is midnight on the first day of year 1, the same instant as Date.MinValue.
    ' Either branch therefore returns MinValue when nothing was found.
    If LetzteAusfuehrung = New Date(1, 1, 1) Then
      Return Date.MinValue
    Else
      Return LetzteAusfuehrung
    End If
  End Function

  ''' <summary>
  ''' Returns the next run time from the task with the lowest status among 1, 2 and 3 over all
  ''' schedules of the plan. Date.MinValue is returned when no such task exists or when the query
  ''' fails.
  ''' </summary>
  Public Function HoleNaechsteAusfuehrung(ByVal PlanID As Long) As Date
    Dim NaechsteAusfuehrung As Date = Date.MinValue

    Dim ConState As ConnectionState = _HISSQL.sqlConnection2.State
    Try
      If ConState = ConnectionState.Closed Then _HISSQL.sqlConnection2.open()


      'Ich hol den aktuellsten Termin, auch wenn z.B. der Status OK und der näschte ausführung um x Stunden verschoben wurde.
      _HISSQL.sqlCommand2.CommandText = "SELECT TOP 1 naechstertermin FROM dbo.auswertungsaufgaben AS AA " & _
                                        " JOIN dbo.auswertungsplaenetermine AS AET ON AET.terminid = AA.terminid " & _
                                        " WHERE auswertungsplanid = @AuswertungsPlanID AND status IN (1, 2, 3) ORDER BY status"

      _HISSQL.sqlCommand2.Parameters.Clear()
      _HISSQL.sqlCommand2.Parameters.Add("@AuswertungsPlanID", PlanID)
      ' ExecuteScalar gives Nothing when no row matches. In that case the MinValue default is
      ' kept.
      Dim DBResult As Object = _HISSQL.sqlCommand2.ExecuteScalar
      If DBResult IsNot Nothing Then NaechsteAusfuehrung = CDate(DBResult)

      Return NaechsteAusfuehrung

    Catch ex As Exception
      _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2)
      Return Date.MinValue
    Finally
      If ConState = ConnectionState.Closed Then _HISSQL.sqlConnection2.close()
    End Try

  End Function


  ''' <summary>
  ''' Same join as HoleNaechsteAusfuehrung but without the status filter. The task with the lowest
  ''' status value over all of the plan's schedules decides the result. With no tasks, or on error,
  ''' Undefiniert is returned.
  ''' </summary>
  Public Function HoleAusfuehrungsStatus(ByVal PlanID As Long) As AuswertungsAufgabe.AufgabenStatus
    Dim Status As AuswertungsAufgabe.AufgabenStatus = AuswertungsAufgabe.AufgabenStatus.Undefiniert

    Dim ConState As ConnectionState = _HISSQL.sqlConnection2.State
    Try
      If ConState = ConnectionState.Closed Then _HISSQL.sqlConnection2.open()


      'Ich hol den aktuellsten Termin, auch wenn z.B. der Status OK und der näschte ausführung um x Stunden verschoben wurde.
      _HISSQL.sqlCommand2.CommandText = "SELECT TOP 1 Status FROM dbo.auswertungsaufgaben AS AA " & _
                                        " JOIN dbo.auswertungsplaenetermine AS AET ON AET.terminid = AA.terminid " & _
                                        " WHERE auswertungsplanid = @AuswertungsPlanID ORDER BY status"

      _HISSQL.sqlCommand2.Parameters.Clear()
      _HISSQL.sqlCommand2.Parameters.Add("@AuswertungsPlanID", PlanID)
      Dim DBResult As Object = _HISSQL.sqlCommand2.ExecuteScalar
      ' The integer from the database is converted to the enum value with the same number.
      If DBResult IsNot Nothing Then Status = CInt(DBResult)

      Return Status

    Catch ex As Exception
      _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2)
      Return AuswertungsAufgabe.AufgabenStatus.Undefiniert
    Finally
      If ConState = ConnectionState.Closed Then _HISSQL.sqlConnection2.close()
    End Try

  End Function


  ''' <summary>
  ''' Writes every parameter of the plan under its current PlanID. For a new plan, call this after
  ''' SpeicherePlan has assigned the ID.
  ''' </summary>
  Public Sub SpeichereParameter(ByVal Plan As AuswertungsPlan)
    For Each p As AuswertungsParameter In Plan.Parameter
      AuswertungsParameter.SpeichereParameter(p, Plan.PlanID)
    Next
  End Sub

  ''' <summary>
  ''' Same pattern as SpeichereParameter, for targets. SpeicherePlan itself stores only schedules,
  ''' so targets and parameters need these separate calls.
  ''' </summary>
  Public Sub SpeichereZiele(ByVal Plan As AuswertungsPlan)
    For Each z As AuswertungsZiel In Plan.Ziele
      AuswertungsZiel.SpeichereZiel(z, Plan.PlanID)
    Next
  End Sub

  ''' <summary>
  ''' PlanID -1 marks a plan not yet in the database, which is inserted; any other ID is updated.
  ''' The return value is the plan's ID on success, -1 if the insert or the name step failed, or 0
  ''' if an error escaped the inner handlers. Plan.PlanID is changed in place as well.
  ''' </summary>
  Public Function SpeicherePlan(ByVal Plan As AuswertungsPlan, Optional ByVal SpracheID As Integer = 1) As Long
    Dim NeuerPlan As Boolean

    If Plan.PlanID = -1 Then
      NeuerPlan = True
    Else
      NeuerPlan = False
    End If

    Dim ConState As ConnectionState = _HISSQL.sqlConnection2.State
    Try
      If ConState = ConnectionState.Closed Then _HISSQL.sqlConnection2.open()

      If NeuerPlan Then
        ' The trailing SELECT returns the new identity value through ExecuteScalar. scope_identity
        ' limits it to this insert, and the cast makes it convertible with CLng.
        _HISSQL.sqlCommand2.CommandText = "INSERT INTO dbo.auswertungsplaene " & _
                                          " (aktiv, listenr, ordnerid, benutzerid, layoutname, drucker, ausrichtung, selektionid, filteraktualisieren, einzelstatistikprofiliale, listenbenutzerid) " & _
                                          " VALUES " & _
                                          " (@Aktiv, @ListeNr, @OrdnerID, @BenutzerID, @LayoutName, @Drucker, @Ausrichtung, @SelektionID, @FilterAktualisieren, @EinzelstatistikProFiliale, @ListenBenutzerID) " & _
                                          " SELECT CAST(scope_identity() AS bigint);"
      Else
        _HISSQL.sqlCommand2.CommandText = "UPDATE dbo.auswertungsplaene" & _
                                          " SET ordnerid = @OrdnerID, aktiv = @Aktiv, listenr = @ListeNr, benutzerid = @BenutzerID, layoutname = @LayoutName," & _
                                          " drucker = @Drucker, ausrichtung = @Ausrichtung, selektionid = @SelektionID, filteraktualisieren = @FilterAktualisieren, einzelstatistikprofiliale = @EinzelstatistikProFiliale," &
                                          " listenbenutzerid = @ListenBenutzerID" &
                                          " WHERE auswertungsplanid = @AuswertungsPlanID"
      End If

      _HISSQL.sqlCommand2.Parameters.Clear()

      ' @AuswertungsPlanID is added for both statements but is only referenced by the UPDATE. For
      ' an insert its value is -1 and goes unused.
      _HISSQL.sqlCommand2.Parameters.Add("@AuswertungsPlanID", Plan.PlanID)
      _HISSQL.sqlCommand2.Parameters.Add("@Aktiv", Plan.Aktiv)
      _HISSQL.sqlCommand2.Parameters.Add("@OrdnerID", Plan.OrdnerID)
      _HISSQL.sqlCommand2.Parameters.Add("@ListeNr", Plan.ListeNr)
      _HISSQL.sqlCommand2.Parameters.Add("@BenutzerID", Plan.BenutzerID)
      _HISSQL.sqlCommand2.Parameters.Add("@LayoutName", Plan.LayoutName)
      _HISSQL.sqlCommand2.Parameters.Add("@Drucker", Plan.Drucker)
      _HISSQL.sqlCommand2.Parameters.Add("@Ausrichtung", Plan.Ausrichtung)
      _HISSQL.sqlCommand2.Parameters.Add("@SelektionID", Plan.SelektionID)
      _HISSQL.sqlCommand2.Parameters.Add("@FilterAktualisieren", Plan.FilterAktualisieren)
      _HISSQL.sqlCommand2.Parameters.Add("@EinzelstatistikProFiliale", Plan.EinzelstatistikProFiliale)
      _HISSQL.sqlCommand2.Parameters.Add("@ListenBenutzerID", Plan.ListenBenutzerID)

      ' Errors here are only shown, not rethrown. After a failed insert PlanID stays -1, which
      ' skips the name and schedule steps below. After a failed update the name step still runs.
      Try
        If NeuerPlan Then
          Plan.PlanID = CLng(_HISSQL.sqlCommand2.ExecuteScalar)
        Else
          _HISSQL.sqlCommand2.ExecuteNonQuery()
        End If
      Catch ex As Exception
        _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2)
      End Try

      'Bezeichung & Beschreibung
      If Plan.PlanID <> -1 Then
        If NeuerPlan Then
          _HISSQL.sqlCommand2.CommandText = "INSERT INTO dbo.auswertungsplaenebezeichnung" & _
                                            " (auswertungsplanid, bezeichnung, beschreibung, spracheid) " & _
                                            " VALUES (@AuswertungsPlanID, @Bezeichnung, @Beschreibung, @SpracheID)"
        Else
          _HISSQL.sqlCommand2.CommandText = "UPDATE dbo.auswertungsplaenebezeichnung " & _
                                            " SET bezeichnung = @Bezeichnung, " & _
                                            "     beschreibung = @Beschreibung " & _
                                            " WHERE auswertungsplanid = @AuswertungsPlanID AND spracheid = @SpracheID"
        End If

        _HISSQL.sqlCommand2.Parameters.Clear()

        _HISSQL.sqlCommand2.Parameters.Add("@AuswertungsPlanID", Plan.PlanID)
        _HISSQL.sqlCommand2.Parameters.Add("@Bezeichnung", Plan.Bezeichnung)

        ' VB's = Nothing is also true for an empty string. Both empty and missing descriptions are
        ' therefore stored as NULL, and loading turns them back into "" through ISNULL.
        If Plan.Beschreibung = Nothing Then
          _HISSQL.sqlCommand2.Parameters.Add("@Beschreibung", DBNull.Value)
        Else
          _HISSQL.sqlCommand2.Parameters.Add("@Beschreibung", Plan.Beschreibung)
        End If

        _HISSQL.sqlCommand2.Parameters.Add("@SpracheID", SpracheID)

        Try
          _HISSQL.sqlCommand2.ExecuteNonQuery()
        Catch ex As Exception
          _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2)
          ' Marking the plan as failed here makes the schedule loop skip and makes the method
          ' return -1.
          Plan.PlanID = -1
        End Try

      End If

      ' Termine
      If Plan.PlanID <> -1 Then
        ' Schedules are written only after the plan ID is known to be valid.
        For Each Termin As AuswertungsTermin In Plan.Termine
          AuswertungsTermin.SpeichereTermin(Termin, Plan.PlanID)
        Next
      End If

      Return Plan.PlanID

    Catch ex As Exception
      _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2)
      Return 0
    Finally
      If ConState = ConnectionState.Closed Then _HISSQL.sqlConnection2.close()
    End Try

  End Function

  ''' <summary>
  ''' Moves the plan to another folder. True means the statement ran without an error, even if no
  ''' row had that plan ID.
  ''' </summary>
  Public Function AenderOrdnerVonPlan(ByVal PlanID As Long, ByVal NeueOrdnerID As Long) As Boolean
    Dim ConState As ConnectionState = _HISSQL.sqlConnection2.State
    Try
      If ConState = ConnectionState.Closed Then _HISSQL.sqlConnection2.open()

      _HISSQL.sqlCommand2.CommandText = "UPDATE dbo.auswertungsplaene " & _
                                        " SET ordnerid = @OrdnerID " & _
                                        " WHERE auswertungsplanid = @AuswertungsPlanID"
      _HISSQL.sqlCommand2.Parameters.Clear()

      _HISSQL.sqlCommand2.Parameters.Add("@AuswertungsPlanID", PlanID)
      _HISSQL.sqlCommand2.Parameters.Add("@OrdnerID", NeueOrdnerID)
      _HISSQL.sqlCommand2.ExecuteNonQuery()

      Return True

    Catch ex As Exception
      _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2)
      Return False
    Finally
      If ConState = ConnectionState.Closed Then _HISSQL.sqlConnection2.close()
    End Try
  End Function

  ''' <summary>
  ''' Prüft ab ob ein Plan mit dem angegeben Namen existiert. Auf Ordner ist kein Unterschied.
  ''' </summary>
  ''' <param name="PlanName"></param>
  ''' <returns>Gefundene PlanID sonst 0</returns>
  ''' <remarks></remarks>
  Public Function SuchePlanName(ByVal PlanName As String, Optional ByVal OrdnerID As Long = -1, Optional ByVal SpracheID As Integer = 1) As Long
    Dim ConState As ConnectionState = _HISSQL.sqlConnection2.State
    Try
      If ConState = ConnectionState.Closed Then _HISSQL.sqlConnection2.open()

      _HISSQL.sqlCommand2.CommandText = "SELECT ISNULL(AP.auswertungsplanid, 0)" & _
                                        " FROM dbo.auswertungsplaene AP" & _
                                        " JOIN dbo.auswertungsplaenebezeichnung AS APB ON AP.auswertungsplanid = APB.auswertungsplanid" & _
                                        " WHERE LOWER(bezeichnung) = LOWER(@Bezeichnung)" & _
                                        " AND spracheid = @SpracheID"

      _HISSQL.sqlCommand2.Parameters.Clear()
      _HISSQL.sqlCommand2.Parameters.Add("@Bezeichnung", PlanName)
      _HISSQL.sqlCommand2.Parameters.Add("@SpracheID", SpracheID)

      If OrdnerID <> -1 Then
        _HISSQL.sqlCommand2.CommandText &= " AND ordnerid = @OrdnerID"
        _HISSQL.sqlCommand2.Parameters.Add("@OrdnerID", OrdnerID)
      End If

      ' With no matching row, ExecuteScalar returns Nothing and CLng(Nothing) yields 0, the
      ' documented "not found" value.
      Return CLng(_HISSQL.sqlCommand2.ExecuteScalar)

    Catch ex As Exception
      _HISSQL.ZeigeSQLFehler(ex.Message, _HISSQL.sqlCommand2)
      Return 0
    Finally
      If ConState = ConnectionState.Closed Then _HISSQL.sqlConnection2.close()
    End Try

  End Function

  ''' <summary>
  ''' Deletes the plan's schedules, targets, parameters and selection filter first, and then the
  ''' plan row itself. Errors are only shown, so callers cannot tell whether the delete succeeded.
  ''' </summary>
  Public Sub LoeschePlan(ByVal PlanID As Long)

    Dim ConState As ConnectionState = _HISSQL.sqlConnection1.State
    Try
      If ConState = ConnectionState.Closed Then _HISSQL.sqlConnection1.open()

      ' Termine, Ziele, Parameter
      Dim Plan As AuswertungsPlan = AuswertungsPlan.HolePlan(PlanID)

      ' Termine
      For Each t As AuswertungsTermin In Plan.Termine
        AuswertungsTermin.LoescheTermin(t.TerminID)
      Next

      ' Ziele
      For Each z As AuswertungsZiel In Plan.Ziele
        AuswertungsZiel.LoescheZiel(z.ZielID)
      Next

      ' Parameter
      For Each p As AuswertungsParameter In Plan.Parameter
        AuswertungsParameter.LoescheParameter(Plan.PlanID, p.ParameterID)
      Next

      ' Plan
      AuswertungsSelektion.LoescheSelektionFilter(Plan.SelektionID)

      ' The plan row is deleted last, after the rows that depend on it have been removed.
      _HISSQL.sqlCommand1.CommandText = "DELETE FROM dbo.auswertungsplaene " & _
                                        " WHERE auswertungsplanid = @AuswertungsPlanID"

      _HISSQL.sqlCommand1.Parameters.Clear()
      _HISSQL.sqlCommand1.Parameters.Add("@AuswertungsPlanID", PlanID)
      _HISSQL.sqlCommand1.ExecuteNonQuery()

    Catch ex As Exception
      _HISSQL.ZeigeSQLFehler(ex.Message)
    Finally
      If ConState = ConnectionState.Closed Then _HISSQL.sqlConnection1.close()
    End Try

  End Sub

End Class
End Namespace
