Imports System.Windows.Forms

Namespace LANVONO

''' <summary>
''' Scheduled report plan with its schedule entries (Termine), targets (Ziele) and list parameters.
''' The shared methods load, save, copy, move and delete plans and put due plans into the task
''' queue.
''' </summary>
<System.CLSCompliant(False)> _
Public Class AuswertungsPlan

    Private _PlanID As Long
    Private _OrdnerID As Long
    Private _Bezeichnung As String
    Private _Beschreibung As String
    Private _Aktiv As Boolean
    Private _BenutzerID As Integer
    Private _ListenBenutzerID As Integer
    Private _ListeNr As Integer
    Private _ListeBezeichnung As String
    Private _LayoutName As String
    Private _Drucker As String
    Private _Ausrichtung As AuswertungsAusrichtung
    Private _SelektionID As Long = 0
    Private _FilterAktualisieren As Boolean
    Private _EinzelstatistikProFiliale As Boolean

    Private _Termine As New List(Of AuswertungsTermin)
    Private _Ziele As New List(Of AuswertungsZiel)
    Private _Parameter As New List(Of AuswertungsParameter)

    ''' <summary>
    ''' Friend so that code in this assembly can set it, while the public property stays read-only.
    ''' </summary>
    Friend _NaechsteAusfuehrung As Date

    'sub-klassen

    Public Class AuswertungsSelektionsergebnis
        Private _IArtNr As Int32
        Private _ArtikelNr As String

        Public Property IArtNr() As Int32
            Get
                Return Me._IArtNr
            End Get
            Set(ByVal value As Int32)
                Me._IArtNr = value
            End Set
        End Property


        Public Property ArtikelNr() As String
            Get
                Return Me._ArtikelNr
            End Get
            Set(ByVal value As String)
                Me._ArtikelNr = value
            End Set
        End Property

    End Class

    'enums

    Enum AuswertungsAusrichtung
        ''' <summary>
        ''' NeuenPlanAnlegen maps the list letters D, H and Q to these values. Any other letter
        ''' leaves the default 0, Druckereinstellung.
        ''' </summary>
        Druckereinstellung = 0
        Hochformat = 1
        Querformat = 2
    End Enum


    'properties
    Public Property PlanID() As Long
        Get
            Return Me._PlanID
        End Get
        Set(ByVal value As Long)
            Me._PlanID = value
        End Set
    End Property

    Public Property OrdnerID() As Long
        Get
            Return Me._OrdnerID
        End Get
        Set(ByVal value As Long)
            Me._OrdnerID = value
        End Set
    End Property

    Public Property Bezeichnung() As String
        Get
            Return Me._Bezeichnung
        End Get
        Set(ByVal value As String)
            Me._Bezeichnung = value
        End Set
    End Property

    Public Property Beschreibung() As String
        Get
            Return Me._Beschreibung
        End Get
        Set(ByVal value As String)
            Me._Beschreibung = value
        End Set
    End Property

    Public Property Aktiv() As Boolean
        Get
            Return Me._Aktiv
        End Get
        Set(ByVal value As Boolean)
            Me._Aktiv = value
        End Set
    End Property

    Public Property BenutzerID() As Integer
        Get
            Return Me._BenutzerID
        End Get
        Set(ByVal value As Integer)
            Me._BenutzerID = value
        End Set
    End Property

    Public Property ListenBenutzerID() As Integer
        Get
            Return Me._ListenBenutzerID
        End Get
        Set(ByVal value As Integer)
            Me._ListenBenutzerID = value
        End Set
    End Property

    Public Property ListeNr() As Integer
        Get
            Return Me._ListeNr
        End Get
        Set(ByVal value As Integer)
            Me._ListeNr = value
        End Set
    End Property

    Public Property ListeBezeichnung() As String
        Get
            Return Me._ListeBezeichnung
        End Get
        Set(ByVal value As String)
            Me._ListeBezeichnung = value
        End Set
    End Property

    Public Property LayoutName() As String
        Get
            Return Me._LayoutName
        End Get
        Set(ByVal value As String)
            Me._LayoutName = value
        End Set
    End Property

    Public Property Drucker() As String
        Get
            Return Me._Drucker
        End Get
        Set(ByVal value As String)
            Me._Drucker = value
        End Set
    End Property

    Public Property Ausrichtung() As AuswertungsAusrichtung
        Get
            Return Me._Ausrichtung
        End Get
        Set(ByVal value As AuswertungsAusrichtung)
            Me._Ausrichtung = value
        End Set
    End Property

    Public Property SelektionID() As Long
        Get
            Return Me._SelektionID
        End Get
        Set(ByVal value As Long)
            Me._SelektionID = value
        End Set
    End Property

    Public Property FilterAktualisieren() As Boolean
        Get
            Return Me._FilterAktualisieren
        End Get
        Set(ByVal value As Boolean)
            Me._FilterAktualisieren = value
        End Set
    End Property

    Public Property EinzelstatistikProFiliale() As Boolean
        Get
            Return _EinzelstatistikProFiliale
        End Get
        Set(ByVal value As Boolean)
            _EinzelstatistikProFiliale = value
        End Set
    End Property

    Public Property Termine() As List(Of AuswertungsTermin)
        Get
            Return Me._Termine
        End Get
        Set(ByVal value As List(Of AuswertungsTermin))
            Me._Termine = value
        End Set
    End Property

    Public Property Ziele() As List(Of AuswertungsZiel)
        Get
            Return Me._Ziele
        End Get
        Set(ByVal value As List(Of AuswertungsZiel))
            Me._Ziele = value
        End Set
    End Property

    Public Property Parameter() As List(Of AuswertungsParameter)
        Get
            Return Me._Parameter
        End Get
        Set(ByVal value As List(Of AuswertungsParameter))
            Me._Parameter = value
        End Set
    End Property

    Public ReadOnly Property NaechsteAusfuehrung() As Date
        Get
            Return Me._NaechsteAusfuehrung
        End Get
    End Property

    'Shared Methods

    ''' <summary>
    ''' Holt alle in der Datenbank gespeicherten Pläne, unabhängig vom Ordner
    ''' </summary>
    ''' <returns>Liste an Plänen</returns>
    Public Shared Function HoleAllePlaene(Optional ByVal SpracheID As Integer = 1) As List(Of AuswertungsPlan)
        Dim oQuery As New SQL_AuswertungsPlaene(HIS_SQL)
        Return oQuery.HoleAllePlaene(SpracheID)
    End Function

    ''' <summary>
    ''' Holt alle Pläne aus von einem angegebenen Ordner
    ''' </summary>
    ''' <param name="OrdnerID">OrdnerID des Ordners, aus dem die Pläne geholt werden sollen</param>
    ''' <returns>Liste an Plänen</returns>
    Public Shared Function HoleAllePlaeneAusOrdner(ByVal OrdnerID As Long, Optional ByVal SpracheID As Integer = 1) As List(Of AuswertungsPlan)
        Dim oQuery As New SQL_AuswertungsPlaene(HIS_SQL)
        Return oQuery.HoleAllePlaeneAusOrdner(OrdnerID, SpracheID)
    End Function

    ''' <summary>
    ''' Holt einen Plan
    ''' </summary>
    ''' <param name="PlanID">ID des zu suchenden Plans</param>
    ''' <returns>Plan-Objekt</returns>
    Public Shared Function HolePlan(ByVal PlanID As Long, Optional ByVal SpracheID As Integer = 1) As AuswertungsPlan
        Dim oQuery As New SQL_AuswertungsPlaene(HIS_SQL)
        Return oQuery.HolePlan(PlanID, SpracheID)
    End Function

    ''' <summary>
    ''' Ändert den Ordner, in dem ein Plan liegt
    ''' </summary>
    ''' <param name="PlanID">PlanID des zu ändernden Plans</param>
    ''' <param name="NeueOrdnerID">ID des neuen Ordners, in den der Plan verschoben werden soll</param>
    ''' <returns>True oder False</returns>
    Public Shared Function AenderOrdnerVonPlan(ByVal PlanID As Long, ByVal NeueOrdnerID As Long) As Boolean
        Dim oQuery As New SQL_AuswertungsPlaene(HIS_SQL)
        Return oQuery.AenderOrdnerVonPlan(PlanID, NeueOrdnerID)
    End Function

    ''' <summary>
    ''' Holt ein Ziel eines Plans (zurzeit wird nur ein Export-Ziel gehandhabt)
    ''' </summary>
    ''' <param name="PlanID">ID des Plans, aus dem das Ziel geholt werden soll</param>
    ''' <param name="ZielID">ID des Ziels, das geholt werden soll</param>
    ''' <returns>Ziel-Objekt oder Nothing bei einem Fehler</returns>
    Public Shared Function HoleZielVonPlan(PlanID As Long, ZielID As Long) As AuswertungsZiel
        Return AuswertungsZiel.HoleZiel(ZielID)
    End Function

    ''' <summary>
    ''' Holt die für nächste Ausführung des Plans
    ''' </summary>
    ''' <param name="PlanID">ID des abzufragenden Plans</param>
    ''' <returns>Termin-Datum</returns>
    Public Shared Function HoleNaechsteAusfuehrung(ByVal PlanID As Long) As Date
        Dim oQuery As New SQL_AuswertungsPlaene(HIS_SQL)
        Return oQuery.HoleNaechsteAusfuehrung(PlanID)
    End Function

    ''' <summary>
    ''' Holt den Status des zuletzt ausgeführten Termins eines Plans
    ''' </summary>
    ''' <param name="PlanID">ID des Plans</param>
    ''' <returns>Status des zuletzt ausgeführten Termins</returns>
    Public Shared Function HoleAusfuehrungsStatus(ByVal PlanID As Long) As AuswertungsAufgabe.AufgabenStatus
        Dim oQuery As New SQL_AuswertungsPlaene(HIS_SQL)
        Return oQuery.HoleAusfuehrungsStatus(PlanID)
    End Function

    ''' <summary>
    ''' Holt das Datum der letzten Ausführung, die für alle Termine stattgefunden hat
    ''' </summary>
    ''' <param name="PlanID">ID des Plans, für den das Datum geholt werden soll</param>
    ''' <returns>Datum der letzten Ausführung, die für alle Termine stattgefunden hat</returns>
    Public Shared Function HoleLetzteAusfuehrungAllerTermine(ByVal PlanID As Long) As DateTime
        Dim oQuery As New SQL_AuswertungsPlaene(HIS_SQL)
        Return oQuery.HoleLetzteAusfuehrungAllerTermine(PlanID)
    End Function

    ''' <summary>
    ''' Legt die Parameter eines Plans in der Datenbank ab
    ''' </summary>
    ''' <param name="Plan">Gibt den Plan an, dessen Parameter abgelegt werden sollen</param>
    Public Shared Sub SpeichereParameter(ByVal Plan As AuswertungsPlan)
        Dim oQuery As New SQL_AuswertungsPlaene(HIS_SQL)
        oQuery.SpeichereParameter(Plan)
    End Sub

    ''' <summary>
    ''' Legt die Ziele eines Plans ab
    ''' </summary>
    ''' <param name="Plan">Gibt den Plan an, dessen Ziele abgelegt werden sollen</param>
    Public Shared Sub SpeichereZiele(ByVal Plan As AuswertungsPlan)
        Dim oQuery As New SQL_AuswertungsPlaene(HIS_SQL)
        oQuery.SpeichereZiele(Plan)
    End Sub

    ''' <summary>
    ''' Legt alle Eingaben, die der Anwender beim Bearbeiten eines Plans angegeben hat ab
    ''' </summary>
    ''' <param name="Plan">Gibt den Plan an, der gespeichert werden soll</param>
    ''' <returns>PlanID des Plans</returns>
    Public Shared Function SpeicherePlan(ByVal Plan As AuswertungsPlan, Optional ByVal SpracheID As Integer = 1) As Long
        Dim oQuery As New SQL_AuswertungsPlaene(HIS_SQL)
        Return oQuery.SpeicherePlan(Plan, SpracheID)
    End Function

    ''' <summary>
    ''' Löscht einen Plan aus der Datenbank
    ''' </summary>
    ''' <param name="PlanID">ID des zu löschenden Plans</param>
    Public Shared Sub LoeschePlan(ByVal PlanID As Long)
        Dim oQuery As New SQL_AuswertungsPlaene(HIS_SQL)
        oQuery.LoeschePlan(PlanID)
    End Sub

    ''' <summary>
    ''' Repliziert einen Plan mit allen Parametern, Terminen etc.
    ''' </summary>
    ''' <param name="PlanID">ID des Plans</param>
    Public Shared Sub DuplizierePlan(ByVal PlanID As Long)
        Dim oPlan As New AuswertungsPlan
        oPlan = AuswertungsPlan.HolePlan(PlanID)


        'PlanID=>-1
        'Bezeichnung flexibel erweitern
        Dim tmpName As String = oPlan.Bezeichnung & " - Kopie"
        Dim i As Integer = 0
        ' Names are tried as "X - Kopie", then "X - Kopie (1)", "X - Kopie (2)" and so on until
        ' none exists in the same folder. A result above 0 from SuchePlanName means the name is
        ' taken.
        While AuswertungsPlan.SuchePlanName(tmpName, oPlan.OrdnerID) > 0
            i = i + 1
            tmpName = oPlan.Bezeichnung & " - Kopie (" & i.ToString & ")"
        End While
        ' IDs are set to -1 before saving, the same marker NeuenPlanAnlegen uses for objects not
        ' yet stored.
        oPlan.PlanID = -1
        oPlan.Bezeichnung = tmpName

        'Selektion exakt kopieren
        Dim oSelektion As New AuswertungsSelektion
        ' The selection is copied filter by filter. Each filter is saved first and its new
        ' FilterID written back, so the selection saved below points at the copied filters and not
        ' the original ones.
        oSelektion = AuswertungsSelektion.HoleSelektion(oPlan.SelektionID, 1)
        For Each oFilter In oSelektion.FilterListe
            oFilter.ID = -1
            oFilter.Filter.FilterID = -1
            For Each oElement In oFilter.Filter.FilterElemente
                oElement.ElementID = -1
            Next
            oFilter.Filter.FilterID = AuswertungsFilter.SpeichereFilterMitElementen(oFilter.Filter)
        Next
        oSelektion.SelektionID = -1
        ' The selection must be saved before the plan, so the plan stores the copied SelektionID.
        oPlan.SelektionID = AuswertungsSelektion.SpeichereSelektion(oSelektion, 1)


        'Termine exakt kopieren
        For Each oTermin In oPlan.Termine
            oTermin.TerminID = -1
        Next

        'Ziele exakt kopieren
        For Each oZiel In oPlan.Ziele
            oZiel.ZielID = -1
        Next

        'Plan exakt speichern
        AuswertungsPlan.SpeicherePlan(oPlan)

        'Singleargument für Speicherung von Parameter und Ziele übergeben
        AuswertungsPlan.SpeichereParameter(oPlan)
        AuswertungsPlan.SpeichereZiele(oPlan)

    End Sub

    ''' <summary>
    ''' Builds a plan from the stored settings of one list. The plan gets one default schedule entry
    ''' and no target, so AuftragsWarteschlangeErneuern does not queue it until a target is added.
    ''' </summary>
    Public Shared Sub NeuenPlanAnlegen(ByVal ListenNr As Integer, ByVal BenutzerNr As String, ByVal StationNr As Integer, ByVal TempPfad As String, ByVal nUser As Integer, ByVal OrdnerID As Long)

        Dim oNeuePlan As New AuswertungsPlan
        Dim pListenAusrichtung As String = ""
        Dim pListenDrucker As String = ""
        Dim pListenLayout As String = ""
        Dim pListenProFil As Boolean = False

        Dim oFilter As New HISDatenbanken_TaldeVik_VB.CTaldeVik_WFilter
        Dim oParameter As New HISDatenbanken_TaldeVik_VB.CTaldeVik_WParDef
        Dim oListDB As New HISDatenbanken_TaldeVik_VB.CTaldeVik_WListDef

        'Einstellungen der Liste holen
        oListDB.OeffneDatei(True, TempPfad, False, "", False)
        ' The settings record is looked up with two key layouts. The first pads the station with
        ' StrZero to the full station field width. The second uses StrZero to 2 and then fills
        ' with spaces to that width.
        If oListDB.Suche(StrZero(ListenNr, 4) & BenutzerNr & StrZero(StationNr, oListDB.FeldStation.Length)) OrElse oListDB.Suche(StrZero(ListenNr, 4) & BenutzerNr & StrZero(StationNr, 2).PadRight(oListDB.FeldStation.Length)) Then
            pListenDrucker = oListDB.GetStringFeld("drucker").Trim
            pListenLayout = oListDB.GetStringFeld("layout").Trim
            pListenAusrichtung = oListDB.GetStringFeld("ausricht").Trim
            ' Only an exact "J" counts. The value is not trimmed.
            pListenProFil = (oListDB.GetStringFeld("pro_fil") = "J")
        Else
            MessageBox.Show("Einstellungen für diese Liste nicht gefunden.")
        End If
        oListDB.SchliesseDatei(True)


        'Bezeichnung flexibel vergeben
        Dim tmpName As String = "* * neu * *"
        Dim i As Integer = 0
        While AuswertungsPlan.SuchePlanName(tmpName, 0) > 0
            i = i + 1
            tmpName = "* * neu (" & i.ToString & ") * *"
        End While

        'PlanBasdaten setzen
        oNeuePlan.PlanID = -1
        oNeuePlan.Bezeichnung = tmpName
        oNeuePlan.OrdnerID = OrdnerID

        oNeuePlan.ListeNr = ListenNr
        oNeuePlan.BenutzerID = nUser
        oNeuePlan.ListenBenutzerID = oNeuePlan.BenutzerID
        ' Drops the last four characters of the layout name, for example "Umsatz.lst" becomes
        ' "Umsatz". A layout shorter than four characters, such as the empty default left when
        ' the settings were not found, is taken as it is.
        oNeuePlan.LayoutName = If(pListenLayout.Length < 4, pListenLayout, pListenLayout.Remove(pListenLayout.Length - 4))
        oNeuePlan.Drucker = pListenDrucker
        If pListenAusrichtung = "H" Then
            oNeuePlan.Ausrichtung = AuswertungsPlan.AuswertungsAusrichtung.Hochformat
        ElseIf pListenAusrichtung = "Q" Then
            oNeuePlan.Ausrichtung = AuswertungsPlan.AuswertungsAusrichtung.Querformat
        ElseIf pListenAusrichtung = "D" Then
            oNeuePlan.Ausrichtung = AuswertungsPlan.AuswertungsAusrichtung.Druckereinstellung
        End If
        oNeuePlan.EinzelstatistikProFiliale = pListenProFil

        'Default-Termin hinzufügen
        oNeuePlan.Termine.Clear()
        oNeuePlan.Parameter.Clear()
        oNeuePlan.Termine.Add(New AuswertungsTermin)


        'Default-Parameter aus liDef holen und hinzufügen
        oParameter.OeffneDatei(True, TempPfad, False, "", False)
        oParameter.GoHISTop()
        While Not oParameter.EOF
            Dim pNeuerParameter As New AuswertungsParameter
            pNeuerParameter.ParameterID = HISValInt(oParameter.GetStringFeld("par_nr"))
            pNeuerParameter.Wert = oParameter.GetStringFeld("par_wert").Trim
            oNeuePlan.Parameter.Add(pNeuerParameter)
            oParameter.Skip(1)
        End While
        oParameter.SchliesseDatei(True)

        'Filter neu ermitteln
        Dim oFilterListe As New List(Of AuswertungsFilter.FilterElement)
        oFilter.OeffneDatei(True, TempPfad, False, "", False)
        oFilter.GoHISTop()
        While Not oFilter.EOF
            Dim pNeuerFilter As New AuswertungsFilter.FilterElement
            pNeuerFilter.InfoTyp = HISValInt(oFilter.GetStringFeld("infotyp"))
            pNeuerFilter.Kennung = HISValInt(oFilter.GetStringFeld("kennung"))
            pNeuerFilter.LfdNr = HISValInt(oFilter.GetStringFeld("lfdnr"))
            pNeuerFilter.Attribut = oFilter.GetStringFeld("attribut")
            pNeuerFilter.CustPropID = HISValInt(oFilter.GetStringFeld("custpropid"))
            oFilterListe.Add(pNeuerFilter)
            oFilter.Skip(1)
        End While
        oFilter.SchliesseDatei(True)

        oNeuePlan.FilterAktualisieren = True

        'Filter in Datenbank speichern
        Dim oNeuerFilter As New AuswertungsFilter
        oNeuerFilter.FilterID = -1
        oNeuerFilter.FilterElemente = oFilterListe
        oNeuerFilter.Bezeichnung = "automatisch generiert"
        ' The filter is saved before the selection is built, so the selection holds a filter that
        ' already has its stored ID.
        oNeuerFilter.FilterID = AuswertungsFilter.SpeichereFilterMitElementen(oNeuerFilter)

        'Filter an bestehende Selektion übergeben
        Dim oSelektionsFilterListe As New List(Of AuswertungsSelektion.SelektionsFilter)
        Dim oAuswertungsSelektionsFilter As New AuswertungsSelektion.SelektionsFilter
        oAuswertungsSelektionsFilter.ID = -1
        oAuswertungsSelektionsFilter.Filter = oNeuerFilter
        ' Exactly one filter at position 1 with no link type.
        oAuswertungsSelektionsFilter.FilterPosition = 1
        oAuswertungsSelektionsFilter.VerknuepfungsArt = AuswertungsSelektion.VerknuepfungsArt.KeineVerknuepfung
        oSelektionsFilterListe.Add(oAuswertungsSelektionsFilter)

        Dim oSelektion As New AuswertungsSelektion
        oSelektion.SelektionID = -1
        oSelektion.Bezeichnung = "automatisch erzeugt"
        oSelektion.Typ = AuswertungsSelektion.SelektionTyp.AuswertungsPlan
        oSelektion.FilterListe = oSelektionsFilterListe

        oNeuePlan.SelektionID = AuswertungsSelektion.SpeichereSelektion(oSelektion, 1)

        'Plan speichern
        AuswertungsPlan.SpeicherePlan(oNeuePlan)
        'Parameter speichern
        AuswertungsPlan.SpeichereParameter(oNeuePlan)

    End Sub

    ''' <summary>
    ''' PlanID -1 renews the queue for all plans; any other value renews it for that one plan.
    ''' AuchManuellePlaeneEintragen also queues plans whose earliest entry is manual and marks them
    ''' as waiting for a worker.
    ''' </summary>
    Public Shared Sub AuftragsWarteschlangeErneuern(Optional ByVal PlanID As Long = -1, Optional ByVal AuchManuellePlaeneEintragen As Boolean = False, Optional showWarning As Boolean = True)

        Dim PlaeneCollection As New List(Of AuswertungsPlan)

        If PlanID = -1 Then
            'Alle Pläne holen
            PlaeneCollection = AuswertungsPlan.HoleAllePlaene(1)
        Else
            'Den einen Plan (PlanID) in Collection aufnehmen
            PlaeneCollection.Add(AuswertungsPlan.HolePlan(PlanID, 1))
        End If

        For Each oPlan As AuswertungsPlan In PlaeneCollection

            ' Warnings are shown only when a single plan was requested, so a run over all plans
            ' shows no message boxes.
            If PlanID >= 0 Then
                If showWarning Then
                    If Not oPlan.Aktiv Then
                        MessageBox.Show("Dieser Plan ist nicht aktiv", "Achtung", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    ElseIf oPlan.Ziele.Count = 0 Then
                        MessageBox.Show("Dieser Plan hat kein Ziel", "Achtung", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                End If
            End If

            Dim pNaechsterTermin As Date = New DateTime(9999, 12, 31)


            If oPlan.Aktiv AndAlso oPlan.Ziele.Count > 0 Then

                Dim pFrühesterAusfuehrungstermin As New DateTime(9999, 12, 31)
                Dim pAufgabenTypFuerFrühestenTermin As AuswertungsTermin.TerminStartzeitpunkt = AuswertungsTermin.TerminStartzeitpunkt.Manuell
                Dim pStattfindenderTerminID As Long
                Dim pStattfindenderTermin As AuswertungsTermin = Nothing

                For Each oTermin As AuswertungsTermin In oPlan.Termine

                    Try
                        'nächste Ausführung berechnen
                        pNaechsterTermin = PruefeTermin(oTermin, oPlan.PlanID)
                        'Prüfe, ob der gefundene Termin bereits stattfindet, kleiner, sprich überfällig als ein anderer Termin ist, der aber gerade ausgeführt wird
                        If pNaechsterTermin < pFrühesterAusfuehrungstermin Then
                            pFrühesterAusfuehrungstermin = pNaechsterTermin
                            pStattfindenderTerminID = oTermin.TerminID
                            pStattfindenderTermin = oTermin
                            pAufgabenTypFuerFrühestenTermin = oTermin.Startzeitpunkt
                        End If
                    Catch ex As Exception
                        ' A failing entry is logged and skipped. The other entries of the plan are
                        ' still evaluated.
                        Ereignisprotokoll.ZeigeFehler(0, "Ein Fehler beim Erneuern der Auftrags-Warteschlange ist aufgetreten.", ex, "Fehler")
                    End Try
                Next

                ' 31 Dec 9999 at midnight is the "no date" value, both here and in PruefeTermin.
                ' Every entry failed or found no date, so nothing is queued.
                If pFrühesterAusfuehrungstermin <> New DateTime(9999, 12, 31) Then
                    ' An earliest entry with manual start is queued only on request.
                    If pAufgabenTypFuerFrühestenTermin <> AuswertungsTermin.TerminStartzeitpunkt.Manuell OrElse AuchManuellePlaeneEintragen Then
                        Dim pAktuelleAufgabe As New AuswertungsAufgabe
                        pAktuelleAufgabe.AufgabeID = -1
                        pAktuelleAufgabe.TerminID = pStattfindenderTerminID
                        pAktuelleAufgabe.NaechsterTermin = pFrühesterAusfuehrungstermin
                        ' This point is reached only if at least one entry produced a date, so
                        ' pStattfindenderTermin is set.
                        pAktuelleAufgabe.Prioritaet = pStattfindenderTermin.Prioritaet
                        pAktuelleAufgabe.StartzeitpunktTyp = pStattfindenderTermin.Startzeitpunkt

                        If AuchManuellePlaeneEintragen Then
                            pAktuelleAufgabe.Status = AuswertungsAufgabe.AufgabenStatus.WartetAufWorker
                        Else
                            pAktuelleAufgabe.Status = AuswertungsAufgabe.AufgabenStatus.WartetAufStartzeitpunkt
                        End If
                        AuswertungsAufgabe.ErzeugeAktuelleAufgabe(pAktuelleAufgabe)
                    End If
                End If

            Else
                ' Inactive plans, or plans without a target, get the tasks of all their entries
                ' deactivated instead of queued.
                For Each oTermin In oPlan.Termine
                    'Wenn Plan nicht aktiv, dann die Aufgabe deaktivieren, die in der aktuelle Aufgabenliste vorhanden ist
                    AuswertungsAufgabe.AufgabeVonTerminDeaktivieren(oTermin.TerminID)
                Next
            End If


        Next
    End Sub

    ''' <summary>
    ''' Prüfe den nächsten Ausführungstermin eines Plans
    ''' </summary>
    ''' <param name="Termin">Termin</param>
    ''' <param name="PlanID">Plan-ID</param>
    ''' <returns>nächster Ausführungstermin</returns>
    Public Shared Function PruefeTermin(ByVal Termin As AuswertungsTermin, Optional ByVal PlanID As Long = -1) As DateTime

        ' Returns 31 Dec 9999 when no further run is due. Throws when a non-manual start is set
        ' but no schedule rule exists.
        Dim pWeitereAusfuehrungNoetig As Boolean = True
        Dim pDatum As Date = Nothing
        Dim pNaechsterTermin As New DateTime(9999, 12, 31)

        ' For Date, Nothing is 01.01.0001 00:00. Here and below it means "not set".
        If Termin.LetzteAusfuehrung = Nothing Then
            If Termin.Datum = Nothing Then
                pDatum = Now.Date
            Else
                pDatum = Termin.Datum
            End If
        Else
            ' The search starts on the day after the last run, at midnight. Example: last run 14
            ' Mar 18:30 gives 15 Mar 00:00. So the day-scanning rules never return the day of the
            ' last run again.
            pDatum = Termin.LetzteAusfuehrung.AddDays(1).Date
        End If

        'wenn als Datum was anderes festgelegt wurde als der Starttag
        If Termin.Datum <> Nothing Then
            If Termin.Datum > pDatum Then
                pDatum = Termin.Datum.Date
            End If
        End If

        'Prüfen, ob Ausführung nicht schon zu Ende
        If Termin.WiederholenBis <> Nothing Then
            ' Compares a midnight date. Example: last run 9 Mar and WiederholenBis 10 Mar give a
            ' start of 10 Mar, so no further run is due.
            If pDatum >= Termin.WiederholenBis Then
                pWeitereAusfuehrungNoetig = False
            End If
        End If

        'Wiederholung
        If pWeitereAusfuehrungNoetig = True Then
            'Monatstag
            If Termin.Monatstage <> Nothing Then
                ' Entries must match Day.ToString exactly, for example "5". The split does not
                ' trim, so "05" or " 5" never match. "99" stands for the last day of the month.
                Dim pMonatstage As New List(Of String)(Termin.Monatstage.Split(Char.Parse(",")))
                pMonatstage.Sort()

                ' Scans at most 62 days from the start date. Example: Monatstage "1,15,99" with
                ' start 16 Mar finds 31 Mar through "99". With only "31" and start 1 Apr, 31 May
                ' is found.
                For i As Integer = 1 To 62
                    If pMonatstage.Contains(pDatum.Day.ToString) Then
                        pNaechsterTermin = pDatum
                        Exit For
                    End If

                    If pMonatstage.Contains("99") Then
                        'Wenn der letzte Tag des Monats angesteuert ist
                        If pDatum.Day = Date.DaysInMonth(pDatum.Year, pDatum.Month) Then
                            pNaechsterTermin = pDatum
                            Exit For
                        End If
                    End If

                    pDatum = pDatum.AddDays(1)
                Next

                'Relativ
            ElseIf Termin.WiederholungTage <> 0 OrElse Termin.WiederholungWochen <> 0 OrElse Termin.WiederholungMonate <> 0 OrElse Termin.WiederholungJahre <> 0 Then
                'Startzeitpunkt-Prüfung
                If Termin.Datum = Nothing AndAlso Termin.LetzteAusfuehrung = Nothing Then
                    ' Without a start date and without a last run, a relative rule gives today.
                    pNaechsterTermin = Now.Date
                Else
                    If Termin.LetzteAusfuehrung = Nothing Then
                        pNaechsterTermin = pDatum
                    ElseIf Termin.WiederholungTage <> 0 Then
                        pNaechsterTermin = Termin.LetzteAusfuehrung.AddDays(Termin.WiederholungTage)
                    ElseIf Termin.WiederholungWochen <> 0 Then
                        pNaechsterTermin = Termin.LetzteAusfuehrung.AddDays(Termin.WiederholungWochen * 7)
                    ElseIf Termin.WiederholungMonate <> 0 Then
                        pNaechsterTermin = Termin.LetzteAusfuehrung.AddMonths(Termin.WiederholungMonate)
                    Else
                        pNaechsterTermin = Termin.LetzteAusfuehrung.AddYears(Termin.WiederholungJahre)
                    End If

                    ' The start date wins when it lies after the computed date.
                    If Termin.Datum > pNaechsterTermin Then
                        pNaechsterTermin = Termin.Datum
                    End If
                End If

                'Kalendarisch
            ElseIf Termin.Montag = True OrElse Termin.Dienstag = True OrElse Termin.Mittwoch = True OrElse Termin.Donnerstag = True OrElse Termin.Freitag = True OrElse Termin.Samstag = True OrElse Termin.Sonntag = True Then
                ' At least one weekday flag is set, so seven steps always reach a matching day.
                For i As Integer = 1 To 7
                    If Termin.Montag AndAlso pDatum.DayOfWeek = DayOfWeek.Monday OrElse Termin.Dienstag AndAlso pDatum.DayOfWeek = DayOfWeek.Tuesday OrElse Termin.Mittwoch AndAlso pDatum.DayOfWeek = DayOfWeek.Wednesday OrElse Termin.Donnerstag AndAlso pDatum.DayOfWeek = DayOfWeek.Thursday OrElse Termin.Freitag AndAlso pDatum.DayOfWeek = DayOfWeek.Friday OrElse Termin.Samstag AndAlso pDatum.DayOfWeek = DayOfWeek.Saturday OrElse Termin.Sonntag AndAlso pDatum.DayOfWeek = DayOfWeek.Sunday Then
                        pNaechsterTermin = pDatum
                        Exit For
                    Else
                        pDatum = pDatum.AddDays(1)
                    End If
                Next
                'Startzeitpunkttag
            ElseIf Termin.Datum <> Nothing Then
                'wenn es noch keine letzte Ausführung gab, kommt dies als nächste Ausführung in Frage
                If Termin.LetzteAusfuehrung = Nothing Then
                    pNaechsterTermin = Termin.Datum
                Else
                    ' One-off date: it is used while it has not been reached by a run. Afterwards
                    ' the day after the last run is used.
                    If Termin.LetzteAusfuehrung.Date < Termin.Datum Then
                        pNaechsterTermin = Termin.Datum
                    Else
                        pNaechsterTermin = pDatum
                    End If
                End If


                'Triggerabhängig
            ElseIf Termin.Startzeitpunkt <> AuswertungsTermin.TerminStartzeitpunkt.Manuell Then
                ' The caller catches this per entry and logs it, so one faulty entry does not stop
                ' the others.
                If PlanID = -1 Then
                    Throw New Exception("Keine korrekte Terminberechnung möglich. Bitte Überprüfen Sie die Einstellungen. Es wurde ein Startzeitpunkt festgelegt, aber kein Termin.")
                Else
                    Throw New Exception("Keine korrekte Terminberechnung möglich bei Plan " & PlanID.ToString & ". Bitte Überprüfen Sie die Einstellungen. Es wurde ein Startzeitpunkt festgelegt, aber kein Termin.")
                End If
            End If

            If pNaechsterTermin = Nothing Then
                Throw New Exception("Kein Termin gefunden!")
            End If

            If Termin.WiederholenBis <> Nothing AndAlso pNaechsterTermin.Date >= Termin.WiederholenBis Then
                pNaechsterTermin = New DateTime(9999, 12, 31)
            End If

            'Prüfung durch Uhrzeit
            If Termin.Uhrzeit <> Nothing Then
                ' The date's own time (for example that of the last run) is dropped and the full
                ' tick count of Uhrzeit added to its midnight, so this only gives the time of day
                ' when Uhrzeit is shorter than a day. It also applies to the no-date value, which
                ' then no longer equals 31 Dec 9999 at midnight.
                pNaechsterTermin = pNaechsterTermin.Date.AddTicks(Termin.Uhrzeit.Ticks)
            End If

        End If

        Return pNaechsterTermin

    End Function

    ''' <summary>
    ''' OrdnerID -1 and SpracheID 1 are the defaults. Callers treat a result above 0 as "name
    ''' already used".
    ''' </summary>
    Public Shared Function SuchePlanName(ByVal PlanName As String, Optional ByVal OrdnerID As Long = -1, Optional ByVal SpracheID As Integer = 1) As Long
        Dim oQuery As New SQL_AuswertungsPlaene(HIS_SQL)
        Return oQuery.SuchePlanName(PlanName, OrdnerID, SpracheID)
    End Function

End Class
End Namespace
