' Runs a database update from a form and reports progress in two labels and a log.
' UpdateDurchfuehren first clears message timestamps in two INI files unless bUA is set. It then
' runs a fixed sequence: merge the attribute tables, create tables and fields, check field
' lengths, run the DBUpdateClass routines, repair single fields, delete files and rebuild indexes.
' Before most DBUpdateClass routines and field repairs, IndexdateienPruefen is called on the
' tables that step touches. ChecktAtriTables and NeueFelder are helpers reached only through this
' sequence, and exceptions in both try blocks of UpdateDurchfuehren are logged instead of being
' rethrown.
Imports TaldeVik
Imports HisUpdateNet
Imports System.IO

Imports QuabeTraUpdate.globale_Funktionen
Imports System.Collections.Generic


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Update"

    ''' <summary>
    ''' bUA has two roles: when False the INI timestamps are cleared, and its value is also handed
    ''' to NeueFelderAusDatenbank, pruefeFeldlaengen and the full index pass, so it changes more
    ''' than the INI step.
    ''' </summary>
    Private Sub UpdateDurchfuehren(ByVal bUA As Boolean)
        Dim tabnamen As List(Of String) = New List(Of String)

        ' This first block has an empty Catch, so a missing or locked INI file never stops the
        ' database update that follows.
        Try
            ' evtl. Timestamps löschen (TS in Global.ini wurde bei Meldung schon gelöscht)
            If bUA = False AndAlso File.Exists(cgDateiPfad & "USER" & "\" & "HISStartCenter.ini") Then
                ' A key is rewritten only when its value is non-blank after Trim, so an INI file
                ' whose timestamps are already empty is left untouched. The 20 passed to
                ' HoleIniWert is the read length and "" is the default.
                If Trim(HoleIniWert("InstallInfo_Meldung", "TimeStamp_Meldung_HIS_WIN", "", 20, cgDateiPfad & "USER" & "\" & "HISStartCenter.ini")) <> String.Empty Then
                    SchreibeIniWert("InstallInfo_Meldung", "TimeStamp_Meldung_HIS_WIN", "", cgDateiPfad & "USER" & "\" & "HISStartCenter.ini")
                End If
                If Trim(HoleIniWert("InstallInfo_Meldung", "TimeStamp_Meldung_HIS_NOTEBOOK", "", 20, cgDateiPfad & "USER" & "\" & "HISStartCenter.ini")) <> String.Empty Then
                    SchreibeIniWert("InstallInfo_Meldung", "TimeStamp_Meldung_HIS_NOTEBOOK", "", cgDateiPfad & "USER" & "\" & "HISStartCenter.ini")
                End If
            End If
            ' Global.ini is checked separately from HISStartCenter.ini and has four timestamp
            ' keys, including the QUABETRA and MELDEZA ones. Each key is written as it stands in
            ' the code.
            If bUA = False AndAlso File.Exists(cgDateiPfad & "USER" & "\" & "Global.ini") Then
                If Trim(HoleIniWert("InstallInfo_Meldung", "Timestamp_Meldung_HIS_WIN", "", 20, cgDateiPfad & "USER" & "\" & "Global.ini")) <> String.Empty Then
                    SchreibeIniWert("InstallInfo_Meldung", "Timestamp_Meldung_HIS_WIN", "", cgDateiPfad & "USER" & "\" & "Global.ini")
                End If
                If Trim(HoleIniWert("InstallInfo_Meldung", "Timestamp_Meldung_HIS_NOTEBOOK", "", 20, cgDateiPfad & "USER" & "\" & "Global.ini")) <> String.Empty Then
                    SchreibeIniWert("InstallInfo_Meldung", "Timestamp_Meldung_HIS_NOTEBOOK", "", cgDateiPfad & "USER" & "\" & "Global.ini")
                End If
                If Trim(HoleIniWert("InstallInfo_Meldung", "Timestamp_Meldung_QUABETRA_INVAUF", "", 20, cgDateiPfad & "USER" & "\" & "Global.ini")) <> String.Empty Then
                    SchreibeIniWert("InstallInfo_Meldung", "Timestamp_Meldung_QUABETRA_INVAUF", "", cgDateiPfad & "USER" & "\" & "Global.ini")
                End If
                If Trim(HoleIniWert("InstallInfo_Meldung", "Timestamp_Meldung_MELDEZA_INVAUF", "", 20, cgDateiPfad & "USER" & "\" & "Global.ini")) <> String.Empty Then
                    SchreibeIniWert("InstallInfo_Meldung", "Timestamp_Meldung_MELDEZA_INVAUF", "", cgDateiPfad & "USER" & "\" & "Global.ini")
                End If
            End If

        Catch ex As Exception

        End Try

        ' Any exception from here on skips every remaining step and ends at the Catch below.
        ' Because of that, the labels keep whatever text they held when the failure happened.
        Try
            SchreibeProtokoll("Check ART/KUNATTRI ...", True)
            ' The attribute-table merge runs before the "Datenbankupdate gestartet" header, so its
            ' log lines come first in the protocol.
            ChecktAtriTables()
            SchreibeProtokoll("----------------------------------------------------------", True)
            SchreibeProtokoll("Datenbankupdate gestartet", True)

            SchreibeProtokoll("Erzeuge neue Datenbanken...", True)
            ' New tables are created before any fields are added, so fields added in the next
            ' steps can target tables that this call created.
            NeueDateien()

            SchreibeProtokoll("Erzeuge neue Felder...", True)
            NeueFelder()

            SchreibeProtokoll("Einpflegen neuer Felder...", True)
            NeueFelderAusDatenbank(True, bUA, "DBUPDATE")

            SchreibeProtokoll("Prüfe Längen von abhängigen Feldern...", True)
            ' The dependent-field length check runs only when lgVersionV5 is set. Otherwise the
            ' step is skipped and only its log line is written.
            If lgVersionV5 Then
                pruefeFeldlaengen(True, True, bUA, "DBUPFLEN")
            End If

            lblDatenbank.Text = ""
            lblAktion.Text = ""


            SchreibeProtokoll("Funktionsaufrufe aus DBUpdateClass ...", True)

            ' The index check on DBUPD2 runs immediately before DoUpdate2. Each DBUpdateClass
            ' routine below follows the same pattern: refill tabnamen with the tables that routine
            ' uses, then call IndexdateienPruefen(False, False, True, list).
            tabnamen.Clear()
            tabnamen.Add("DBUPD2")
            IndexdateienPruefen(False, False, True, tabnamen)

            Dim taldeVikUpDate As DBUpdateClass
            ' One DBUpdateClass instance is shared by all following routines. It receives the
            ' protocol text box, the log file path and the progress bar, so its output goes to the
            ' same places as SchreibeProtokoll.
            taldeVikUpDate = New DBUpdateClass(Me.TBProtokoll, m_strProtokolldatei, Me.ProgressBar1)
            lblAktion.Text = "Funktionsaufrufe aus DBUpdateClass ..."
            taldeVikUpDate.DoUpdate2()

            ' Onlinefiliale bestimmen
            lblAktion.Text = "Setze Eigenschaft ""Onlinefiliale"" in Filialen"
            tabnamen.Clear()
            tabnamen.Add("FILIALEN")
            tabnamen.Add("ISHOP")
            tabnamen.Add("VSK_BEST")
            tabnamen.Add("FILSTAT")
            tabnamen.Add("ZAHLSAMM")
            tabnamen.Add("VERKFEHL")
            IndexdateienPruefen(False, False, True, tabnamen)
            taldeVikUpDate.setzeFilialtypOnlineStationaer("", m_strProtokolldatei.Replace(".txt", "_FilialtypOnlineStationaer.csv"))


            lblAktion.Text = "Setze letztes Verkaufs-/Rücknahmedatum in Filialen"
            tabnamen.Clear()
            tabnamen.Add("FILIALEN")
            tabnamen.Add("VERKAUF")
            tabnamen.Add("RCKNAHME")
            IndexdateienPruefen(False, False, True, tabnamen)
            taldeVikUpDate.setzeLetztesVerkaufsdatumRuecknahmedatum(False)

            lblAktion.Text = "Prüfe Amazon-Browse-Node-IDs"
            tabnamen.Clear()
            tabnamen.Add("AMZUPDAT")
            tabnamen.Add("CUSTPROP")
            tabnamen.Add("DEFCOLLS")
            IndexdateienPruefen(False, False, True, tabnamen)
            taldeVikUpDate.amazonUpdateBrowseNodeIDs()


            ' neue Gutscheinhistorie
            lblAktion.Text = "Erzeuge Gutschein-Historie"
            tabnamen.Clear()
            tabnamen.Add("GUTSCHN")
            tabnamen.Add("GUTSCHNH")
            IndexdateienPruefen(False, False, True, tabnamen)
            taldeVikUpDate.erzeugeGutscheinHistorie()


            ' prüfe Feld NUMMER in GROESSEN
            SchreibeProtokoll("Prüfe Feld NUMMER in GROESSEN...", True)
            lblAktion.Text = "Prüfe Feld NUMMER in GROESSEN"
            ' checkGROESSEN_NUMMER returns a count. The GROESSEN index is rebuilt, with the extra
            ' True argument, only when that count is above zero.
            If checkGROESSEN_NUMMER() > 0 Then
                tabnamen.Clear()
                tabnamen.Add("GROESSEN")
                IndexdateienPruefen(False, False, True, tabnamen, True)
            End If

            ' prüfe Feld BUCHEN in ARTI_ART
            SchreibeProtokoll("Prüfe Feld BUCHEN in ARTI_ART...", True)
            lblAktion.Text = "Prüfe Feld BUCHEN in ARTI_ART"
            checkARTIART_BUCHEN()

            ' erzeuge PERSNUMMER
            If GibtEsDatei(cgDateiPfad & "PERSPROV.DBF") Then
                SchreibeProtokoll("Prüfe Feld PERSNUMMER in PERSPROV...", True)
                lblAktion.Text = "Prüfe Feld PERSNUMMER in PERSPROV"
                If checkPERSPROV_NUMMER() > 0 Then
                    checkPERSPROV_DoppelteDS()
                    tabnamen.Clear()
                    tabnamen.Add("PERSPROV")
                    IndexdateienPruefen(False, False, True, tabnamen, True)
                End If
            End If

            ' prüfe MWST_LAE in MANDANT
            If GibtEsDatei(cgDateiPfad & "MANDANT.DBF") AndAlso GibtEsDatei(cgDateiPfad & "MANPRGR.DBF") Then
                ' The VAT check requires both MANDANT.DBF and MANPRGR.DBF to exist.
                checkMWST()
            End If

            ' prüfe Preisgruppenname in PREISGRP
            If GibtEsDatei(cgDateiPfad & "MANDANT.DBF") AndAlso GibtEsDatei(cgDateiPfad & "MANPRGR.DBF") Then
                ' The price-group check uses the same two-file condition as the VAT check. Its
                ' index rebuild runs only when the check returns a count above zero.
                If checkPREISGRP_1_19() > 0 Then
                    tabnamen.Clear()
                    tabnamen.Add("PREISGRP")
                    IndexdateienPruefen(False, False, True, tabnamen, True)
                End If
            End If


            ' ------------------------------------------------------------------------------------------------------------------------------------------
            ' überflüssige Dateien löschen
            ' ------------------------------------------------------------------------------------------------------------------------------------------
            lblAktion.Text = ""
            SchreibeProtokoll("Überflüssige Dateien löschen...", True)
            ' Files are deleted only after every data step has finished, so none of the steps
            ' above can still be relying on them.
            DateienLoeschen()


            ' ------------------------------------------------------------------------------------------------------------------------------------------
            ' Indexdateien ergänzen und prüfen
            ' ------------------------------------------------------------------------------------------------------------------------------------------
            SchreibeProtokoll("Indexdateien ergänzen und prüfen...", True)
            lblDatenbank.Text = ""
            lblAktion.Text = "Indexdateien ergänzen und prüfen..."
            ' Passing Nothing instead of a list makes this a pass over all index files, with bUA
            ' forwarded. It runs after the deletions so that it sees the final set of files.
            IndexdateienPruefen(True, bUA, False, Nothing)

            ' Prüfen, ob die Sortierreihenfolge von bestimmten Indexdateien korrekt ist
            tabnamen.Clear()
            ' After the full pass, these seven tables get a separate check, with the trailing
            ' True, for the sort order of their indexes.
            tabnamen.Add("WGRUPPEN")
            tabnamen.Add("WGRUPDEF")
            tabnamen.Add("WLISTEN")
            tabnamen.Add("WPARAM")
            tabnamen.Add("KAGRUDEF")
            tabnamen.Add("KAKTION")
            tabnamen.Add("KPARAM")
            IndexdateienPruefen(False, False, True, tabnamen, True)


            SchreibeProtokoll("Datenbankupdate beendet.", True)
            SchreibeProtokoll("========================" & vbCrLf, True)


            lblAktion.Text = ""
            lblDatenbank.Text = ""

        Catch ex As Exception
            ' ex.ToString is logged, so the stack trace is kept. The update is still treated as
            ' finished, and the caller is not told that it failed.
            SchreibeProtokoll(ex.ToString, True)
        End Try
        Exit Sub


    End Sub


    ' Indibidividuell im Web erzeugte Tabellen an die MyOpen-Struktur anpassen
    Private Sub ChecktAtriTables()
        ' DBNeu reads the ATNEU source table and DBAlt the matching ATTRI target. Both objects are
        ' reused for ARTATTRI and KUNATTRI and are closed after each pass when still valid. The
        ' Finally block closes and disposes them again, which also covers an exception thrown
        ' inside the loop.
        Dim DBNeu As DBDatei = New DBDatei
        Dim DBAlt As DBDatei = New DBDatei
        Dim Tabname As String
        Dim filterString As String
        Dim OldTabname As String

        Try
            ' The source name is built by replacing "ATTRI" with "ATNEU": ARTATTRI reads from
            ' ARTATNEU, and KUNATTRI reads from KUNATNEU.
            For Each Tabname In "ARTATTRI,KUNATTRI".Split(","c)
                SchreibeProtokoll("bearbeite " & Tabname, True)
                ' Habe 2014 eine neue Struktur, aber bei allen Kunden wurde das vorher nicht angewendet.
                ' Anpassung ist durch das Programm myOpen.net nicht mehr umzusetzen.
                ' Das Problem ist damit erschlagen, konnte aber auch vorher nicht durch DBUPDATE passieren, wenn der Inhalt von Tabelle ART/KUNATTRI länger als 40 Zeichen ist
                OldTabname = Tabname.Replace("ATTRI", "ATNEU")
                If DBNeu.OpenDatei(OldTabname) = DBCode.__r4success Then
                    DBNeu.HISTop()
                    If DBAlt.OpenDatei(Tabname) = DBCode.__r4success Then
                        ' Source records are matched to target records by KENNUNG. For KENNUNG 17
                        ' the filter is "KENNUNG=17", and the target is moved back to its top
                        ' before every search so each locate starts from the first record.
                        Do While Not DBNeu.eof()
                            DBAlt.HISTop()
                            filterString = "KENNUNG=" & DBNeu.GetInt("KENNUNG").ToString
                            DBAlt.HISLock()
                            If (DBAlt.HISLocate(filterString) = DBCode.__r4success) Then
                                ' Datensatz mit Kennung x bereits vorhanden
                                If DBAlt.GetStr("TEXT") <> DBNeu.GetStr("TEXT") OrElse DBAlt.GetStr("KURZ") <> DBNeu.GetStr("KURZ") Then
                                    SchreibeProtokoll("Datensatz mit Kennung " & DBNeu.GetInt("KENNUNG").ToString() & " bereits vorhanden, Texte werden aktualisiert", True)
                                    DBAlt.HISLock()
                                    DBAlt.Put("TEXT", DBNeu.GetStr("TEXT"))
                                    DBAlt.Put("KURZ", DBNeu.GetStr("KURZ"))
                                    DBAlt.unlock()
                                Else
                                    SchreibeProtokoll("Datensatz mit Kennung " & DBNeu.GetInt("KENNUNG").ToString() & " bereits vorhanden", True)
                                End If
                            Else
                                ' When append fails, the error is logged but copyRecordByField is
                                ' still attempted. Its own result decides which of the two
                                ' messages after it is logged.
                                DBAlt.appendStart()
                                If DBAlt.append() <> DBCode.__r4success Then
                                    SchreibeProtokoll("Fehler bei append " & DBNeu.GetInt("KENNUNG").ToString(), True)
                                End If
                                If DBAlt.copyRecordByField(DBNeu) = DBCode.__r4success Then
                                    SchreibeProtokoll("Datensatz mit Kennung " & DBNeu.GetInt("KENNUNG").ToString() & " eingefügt", True)
                                Else
                                    SchreibeProtokoll("Neuer Datensatz mit Kennung " & DBNeu.GetInt("KENNUNG").ToString() & " konnte nicht angehängt werden", True)
                                End If
                            End If
                            DBAlt.unlock()
                            ' The loop normally ends at the source's end of file. A failed skip
                            ' ends it early and logs the KENNUNG of the record it stopped on.
                            If DBNeu.HISSkip() <> DBCode.__r4success Then
                                SchreibeProtokoll("Abbruch in HISSkip bei " & DBNeu.GetInt("KENNUNG").ToString(), True)
                                Exit Do
                            End If
                        Loop
                    Else
                        ' When the target cannot be opened, no records are copied, and the source
                        ' is closed further down in the same pass.
                        SchreibeProtokoll("Fehler beim öffnen von " & Tabname, True)
                    End If
                    If DBAlt.isValid() Then
                        DBAlt.close()
                    End If
                Else
                    SchreibeProtokoll("Fehler beim öffnen von " & OldTabname, True)
                End If

                If DBNeu.isValid() Then
                    DBNeu.close()
                End If
            Next

        Catch ex As Exception
            SchreibeProtokoll(ex.ToString, True)
        Finally
            ' Close is called only on a still-valid object, so this runs without error after the
            ' normal per-pass closes. Dispose is always called.
            If DBAlt.isValid() Then
                DBAlt.close()
            End If
            DBAlt.Dispose()

            If DBNeu.isValid() Then
                DBNeu.close()
            End If
            DBNeu.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Adds fields through CHISDBUpdate: table, field name, xBase type (C character, N numeric, L
    ''' logical, D date, M memo), length and decimals. This method has no Try, so an exception here
    ''' reaches the Catch in UpdateDurchfuehren and skips every later step.
    ''' </summary>
    Private Sub NeueFelder()
        Dim taldeVikUpDate2 = New CHISDBUpdate("dbupdate")
        ' The updater must be opened on cgDateiPfad before any NeuesFeld call and closed at the
        ' end, after the GROESSEN branch.
        taldeVikUpDate2.OeffneDatei(False, cgDateiPfad)

        ' ------------------------------------------------------------------------
        ' *** myOpen 100e ***
        ' ------------------------------------------------------------------------
        ' Tab: DICTIO
        taldeVikUpDate2.NeuesFeld("dictio", "recno_opt", "L", 1, 0)
        ' Tab: KundExt
        taldeVikUpDate2.NeuesFeld("KundExt", "eBayEStat", "C", 60, 0)
        ' Tab: eb_shops
        taldeVikUpDate2.NeuesFeld("eb_shops", "Filiale", "C", 3, 0)
        taldeVikUpDate2.NeuesFeld("eb_shops", "RueckTitel", "C", 150, 0)
        taldeVikUpDate2.NeuesFeld("eb_shops", "RueckText", "M", 10, 0)
        taldeVikUpDate2.NeuesFeld("eb_shops", "Standort", "C", 40, 0)
        taldeVikUpDate2.NeuesFeld("eb_shops", "StOrtLand", "N", 3, 0)
        taldeVikUpDate2.NeuesFeld("eb_shops", "StOrtPLZ", "C", 6, 0)
        taldeVikUpDate2.NeuesFeld("eb_shops", "LayoutID", "N", 12, 0)
        taldeVikUpDate2.NeuesFeld("eb_shops", "ThemeID", "N", 12, 0)
        taldeVikUpDate2.NeuesFeld("eb_shops", "MailDomain", "C", 80, 0)
        taldeVikUpDate2.NeuesFeld("eb_shops", "MailPort", "C", 6, 0)
        taldeVikUpDate2.NeuesFeld("eb_shops", "MailAdress", "C", 40, 0)
        taldeVikUpDate2.NeuesFeld("eb_shops", "MailAdrAnz", "C", 40, 0)
        taldeVikUpDate2.NeuesFeld("eb_shops", "MailName", "C", 40, 0)
        taldeVikUpDate2.NeuesFeld("eb_shops", "MailPasswo", "C", 40, 0)
        taldeVikUpDate2.NeuesFeld("eb_shops", "MailHost", "C", 80, 0)
        taldeVikUpDate2.NeuesFeld("eb_shops", "MailBZahl", "C", 80, 0)
        taldeVikUpDate2.NeuesFeld("eb_shops", "MailBVers", "C", 80, 0)
        taldeVikUpDate2.NeuesFeld("eb_shops", "MailBBewrt", "C", 80, 0)
        taldeVikUpDate2.NeuesFeld("eb_shops", "MailBBewAb", "C", 80, 0)
        taldeVikUpDate2.NeuesFeld("eb_shops", "MailSMTPAn", "L", 1, 0)
        ' Tab: eb_auktv
        taldeVikUpDate2.NeuesFeld("eb_auktv", "prioritaet", "N", 2, 0)
        ' Tab: eb_svers
        taldeVikUpDate2.NeuesFeld("eb_svers", "prioritaet", "N", 2, 0)
        ' Tab: eb_epsi
        taldeVikUpDate2.NeuesFeld("eb_epsi", "BisDatum", "D", 8, 0)
        ' Tab: eb_epsa
        taldeVikUpDate2.NeuesFeld("eb_epsa", "BisDatum", "D", 8, 0)
        taldeVikUpDate2.NeuesFeld("eb_epsa", "Galerie", "L", 1, 0)
        taldeVikUpDate2.NeuesFeld("eb_epsa", "verwenden", "L", 1, 0)
        ' Tab: eb_aukt
        taldeVikUpDate2.NeuesFeld("eb_aukt", "EinzGroess", "L", 1, 0)
        taldeVikUpDate2.NeuesFeld("eb_aukt", "VarBezeich", "C", 30, 0)
        taldeVikUpDate2.NeuesFeld("eb_aukt", "LayoutID", "N", 12, 0)
        taldeVikUpDate2.NeuesFeld("eb_aukt", "ThemeID", "N", 12, 0)
        taldeVikUpDate2.NeuesFeld("eb_aukt", "RabattID", "C", 15, 0)
        ' With N, 7 and 2, the value is seven characters wide with two decimals, which leaves room
        ' for values up to 9999.99.
        taldeVikUpDate2.NeuesFeld("eb_aukt", "einst_geb", "N", 7, 2)
        taldeVikUpDate2.NeuesFeld("eb_aukt", "verk_geb", "N", 9, 2)
        taldeVikUpDate2.NeuesFeld("eb_aukt", "ZaehlStand", "N", 6, 0)
        taldeVikUpDate2.NeuesFeld("eb_aukt", "verkauft", "N", 6, 0)
        taldeVikUpDate2.NeuesFeld("eb_aukt", "Beobachter", "N", 6, 0)
        taldeVikUpDate2.NeuesFeld("eb_aukt", "end_zeit", "C", 6, 0)
        taldeVikUpDate2.NeuesFeld("eb_aukt", "Gebote", "N", 6, 0)
        taldeVikUpDate2.NeuesFeld("eb_aukt", "HochstBiet", "C", 40, 0)
        taldeVikUpDate2.NeuesFeld("eb_aukt", "akt_preis", "N", 7, 2)
        taldeVikUpDate2.NeuesFeld("eb_aukt", "Prom_Ship", "L", 1, 0)
        ' Tab: vsp_ebay
        taldeVikUpDate2.NeuesFeld("vsp_ebay", "BewertID", "C", 19, 0)
        taldeVikUpDate2.NeuesFeld("vsp_ebay", "BewertTyp", "C", 1, 0)
        taldeVikUpDate2.NeuesFeld("vsp_ebay", "BewertKom", "C", 80, 0)
        taldeVikUpDate2.NeuesFeld("vsp_ebay", "BewErhDat", "D", 8, 0)
        taldeVikUpDate2.NeuesFeld("vsp_ebay", "BewErhID", "C", 19, 0)
        taldeVikUpDate2.NeuesFeld("vsp_ebay", "BewErhTyp", "C", 1, 0)
        taldeVikUpDate2.NeuesFeld("vsp_ebay", "BewErhKom", "C", 80, 0)
        taldeVikUpDate2.NeuesFeld("vsp_ebay", "AuktTitel", "C", 160, 0)
        taldeVikUpDate2.NeuesFeld("vsp_ebay", "AuktNr", "C", 6, 0)
        taldeVikUpDate2.NeuesFeld("vsp_ebay", "BewAnfDat", "D", 8, 0)
        ' Tab: vs_mails
        taldeVikUpDate2.NeuesFeld("vs_mails", "OrdnerNr", "C", 6, 0)
        taldeVikUpDate2.NeuesFeld("vs_mails", "AntwVonUID", "C", 36, 0)
        taldeVikUpDate2.NeuesFeld("vs_mails", "AntwortUID", "C", 36, 0)
        taldeVikUpDate2.NeuesFeld("vs_mails", "BlockUser", "C", 4, 0)
        taldeVikUpDate2.NeuesFeld("vs_mails", "BearbPNr", "C", 8, 0)
        ' Tab: FILSTAT
        taldeVikUpDate2.NeuesFeld("filstat", "url", "C", 80, 0)
        taldeVikUpDate2.NeuesFeld("filstat", "port", "N", 5, 0)
        ' ------------------------------------------------------------------------

        Dim Man As Integer
        ' GROESSEN is opened directly here only to read its record count and field layout. A
        ' handle of zero or less skips the NUMMER check entirely.
        Man = Oeffne(CodeBaseHandle, "GROESSEN", cgDateiPfad, True)
        If Man > 0 Then
            Dim intAnzahl As Integer
            Dim intNNLength As Short

            intAnzahl = d4recCount(Man)
            ' The required width is the number of digits in the record count. For example, 12345
            ' records give a width of 5.
            intNNLength = intAnzahl.ToString().Length

            Dim aFeldInfo As CodeBase.FIELD4INFO() = Nothing
            Call LeseFelder(Man, aFeldInfo)
            ' The table is closed before NeuesFeld changes its structure.
            d4close(Man)

            Dim intNummerLength As Short = 0
            ' intNummerLength stays 0 when GROESSEN has no NUMMER field, so the comparison below
            ' then always adds the field.
            For Each aktFeldInfo As CodeBase.FIELD4INFO In aFeldInfo
                If aktFeldInfo.fName.ToUpper = "NUMMER" Then
                    intNummerLength = aktFeldInfo.flength
                    Exit For
                End If
            Next
            ' Example: a NUMMER length of 4 with 12345 records gives 4 < 5, so NUMMER is set up as
            ' N 5,0. With 999 records, 3 < 4 is false and nothing changes.
            If intNummerLength < intNNLength Then
                ' Feld in der MAN Tabelle längen neu anlegen, damit vorhandene Nummern mit übertragen werden
                taldeVikUpDate2.NeuesFeld("GROESSEN", "NUMMER", "N", intNNLength, 0, True, True, True)
            End If
        End If

        ' This closes the updater for all the fields added above, whether or not the GROESSEN
        ' branch ran.
        taldeVikUpDate2.SchliesseDatei()
    End Sub

#End Region

End Class
