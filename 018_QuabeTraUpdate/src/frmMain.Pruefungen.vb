' Checks and repairs the program's DBF tables from the main form, logs each step, and builds
' DBUPDATE-style definition files. Each check opens a table with Oeffne, walks it with
' d4top/d4skip, usually skips deleted rows, and closes it before returning a count of faulty
' records. The MWST and PREISGRP repairs first run the same routine in check-only mode and, only
' if it finds faults, copy the affected tables into a timestamped folder under BACKUP before
' correcting them in place. The parameterless checkMWST first gathers VAT rates from MANDMWST,
' FIRMEN and FILIALEN and the articles whose VAT code carries a zero rate, then passes these
' lookups to the per-table overload. SchreibeProtokoll echoes each step to the text box and to the
' protocol file.
Imports System.IO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Removes duplicate PERSPROV rows, where a duplicate has the same PERSNUMMER_ARTI_ART key, and
    ''' returns how many were deleted. Record numbers are grouped per key during the scan, and only
    ''' the last one found for each key is kept. For example, a key seen in records 3, 8 and 12
    ''' loses records 3 and 8 and adds 2 to the count. Returns 0 if the table cannot be opened.
    ''' </summary>
    Private Function checkPERSPROV_DoppelteDS() As Integer
        Dim nrPERSPROV As Integer, nrows As Short
        Dim strSchluessel As String
        Dim slistSchluessel As SortedList(Of String, List(Of Integer))
        Dim nCount As Integer

        checkPERSPROV_DoppelteDS = 0

        nCount = 0
        slistSchluessel = New SortedList(Of String, List(Of Integer))
        nrPERSPROV = Oeffne(CodeBaseHandle, "PERSPROV", cgDateiPfad, True)
        If nrPERSPROV > 0 Then
            nrows = d4top(nrPERSPROV)
            Do While nrows = 0
                If d4deleted(nrPERSPROV) = 0 Then

                    strSchluessel = GetStringFeld(nrPERSPROV, "PERSNUMMER") & "_" & GetStringFeld(nrPERSPROV, "ARTI_ART")

                    If Not slistSchluessel.ContainsKey(strSchluessel) Then
                        slistSchluessel.Add(strSchluessel, New List(Of Integer))
                    End If

                    ' Record numbers are appended in scan order, so the last entry in each list is
                    ' the record with the highest position in the table.
                    slistSchluessel(strSchluessel).Add(d4recNo(nrPERSPROV))
                End If

                nrows = d4skip(nrPERSPROV, 1)
            Loop

            For Each keyval As KeyValuePair(Of String, List(Of Integer)) In slistSchluessel
                If keyval.Value.Count > 1 Then
                    ' Stops at Count - 2 so the final record number in each group survives.
                    For n As Integer = 0 To keyval.Value.Count - 2
                        d4go(nrPERSPROV, keyval.Value(n))
                        d4delete(nrPERSPROV)
                        nCount += 1
                    Next
                End If
            Next

            If nCount > 0 Then
                ' The pack runs only after every d4go/d4delete, because the collected record
                ' numbers are positions that packing would shift. A table with no deletions is not
                ' packed.
                d4pack(nrPERSPROV)
            End If

            d4close(nrPERSPROV)
        End If

        checkPERSPROV_DoppelteDS = nCount
    End Function
    ''' <summary>
    ''' Repairs zero VAT values in price and sales tables. It builds the lookups for the per-table
    ''' checkMWST. The PREISGRP, MANPRGR and DISPPREI tables are checked first, and the backup
    ''' folder and corrections follow only if one of them reports a zero. An empty MANDMWST table
    ''' ends the routine at once, before anything else is read.
    ''' </summary>
    Private Sub checkMWST()
        Dim nr As Integer, nrows As Short
        Dim strFiliale As String, strFirma As String, strSatzNr As String
        Dim strSchluessel As String
        Dim nArtNr As Integer, strIArtNr As String
        Dim dMwStProz1 As Double = 0, dMwStProz As Double

        Dim slistMandMwSt As New SortedList(Of String, Double)
        nr = Oeffne(CodeBaseHandle, "MANDMWST", cgDateiPfad, True)
        If nr > 0 Then
            If d4recCount(nr) = 0 Then
                d4close(nr)
                Exit Sub
            End If

            nrows = d4top(nr)
            Do Until nrows <> 0
                If d4deleted(nr) = 0 Then
                    strFirma = GetStringFeld(nr, "MANDANT")
                    strSatzNr = GetStringFeld(nr, "SATZNR")
                    strSchluessel = strFirma & "_" & strSatzNr

                    ' Only the first MANDMWST row for each MANDANT_SATZNR key counts, and rows
                    ' with a blank mandant or record number are ignored.
                    If strFirma.Trim <> String.Empty AndAlso
                       strSatzNr.Trim <> String.Empty AndAlso
                       Not slistMandMwSt.ContainsKey(strSchluessel) Then

                        slistMandMwSt.Add(strSchluessel, GetDoubleFeld(nr, "PROZENT"))
                    End If
                End If

                nrows = d4skip(nr, 1)
            Loop

            d4close(nr)
        End If

        ' The default rate comes from key "01_1". If that key is missing or holds 0, the program
        ' variable ust1proz is used instead.
        If slistMandMwSt.ContainsKey("01_1") Then
            dMwStProz1 = slistMandMwSt("01_1")
        End If
        If dMwStProz1 = 0 Then
            dMwStProz1 = slistVarDbl("ust1proz")
        End If

        ' Collects the ARTI_ART record numbers whose MWST code matches a MANDMWST record number
        ' with a 0 rate under any mandant. For example, MWST 2 and an entry "03_2" = 0 mark the
        ' record. The underscore in the suffix keeps code 1 from matching "01_11".
        Dim listArtMwStNull As New List(Of Integer)
        nr = Oeffne(CodeBaseHandle, "ARTI_ART", cgDateiPfad, True)
        If nr > 0 Then
            nrows = d4top(nr)
            Do Until nrows <> 0
                If d4deleted(nr) = 0 Then
                    nArtNr = GetIntFeld(nr, "MWST")

                    For Each keyval As KeyValuePair(Of String, Double) In slistMandMwSt
                        If keyval.Key.EndsWith("_" & nArtNr) AndAlso keyval.Value = 0 Then
                            If Not listArtMwStNull.Contains(d4recNo(nr)) Then
                                listArtMwStNull.Add(d4recNo(nr))
                            End If

                            Exit For
                        End If
                    Next
                End If

                nrows = d4skip(nr, 1)
            Loop

            d4close(nr)
        End If
        Dim listArtikelMwStNull As New List(Of String)
        ' "000000" is always in this list, so rows with that IARTNR are always skipped by the
        ' per-table check. The exceptions are PREISGRP and MANPRGR.
        listArtikelMwStNull.Add("000000")
        If listArtMwStNull.Count > 0 Then
            nr = Oeffne(CodeBaseHandle, "ARTIKEL", cgDateiPfad, True)
            If nr > 0 Then
                nrows = d4top(nr)
                Do Until nrows <> 0
                    If d4deleted(nr) = 0 Then
                        nArtNr = GetIntFeld(nr, "ART")
                        strIArtNr = GetStringFeld(nr, "IARTNR")
                        ' ARTIKEL.ART is compared with the ARTI_ART record numbers collected
                        ' above. Each matching non-empty IARTNR is added once.
                        If listArtMwStNull.Contains(nArtNr) AndAlso
                           strIArtNr <> String.Empty AndAlso
                           Not listArtikelMwStNull.Contains(strIArtNr) Then

                            listArtikelMwStNull.Add(strIArtNr)
                        End If
                    End If

                    nrows = d4skip(nr, 1)
                Loop

                d4close(nr)
            End If
        End If

        ' Maps each FIRMEN NUMMER to its MANDANT. The first row wins for each number, and blank
        ' numbers or mandants are skipped.
        Dim slistFirmen As New SortedList(Of String, String)
        nr = Oeffne(CodeBaseHandle, "FIRMEN", cgDateiPfad, True)
        If nr > 0 Then
            nrows = d4top(nr)
            Do Until nrows <> 0
                If d4deleted(nr) = 0 Then
                    strFiliale = GetStringFeld(nr, "NUMMER")
                    strFirma = GetStringFeld(nr, "MANDANT")

                    If strFiliale.Trim <> String.Empty AndAlso
                       strFirma.Trim <> String.Empty AndAlso
                       Not slistFirmen.ContainsKey(GetStringFeld(nr, "NUMMER")) Then

                        slistFirmen.Add(strFiliale, strFirma)
                    End If
                End If

                nrows = d4skip(nr, 1)
            Loop

            d4close(nr)
        End If

        Dim slistFilialenMwst As New SortedList(Of String, Double)
        nr = Oeffne(CodeBaseHandle, "FILIALEN", cgDateiPfad, True)
        If nr > 0 Then
            nrows = d4top(nr)
            Do Until nrows <> 0
                If d4deleted(nr) = 0 Then
                    strFiliale = GetStringFeld(nr, "NUMMER")
                    strFirma = GetStringFeld(nr, "FIRMA")

                    If strFiliale.Trim <> String.Empty AndAlso
                       strFirma.Trim <> String.Empty AndAlso
                       Not slistFilialenMwst.ContainsKey(GetStringFeld(nr, "NUMMER")) Then

                        ' Each branch starts with the default rate. It takes the rate stored under
                        ' "<mandant>_1" only when its FIRMA is found in the FIRMEN map and that
                        ' rate is above zero.
                        dMwStProz = dMwStProz1
                        If slistFirmen.ContainsKey(strFirma) Then
                            strFiliale = slistFirmen(strFirma)
                            strSchluessel = strFiliale & "_1"
                            If slistMandMwSt.ContainsKey(strSchluessel) AndAlso
                               slistMandMwSt(strSchluessel) > 0 Then

                                dMwStProz = slistMandMwSt(strSchluessel)
                            End If
                        End If

                        slistFilialenMwst.Add(GetStringFeld(nr, "NUMMER"), dMwStProz)
                    End If
                End If

                nrows = d4skip(nr, 1)
            Loop

            d4close(nr)
        End If

        ' The empty key holds the default rate that the per-table check uses when a row has no
        ' usable branch. Branch numbers that trim to empty are never added, so this key cannot
        ' clash with one of them.
        slistFilialenMwst.Add("", dMwStProz1)

        Dim nAnzahlFehlerPreisgrp As Boolean = False
        Dim nAnzahlFehlerDispoPrei As Boolean = False

        ' Check-only passes. Each returns 1 on the first zero found, or 0 otherwise. DISPPREI is
        ' checked only if PREISGRP and MANPRGR are both clean.
        nAnzahlFehlerPreisgrp = (checkMWST("PREISGRP", True, "", False, "", slistFilialenMwst, listArtikelMwStNull) > 0) OrElse
                                (checkMWST("MANPRGR", True, "", False, "", slistFilialenMwst, listArtikelMwStNull) > 0)
        If Not nAnzahlFehlerPreisgrp Then
            nAnzahlFehlerDispoPrei = (checkMWST("DISPPREI", True, "", False, "", slistFilialenMwst, listArtikelMwStNull) > 0)
        End If

        If nAnzahlFehlerPreisgrp OrElse
           nAnzahlFehlerDispoPrei Then

            Dim strBackupdir2 As String

            strBackupdir2 = cgDateiPfad & "BACKUP"
            If Not Directory.Exists(strBackupdir2) Then
                Directory.CreateDirectory(strBackupdir2)
            End If
            ' Each run gets its own subfolder stamped to the second, so an earlier backup is never
            ' overwritten.
            strBackupdir2 = strBackupdir2 & "\Korrektur_MWST_Null_" & DateTime.Now.ToString("yyyyMMdd_HHmmss") & "\"
            If Not Directory.Exists(strBackupdir2) Then
                Directory.CreateDirectory(strBackupdir2)
            End If

            If nAnzahlFehlerPreisgrp OrElse
                nAnzahlFehlerDispoPrei Then

                ' DISPPREI and DISPPREP are corrected whenever any check failed. The integer-code
                ' tables have MWST 0 replaced by 1.
                checkMWST("DISPPREI", False, strBackupdir2, False, "", slistFilialenMwst, listArtikelMwStNull)
                checkMWST("DISPPREP", False, strBackupdir2, False, "", slistFilialenMwst, listArtikelMwStNull)
            End If

            If nAnzahlFehlerPreisgrp Then

                ' These run only when PREISGRP or MANPRGR had zeros. VERKAUF and RCKNAHME take the
                ' rate of each row's FILIALE, and the VSP tables always take the default rate.
                checkMWST("PREISGRP", False, strBackupdir2, False, "", slistFilialenMwst, listArtikelMwStNull)
                checkMWST("MANPRGR", False, strBackupdir2, False, "", slistFilialenMwst, listArtikelMwStNull)
                checkMWST("VERKAUF", False, strBackupdir2, True, "FILIALE", slistFilialenMwst, listArtikelMwStNull)
                checkMWST("RCKNAHME", False, strBackupdir2, True, "FILIALE", slistFilialenMwst, listArtikelMwStNull)
                checkMWST("VSP_BEST", False, strBackupdir2, True, "", slistFilialenMwst, listArtikelMwStNull)
                checkMWST("VSP_GUTS", False, strBackupdir2, True, "", slistFilialenMwst, listArtikelMwStNull)
                checkMWST("VSP_LIEF", False, strBackupdir2, True, "", slistFilialenMwst, listArtikelMwStNull)
                checkMWST("VSP_RECH", False, strBackupdir2, True, "", slistFilialenMwst, listArtikelMwStNull)
                checkMWST("VSP_STOR", False, strBackupdir2, True, "", slistFilialenMwst, listArtikelMwStNull)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Counts, and unless bNurPruefen is set also fixes, records whose MWST is zero. In check mode
    ''' it stops at the first hit, so the result is 0 or 1. With bProzent, MWST is a percentage and
    ''' is replaced by the branch rate from slistFilialenMwst, falling back to the "" entry. Without
    ''' it, MWST is a code and is set to 1. A non-empty strBackupDir copies the DBF there before any
    ''' change.
    ''' </summary>
    Private Function checkMWST(strDatei As String, bNurPruefen As Boolean, strBackupDir As String, bProzent As Boolean, strFeldFiliale As String, ByRef slistFilialenMwst As SortedList(Of String, Double), ByRef listArtikelMwStNull As List(Of String)) As Integer
        Dim nrPREISGRP As Integer, nrows As Short
        Dim nAnzahlFehler As Integer

        checkMWST = 0
        nAnzahlFehler = 0

        If bNurPruefen Then
            SchreibeProtokoll("Prüfe Feld MWST in " & strDatei & "...", True)
            lblAktion.Text = "Prüfe Feld MWST in " & strDatei
        Else
            If strBackupDir <> String.Empty Then
                SchreibeProtokoll("Sichere Datei " & strDatei & "...", True)
                lblAktion.Text = "Sichere Datei " & strDatei
                DateiKopieren(cgDateiPfad & strDatei & ".DBF", strBackupDir & strDatei & ".DBF", Nothing)
            End If

            SchreibeProtokoll("Korrigiere Feld MWST in " & strDatei & "...", True)
            lblAktion.Text = "Korrigiere Feld MWST in " & strDatei
        End If

        nrPREISGRP = Oeffne(CodeBaseHandle, strDatei, cgDateiPfad, True)
        If nrPREISGRP > 0 Then
            ' The last record number sizes the progress bar and the update step. For example,
            ' 120000 records give CInt(24) * 10 = 240, so the display refreshes every 240th
            ' record. For 2000 records CInt(0.4) is 0, and max raises the step to 1.
            nrows = d4bottom(nrPREISGRP)
            Dim ds As Integer = d4recNo(nrPREISGRP)

            ProgressBar1.Maximum = ds
            Dim nFortschritt As Integer = d4recNo(nrPREISGRP)
            Dim nFortschrittSchritt As Integer = max(1, (CInt(nFortschritt / 5000) * 10))
            lblLetzterSatz.Text = nFortschritt
            lblLetzterSatz.Refresh()

            nrows = d4top(nrPREISGRP)
            Do Until nrows <> 0
                nFortschritt = d4recNo(nrPREISGRP)
                ' Tables under 1000 records refresh the display on every record.
                ' Application.DoEvents keeps the form responsive during long scans.
                If (nFortschritt = 1 Or ds < 1000 Or (nFortschritt Mod nFortschrittSchritt) = 0) Then
                    ProgressBar1.Value = nFortschritt
                    lblSatzNr.Text = nFortschritt
                    lblSatzNr.Refresh()

                    Application.DoEvents()
                End If

                If d4deleted(nrPREISGRP) = 0 Then
                    ' PREISGRP and MANPRGR are checked for every article. Other tables skip rows
                    ' whose IARTNR is in the zero-VAT article list, so their legitimate zero rates
                    ' are not overwritten.
                    If strDatei = "PREISGRP" OrElse
                        strDatei = "MANPRGR" OrElse
                        Not listArtikelMwStNull.Contains(GetStringFeld(nrPREISGRP, "IARTNR")) Then
                        If bProzent Then
                            If GetDoubleFeld(nrPREISGRP, "MWST") = 0 Then
                                nAnzahlFehler += 1
                                If bNurPruefen Then
                                    Exit Do
                                End If

                                ' strFeldFiliale only switches the branch lookup on. The field
                                ' read is always FILIALE. An unknown branch falls back to the
                                ' default rate under "".
                                If strFeldFiliale <> String.Empty AndAlso
                                   slistFilialenMwst.ContainsKey(GetStringFeld(nrPREISGRP, "FILIALE")) Then

                                    SetDoubleFeld(nrPREISGRP, "MWST", slistFilialenMwst(GetStringFeld(nrPREISGRP, "FILIALE")))
                                Else
                                    SetDoubleFeld(nrPREISGRP, "MWST", slistFilialenMwst(""))
                                End If
                            End If
                        Else
                            If GetIntFeld(nrPREISGRP, "MWST") = 0 Then
                                nAnzahlFehler += 1
                                If bNurPruefen Then
                                    Exit Do
                                End If

                                SetIntFeld(nrPREISGRP, "MWST", 1)
                            End If
                        End If
                    End If
                End If

                nrows = d4skip(nrPREISGRP, 1)
            Loop

            d4close(nrPREISGRP)
        End If

        If Not bNurPruefen Then
            If nAnzahlFehler > 0 Then
                SchreibeProtokoll(nAnzahlFehler & " Datensätze korrigiert", True)
            Else
                SchreibeProtokoll("OK", True)
            End If
        End If

        checkMWST = nAnzahlFehler
    End Function

    ''' <summary>
    ''' Runs the PREISGRP range check in check-only mode, and only if a fault is found creates a
    ''' timestamped backup folder and runs the repair. Returns the repair's count of corrected
    ''' IARTNR values, or 0 when no fault was found.
    ''' </summary>
    Private Function checkPREISGRP_1_19() As Integer
        checkPREISGRP_1_19 = 0

        If checkPREISGRP_1_19("PREISGRP", True, "") > 0 Then
            Dim strBackupdir2 As String
            strBackupdir2 = cgDateiPfad & "BACKUP"
            If Not Directory.Exists(strBackupdir2) Then
                Directory.CreateDirectory(strBackupdir2)
            End If
            strBackupdir2 = strBackupdir2 & "\Korrektur_PREIGRP_1_19_" & DateTime.Now.ToString("yyyyMMdd_HHmmss") & "\"
            If Not Directory.Exists(strBackupdir2) Then
                Directory.CreateDirectory(strBackupdir2)
            End If

            checkPREISGRP_1_19 = checkPREISGRP_1_19("PREISGRP", False, strBackupdir2)
        End If
    End Function
    ''' <summary>
    ''' Finds PREISGRP rows with inconsistent size ranges. A row is valid only when GRANF ≤ GRVON ≤
    ''' GRBIS ≤ GREND, group 1 starts with GRVON = GRANF, and higher groups do not start at GRVON 1.
    ''' In repair mode, every row of each affected IARTNR is deleted and replaced by MANPRGR rows of
    ''' mandant "01", or by a single default 1–19 row when MANPRGR has none. The result counts
    ''' distinct IARTNR values, or 0/1 in check mode.
    ''' </summary>
    Private Function checkPREISGRP_1_19(strDatei As String, bNurPruefen As Boolean, strBackupDir As String) As Integer
        Dim nrPREISGRP As Integer, nrows As Short
        Dim nGruppe As Integer, nGruanf As Integer, nGruend As Integer, nGruVon As Integer, nGruBis As Integer
        Dim listArtikelNummernFehler As New List(Of String)

        Dim nAnzahlFehler As Integer
        Dim listNurMANPRGR As New List(Of String)

        checkPREISGRP_1_19 = 0
        nAnzahlFehler = 0

        If bNurPruefen Then
            SchreibeProtokoll("Prüfe auf fehlerhafte Sätze in " & strDatei & "...", True)
            lblAktion.Text = "Prüfe Feld MWST in " & strDatei
        Else
            If strBackupDir <> String.Empty Then
                SchreibeProtokoll("Sichere Datei " & strDatei & "...", True)
                lblAktion.Text = "Sichere Datei " & strDatei
                DateiKopieren(cgDateiPfad & strDatei & ".DBF", strBackupDir & strDatei & ".DBF", Nothing)
            End If

            SchreibeProtokoll("Korrigiere fehlerhafte Sätze in " & strDatei & "...", True)
            lblAktion.Text = "Korrigiere fehlerhafte Sätze in " & strDatei
        End If

        nrPREISGRP = Oeffne(CodeBaseHandle, strDatei, cgDateiPfad, True)
        If nrPREISGRP > 0 Then
            nrows = d4bottom(nrPREISGRP)
            Dim ds As Integer = d4recNo(nrPREISGRP)

            ProgressBar1.Maximum = ds
            Dim nFortschritt As Integer = d4recNo(nrPREISGRP)
            Dim nFortschrittSchritt As Integer = max(1, (CInt(nFortschritt / 5000) * 10))
            lblLetzterSatz.Text = nFortschritt
            lblLetzterSatz.Refresh()

            If Not bNurPruefen Then
                SchreibeProtokoll("  Liste der betroffenen IArtNr wird ermittelt", True)
                lblAktion.Text = "  Liste der betroffenen IArtNr wird ermittelt"
            End If
            nrows = d4top(nrPREISGRP)
            Do Until nrows <> 0
                nFortschritt = d4recNo(nrPREISGRP)
                If (nFortschritt = 1 Or ds < 1000 Or (nFortschritt Mod nFortschrittSchritt) = 0) Then
                    ProgressBar1.Value = nFortschritt
                    lblSatzNr.Text = nFortschritt
                    lblSatzNr.Refresh()

                    Application.DoEvents()
                End If

                If d4deleted(nrPREISGRP) = 0 Then
                    nGruppe = GetIntFeld(nrPREISGRP, "GRUPPE")
                    nGruanf = GetIntFeld(nrPREISGRP, "GRANF")
                    nGruend = GetIntFeld(nrPREISGRP, "GREND")
                    nGruVon = GetIntFeld(nrPREISGRP, "GRVON")
                    nGruBis = GetIntFeld(nrPREISGRP, "GRBIS")

                    ' Example: GRUPPE 2 with GRANF 1, GRVON 1, GRBIS 10 and GREND 19 is flagged,
                    ' because a group above 1 starts at GRVON 1.
                    If (nGruppe = 1 AndAlso Not nGruanf = nGruVon) OrElse
                       (nGruppe > 1 AndAlso nGruVon = 1) OrElse
                       (nGruanf > nGruVon OrElse
                        nGruanf > nGruBis OrElse
                        nGruanf > nGruend OrElse
                        nGruend < nGruVon OrElse
                        nGruend < nGruBis OrElse
                        nGruVon > nGruBis) Then

                        If bNurPruefen Then
                            nAnzahlFehler += 1
                            Exit Do
                        Else
                            ' Each non-empty IARTNR is recorded once in both lists. listNurMANPRGR
                            ' later shrinks to the articles that MANPRGR could not supply.
                            If Not GetStringFeldTrim(nrPREISGRP, "IARTNR") = String.Empty AndAlso
                               Not listArtikelNummernFehler.Contains(GetStringFeld(nrPREISGRP, "IARTNR")) Then

                                nAnzahlFehler += 1
                                listArtikelNummernFehler.Add(GetStringFeld(nrPREISGRP, "IARTNR"))
                                listNurMANPRGR.Add(GetStringFeld(nrPREISGRP, "IARTNR"))
                            End If
                        End If
                    End If
                End If

                nrows = d4skip(nrPREISGRP, 1)
            Loop

            If Not bNurPruefen Then
                Dim nrMANPRGR As Integer
                ' All deleting and copying depends on MANPRGR opening. If it does not open,
                ' PREISGRP is left unchanged even though faults were counted.
                nrMANPRGR = Oeffne(CodeBaseHandle, "MANPRGR", cgDateiPfad, True)
                If nrMANPRGR > 0 Then
                    SchreibeProtokoll("  Preisdaten der betroffenen IArtNr werden aus Datei " & strDatei & " gelöscht", True)
                    lblAktion.Text = "  Preisdaten der betroffenen IArtNr werden aus Datei " & strDatei & " gelöscht"

                    ' All old rows of an affected article are removed before any replacement rows
                    ' are appended, so the new rows are never hit by this delete pass.
                    nrows = d4top(nrPREISGRP)
                    Do Until nrows <> 0
                        nFortschritt = d4recNo(nrPREISGRP)
                        If (nFortschritt = 1 Or ds < 1000 Or (nFortschritt Mod nFortschrittSchritt) = 0) Then
                            ProgressBar1.Value = nFortschritt
                            lblSatzNr.Text = nFortschritt
                            lblSatzNr.Refresh()

                            Application.DoEvents()
                        End If

                        If d4deleted(nrPREISGRP) = 0 AndAlso
                           listArtikelNummernFehler.Contains(GetStringFeld(nrPREISGRP, "IARTNR")) Then

                            SatzLoesch(CodeBaseHandle, nrPREISGRP)
                        End If

                        nrows = d4skip(nrPREISGRP, 1)
                    Loop

                nrows = d4bottom(nrMANPRGR)
                ds = d4recNo(nrMANPRGR)
                ProgressBar1.Maximum = ds
                nFortschritt = d4recNo(nrMANPRGR)
                nFortschrittSchritt = max(1, (CInt(nFortschritt / 5000) * 10))
                lblLetzterSatz.Text = nFortschritt
                lblLetzterSatz.Refresh()

                SchreibeProtokoll("  Preisdaten der betroffenen IArtNr werden aus Datei MANPRGR übernommen", True)
                lblAktion.Text = "  Preisdaten der betroffenen IArtNr werden aus Datei MANPRGR übernommen"

                nrows = d4top(nrMANPRGR)
                Do Until nrows <> 0
                    nFortschritt = d4recNo(nrMANPRGR)
                    If (nFortschritt = 1 Or ds < 1000 Or (nFortschritt Mod nFortschrittSchritt) = 0) Then
                        ProgressBar1.Value = nFortschritt
                        lblSatzNr.Text = nFortschritt
                        lblSatzNr.Refresh()

                        Application.DoEvents()
                    End If

                    ' Only mandant "01" rows of affected articles are copied. Each copy is
                    ' appended as a blank PREISGRP record, filled with CopyFields and then
                    ' finished with AZSetz.
                    If d4deleted(nrMANPRGR) = 0 AndAlso
                       GetStringFeld(nrMANPRGR, "MANDANT") = "01" AndAlso
                       listArtikelNummernFehler.Contains(GetStringFeld(nrMANPRGR, "IARTNR")) Then

                        If listNurMANPRGR.Contains(GetStringFeld(nrMANPRGR, "IARTNR")) Then
                            listNurMANPRGR.Remove(GetStringFeld(nrMANPRGR, "IARTNR"))
                        End If

                        d4appendBlank(nrPREISGRP)
                        CopyFields(nrMANPRGR, nrPREISGRP)
                        AZSetz(CodeBaseHandle, nrPREISGRP)
                    End If

                    nrows = d4skip(nrMANPRGR, 1)
                Loop

                d4close(nrMANPRGR)

                ' Articles missing from MANPRGR get one placeholder row: group "01" covering sizes
                ' 1 to 19 for GRANF/GRVON and GREND/GRBIS. Their numbers are then logged and shown
                ' in a message box.
                If listNurMANPRGR.Count > 0 Then
                    Dim strListNurMANPRGR As String = ""
                    For Each strArtNr As String In listNurMANPRGR
                        strListNurMANPRGR += strArtNr & vbNewLine
                        d4appendBlank(nrPREISGRP)
                        SetStringFeld(nrPREISGRP, "IARTNR", strArtNr)
                        SetStringFeld(nrPREISGRP, "GRUPPE", "01")
                        SetIntFeld(nrPREISGRP, "GRANF", 1)
                        SetIntFeld(nrPREISGRP, "GRVON", 1)
                        SetIntFeld(nrPREISGRP, "GREND", 19)
                        SetIntFeld(nrPREISGRP, "GRBIS", 19)
                        AZSetz(CodeBaseHandle, nrPREISGRP)
                    Next

                    SchreibeProtokoll("   Preisdaten für folgende Artikel konnten nicht korrigiert werden und müssen daher neu im HIS::Win eingetragen werden:" & vbNewLine & strListNurMANPRGR, True)
                    MessageBox.Show("Preisdaten für folgende Artikel konnten nicht korrigiert werden und müssen daher neu im HIS::Win eingetragen werden:" & vbNewLine & strListNurMANPRGR)
                End If
                End If
            End If

            d4close(nrPREISGRP)
        End If

        If Not bNurPruefen Then
            If nAnzahlFehler > 0 Then
                SchreibeProtokoll("Preisdaten zu " & nAnzahlFehler & " IArtNr korrigiert", True)
            Else
                SchreibeProtokoll("OK", True)
            End If
        End If

        checkPREISGRP_1_19 = nAnzahlFehler
    End Function

    ''' <summary>
    ''' Makes each GROESSEN record's NUMMER equal its record number and returns how many were
    ''' changed. For example, record 5 holding NUMMER 4 is set to 5. Deleted records are renumbered
    ''' as well, because no deletion test is made.
    ''' </summary>
    Private Function checkGROESSEN_NUMMER() As Integer
        Dim nrGROESSEN As Integer, nrows As Short
        Dim nAnzahlFehler As Integer

        checkGROESSEN_NUMMER = 0
        nAnzahlFehler = 0
        nrGROESSEN = Oeffne(CodeBaseHandle, "GROESSEN", cgDateiPfad, True)
        If nrGROESSEN > 0 Then
            nrows = d4top(nrGROESSEN)
            Do Until nrows <> 0
                If Not GetIntFeld(nrGROESSEN, "NUMMER") = d4recNo(nrGROESSEN) Then
                    nAnzahlFehler += 1
                    SetIntFeld(nrGROESSEN, "NUMMER", d4recNo(nrGROESSEN))
                    AZSetz(CodeBaseHandle, nrGROESSEN)
                End If

                nrows = d4skip(nrGROESSEN, 1)
            Loop

            d4close(nrGROESSEN)
        End If

        checkGROESSEN_NUMMER = nAnzahlFehler
    End Function
    ''' <summary>
    ''' Adds a time stamp to each line. The text box is written only when bTextBox is set, but the
    ''' protocol file always gets the line.
    ''' </summary>
    Private Sub SchreibeProtokoll(strText As String, Optional bTextBox As Boolean = True)
        If bTextBox Then
            TBProtokoll.AppendText(Now.ToLongTimeString() & " " & strText & vbNewLine)
            TBProtokoll.Refresh()

            Application.DoEvents()
        End If

        ' The file is opened in append mode and closed on every call, so each line is on disk
        ' before the next step runs.
        Dim stsw As StreamWriter = New StreamWriter(m_strProtokolldatei, True)
        stsw.WriteLine(Now.ToLongTimeString & " " & strText)
        stsw.Close()
    End Sub

    ''' <summary>
    ''' Counts nTimerZaehler down once per tick and shows the remaining value on BStart. The form
    ''' closes when the counter reaches zero or below.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        nTimerZaehler -= 1
        If nTimerZaehler <= 0 Then
            Me.Close()
        Else
            BStart.Text = "Ende " + nTimerZaehler.ToString()
        End If
    End Sub
    ''' <summary>
    ''' Replaces the named DBF and its NTX index with an empty table that has DBUPDATE's field
    ''' layout. Nothing is created if DBUPDATE cannot be opened, but the old files are deleted
    ''' either way.
    ''' </summary>
    Private Sub erzeugeLeereDBUPDATE(strDateiDBUPDATE As String)
        Dim nrDBUPDATE As Integer
        Dim strFelder() As FIELD4INFO = Nothing

        LoescheDatei(cgDateiPfad & strDateiDBUPDATE & ".DBF", Nothing)
        LoescheDatei(cgDateiPfad & strDateiDBUPDATE & ".NTX", Nothing)

        nrDBUPDATE = Oeffne(CodeBaseHandle, "DBUPDATE", cgDateiPfad, True)
        If nrDBUPDATE > 0 Then
            '  Felder auflisten, nur Feldname und Feldtyp benötigt
            LeseFelder(nrDBUPDATE, strFelder)
            d4close(nrDBUPDATE)

            '   neue leere DBUPDATE erzeugen
            '   strFelder = Felddefinition
            ErzeugeDatei(strDateiDBUPDATE, strFelder, cgDateiPfad)
        End If
    End Sub
    ''' <summary>
    ''' Registers field definitions in the named update file through CHISDBUpdate. It first adds
    ''' five fixed branch and size fields, then for each listed base field adds numbered variants 1
    ''' to 99 that copy the type and size of the table's existing "&lt;base&gt;1" field. Entry IDs
    ''' are consecutive numbers zero-padded to the width of FeldID.
    ''' </summary>
    Private Sub Felder_HISInvAuf_BITS(strDateiDBUPDATE As String)
        Dim strDatei As String
        Dim nr As Integer
        Dim strFelder() As FIELD4INFO = Nothing
        Dim bFeld1 As Boolean = True
        Dim bFeld2 As Boolean = False
        Dim bFeld3 As Boolean = False
        Dim nFeldFeldnummer As Integer = 0
        Dim strFeldnummerFormat As String = "{0:D04}"
        ' The sorted dictionary makes the tables run alphabetically: artdat, groessen, groesueb,
        ' groezeig. Entry numbers therefore follow that order.
        Dim dictDateiFelder As New SortedDictionary(Of String, List(Of String))
        Dim taldevik As CHISDBUpdate
        Dim strFeldtyp As String, nFeldLaenge As Short, nFeldNachkommastellen As Short

        strDatei = "artdat"
        dictDateiFelder.Add(strDatei, New List(Of String))
        dictDateiFelder(strDatei).Add("bgr")
        dictDateiFelder(strDatei).Add("egr")
        dictDateiFelder(strDatei).Add("vgr")
        dictDateiFelder(strDatei).Add("abgr")

        strDatei = "groessen"
        dictDateiFelder.Add(strDatei, New List(Of String))
        dictDateiFelder(strDatei).Add("gr")
        dictDateiFelder(strDatei).Add("gg")
        dictDateiFelder(strDatei).Add("ggd")
        dictDateiFelder(strDatei).Add("ggu")
        dictDateiFelder(strDatei).Add("gga")
        dictDateiFelder(strDatei).Add("ggr")

        strDatei = "groesueb"
        dictDateiFelder.Add(strDatei, New List(Of String))
        dictDateiFelder(strDatei).Add("gr")

        strDatei = "groezeig"
        dictDateiFelder.Add(strDatei, New List(Of String))
        dictDateiFelder(strDatei).Add("gr")

        '   neue leere DBUPDATE erzeugen
        taldevik = New CHISDBUpdate(strDateiDBUPDATE)
        taldevik.OeffneDatei(False, cgDateiPfad, True, "", False)

        ' The pad width follows FeldID's length. For example, a length of 4 gives "{0:D04}", so
        ' entry 1 becomes "0001".
        strFeldnummerFormat = "{0:D0" & taldevik.FeldID.Length & "}"
        nFeldFeldnummer += 1
        taldevik.NeuesFeld("FILIALEN", "NUMMER", "C", 4, 0, bFeld1, bFeld2, bFeld3, False, "", "", "", String.Format(strFeldnummerFormat, nFeldFeldnummer))
        nFeldFeldnummer += 1
        taldevik.NeuesFeld("ARTDAT", "FILIALE", "C", 4, 0, bFeld1, bFeld2, bFeld3, False, "", "", "", String.Format(strFeldnummerFormat, nFeldFeldnummer))
        nFeldFeldnummer += 1
        taldevik.NeuesFeld("FIL_PREI", "FILIALE", "C", 4, 0, bFeld1, bFeld2, bFeld3, False, "", "", "", String.Format(strFeldnummerFormat, nFeldFeldnummer))
        nFeldFeldnummer += 1
        taldevik.NeuesFeld("PPCINV", "FILIALE", "C", 4, 0, bFeld1, bFeld2, bFeld3, False, "", "", "", String.Format(strFeldnummerFormat, nFeldFeldnummer))
        nFeldFeldnummer += 1
        taldevik.NeuesFeld("PPCINV", "GROESS_BEZ", "C", 7, 0, bFeld1, bFeld2, bFeld3, False, "", "", "", String.Format(strFeldnummerFormat, nFeldFeldnummer))

        For Each keyval As KeyValuePair(Of String, List(Of String)) In dictDateiFelder
            strDatei = keyval.Key
            nr = Oeffne(CodeBaseHandle, strDatei, cgDateiPfad, True)
            If nr > 0 Then
                '  Felder auflisten, nur Feldname und Feldtyp benötigt
                LeseFelder(nr, strFelder)
                d4close(nr)

                For Each strFeld As String In keyval.Value
                    For Each fi As FIELD4INFO In strFelder
                        ' The template is the table's field named base + "1", compared without
                        ' regard to case. A base field with no such template adds no entries.
                        If fi.fName.ToUpper = strFeld.ToUpper & "1" Then
                            strFeldtyp = fi.ftype
                            ' groessen.gr is always registered as length 7 with no decimals,
                            ' whatever its template field defines.
                            If strDatei = "groessen" AndAlso
                               strFeld = "gr" Then

                                nFeldLaenge = 7
                                nFeldNachkommastellen = 0
                            Else
                                nFeldLaenge = fi.flength
                                nFeldNachkommastellen = fi.fdecimals
                            End If

                            ' For example, if ARTDAT has BGR1, then bgr1 to bgr99 take entry
                            ' numbers 6 to 104, right after the five fixed fields.
                            For n As Integer = 1 To 99
                                nFeldFeldnummer += 1
                                taldevik.NeuesFeld(strDatei, strFeld & n, strFeldtyp, nFeldLaenge, nFeldNachkommastellen, bFeld1, bFeld2, bFeld3, False, "", "", "", String.Format(strFeldnummerFormat, nFeldFeldnummer))
                            Next
                            Exit For
                        End If
                    Next
                Next
            End If
        Next

        taldevik.SchliesseDatei(True)
    End Sub
End Class
