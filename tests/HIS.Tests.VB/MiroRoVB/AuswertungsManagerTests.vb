Imports MiroRo
Imports MiroRo.LANVONO

''' <summary>
''' The evaluation manager LANVONO on MariaDB (start-servers.sh), in a database of its
''' own: the tables from data/sqlstatements/HisReportManager, then its objects through their own
''' classes. The data folder is HisSqlLib's (netz.ini, global INI), current directory while it runs.
''' </summary>
<Collection("CurrentDirectory")>
Public Class AuswertungsManagerTests
    Implements IDisposable
    Const MariaDB = HisSqlLib.HisConnection.DBType.MariaDB
    Private ReadOnly m_strDatenbank As String = "hisreport_" & Guid.NewGuid().ToString("N").Substring(0, 8)
    Private ReadOnly m_strIni As String

    Public Sub New()
        Dim strOrdner = NewDataFolder(MariaDB)
        Using con As New HisSqlLib.HisConnection(True, True)
            Exec(con, "CREATE DATABASE " & m_strDatenbank)
        End Using
        Dim strGlobal = Path.Combine(strOrdner, "global.ini")
        File.WriteAllText(strGlobal, File.ReadAllText(strGlobal).Replace("Database=" & ServerOf(MariaDB)(2), "Database=" & m_strDatenbank))
        File.WriteAllText(Path.Combine(strOrdner, "auswertung.ini"), "[SQL]" & vbCrLf & "Server=HISDB" & vbCrLf)
        m_strIni = Path.Combine(strOrdner, "auswertung.ini")
        HIS_SQL = New HISSQL(m_strIni, False)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        HIS_SQL.Close()
        HIS_SQL = Nothing
        Using con As New HisSqlLib.HisConnection(True, True)
            Exec(con, "DROP DATABASE " & m_strDatenbank)
        End Using
        Directory.SetCurrentDirectory(Path.GetTempPath())
        Ordner.ForEach(Sub(o) Directory.Delete(o, True))
        Ordner.Clear()
    End Sub

    ''' <summary>An evaluation with a parameter and a plan for it created, a task queued for the plan and fetched by a worker.</summary>
    <Fact>
    Public Sub Auswertung_mit_Parameter_und_Plan_Aufgabe_wird_eingereiht_und_geholt()
        Dim strFehler As String = ""
        Assert.True(pruefeTabellen(strFehler), strFehler)
        Assert.True(pruefeTabellen(strFehler), strFehler)  ' a second run finds the tables there

        Auswertung.Speichern(New Auswertung With {.AuswertungID = 4711, .Bezeichnung = "Umsatz je Filiale", .Pfad = "umsatz", .Typ = 0})
        AuswertungenParameter.Speichern(New AuswertungenParameter With {.AuswertungID = 4711, .Nummer = 1, .Bezeichnung = "Von Datum",
            .Typ = AuswertungenParameter.ParameterTyp.Datum, .UnterTyp = AuswertungenParameter.ParameterUnterTyp.VonDatum, .Wert = "01.01.2024", .Minimum = "", .Maximum = "", .Laenge = 10})
        Dim oParameter = AuswertungenParameter.HoleParameterNrVonAuswertung(4711, 1)
        Assert.Equal("Von Datum", oParameter.Bezeichnung)
        Assert.Equal("Umsatz je Filiale", Auswertung.HoleAuswertung(4711).Bezeichnung)

        Dim oPlan As New AuswertungsPlan With {.PlanID = -1, .Bezeichnung = "Umsatz Montag", .ListeNr = 4711, .Aktiv = True, .LayoutName = "umsatz", .Drucker = ""}
        oPlan.Termine.Add(New AuswertungsTermin With {.TerminID = -1, .Startzeitpunkt = AuswertungsTermin.TerminStartzeitpunkt.Uhrzeit, .Prioritaet = 5,
            .Datum = Date.Today, .Uhrzeit = New TimeSpan(23, 59, 0), .Montag = True, .Dienstag = True, .Mittwoch = True, .Donnerstag = True, .Freitag = True, .Samstag = True, .Sonntag = True, .WiederholungTage = 1})
        oPlan.Ziele.Add(New AuswertungsZiel With {.Pfad = "/tmp", .DateiName = "umsatz.pdf"})
        oPlan.Parameter.Add(New AuswertungsParameter With {.ParameterID = oParameter.ParameterID, .Wert = "01.03.2024"})
        Dim lPlan = AuswertungsPlan.SpeicherePlan(oPlan)
        Assert.True(lPlan > 0)
        AuswertungsPlan.SpeichereParameter(oPlan)
        AuswertungsPlan.SpeichereZiele(oPlan)

        Dim oGelesen = AuswertungsPlan.HolePlan(lPlan)
        Assert.Equal("Umsatz Montag", oGelesen.Bezeichnung)
        Assert.Equal("Umsatz je Filiale", oGelesen.ListeBezeichnung)
        Assert.Equal("01.03.2024", oGelesen.Parameter.Single().Wert)
        Assert.Equal(New TimeSpan(23, 59, 0), oGelesen.Termine.Single().Uhrzeit)
        Assert.Equal(AuswertungsPlan.SuchePlanName("umsatz montag"), lPlan)

        AuswertungsPlan.AuftragsWarteschlangeErneuern(lPlan, True, False)
        Assert.Equal(AuswertungsAufgabe.AufgabenStatus.WartetAufWorker, AuswertungsPlan.HoleAusfuehrungsStatus(lPlan))
        Dim lWorker = AuswertungsWorker.ErzeugeWorkerEintrag(New AuswertungsWorker With {.MachineName = "kasse1", .UserName = "his"})
        Dim lAufgabe = AuswertungsAufgabe.WartendeAufgabeHolen(lWorker)
        Assert.True(lAufgabe > 0)
        Assert.Equal(lPlan, AuswertungsAufgabe.PlanVonAufgabeHolen(lAufgabe))
        Assert.Equal(AuswertungsAufgabe.AufgabenStatus.Laeuft, AuswertungsPlan.HoleAusfuehrungsStatus(lPlan))
        Assert.Equal(0L, AuswertungsAufgabe.WartendeAufgabeHolen(lWorker))  ' nothing else waits
    End Sub

    ''' <summary>A plan whose due entry is its second one: the task takes that entry's start type, so releasing the timed tasks makes it wait for a worker.</summary>
    <Fact>
    Public Sub Aufgabe_nimmt_Startzeitpunkt_des_faelligen_Termins()
        Dim strFehler As String = ""
        Assert.True(pruefeTabellen(strFehler), strFehler)
        Auswertung.Speichern(New Auswertung With {.AuswertungID = 4712, .Bezeichnung = "Lagerliste", .Pfad = "lager", .Typ = 0})
        Dim oPlan As New AuswertungsPlan With {.PlanID = -1, .Bezeichnung = "Lager", .ListeNr = 4712, .Aktiv = True, .LayoutName = "lager", .Drucker = ""}
        oPlan.Termine.Add(New AuswertungsTermin With {.TerminID = -1, .Startzeitpunkt = AuswertungsTermin.TerminStartzeitpunkt.Manuell, .Prioritaet = 1,
            .Datum = Date.Today.AddDays(10), .WiederholungTage = 1})
        oPlan.Termine.Add(New AuswertungsTermin With {.TerminID = -1, .Startzeitpunkt = AuswertungsTermin.TerminStartzeitpunkt.Uhrzeit, .Prioritaet = 5,
            .Datum = Date.Today, .WiederholungTage = 1})
        oPlan.Ziele.Add(New AuswertungsZiel With {.Pfad = "/tmp", .DateiName = "lager.pdf"})
        Dim lPlan = AuswertungsPlan.SpeicherePlan(oPlan)
        AuswertungsPlan.SpeichereZiele(oPlan)

        AuswertungsPlan.AuftragsWarteschlangeErneuern(lPlan, False, False)
        Assert.Equal(AuswertungsAufgabe.AufgabenStatus.WartetAufStartzeitpunkt, AuswertungsPlan.HoleAusfuehrungsStatus(lPlan))
        AuswertungsAufgabe.AufgabenFreigeben(AuswertungsTermin.TerminStartzeitpunkt.Uhrzeit)
        Assert.Equal(AuswertungsAufgabe.AufgabenStatus.WartetAufWorker, AuswertungsPlan.HoleAusfuehrungsStatus(lPlan))
    End Sub

    ''' <summary>A filter with an element of info type 103 is saved and loaded again with its name and the element.</summary>
    <Fact>
    Public Sub Filter_mit_Element_103_wird_geladen()
        Dim strFehler As String = ""
        Assert.True(pruefeTabellen(strFehler), strFehler)
        Dim oFilter As New AuswertungsFilter With {.FilterID = -1, .Bezeichnung = "Saison Sommer"}
        oFilter.FilterElemente.Add(New AuswertungsFilter.FilterElement With {.InfoTyp = 103, .Kennung = 1, .LfdNr = 1, .Attribut = "S"})
        Dim lFilter = AuswertungsFilter.SpeichereFilterMitElementen(oFilter)
        Assert.True(lFilter > 0)

        Dim oGelesen = AuswertungsFilter.HoleFilter(lFilter)
        Assert.NotNull(oGelesen)
        Assert.Equal("Saison Sommer", oGelesen.Bezeichnung)
        Assert.Equal("S", oGelesen.FilterElemente.Single().Attribut)
        Assert.Equal("", oGelesen.FilterElemente.Single().AttributText)
    End Sub

    ''' <summary>An SQL error reported without a command: the event log holds its message.</summary>
    <Fact>
    Public Sub SQL_Fehler_wird_mit_Meldung_protokolliert()
        Dim strFehler As String = ""
        Assert.True(pruefeTabellen(strFehler), strFehler)
        HIS_SQL.ZeigeSQLFehler("Table 'auswertungen' doesn't exist")
        Using cmd As New HisSqlLib.HisCommand(HIS_SQL.sqlConnectionErr, "SELECT fehlerbeschreibung FROM ereignisprotokoll WHERE ereignistyp = 100")
            Assert.Equal("Table 'auswertungen' doesn't exist", cmd.ExecuteScalar())
        End Using
    End Sub

    ''' <summary>A script whose names carry the "[dbo]." prefix, run with another schema set in the INI: the table is created in that schema.</summary>
    <Fact>
    Public Sub Skript_mit_dbo_Praefix_legt_Tabelle_im_eingestellten_Schema_an()
        Dim strSkripte = Path.Combine(Directory.GetCurrentDirectory(), "sqlstatements", "HisReportManager")
        File.WriteAllText(Path.Combine(strSkripte, "Reihenfolge.txt"), "tbl_schematest.sql" & vbCrLf)
        File.WriteAllText(Path.Combine(strSkripte, "MariaDB", "tbl_schematest.sql"), "CREATE TABLE [dbo].[schematest] ([id] INT)")
        File.AppendAllText(m_strIni, "Schema=" & m_strDatenbank & vbCrLf)
        HIS_SQL.Close()
        HIS_SQL = New HISSQL(m_strIni, False)
        Dim strFehler As String = ""
        Assert.True(pruefeTabellen(strFehler), strFehler)
        Using con As New HisSqlLib.HisConnection(True, True)
            Assert.Equal(0L, CLng(Scalar(con, "SELECT COUNT(*) FROM " & m_strDatenbank & ".schematest")))
        End Using
    End Sub

    ''' <summary>Two workers ask at once for the one waiting task: one of them gets it, the other nothing.</summary>
    <Fact>
    Public Sub Zwei_Worker_holen_eine_wartende_Aufgabe_nur_einer_bekommt_sie()
        Dim strFehler As String = ""
        Assert.True(pruefeTabellen(strFehler), strFehler)
        Dim lAufgabe = AuswertungsAufgabe.ErzeugeAktuelleAufgabe(New AuswertungsAufgabe With {.TerminID = 1, .NaechsterTermin = Date.Now,
            .Status = AuswertungsAufgabe.AufgabenStatus.WartetAufWorker})
        Dim oZweiterWorker As New HISSQL(m_strIni, False)
        Dim lErgebnisse(1) As Long
        ' A third connection holds the task's row until both workers have read it and wait to claim it.
        Using con As New HisSqlLib.HisConnection(True, True), trans = con.BeginTransaction(), cmd As New HisSqlLib.HisCommand(con, "UPDATE auswertungsaufgaben SET prioritaet = prioritaet WHERE aufgabeid = " & lAufgabe)
            cmd.Transaction = trans
            cmd.ExecuteNonQuery()
            Dim oWorker = {New Threading.Thread(Sub() lErgebnisse(0) = New SQL_AuswertungsAufgaben(HIS_SQL).WartendeAufgabeHolen(1)),
                           New Threading.Thread(Sub() lErgebnisse(1) = New SQL_AuswertungsAufgaben(oZweiterWorker).WartendeAufgabeHolen(2))}
            Array.ForEach(oWorker, Sub(t) t.Start())
            Dim dtBis = Date.Now.AddSeconds(20)
            While CInt(Scalar(con, "SELECT COUNT(*) FROM information_schema.processlist WHERE db = '" & m_strDatenbank & "' AND info LIKE 'UPDATE auswertungsaufgaben%workerid%'")) < 2 AndAlso Date.Now < dtBis
                Threading.Thread.Sleep(50)
            End While
            trans.Commit()
            Array.ForEach(oWorker, Sub(t) t.Join())
        End Using
        oZweiterWorker.Close()
        Assert.Equal({0L, lAufgabe}, lErgebnisse.OrderBy(Function(l) l).ToArray())
    End Sub

    ''' <summary>Notes appended to a new task, whose notes are still empty (NULL), are kept one per line.</summary>
    <Fact>
    Public Sub Hinweise_an_neue_Aufgabe_werden_angehaengt()
        Dim strFehler As String = ""
        Assert.True(pruefeTabellen(strFehler), strFehler)
        Dim lAufgabe = AuswertungsAufgabe.ErzeugeAktuelleAufgabe(New AuswertungsAufgabe With {.TerminID = 1, .NaechsterTermin = Date.Now,
            .Status = AuswertungsAufgabe.AufgabenStatus.WartetAufWorker})

        Assert.Equal(0, MeldungenGeschlossen(Sub()
                                                 AuswertungsAufgabe.Setze_Hinweise(lAufgabe, "Drucker fehlt", True)
                                                 AuswertungsAufgabe.Setze_Hinweise(lAufgabe, "Datei geschrieben", True)
                                             End Sub))
        Using con As New HisSqlLib.HisConnection(True, True)
            Assert.Equal("Drucker fehlt" & vbCrLf & "Datei geschrieben", Scalar(con, "SELECT hinweise FROM auswertungsaufgaben WHERE aufgabeid = " & lAufgabe))
        End Using
    End Sub

    ''' <summary>A plan that cannot be loaded (no layout stored) is reported, and the next plan still loads.</summary>
    <Fact>
    Public Sub Nach_einem_Plan_der_nicht_geladen_wird_laedt_der_naechste()
        Dim strFehler As String = ""
        Assert.True(pruefeTabellen(strFehler), strFehler)
        Dim lPlan = AuswertungsPlan.SpeicherePlan(New AuswertungsPlan With {.PlanID = -1, .Bezeichnung = "Umsatz", .LayoutName = "umsatz", .Drucker = ""})
        Dim lOhneLayout = AuswertungsPlan.SpeicherePlan(New AuswertungsPlan With {.PlanID = -1, .Bezeichnung = "Ohne Layout", .Drucker = ""})
        Assert.True(lPlan > 0 AndAlso lOhneLayout > 0)

        Dim oGelesen As AuswertungsPlan = Nothing
        Assert.True(MeldungenGeschlossen(Sub() Assert.Null(AuswertungsPlan.HolePlan(lOhneLayout))) > 0)
        Assert.Equal(0, MeldungenGeschlossen(Sub() oGelesen = AuswertungsPlan.HolePlan(lPlan)))
        Assert.Equal("Umsatz", oGelesen.Bezeichnung)
    End Sub

    ''' <summary>A new plan for a list whose settings record is not found: the message is shown, and the plan is still created, with an empty layout.</summary>
    <Fact>
    Public Sub Neuer_Plan_ohne_Listeneinstellungen_wird_angelegt()
        Dim strFehler As String = ""
        Assert.True(pruefeTabellen(strFehler), strFehler)
        Dim strOrdner = Directory.GetCurrentDirectory()
        Dim p = Process.Start(New ProcessStartInfo("python3", """" & MakeData() & """ " & strOrdner) With {.UseShellExecute = False})
        p.WaitForExit()
        Assert.Equal(0, p.ExitCode)
        Dim strListen = Path.Combine(strOrdner, "LISTTEMP")
        Directory.CreateDirectory(strListen)
        WriteDbf(Path.Combine(strListen, "wlistdef.dbf"), {"LIST_NR C 4 0", "BENUTZER C 3 0", "STATION C 2 0", "DRUCKER C 40 0", "LAYOUT C 40 0", "AUSRICHT C 1 0", "PRO_FIL C 1 0"},
                 {"0002", "001", "01", "", "lager.lst", "H", "N"})
        WriteDbf(Path.Combine(strListen, "wpardef.dbf"), {"LIST_NR C 4 0", "BENUTZER C 3 0", "PAR_NR C 3 0", "PAR_WERT C 40 0"})
        WriteDbf(Path.Combine(strListen, "wfilter.dbf"), {"LIST_NR C 4 0", "BENUTZER C 3 0", "INFOTYP C 3 0", "KENNUNG C 3 0", "LFDNR C 3 0", "ATTRIBUT C 20 0", "CUSTPROPID C 6 0"})

        Assert.Equal(1, MeldungenGeschlossen(Sub() AuswertungsPlan.NeuenPlanAnlegen(4713, "001", 1, strListen, 1, 0)))
        Dim lPlan = AuswertungsPlan.SuchePlanName("* * neu * *")
        Assert.True(lPlan > 0)
        Dim oGelesen = AuswertungsPlan.HolePlan(lPlan)
        Assert.Equal(4713, oGelesen.ListeNr)
        Assert.Equal("", oGelesen.LayoutName)
    End Sub

    ''' <summary>A plan whose branch filter names a branch group while the group file FGRUPFIL is missing: the branch list cannot be built, and this is reported.</summary>
    <Fact>
    Public Sub Filialliste_zum_Plan_meldet_fehlende_Filialgruppen()
        Dim strFehler As String = ""
        Assert.True(pruefeTabellen(strFehler), strFehler)
        Dim strOrdner = Directory.GetCurrentDirectory()
        Dim p = Process.Start(New ProcessStartInfo("python3", """" & MakeData() & """ " & strOrdner) With {.UseShellExecute = False})
        p.WaitForExit()
        Assert.Equal(0, p.ExitCode)
        For Each strDatei In Directory.GetFiles(Path.Combine(strOrdner, "DBF")).Where(Function(f) Path.GetFileNameWithoutExtension(f).ToUpper() = "FGRUPFIL")
            File.Delete(strDatei)
        Next
        MiroRo.Collections.AI_CollectionsBase.TerminateGlobalCollections()
        Dim oFilter As New AuswertungsFilter With {.FilterID = -1, .Bezeichnung = "Filialen Nord"}
        oFilter.FilterElemente.Add(New AuswertungsFilter.FilterElement With {.InfoTyp = AuswertungsFilter.FilterInfoTyp.Filiale_Gruppe_Filigroup, .Kennung = 0, .LfdNr = 1, .Attribut = "NORD"})
        AuswertungsFilter.SpeichereFilterMitElementen(oFilter)
        Dim oSelektion As New AuswertungsSelektion With {.SelektionID = -1, .Typ = AuswertungsSelektion.SelektionTyp.AuswertungsPlan, .Bezeichnung = "Filialen Nord"}
        oSelektion.FilterListe.Add(New AuswertungsSelektion.SelektionsFilter With {.Filter = oFilter, .FilterPosition = 1, .VerknuepfungsArt = AuswertungsSelektion.VerknuepfungsArt.Schnittmenge})
        Dim lSelektion = AuswertungsSelektion.SpeichereSelektion(oSelektion)
        Assert.True(lSelektion > 0)

        Assert.Equal(1, MeldungenGeschlossen(Sub() HoleFilialListeZuPlan(New AuswertungsPlan With {.SelektionID = lSelektion}, True)))
        MiroRo.Collections.AI_CollectionsBase.TerminateGlobalCollections()
    End Sub

    ''' <summary>The data set's script data/make_data.py.</summary>
    Private Shared Function MakeData(<Runtime.CompilerServices.CallerFilePath> Optional src As String = "") As String
        Return Path.Combine(Path.GetDirectoryName(src), "..", "..", "..", "data", "make_data.py")
    End Function

End Class

''' <summary>The next run of a schedule entry, computed by AuswertungsPlan.PruefeTermin without a database.</summary>
Public Class AuswertungsTerminTests

    ''' <summary>A weekly entry without a start date, run at its time of day: the next run is a week later at the same time.</summary>
    <Fact>
    Public Sub Woechentlich_ohne_Startdatum_eine_Woche_nach_der_letzten_Ausfuehrung()
        Dim oTermin As New AuswertungsTermin With {.WiederholungWochen = 1, .Uhrzeit = New TimeSpan(10, 0, 0), .LetzteAusfuehrung = New Date(2024, 3, 14, 10, 0, 0)}
        Assert.Equal(New Date(2024, 3, 21, 10, 0, 0), AuswertungsPlan.PruefeTermin(oTermin))
    End Sub

    ''' <summary>Day 31 after a run on 31 March: April has no 31st, so the next run is 31 May.</summary>
    <Fact>
    Public Sub Monatstag_31_findet_den_naechsten_Monat_mit_31_Tagen()
        Dim oTermin As New AuswertungsTermin With {.Monatstage = "31", .LetzteAusfuehrung = New Date(2024, 3, 31)}
        Assert.Equal(New Date(2024, 5, 31), AuswertungsPlan.PruefeTermin(oTermin))
    End Sub

    ''' <summary>A weekly entry whose next run would fall after its repeat-until date: no further run.</summary>
    <Fact>
    Public Sub Keine_Ausfuehrung_nach_WiederholenBis()
        Dim oTermin As New AuswertungsTermin With {.WiederholungWochen = 1, .LetzteAusfuehrung = New Date(2024, 3, 1), .WiederholenBis = New Date(2024, 3, 5)}
        Assert.Equal(New Date(9999, 12, 31), AuswertungsPlan.PruefeTermin(oTermin))
    End Sub

End Class
