' Registers index definitions in the dictionary that CHISDictio opens and rebuilds every index
' file whose definition no longer matches the file on disk. IndexdateienPruefen first removes
' DICTIO.NTX and opens the dictionary. It then adds fixed entries for the HIS tables, per-client
' entries for KUNDEN tables, and copies of client-"01" indexes for every other client in
' mandant.dbf. It also adds entries for the dated UA_ tables. Finally it walks all dictionary
' entries with the shared GoTop/Skip/EOF cursor and calls IndexErzeugen where needed. LeseFelder
' copies the field layout of an open CodeBase table into a FIELD4INFO array.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.IO
Imports VB = Microsoft.VisualBasic
Imports System.Text

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' bHIS, bUA and bManuell choose which table groups are registered and checked; listDateien is
    ''' only consulted when bManuell is set and is compared against upper-cased table names without
    ''' extension. bForceIt rebuilds every selected index without looking at existing files. Each
    ''' NeuerIndex result is summed into indexdatei_neu.
    ''' </summary>
    Private Sub IndexdateienPruefen(ByVal bHIS As Boolean, ByVal bUA As Boolean, ByVal bManuell As Boolean, ByVal listDateien As List(Of String), Optional ByVal bForceIt As Boolean = False)
        Dim indexdatei_neu As Integer = 0
        Dim DictioDatei As New CHISDictio
        Dim rcode As Integer
        Dim strCodeBaseDatei As String
        Dim tdatei As String
        Dim tIndexName As String
        Dim tIndexAusdruck As String
        Dim tFilterAusdruck As String
        Dim tUnique As Boolean
        Dim tDescending As Boolean
        Dim tRecycling As Boolean
        Dim tRECNOoptimierung As Boolean
        Dim tIstIndexMandant As Boolean
        Dim tUeberGehen As Boolean
        Dim tMandant As String
        Dim tEintrag As String
        Dim slMandanten As List(Of String)
        Dim CodeIndexName As List(Of String)

        ' Deletion of DICTIO.NTX is retried while the file still exists, pausing 100 ms between
        ' tries, so a briefly held lock has time to be released. Because of the ii < 30 test, the
        ' last pass only ends the loop and does not try again.
        For ii As Integer = 1 To 30
            If ii < 30 AndAlso GibtEsDatei(cgDateiPfad & "DICTIO.NTX") Then
                strCodeBaseDatei = cgDateiPfad & "DICTIO.NTX"
                LoescheDatei(strCodeBaseDatei)
                Threading.Thread.Sleep(100)
            End If
        Next
        ' If the file survived every try, the update keeps going; it only logs the problem and
        ' tells the user to run the update program by hand afterwards.
        If GibtEsDatei(cgDateiPfad & "DICTIO.NTX") Then
            SchreibeProtokoll("DICTIO.NTX konnte nicht gelöscht werden!", False)
            MessageBox.Show("!!! ACHTUNG !!!" & vbCrLf & vbCrLf & _
                            "DICTIO.NTX konnte nicht gelöscht werden!" & vbCrLf & _
                            "Nach Beendigung des Updates muss manuell ""QuabeTraUpdate.exe"" im Schuh-Verzeichnis gestartet werden.")
        End If

        ' The dictionary is opened only after the DICTIO.NTX deletion attempts, so the whole
        ' method works against whatever the open produces from that point on.
        DictioDatei.OeffneDatei(False, cgDateiPfad, True, "", False)
        SchreibeProtokoll("Ergänze Einträge in DICTIO ...", True)

        ' Each NeuerIndex call below passes table name, index name, key expression, an empty
        ' filter and six False flags. The flags are in the same order the client-copy loop later
        ' reads back through FeldIstUnique … FeldUerbergehen.
        If bHIS Then
            indexdatei_neu += DictioDatei.NeuerIndex("KundExt", "KundExt", "KundenNr", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("KundExt", "KundEEBN", "eBayName", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("KundExt", "KundEEBT", "eiastoken", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("KundExt", "KundEEBM", "eBayEMail", "", False, False, False, False, False, False)

            indexdatei_neu += DictioDatei.NeuerIndex("vsk_ebay", "vsk_ebnr", "bestnr", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("vsk_ebay", "vsk_ebid", "ebOrderID", "", False, False, False, False, False, False)

            indexdatei_neu += DictioDatei.NeuerIndex("vsp_ebay", "vsp_ebnr", "bestnr+pos", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("vsp_ebay", "vsp_ebau", "auktnr", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("vsp_ebay", "vsp_ebIT", "ebItemID+ebTransID", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("vsp_ebay", "vsp_ebTI", "ebTransID+ebItemID", "", False, False, False, False, False, False)

            indexdatei_neu += DictioDatei.NeuerIndex("eb_shops", "eb_shops", "shopnr", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("eb_vrab", "eb_vrab", "shopnr", "", False, False, False, False, False, False)

            indexdatei_neu += DictioDatei.NeuerIndex("eb_kat", "eb_kat", "shopnr+kategorie", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("eb_kat", "eb_katpa", "shopnr+level+parent+bezeich", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("eb_kat", "eb_katak", "shopnr+aktiv", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("eb_kat", "eb_katlv", "shopnr+level+bezeich", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("eb_catwg", "eb_catwg", "shopnr+wargrp", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("eb_catwg", "eb_catct", "shopnr+kategorie", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("eb_shp", "eb_shp", "shopnr+kategorie", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("eb_kcond", "eb_kcond", "shopnr+kategorie+ConditID", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("eb_shpwg", "eb_shpwg", "shopnr+wargrp", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("eb_shpwg", "eb_shpct", "shopnr+kategorie", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("eb_svers", "eb_svers", "ShopNr+VersandID", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("eb_bewrt", "eb_bewrt", "shopnr+bewertnr", "", False, False, False, False, False, False)


            indexdatei_neu += DictioDatei.NeuerIndex("eb_aukt", "eb_aukt", "auktionnr", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("eb_aukt", "eb_aukti", "iartnr+shopnr+auktionnr", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("eb_aukt", "eb_auktd", "AuktionID", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("eb_aukt", "eb_aukts", "shopnr+auktionnr", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("eb_auktg", "eb_auktg", "auktionnr+groesse", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("eb_auktv", "eb_auktv", "AuktionNr+VersandID", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("eb_auktk", "eb_auktk", "AuktionNr+VorgName", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("eb_abild", "eb_abild", "AuktionNr+BildNr", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("eb_epsi", "eb_epsis", "shopnr+iartnr+bildnr", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("eb_epsi", "eb_epsii", "iartnr+shopnr+bildnr", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("eb_epsa", "eb_epsaa", "auktionnr+bildnr", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("eb_epsa", "eb_epsai", "iartnr+auktionnr+bildnr", "", False, False, False, False, False, False)

            indexdatei_neu += DictioDatei.NeuerIndex("vs_mails", "vs_muid", "uid", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("vs_mails", "vs_mdat", "dtos(datum)", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("vs_mails", "vs_mtyp", "typ+dtos(datum)", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("vs_mails", "vs_mkund", "KundNr+dtos(datum)", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("vs_mails", "vs_mbest", "BestellNr+dtos(datum)", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("vs_mails", "vs_mwv", "dtos(wv_dat)", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("vs_mails", "vs_mord", "OrdnerNr+dtos(datum)", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("VS_MAILS", "VS_MPERS", "BearbPNr+dtos(datum)", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("VS_MAILN", "VS_MAILN", "NODE", "", False, False, False, False, False, False)

            indexdatei_neu += DictioDatei.NeuerIndex("EB_AV", "EB_AV", "AUKTIONNR+VARIANTE", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("EB_AVW", "EB_AVW", "AUKTIONNR+VARIANTE+WERT", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("EB_AVWA", "EB_AVWA", "AUKTIONNR+VAR_WERT", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("EB_AVWA", "EB_AVWAA", "AUKTIONNR+IARTNR+GROESSE", "", False, False, False, False, False, False)
            indexdatei_neu += DictioDatei.NeuerIndex("EB_AVWB", "EB_AVWB", "AUKTIONNR+VARIANTE+WERT+BILDNR", "", False, False, False, False, False, False)

            indexdatei_neu += DictioDatei.NeuerIndex("EB_SPROF", "EB_SPROF", "ShopNr+ProfilArt", "", False, False, False, False, False, False)

            indexdatei_neu += DictioDatei.NeuerIndex("EB_TEXTB", "EB_TEXTB", "BENUTZER+TEXTBAUST+DATUM+ANZAHL", "", False, False, False, False, False, False)

            ' Only names exactly 12 characters long with two digits at positions 6–7 are used. For
            ' example, "KUNDEN05.dbf" gives table "KUNDEN05" and the indexes KUMANR05, KUMANA05
            ' and KUMADU05, so every client customer table gets its own three entries.
            For Each tdatei In SafeDir(cgDateiPfad & "KUNDEN*.dbf", FileAttribute.Normal)
                If tdatei.Length = 12 AndAlso IsNumeric(tdatei.Substring(6, 2)) Then
                    indexdatei_neu += DictioDatei.NeuerIndex(tdatei.Substring(0, tdatei.IndexOf(".")),
                                                             "KUMANR" & tdatei.Substring(6, 2),
                                                             "MANDANT+NUMMER", "", False, False, False, False, False, False)
                    indexdatei_neu += DictioDatei.NeuerIndex(tdatei.Substring(0, tdatei.IndexOf(".")),
                                                             "KUMANA" & tdatei.Substring(6, 2),
                                                             "MANDANT+UPPER(NAME2)+UPPER(NAME1)+PLZ", "", False, False, False, False, False, False)
                    indexdatei_neu += DictioDatei.NeuerIndex(tdatei.Substring(0, tdatei.IndexOf(".")),
                                                             "KUMADU" & tdatei.Substring(6, 2),
                                                             "MANDANT+DUP_NAME1+DUP_NAME2+DUP_ORT+DUP_STRASS", "", False, False, False, False, False, False)
                End If
            Next

            ' Rewinds the dictionary so that the scan below sees the entries just added as well as
            ' the older ones.
            DictioDatei.GoTop()

            CodeIndexName = New List(Of String)

            ' Collects "table|index" keys of client-marked indexes whose name, without ".NTX",
            ' ends in "01". These are the templates copied for the other clients; the Contains
            ' check keeps each key only once even if it appears twice.
            Do While DictioDatei.EOF = False
                tdatei = DictioDatei.FeldDateiname
                tIndexName = DictioDatei.FeldIndexname
                If (DictioDatei.FeldIstIndexMandant) AndAlso (DictioDatei.FeldIndexname.Replace(".NTX", "").EndsWith("01")) _
                AndAlso CodeIndexName.Contains(tdatei & "|" & tIndexName) = False Then
                    CodeIndexName.Add(tdatei & "|" & tIndexName)
                End If
                DictioDatei.Skip(1)
            Loop

            ' Client copies are made only when at least one template exists and mandant.dbf is
            ' present; otherwise the dictionary stays as it is.
            If CodeIndexName.Count > 0 AndAlso GibtEsDatei(cgDateiPfad & "mandant.dbf") Then
                slMandanten = New List(Of String)
                ' Oeffne returns a CodeBase data handle; only a positive value is treated as an
                ' open table, so a failed open simply yields an empty client list.
                rcode = Oeffne(CodeBaseHandle, "mandant", cgDateiPfad, True)
                If rcode > 0 Then
                    d4top(rcode)
                    Do While d4eof(rcode) = 0
                        ' Records marked deleted are ignored. Client "01", blank numbers and
                        ' repeated numbers are also left out, because "01" already owns the
                        ' templates.
                        If d4deleted(rcode) = 0 Then
                            tMandant = GetStringFeld(rcode, "nummer")
                            If tMandant.Trim <> String.Empty AndAlso tMandant <> "01" _
                            AndAlso slMandanten.Contains(tMandant) = False Then
                                slMandanten.Add(tMandant)
                            End If
                        End If
                        d4skip(rcode, 1)
                    Loop
                    d4close(rcode)
                End If
                ' Every template is combined with every client. For example, 2 templates and
                ' clients "02" and "03" produce 4 NeuerIndex calls.
                If slMandanten.Count > 0 Then
                    For Each tEintrag In CodeIndexName
                        For Each tMandant In slMandanten
                            tdatei = tEintrag.Substring(0, tEintrag.IndexOf("|"))
                            tIndexName = tEintrag.Substring(tEintrag.IndexOf("|") + 1)

                            ' SucheDateiIndexname moves the dictionary cursor to the template
                            ' entry, and the Feld* properties then read from it. This is why the
                            ' earlier scan had to finish before this loop began.
                            If DictioDatei.SucheDateiIndexname(tdatei, tIndexName) Then
                                tdatei = DictioDatei.FeldDateiname
                                ' Every "01" in the index name is replaced. For example,
                                ' KUMANR01.NTX with client "03" becomes KUMANR03, and the ".NTX"
                                ' suffix is removed first.
                                tIndexName = DictioDatei.FeldIndexname.Replace(".NTX", "").Replace("01", tMandant)
                                tIndexAusdruck = DictioDatei.FeldIndexAusdruck
                                ' Only the quoted literal '01' in the filter is swapped, e.g.
                                ' "MANDANT='01'" becomes "MANDANT='03'"; unquoted 01 in the filter
                                ' is left alone. All other flags are copied unchanged from the
                                ' template.
                                tFilterAusdruck = DictioDatei.FeldFilterAusdruck.Replace("'01'", "'" & tMandant & "'")
                                tUnique = DictioDatei.FeldIstUnique
                                tDescending = DictioDatei.FeldIstDescending
                                tRecycling = DictioDatei.FeldHatRecycling
                                tRECNOoptimierung = DictioDatei.FeldRecnoOptimierung
                                tIstIndexMandant = DictioDatei.FeldIstIndexMandant
                                tUeberGehen = DictioDatei.FeldUerbergehen

                                indexdatei_neu += DictioDatei.NeuerIndex(tdatei, tIndexName, tIndexAusdruck, tFilterAusdruck, _
                                                                         tUnique, tDescending, tRecycling, tRECNOoptimierung, _
                                                                         tIstIndexMandant, tUeberGehen)
                            End If
                        Next
                    Next
                End If
            End If

        End If

        'Indexeinträge für Uraufträge ...
        If bUA Then
            'für UA_B? und UA_U?
            Dim iAnzahlTageBestellt As Integer = 10
            ' The number of days added to the UA_U cutoff comes from HISXChangeMaster.ini when
            ' that file exists; otherwise, or when the key is absent, it stays 10.
            If IO.File.Exists(cgDateiPfad & "USER\HISXChangeMaster.ini") Then
                iAnzahlTageBestellt = CShort(Val(HoleIniWert("HISXChange", "UA_VerkaufsdatenTage", "10", 3, cgDateiPfad & "USER\HISXChangeMaster.ini")))
            End If

            Dim strJahrMonat As String
            Dim datHeute As DateTime
            Dim datGrenze As DateTime
            Dim bIstFalschIndex As Boolean

            ' Only the date part of today is used, so the cutoff comparisons below are whole-day
            ' comparisons.
            datHeute = Date.Now.Date

            'UA_B1211
            For Each tdatei In SafeDir(cgDateiPfad & "UA_B*.dbf", FileAttribute.Normal)
                ' UA_B names must be 12 characters long, as in "UA_B1211.dbf", whose characters
                ' 4–7 "1211" are read as year 2012, month 11.
                If tdatei.Length = 12 Then
                    Try
                        strJahrMonat = tdatei.Substring(4, 4)
                        If IsNumeric(strJahrMonat) AndAlso CInt(strJahrMonat) > 0 Then
                            ' For "1211" the cutoff is 2012-11-01 plus one month, i.e. 2012-12-01.
                            ' bIstFalschIndex is True on any day after that and goes into the last
                            ' NeuerIndex flag, the position FeldUerbergehen reads back.
                            datGrenze = New Date(2000 + CInt(strJahrMonat.Substring(0, 2)), CInt(strJahrMonat.Substring(2, 2)), 1)
                            datGrenze = datGrenze.AddMonths(1)
                            bIstFalschIndex = datHeute > datGrenze.Date
                            indexdatei_neu += DictioDatei.NeuerIndex("UA_B" & strJahrMonat,
                                                             "UA_B" & strJahrMonat,
                                                             "datum+filiale+wargrp+saison+lieferant+farbe+form+material+weite",
                                                             "", False, False, False, False, False, bIstFalschIndex)
                        End If
                    Catch ex As Exception

                    End Try
                End If
            Next

            'UA_U12
            For Each tdatei In SafeDir(cgDateiPfad & "UA_U*.dbf", FileAttribute.Normal)
                ' UA_U names are 10 characters long, such as "UA_U12.dbf", and carry only a
                ' two-digit year.
                If tdatei.Length = 10 Then
                    Try
                        strJahrMonat = tdatei.Substring(4, 2)
                        If IsNumeric(strJahrMonat) AndAlso CInt(strJahrMonat) > 0 Then
                            ' For "12" with the default 10 days, the cutoff is 2012-01-01 plus one
                            ' year plus 10 days, i.e. 2013-01-11.
                            datGrenze = New Date(2000 + CInt(strJahrMonat.Substring(0, 2)), 1, 1)
                            datGrenze = datGrenze.AddYears(1)
                            datGrenze = datGrenze.AddDays(iAnzahlTageBestellt)
                            bIstFalschIndex = datHeute > datGrenze.Date
                            indexdatei_neu += DictioDatei.NeuerIndex("UA_U" & strJahrMonat,
                                                             "UA_U" & strJahrMonat,
                                                             "datum+filiale+wargrp+saison+lieferant+farbe+form+material+weite+persnr",
                                                             "", False, False, False, False, False, bIstFalschIndex)
                        End If
                    Catch ex As Exception

                    End Try
                End If
            Next

            'UA_D1212
            For Each tdatei In SafeDir(cgDateiPfad & "UA_D*.dbf", FileAttribute.Normal)
                ' UA_D files use the same 12-character year-month naming and the same one-month
                ' cutoff as UA_B. Their key expression adds iartnr.
                If tdatei.Length = 12 Then
                    Try
                        strJahrMonat = tdatei.Substring(4, 4)
                        If IsNumeric(strJahrMonat) AndAlso CInt(strJahrMonat) > 0 Then
                            datGrenze = New Date(2000 + CInt(strJahrMonat.Substring(0, 2)), CInt(strJahrMonat.Substring(2, 2)), 1)
                            datGrenze = datGrenze.AddMonths(1)
                            bIstFalschIndex = datHeute > datGrenze.Date
                            indexdatei_neu += DictioDatei.NeuerIndex("UA_D" & strJahrMonat,
                                                             "UA_D" & strJahrMonat,
                                                             "datum+filiale+wargrp+saison+lieferant+farbe+form+material+weite+iartnr",
                                                             "", False, False, False, False, False, bIstFalschIndex)
                        End If
                    Catch ex As Exception

                    End Try
                End If
            Next

        End If

        ' Only the log text depends on bManuell; the check loop below is the same in both cases.
        If bManuell Then
            SchreibeProtokoll("Erzeuge benötigte Indexdateien ...", True)
        Else
            SchreibeProtokoll("Prüfe auf neue oder geänderte Indexdateien ...", True)
        End If

        'Nun die richtig benannten Indexdateien erzeugen ...
        Dim strAktDateiPfad As String
        strAktDateiPfad = cgDateiPfad
        ' The trailing backslash is added only to this local copy, used to find USER\GLOBAL.INI.
        If strAktDateiPfad.EndsWith("\") = False Then strAktDateiPfad &= "\"
        Dim intRecordsize As Integer
        ' The record size read here, 10000 by default, is passed to every IndexErzeugen call
        ' together with the entry's RECNO optimisation flag.
        intRecordsize = HISValInt(HoleIniWert("REINDEX", "RECOPTSIZE", "10000", 8, strAktDateiPfad & "USER\GLOBAL.INI"))
        Dim bForcedIndex As Boolean
        ' Second pass over the whole dictionary. Every entry is tested, including entries added in
        ' earlier runs, not only those registered above.
        DictioDatei.GoTop()
        Do While DictioDatei.EOF = False
            ' Table names are upper-cased and trimmed, so the UA_ prefix test and the listDateien
            ' lookup compare against upper-case names.
            tdatei = DictioDatei.FeldDateiname.ToUpper.Trim.ToUpper
            bForcedIndex = False
            ' An entry is handled when it belongs to a selected group: non-UA_ tables with bHIS,
            ' UA_ tables with bUA, or a listed table with bManuell.
            If (bHIS AndAlso tdatei.ToUpper.StartsWith("UA_") = False) OrElse (bUA AndAlso tdatei.ToUpper.StartsWith("UA_")) _
            OrElse (bManuell AndAlso listDateien.Contains(tdatei)) Then
                ' A missing table is only logged. Skip is called before Continue Do because the
                ' normal Skip at the end of the loop body would otherwise be bypassed.
                If File.Exists(cgDateiPfad & tdatei & ".DBF") = False Then
                    SchreibeProtokoll("Datei " & tdatei & ".DBF ist nicht vorhanden.", True)
                    DictioDatei.Skip(1)
                    Continue Do
                End If
                ' A missing index file (IndexErzeugen writes it as X.ntx), or bForceIt, always leads
                ' to a rebuild. Otherwise the header and the changed-field list decide.
                If File.Exists(cgDateiPfad & DictioDatei.FeldIndexname.Replace(".NTX", ".ntx")) AndAlso (bForceIt = False) Then
                    'Prüfen, ob die Indexfelder geändert sind
                    If Me.slistUpdateFelderHIS.ContainsKey(tdatei) Then
                        For Each s1 As String In Split(DictioDatei.FeldIndexAusdruck, "+")
                            For Each s2 As String In slistUpdateFelderHIS(tdatei)
                                bForcedIndex = s1.ToUpper.Contains(s2.Trim.ToUpper)
                                If bForcedIndex Then Exit For
                            Next
                            If bForcedIndex Then Exit For
                        Next
                    End If
                    If bForcedIndex = False Then
                        Dim ExpFeld(255) As Byte
                        Dim ZwischenFeld(5) As Byte
                        Dim FilFeld(255) As Byte
                        Dim Filter As String
                        Dim Expression As String
                        ' The existing index file is opened read-only with ReadWrite sharing, so
                        ' the check works even while others have it open. The key expression is
                        ' read from offset 22, and the filter text follows after a 5-byte gap.
                        Dim fs As New FileStream(cgDateiPfad & DictioDatei.FeldIndexname.Replace(".NTX", ".ntx"), FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                        fs.Seek(22, SeekOrigin.Begin)
                        fs.Read(ExpFeld, 0, 255)
                        fs.Read(ZwischenFeld, 0, 5)
                        fs.Read(FilFeld, 0, 255)
                        fs.Close()
                        Dim asciE As New ASCIIEncoding
                        Expression = asciE.GetString(ExpFeld)
                        Filter = asciE.GetString(FilFeld)
                        Expression = Expression.ToUpper.Trim
                        Filter = Filter.ToUpper.Trim
                        ' Both texts are cut at their first NUL character, after being upper-cased
                        ' and trimmed, so only the stored text is compared.
                        Expression = Expression.Substring(0, Expression.IndexOf(Chr(0)))
                        Filter = Filter.Substring(0, Filter.IndexOf(Chr(0)))
                        ' With RECNO optimisation the stored key may carry a record-number suffix.
                        ' For example, a stored key "SHOPNR+KATEGORIE+STR(RECNO(),7,0)" counts as
                        ' unchanged for the dictionary key "SHOPNR+KATEGORIE". Any other
                        ' difference forces a rebuild.
                        If Expression <> DictioDatei.FeldIndexAusdruck Then
                            If DictioDatei.FeldRecnoOptimierung Then
                                If Expression <> DictioDatei.FeldIndexAusdruck & "+STR(RECNO(),7,0)" Then
                                    bForcedIndex = True
                                End If
                            Else
                                bForcedIndex = True
                            End If
                        End If
                        'Prüfen, ob der Filter geändert ist
                        bForcedIndex = bForcedIndex OrElse (Filter <> DictioDatei.FeldFilterAusdruck)
                    End If
                Else
                    bForcedIndex = True
                End If
                ' The index file name passed on is the dictionary name without ".NTX" and in upper
                ' case. The rebuild always uses the dictionary's current expression, filter and
                ' RECNO flag.
                If bForcedIndex Then
                    SchreibeProtokoll("   Erzeuge Indexdatei " & DictioDatei.FeldDateiname & " / " & DictioDatei.FeldIndexname, True)
                    ' The CodeBase access mode is set to 1 only around the build and set back to 0
                    ' afterwards, so later opens through CodeBaseHandle use mode 0 again.
                    code4accessMode(CodeBaseHandle, 1)
                    Call IndexErzeugen(cgDateiPfad, DictioDatei.FeldDateiname, DictioDatei.FeldIndexname.Replace(".NTX", "").ToUpper, _
                                       DictioDatei.FeldIndexAusdruck, False, False, True, DictioDatei.FeldRecnoOptimierung, intRecordsize, _
                                       DictioDatei.FeldFilterAusdruck, False)
                    code4accessMode(CodeBaseHandle, 0)
                End If
            End If
            DictioDatei.Skip(1)
        Loop

        ' The dictionary is closed only after both passes, so the new entries and the rebuild
        ' checks share one open dictionary.
        DictioDatei.SchliesseDatei(True)

    End Sub

    ''' <summary>
    ''' Shows the expression member of the given TAG4INFO in a message box.
    ''' </summary>
    Private Sub test(ByRef oTest As TAG4INFO)
        MsgBox(oTest.expression)
    End Sub

    ''' <summary>
    ''' Overload that keeps every field, duplicates included.
    ''' </summary>
    Private Sub LeseFelder(ByVal db As Integer, ByRef fieldinfo() As FIELD4INFO)
        LeseFelder(db, fieldinfo, False)
    End Sub

    ''' <summary>
    ''' Fills fieldinfo in field order from an open CodeBase table handle. With bUnique, a field
    ''' whose name matches one already stored is left out. The check compares the upper-cased stored
    ''' name with the name f4name returns.
    ''' </summary>
    Private Sub LeseFelder(ByVal db As Integer, ByRef fieldinfo() As FIELD4INFO, ByVal bUnique As Boolean)
        ' The array is sized for all fields first and shrunk at the end to the number actually
        ' stored. Field numbers for d4fieldJ start at 1, hence ifield + 1.
        ReDim fieldinfo(d4numFields(db) - 1)
        Dim i As Integer = 0
        For ifield As Integer = 0 To d4numFields(db) - 1
            Dim fnr As Integer = d4fieldJ(db, CShort(ifield + 1))
            Dim bIstAnwesend As Boolean = True
            If bUnique Then
                For ic As Integer = 0 To i - 1
                    If fieldinfo(ic).fName.ToUpper = f4name(fnr) Then
                        bIstAnwesend = False
                        Exit For
                    End If
                Next
            End If
            If bIstAnwesend Then
                fieldinfo(i).fName = f4name(fnr)
                ' f4type gives a character code, which is turned into its one-character type
                ' letter; null information is always set to 0.
                fieldinfo(i).ftype = CStr(Chr(f4type(fnr)))
                fieldinfo(i).flength = f4len(fnr)
                fieldinfo(i).fdecimals = f4decimals(fnr)
                fieldinfo(i).fnulls = 0
                i = i + 1
            End If
        Next

        ' The array is cut only when duplicates were dropped. If no field was stored at all, i - 1
        ' is -1 and the ReDim leaves an empty array.
        If i < fieldinfo.Length Then
            ReDim Preserve fieldinfo(i - 1)
        End If
    End Sub

End Class
