' Updates the field structure of the DBF tables in cgDateiPfad and of same-named tables under
' cgPfadKomplettUebertragung and cgPfadAenderungsUebertragung, driven by two control tables read
' through CHISDBUpdate and CHISDBUpdateFeldlaenge. NeueFelderAusDatenbank walks the DBUPDATE rows
' and adds or changes the listed fields. pruefeFeldlaengen walks the DBUPFLEN rows and resizes
' fields to match a reference field in another table. Both methods read each table's field list
' with Oeffne and LeseFelder, close the table at once, edit the in-memory FIELD4INFO arrays
' through NeuesFeld and then rewrite changed tables with AendereDatei. Both add every changed
' main-table field to the class-level slistUpdateFelderHIS, keyed by upper-case file name. Both
' expect the control rows of one file to be adjacent.
Option Strict Off
Option Explicit On

Imports System.IO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Deklarationen"
#End Region

#Region "Funktionen"
    ''' <summary>
    ''' Applies each DBUPDATE row to the tables of its file, but only for files selected by bHIS and
    ''' bUA. Changes are collected in memory per table while the rows of one file are read. The
    ''' tables are rewritten only after that file's last row, so each table is rewritten at most
    ''' once per group of rows. strDateiDBUPDATE names the control table, which is opened from
    ''' cgDateiPfad.
    ''' </summary>
    Private Sub NeueFelderAusDatenbank(ByVal bHIS As Boolean, ByVal bUA As Boolean, Optional ByVal strDateiDBUPDATE As String = "DBUPDATE")
        ' Counts what NeuesFeld returns for the change-transfer table of the current file; a value
        ' above zero triggers its rewrite.
        Dim lngAnzAenderungAenderung As Integer
        ' Counts what NeuesFeld returns for the complete-transfer table of the current file; a
        ' value above zero triggers its rewrite.
        Dim lngAnzAenderungNeu As Integer
        ' Holds only the latest NeuesFeld result for one main table. The running total is kept in
        ' DB4Update.m_iGeaendert.
        Dim lngAnzGeaendert As Integer
        Dim frmAenderungsUebertragung() As CodeBase.FIELD4INFO
        Dim frmKompletteüberTragung() As CodeBase.FIELD4INFO
        Dim db4UpdateDateien As List(Of DB4Update)
        Dim strDateiname As String
        Dim breAenderungsUebertragungExists As Boolean
        Dim breKompletteUebertragungExists As Boolean
        ' Maps an upper-case file name to the field names whose DBUPDATE rows are skipped for that
        ' file.
        Dim slistFelderDorraTor As SortedList(Of String, List(Of String)) = Nothing

        '--> 07.07.2020 DorraTor
        If m_bDorraTor Then
            ' Built only when m_bDorraTor is set; otherwise the list stays Nothing.
            slistFelderDorraTor = New SortedList(Of String, List(Of String))

            ' Each KUNDEN row naming one of these fields is passed over. The field is not added or
            ' changed in KUNDEN, in its numbered copies or in the transfer tables.
            slistFelderDorraTor.Add("KUNDEN", New List(Of String))
            slistFelderDorraTor.Item("KUNDEN").Add("BEMERK1")
            slistFelderDorraTor.Item("KUNDEN").Add("BEMERK2")
            slistFelderDorraTor.Item("KUNDEN").Add("BEMERK3")
            slistFelderDorraTor.Item("KUNDEN").Add("BEMERK4")
            slistFelderDorraTor.Item("KUNDEN").Add("BEMERK5")
            slistFelderDorraTor.Item("KUNDEN").Add("ANREDESIE")
            slistFelderDorraTor.Item("KUNDEN").Add("ANREDEDU")
            slistFelderDorraTor.Item("KUNDEN").Add("ANREDEIHR")
            slistFelderDorraTor.Item("KUNDEN").Add("ANREDESIEL")
            slistFelderDorraTor.Item("KUNDEN").Add("ANREDEDUL")
            slistFelderDorraTor.Item("KUNDEN").Add("ANREDEIHRL")
            slistFelderDorraTor.Item("KUNDEN").Add("KRED_INST")
            slistFelderDorraTor.Item("KUNDEN").Add("KONTOINH")
            slistFelderDorraTor.Item("KUNDEN").Add("GROESSE")
            slistFelderDorraTor.Item("KUNDEN").Add("WEITE")
            slistFelderDorraTor.Item("KUNDEN").Add("ABSATZ")
            slistFelderDorraTor.Item("KUNDEN").Add("TELEFAX")
            slistFelderDorraTor.Item("KUNDEN").Add("TELEFAXL")
            slistFelderDorraTor.Item("KUNDEN").Add("LEITCODE")
            slistFelderDorraTor.Item("KUNDEN").Add("KONTO")
            slistFelderDorraTor.Item("KUNDEN").Add("RABATT")
            slistFelderDorraTor.Item("KUNDEN").Add("ABR_SUMME")
            slistFelderDorraTor.Item("KUNDEN").Add("ANREDE")
            slistFelderDorraTor.Item("KUNDEN").Add("ANREDEL")
            slistFelderDorraTor.Item("KUNDEN").Add("TITEL")
            slistFelderDorraTor.Item("KUNDEN").Add("TITELL")
        End If
        '<-- 07.07.2020

        'DBUPDATE.DBF öffnen
        Dim dbUpdate As New CHISDBUpdate(strDateiDBUPDATE)
        ' The control table is opened from the same data directory as the tables it describes.
        dbUpdate.OeffneDatei(False, cgDateiPfad, True, "", False)
        ' The inner loop below treats all rows with the same file name as one group, so those rows
        ' must come one after another when read from the top.
        dbUpdate.Reindex(True)

        'Alle Datensätze durchlaufen
        dbUpdate.GoTop()
        ' No Skip is needed at this level. The inner loop always consumes at least the current
        ' row, because that row's file name equals strDateiname, so each pass moves forward.
        While dbUpdate.EOF = False
            ' Trimmed and upper-cased so that it compares equal to the value re-read in the inner
            ' loop condition.
            strDateiname = dbUpdate.FeldDateiname.Trim.ToUpper
            'Anzeige der Datei
            Me.lblDatenbank.Text = strDateiname
            'Zähler und Übertragungsdateien zurücksetzen
            lngAnzGeaendert = 0
            lngAnzAenderungAenderung = 0
            lngAnzAenderungNeu = 0
            breKompletteUebertragungExists = False
            breAenderungsUebertragungExists = False
            ' Cleared so that the field arrays of the previous file are not reused. That would
            ' happen if this file has no transfer table or if LeseFelder is not reached.
            frmAenderungsUebertragung = Nothing
            frmKompletteüberTragung = Nothing

            ' This Do runs once and serves as a block that Exit Do can leave early. When the file
            ' is filtered out, db4UpdateDateien stays empty, and the rows of that file are still
            ' skipped below without changing anything.
            Do
                db4UpdateDateien = New List(Of DB4Update)
                'Datei nur bearbeiten, wenn sie zur gewählten Datenbank (HIS/UA) gehört
                If (bHIS = False OrElse strDateiname.ToUpper.StartsWith("UA_")) AndAlso
                   (bUA = False OrElse strDateiname.ToUpper.StartsWith("UA_") = False) Then
                    ' Outcome of the filter: bHIS alone keeps files without the UA_ prefix, bUA
                    ' alone keeps UA_ files, both flags keep every file and neither keeps none.
                    ' Example: with only bHIS, UA_BEST gives True AndAlso True and is skipped,
                    ' while KUNDEN gives False and is processed.
                    Exit Do
                End If

                'Datei in Update-Tabelle aufnehmen
                db4UpdateDateien.Add(New DB4Update(strDateiname))

                ' Some files also exist as numbered copies, and these receive the same field
                ' changes. The base file is never matched twice: UA_BEST.DBF has 11 characters,
                ' and UA_UMS.DBF is 10 long but "MS" is not numeric.
                Select Case strDateiname.ToUpper
                    Case "UA_BEST"
                        ' Example: UA_B0001.DBF has 12 characters, Substring(4, 4) is "0001", and
                        ' the table name becomes UA_B0001.
                        For Each strUADatei As String In SafeDir(cgDateiPfad & "UA_B*.dbf", FileAttribute.Normal)
                            'Datei muss 12 Zeichen lang sein und die Zeichen ab 5bis 8 müssen numerisch sein!
                            If strUADatei.Length = 12 AndAlso IsNumeric(strUADatei.Substring(4, 4)) Then
                                db4UpdateDateien.Add(New DB4Update(strUADatei.Substring(0, strUADatei.IndexOf("."))))
                            End If
                        Next
                    Case "UA_UMS"
                        ' Example: UA_U07.DBF has 10 characters, Substring(4, 2) is "07", and the
                        ' table name becomes UA_U07.
                        For Each strUADatei As String In SafeDir(cgDateiPfad & "UA_U*.dbf", FileAttribute.Normal)
                            'Datei muss 10 Zeichen lang sein und die Zeichen 5 und 6 müssen numerisch sein!
                            If strUADatei.Length = 10 AndAlso IsNumeric(strUADatei.Substring(4, 2)) Then
                                db4UpdateDateien.Add(New DB4Update(strUADatei.Substring(0, strUADatei.IndexOf("."))))
                            End If
                        Next
                    Case "UA_DISP"
                        For Each strUADatei As String In SafeDir(cgDateiPfad & "UA_D*.dbf", FileAttribute.Normal)
                            'Datei muss 12 Zeichen lang sein und die Zeichen ab 5bis 8 müssen numerisch sein!
                            If strUADatei.Length = 12 AndAlso IsNumeric(strUADatei.Substring(4, 4)) Then
                                db4UpdateDateien.Add(New DB4Update(strUADatei.Substring(0, strUADatei.IndexOf("."))))
                            End If
                        Next
                    Case "KUNDEN"
                        'First Kunden*.dbf
                        For Each strKUNDENDatei As String In SafeDir(cgDateiPfad & "KUNDEN*.dbf", FileAttribute.Normal)
                            'Datei muss 12 Zeichen lang sein und die Zeichen 7 und 8 müssen numerisch sein!
                            If strKUNDENDatei.Length = 12 AndAlso IsNumeric(strKUNDENDatei.Substring(6, 2)) Then
                                ' Example: KUNDEN03.DBF passes the check with "03", and KUNDEN03
                                ' is added.
                                db4UpdateDateien.Add(New DB4Update(strKUNDENDatei.Substring(0, strKUNDENDatei.IndexOf("."))))
                                '--> 07.07.2020 DorraTor
                                If m_bDorraTor Then
                                    ' The numbered copy is mapped to the very same list object as
                                    ' KUNDEN, so it gets the same skipped fields. SortedList.Add
                                    ' throws if that copy's name is already a key.
                                    slistFelderDorraTor.Add(strKUNDENDatei.Substring(0, strKUNDENDatei.IndexOf(".")), slistFelderDorraTor.Item("KUNDEN"))
                                End If
                                '<-- 07.07.2020
                            End If
                        Next
                End Select

                Dim lFeld As Integer
                For Each db4Datei As DB4Update In db4UpdateDateien
                    'Datei öffnen
                    lFeld = Oeffne(CodeBaseHandle, db4Datei.m_strDateiname, cgDateiPfad, True)
                    If lFeld > 0 Then
                        ' Fills m_fieldinfo with the table's current field definitions. If the
                        ' open fails, m_fieldinfo stays Nothing and the table is passed over for
                        ' every row.
                        Call LeseFelder(lFeld, db4Datei.m_fieldinfo)
                        CodeBase.d4close(lFeld)
                    Else
                        Call SchreibeProtokoll("Datei " & cgDateiPfad & strDateiname & " konnte nicht geöffnet werden!", True)
                    End If
                Next

                'Komplette-Übertragungs-DB öffnen
                If File.Exists(cgPfadKomplettUebertragung & strDateiname & ".DBF") Then
                    ' The flag records that the file exists even if opening it fails. The field
                    ' array must also be non-Nothing before any row is applied to it.
                    breKompletteUebertragungExists = True
                    lFeld = Oeffne(CodeBaseHandle, strDateiname, cgPfadKomplettUebertragung, True)
                    If lFeld > 0 Then
                        Call LeseFelder(lFeld, frmKompletteüberTragung)
                        CodeBase.d4close(lFeld)
                    Else
                        Call SchreibeProtokoll("Datei " & cgPfadKomplettUebertragung & strDateiname & " konnte nicht geöffnet werden!", True)
                    End If
                End If
                'Änderungs-Übertragungs-DB öffnen
                If File.Exists(cgPfadAenderungsUebertragung & strDateiname & ".DBF") Then
                    breAenderungsUebertragungExists = True
                    lFeld = Oeffne(CodeBaseHandle, strDateiname, cgPfadAenderungsUebertragung, True)
                    If lFeld > 0 Then
                        ' Same as the complete-transfer table, but read from the change-transfer
                        ' path.
                        Call LeseFelder(lFeld, frmAenderungsUebertragung)           '20150506
                        CodeBase.d4close(lFeld)
                    Else
                        Call SchreibeProtokoll("Datei " & cgPfadAenderungsUebertragung & strDateiname & " konnte nicht geöffnet werden!", True)
                    End If
                End If
                ' Leaves the single-pass block after every table of the file has been read.
                Exit Do
            Loop

            'Felder der Datei übertragen
            While strDateiname = dbUpdate.FeldDateiname.Trim.ToUpper

                '--> 07.07.2020 DorraTor
                If m_bDorraTor AndAlso
                   slistFelderDorraTor.ContainsKey(strDateiname) AndAlso slistFelderDorraTor.Item(strDateiname).Contains(dbUpdate.FeldFeldname.Trim.ToUpper) Then
                    ' Advancing before Continue While is required; without it the same row would
                    ' be tested again and the loop would never end.
                    dbUpdate.Skip(1)
                    Continue While
                End If
                '<-- 07.07.2020

                'Für jede HIS-Datei das Feld übertragen
                For Each db4Datei As DB4Update In db4UpdateDateien
                    ' Tables whose field list could not be read are not touched.
                    If db4Datei.m_fieldinfo IsNot Nothing Then
                        'Gehört das Feld in die Hauptdatenbank
                        If dbUpdate.FeldFeldInHauptDB Then
                            'In Hauptdatenbank übertragen
                            lngAnzGeaendert = NeuesFeld(db4Datei.m_fieldinfo, db4Datei.m_strDateiname, dbUpdate.FeldFeldname, dbUpdate.FeldFeldTyp, CShort(dbUpdate.FeldFeldLaenge), CShort(dbUpdate.FeldFeldDecimalLaenge), dbUpdate.FeldVerkuerzen, dbUpdate.FeldInfo)
                            If lngAnzGeaendert > 0 Then
                                db4Datei.m_iGeaendert += lngAnzGeaendert
                                'Eventuelle Funktion übertragen
                                If lngAnzGeaendert = 1 AndAlso dbUpdate.FeldFunktionNeu.Trim <> String.Empty Then
                                    If db4Datei.m_slistFunktionenNeu Is Nothing Then
                                        db4Datei.m_slistFunktionenNeu = New SortedList(Of String, FeldFunktion)
                                    End If
                                    db4Datei.m_slistFunktionenNeu.Add(dbUpdate.FeldID.Trim, New FeldFunktion(dbUpdate.FeldFeldname.Trim, dbUpdate.FeldFunktionNeu.Trim))
                                ElseIf lngAnzGeaendert = 2 AndAlso dbUpdate.FeldFunktionAenderung.Trim <> String.Empty Then
                                    If db4Datei.m_slistFunktionenAenderung Is Nothing Then
                                        db4Datei.m_slistFunktionenAenderung = New SortedList(Of String, FeldFunktion)
                                    End If
                                    db4Datei.m_slistFunktionenAenderung.Add(dbUpdate.FeldID.Trim, New FeldFunktion(dbUpdate.FeldFeldname.Trim, dbUpdate.FeldFunktionAenderung.Trim))
                                End If
                                ' Outside this method, slistUpdateFelderHIS collects the changed
                                ' field names of each table for the whole run, without duplicates.
                                If slistUpdateFelderHIS.ContainsKey(db4Datei.m_strDateiname.ToUpper) = False Then
                                    slistUpdateFelderHIS.Add(db4Datei.m_strDateiname.ToUpper, New List(Of String))
                                End If

                                '20161010 geänderte Felder je Datei merken
                                If slistUpdateFelderHIS.Item(db4Datei.m_strDateiname.ToUpper).Contains(dbUpdate.FeldFeldname) = False Then
                                    slistUpdateFelderHIS.Item(db4Datei.m_strDateiname.ToUpper).Add(dbUpdate.FeldFeldname)
                                End If

                            End If
                        End If
                    End If
                Next

                ' The complete-transfer table gets the row only if the row is flagged for it. It
                ' is always the single same-named table, never the numbered copies.
                If (frmKompletteüberTragung IsNot Nothing AndAlso dbUpdate.FeldFeldInKomplettDB) And
                    breKompletteUebertragungExists Then
                    'In Komplett-Datei übertragen
                    lngAnzAenderungNeu += NeuesFeld(frmKompletteüberTragung, dbUpdate.FeldDateiname, dbUpdate.FeldFeldname, dbUpdate.FeldFeldTyp, CShort(dbUpdate.FeldFeldLaenge), CShort(dbUpdate.FeldFeldDecimalLaenge), dbUpdate.FeldVerkuerzen, dbUpdate.FeldInfo)
                End If
                ' The same rule applies to the change-transfer table.
                If (frmAenderungsUebertragung IsNot Nothing AndAlso dbUpdate.FeldFeldInAenderungsDB) And
                    breAenderungsUebertragungExists Then
                    'In Änderungs-Datei übertragen
                    lngAnzAenderungAenderung += NeuesFeld(frmAenderungsUebertragung, dbUpdate.FeldDateiname, dbUpdate.FeldFeldname, dbUpdate.FeldFeldTyp, CShort(dbUpdate.FeldFeldLaenge), CShort(dbUpdate.FeldFeldDecimalLaenge), dbUpdate.FeldVerkuerzen, dbUpdate.FeldInfo)
                End If

                ' Moves to the next row. When its file name differs, the loop ends and the tables
                ' collected for this file are saved.
                dbUpdate.Skip(1)
            End While
            'Datenbanken speichern
            For Each db4Datei As DB4Update In db4UpdateDateien
                ' Only tables that really changed are rewritten, together with any functions
                ' collected for them.
                If db4Datei.m_iGeaendert > 0 Then
                    Me.lblDatenbank.Text = db4Datei.m_strDateiname
                    AendereDatei(db4Datei.m_fieldinfo, db4Datei.m_strDateiname, cgDateiPfad, db4Datei.m_slistFunktionenNeu, db4Datei.m_slistFunktionenAenderung)
                End If
            Next

            ' The transfer tables are rewritten without functions; only their field definitions
            ' change.
            If lngAnzAenderungNeu > 0 Then
                Me.lblDatenbank.Text = strDateiname
                AendereDatei(frmKompletteüberTragung, strDateiname, cgPfadKomplettUebertragung, Nothing, Nothing)
            End If
            If lngAnzAenderungAenderung > 0 Then
                Me.lblDatenbank.Text = strDateiname
                AendereDatei(frmAenderungsUebertragung, strDateiname, cgPfadAenderungsUebertragung, Nothing, Nothing)
            End If
        End While
        ' Closed after the last row, once every file group has been processed.
        dbUpdate.SchliesseDatei(True)
    End Sub


    ''' <summary>
    ''' Adjusts field lengths and decimals to those of reference fields as listed in DBUPFLEN. It
    ''' returns the total number of changed field entries over all files, including transfer tables.
    ''' With bFelderAendern False nothing is written, so the return value only reports how many
    ''' changes would be made.
    ''' </summary>
    Private Function pruefeFeldlaengen(ByVal bFelderAendern As Boolean, ByVal bHIS As Boolean, ByVal bUA As Boolean,
                                       Optional ByVal strDateiDBUPFLEN As String = "DBUPFLEN") As Integer
        Dim frmAenderungsUebertragung() As CodeBase.FIELD4INFO
        Dim frmKompletteüberTragung() As CodeBase.FIELD4INFO
        Dim frmRefArray() As CodeBase.FIELD4INFO
        Dim db4UpdateDateien As List(Of DB4Update)
        ' Caches reference field definitions by upper-case file name and then field name, so that
        ' each reference table is read only until its field is found.
        Dim slistDBFeld As New SortedList(Of String, SortedList(Of String, DBFeld))
        Dim strDateiname As String
        Dim strFeldname As String
        Dim strDateiname_Referenz As String
        Dim strFeldname_Referenz As String
        Dim lFeld As Integer
        ' Read from each DBUPFLEN row and passed unchanged to getLaengeNeu.
        Dim intModLaenge As Integer               'Können die Felder verändert werden
        Dim frohDBFeld As DBFeld
        Dim bAenderFeldDez As Boolean
        Dim lngAnzGeaendertAenderung As Integer
        Dim lngAnzGeaendertKomplett As Integer
        Dim breKompletteUebertragungExists As Boolean
        Dim breAenderungsUebertragungExists As Boolean
        Dim iAnzGeaendert As Integer
        Dim iLaengeNeu As Integer
        Dim iDecLenNeu As Integer
        ' Counter for generated function keys when a row has no FeldID. It restarts at 1 for every
        ' file.
        Dim intFunktionsNr As Integer
        Dim strFunktionsID As String
        ' Field names one row applies to: a single name, or forty names expanded from a trailing
        ' "*".
        Dim liNeuesFeld As List(Of String)

        'DBUPFLEN.DBF öffnen
        Dim dbUPFLEN As New CHISDBUpdateFeldlaenge(strDateiDBUPFLEN)
        ' Never reset between files, so it is the total for the whole call, which the method
        ' returns.
        Dim iAnzFeldProDatei As Integer = 0
        dbUPFLEN.OeffneDatei(False, cgDateiPfad, True, "", False)
        Try
        ' The control table is reindexed only on the first call that sees the flag set. The flag
        ' is then cleared, so later calls reuse the index.
        If m_bDBUpdateFeldlaenge_Reindex Then
            dbUPFLEN.Reindex(True)
            m_bDBUpdateFeldlaenge_Reindex = False
        End If

        'Prüfen, ob weitere Datei mit allen Feldern zu vergleichen sind
        Dim slistZusaetzlicheDateien As New SortedList(Of String, String)
        dbUPFLEN.GoTop()
        While dbUPFLEN.EOF = False
            ' First pass: collects file pairs marked "<ALL>" in both field columns, but only when
            ' both tables exist. A file may have only one such row, because SortedList.Add throws
            ' on a second key.
            If dbUPFLEN.FeldFeldname.Trim = "<ALL>" AndAlso dbUPFLEN.FeldRefFeldname.Trim = "<ALL>" AndAlso
               File.Exists(cgDateiPfad & dbUPFLEN.FeldDateiname.Trim & ".DBF") AndAlso
               File.Exists(cgDateiPfad & dbUPFLEN.FeldRefDateiname.Trim & ".DBF") Then
                slistZusaetzlicheDateien.Add(dbUPFLEN.FeldDateiname.Trim, dbUPFLEN.FeldRefDateiname.Trim)
            End If
            dbUPFLEN.Skip(1)
        End While

        If slistZusaetzlicheDateien.Count > 0 Then
            For Each zusdateien As KeyValuePair(Of String, String) In slistZusaetzlicheDateien
                Dim frmArray() As CodeBase.FIELD4INFO = Nothing
                ' Both tables of the pair are read. If either cannot be opened, its array stays
                ' Nothing and the pair is skipped.
                lFeld = Oeffne(CodeBaseHandle, zusdateien.Key, cgDateiPfad, True)
                If lFeld > 0 Then
                    Call LeseFelder(lFeld, frmArray)
                    CodeBase.d4close(lFeld)
                End If
                frmRefArray = Nothing
                lFeld = Oeffne(CodeBaseHandle, zusdateien.Value, cgDateiPfad, True)
                If lFeld > 0 Then
                    Call LeseFelder(lFeld, frmRefArray)
                    CodeBase.d4close(lFeld)
                End If

                If frmArray Is Nothing OrElse frmRefArray Is Nothing Then Continue For
                ' For every field of the reference table that also exists in the paired table, a
                ' row pairing the field with itself is appended, unless the control table already
                ' has one. Example: FILE1 with NAME and FILE2 with NAME and PLZ yields only
                ' FILE1/NAME → FILE2/NAME.
                For Each rFeldInfo As CodeBase.FIELD4INFO In frmRefArray
                    Dim bFound As Boolean = False
                    For Each fFeldInfo As CodeBase.FIELD4INFO In frmArray
                        If rFeldInfo.fName = fFeldInfo.fName Then
                            bFound = True
                            Exit For
                        End If
                    Next
                    If bFound AndAlso Not dbUPFLEN.SucheDateinameFeldname(zusdateien.Key, rFeldInfo.fName) Then
                        dbUPFLEN.AppendBlank(True)
                        dbUPFLEN.FeldDateiname = zusdateien.Key
                        dbUPFLEN.FeldFeldname = rFeldInfo.fName
                        dbUPFLEN.FeldRefDateiname = zusdateien.Value
                        dbUPFLEN.FeldRefFeldname = rFeldInfo.fName
                    End If
                Next
            Next
        End If

        'Alle Datensätze durchlaufen
        dbUPFLEN.GoTop()

        While dbUPFLEN.EOF = False
            strDateiname = dbUPFLEN.FeldDateiname.Trim.ToUpper
            'Anzeige der Datei
            Me.lblDatenbank.Text = strDateiname

            ' The "<ALL>" rows only drove the expansion above and carry no field of their own.
            If dbUPFLEN.FeldFeldname.Trim = "<ALL>" AndAlso dbUPFLEN.FeldRefFeldname.Trim = "<ALL>" Then
                dbUPFLEN.Skip(1)
                Continue While
            End If
            'Zähler und Übertragungsdateien zurücksetzen
            iAnzGeaendert = 0
            lngAnzGeaendertAenderung = 0
            lngAnzGeaendertKomplett = 0
            breKompletteUebertragungExists = False
            breAenderungsUebertragungExists = False
            frmAenderungsUebertragung = Nothing
            frmKompletteüberTragung = Nothing
            frmRefArray = Nothing
            ' Every per-file value is reset here, so nothing from the previous file carries over.
            intFunktionsNr = 1
            db4UpdateDateien = New List(Of DB4Update)
            liNeuesFeld = New List(Of String)
            ' Single-pass block with the same HIS/UA filter as in NeueFelderAusDatenbank. There is
            ' no KUNDEN case, so numbered KUNDEN copies are not resized.
            Do
                'Datei nur bearbeiten, wenn sie zur gewählten Datenbank (HIS/UA) gehört
                If (bHIS = False OrElse strDateiname.ToUpper.StartsWith("UA_")) AndAlso
                   (bUA = False OrElse strDateiname.ToUpper.StartsWith("UA_") = False) Then
                    Exit Do
                End If

                'Datei in Update-Tabelle aufnehmen
                db4UpdateDateien.Add(New DB4Update(strDateiname))

                Select Case strDateiname.ToUpper
                    Case "UA_BEST"
                        For Each strUADatei As String In SafeDir(cgDateiPfad & "UA_B*.dbf", FileAttribute.Normal)
                            'Datei muss 12 Zeichen lang sein und die Zeichen ab 5bis 8 müssen numerisch sein!
                            If strUADatei.Length = 12 AndAlso IsNumeric(strUADatei.Substring(4, 4)) Then
                                db4UpdateDateien.Add(New DB4Update(strUADatei.Substring(0, strUADatei.IndexOf("."))))
                            End If
                        Next
                    Case "UA_UMS"
                        For Each strUADatei As String In SafeDir(cgDateiPfad & "UA_U*.dbf", FileAttribute.Normal)
                            'Datei muss 10 Zeichen lang sein und die Zeichen 5 und 6 müssen numerisch sein!
                            If strUADatei.Length = 10 AndAlso IsNumeric(strUADatei.Substring(4, 2)) Then
                                db4UpdateDateien.Add(New DB4Update(strUADatei.Substring(0, strUADatei.IndexOf("."))))
                            End If
                        Next
                    Case "UA_DISP"
                        For Each strUADatei As String In SafeDir(cgDateiPfad & "UA_D*.dbf", FileAttribute.Normal)
                            'Datei muss 12 Zeichen lang sein und die Zeichen ab 5bis 8 müssen numerisch sein!
                            If strUADatei.Length = 12 AndAlso IsNumeric(strUADatei.Substring(4, 4)) Then
                                db4UpdateDateien.Add(New DB4Update(strUADatei.Substring(0, strUADatei.IndexOf("."))))
                            End If
                        Next
                End Select

                For Each db4Datei As DB4Update In db4UpdateDateien
                    'Datei öffnen
                    If File.Exists(cgDateiPfad & db4Datei.m_strDateiname & ".DBF") Then
                        lFeld = Oeffne(CodeBaseHandle, db4Datei.m_strDateiname, cgDateiPfad, True)
                        If lFeld > 0 Then
                            Call LeseFelder(lFeld, db4Datei.m_fieldinfo)
                            CodeBase.d4close(lFeld)
                        Else
                            Call SchreibeProtokoll("Datei " & cgDateiPfad & strDateiname & " konnte nicht geöffnet werden!", True)
                        End If
                    End If
                Next

                'Komplette-Übertragungs-DB öffnen
                If File.Exists(cgPfadKomplettUebertragung & strDateiname & ".DBF") Then
                    breKompletteUebertragungExists = True
                    lFeld = Oeffne(CodeBaseHandle, strDateiname, cgPfadKomplettUebertragung, True)
                    If lFeld > 0 Then
                        Call LeseFelder(lFeld, frmKompletteüberTragung)
                        CodeBase.d4close(lFeld)
                    Else
                        Call SchreibeProtokoll("Datei " & cgPfadKomplettUebertragung & strDateiname & " konnte nicht geöffnet werden!", True)
                    End If
                End If
                'Änderungs-Übertragungs-DB öffnen
                If File.Exists(cgPfadAenderungsUebertragung & strDateiname & ".DBF") Then
                    breAenderungsUebertragungExists = True
                    lFeld = Oeffne(CodeBaseHandle, strDateiname, cgPfadAenderungsUebertragung, True)
                    If lFeld > 0 Then
                        Call LeseFelder(lFeld, frmAenderungsUebertragung)           '20150506
                        CodeBase.d4close(lFeld)
                    Else
                        Call SchreibeProtokoll("Datei " & cgPfadAenderungsUebertragung & strDateiname & " konnte nicht geöffnet werden!", True)
                    End If
                End If
                Exit Do
            Loop

            'Felder auswerten
            'Feldlängen anhand der Referenzfelder anpassen
            While strDateiname = dbUPFLEN.FeldDateiname.Trim.ToUpper
                strFeldname = dbUPFLEN.FeldFeldname.Trim.ToUpper

                ' Runs once per row. The row's Skip sits at the end of this block, so every path
                ' reaches it.
                Do
                    liNeuesFeld.Clear()
                    If strFeldname.EndsWith("*") Then
                        ' Example: "GR*" expands to GR1 through GR40. Names that do not exist in a
                        ' table are simply not found below and are ignored.
                        For inx As Integer = 1 To 40
                            liNeuesFeld.Add(strFeldname.Replace("*", inx))
                        Next
                    Else
                        liNeuesFeld.Add(strFeldname)
                    End If
                    strDateiname_Referenz = dbUPFLEN.FeldRefDateiname.Trim.ToUpper
                    strFeldname_Referenz = dbUPFLEN.FeldRefFeldname.Trim.ToUpper
                    intModLaenge = dbUPFLEN.FeldModLaenge
                    '20150723
                    bAenderFeldDez = dbUPFLEN.FeldDezimalstellenAendern

                    '20150107, da die stellen beim feld und refFeld bekannt sind wird gerunded oder erweitert
                    Dim ifielddez As Integer
                    Dim ireffielddez As Integer
                    ifielddez = dbUPFLEN.FeldDezimalstellenImplizit
                    ireffielddez = dbUPFLEN.FeldRefDezimalstellenImplizit

                    ' The reference table is opened only when this reference field is not cached
                    ' yet. If the field does not exist there, nothing is cached, and the row falls
                    ' through without any change.
                    If slistDBFeld.ContainsKey(strDateiname_Referenz) AndAlso
                       slistDBFeld.Item(strDateiname_Referenz).ContainsKey(strFeldname_Referenz) Then
                        '--> Infos schon geholt
                    Else
                        If File.Exists(cgDateiPfad & strDateiname_Referenz & ".DBF") Then
                            lFeld = Oeffne(CodeBaseHandle, strDateiname_Referenz, cgDateiPfad, True)
                            If lFeld > 0 Then
                                Call LeseFelder(lFeld, frmRefArray)
                                CodeBase.d4close(lFeld)
                                ' Only the one referenced field is cached; the rest of the array
                                ' is discarded.
                                For Each aFeldInfo As CodeBase.FIELD4INFO In frmRefArray
                                    If aFeldInfo.fName.ToUpper = strFeldname_Referenz Then
                                        If Not slistDBFeld.ContainsKey(strDateiname_Referenz) Then
                                            slistDBFeld.Add(strDateiname_Referenz, New SortedList(Of String, DBFeld))
                                        End If
                                        If slistDBFeld.Item(strDateiname_Referenz).ContainsKey(strFeldname_Referenz) = False Then
                                            slistDBFeld.Item(strDateiname_Referenz).Add(strFeldname_Referenz,
                                                                                        New DBFeld(strFeldname_Referenz,
                                                                                                   aFeldInfo.ftype,
                                                                                                   aFeldInfo.flength,
                                                                                                   aFeldInfo.fdecimals))
                                        End If
                                        Exit For
                                    End If
                                Next
                            Else
                                Call SchreibeProtokoll("Datei " & cgDateiPfad & strDateiname_Referenz & ".DBF konnte nicht geöffnet werden!", True)
                            End If
                        End If
                    End If

                    ' Each target field keeps its own type. Only its length and decimals are
                    ' recomputed from its current values and the reference field, using the row's
                    ' rules.
                    If slistDBFeld.ContainsKey(strDateiname_Referenz) AndAlso
                       slistDBFeld.Item(strDateiname_Referenz).ContainsKey(strFeldname_Referenz) Then
                        'Referenzfeld bekannt

                        For Each db4Datei As DB4Update In db4UpdateDateien
                            If db4Datei.m_fieldinfo IsNot Nothing Then
                                For Each strFeld As String In liNeuesFeld

                                    frohDBFeld = Nothing
                                    For Each aFeldInfo As CodeBase.FIELD4INFO In db4Datei.m_fieldinfo
                                        If aFeldInfo.fName.ToUpper = strFeld Then
                                            ' Found fields are captured by their current type,
                                            ' length and decimals before the new values are worked
                                            ' out.
                                            frohDBFeld = New DBFeld(strFeld, aFeldInfo.ftype, aFeldInfo.flength, aFeldInfo.fdecimals)
                                            Exit For
                                        End If
                                    Next

                                    If frohDBFeld IsNot Nothing Then
                                        'Neue Feldlänge bestimmen.
                                        iLaengeNeu = getLaengeNeu(frohDBFeld.m_iLaenge, frohDBFeld.m_iDecLen, slistDBFeld.Item(strDateiname_Referenz).Item(strFeldname_Referenz).m_iLaenge, slistDBFeld.Item(strDateiname_Referenz).Item(strFeldname_Referenz).m_iDecLen, intModLaenge, bAenderFeldDez, ifielddez, ireffielddez)
                                        iDecLenNeu = getDecLenNeu(frohDBFeld.m_iDecLen, slistDBFeld.Item(strDateiname_Referenz).Item(strFeldname_Referenz).m_iDecLen, bAenderFeldDez, ifielddez, ireffielddez)

                                        'Feld in der Datei anpassen
                                        iAnzGeaendert = NeuesFeld(db4Datei.m_fieldinfo, db4Datei.m_strDateiname, strFeld, frohDBFeld.m_strTyp, iLaengeNeu, iDecLenNeu, False, "")
                                        If iAnzGeaendert > 0 Then
                                            ' Counts every changed entry per table, so one "*" row
                                            ' can add up to forty times per table.
                                            iAnzFeldProDatei += 1
                                            db4Datei.m_iGeaendert += iAnzGeaendert
                                            ' A result of 1 gets no function here, because
                                            ' DBUPFLEN has only a change function.
                                            If iAnzGeaendert = 1 Then
                                                'Hier ist die Funktion nicht definiert
                                            ElseIf iAnzGeaendert = 2 Then
                                                If dbUPFLEN.FeldFunktionAenderung.Trim <> String.Empty Then
                                                    If db4Datei.m_slistFunktionenAenderung Is Nothing Then
                                                        db4Datei.m_slistFunktionenAenderung = New SortedList(Of String, FeldFunktion)
                                                    End If
                                                    If dbUPFLEN.FeldID.Trim <> String.Empty Then
                                                        strFunktionsID = dbUPFLEN.FeldID.Trim
                                                        ' Each expanded field of a "*" row gets its own key. The space sorts
                                                        ' before digits and letters, so these keys keep the row's place among
                                                        ' the other IDs ("1 GR1" before "10"), the order the rules run in.
                                                        If strFeldname.EndsWith("*") Then strFunktionsID &= " " & strFeld
                                                    Else
                                                        ' Without a FeldID, the key is "X" followed by the
                                                        ' counter from StrZero. The counter is given one
                                                        ' character less than the untrimmed FeldID width, so
                                                        ' the key has the same width. Example: width 5 and
                                                        ' counter 3 give "X" plus four characters.
                                                        strFunktionsID = "X" & StrZero(intFunktionsNr, dbUPFLEN.FeldID.Length - 1)
                                                        intFunktionsNr += 1
                                                    End If
                                                    db4Datei.m_slistFunktionenAenderung.Add(strFunktionsID,
                                                                                             New FeldFunktion(strFeld, dbUPFLEN.FeldFunktionAenderung.Trim))
                                                End If
                                            End If

                                            ' Changed fields are recorded under their trimmed
                                            ' upper-case names.
                                            If slistUpdateFelderHIS.ContainsKey(db4Datei.m_strDateiname.ToUpper) = False Then
                                                slistUpdateFelderHIS.Add(db4Datei.m_strDateiname.ToUpper, New List(Of String))
                                            End If
                                            '20161010 geänderte Felder je Datei merken
                                            If slistUpdateFelderHIS.Item(db4Datei.m_strDateiname.ToUpper).Contains(strFeld) = False Then
                                                slistUpdateFelderHIS.Item(db4Datei.m_strDateiname.ToUpper).Add(strFeld)
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Next

                        ' Complete-transfer table: same length rules, no functions. The counter
                        ' decides whether the table is rewritten.
                        If (frmKompletteüberTragung IsNot Nothing) And
                           breKompletteUebertragungExists Then

                            For Each strFeld As String In liNeuesFeld

                                frohDBFeld = Nothing
                                For Each aFeldInfo As CodeBase.FIELD4INFO In frmKompletteüberTragung
                                    If aFeldInfo.fName.ToUpper = strFeld Then
                                        frohDBFeld = New DBFeld(strFeld, aFeldInfo.ftype, aFeldInfo.flength, aFeldInfo.fdecimals)
                                        Exit For
                                    End If
                                Next
                                '10.01.2022
                                If frohDBFeld IsNot Nothing Then
                                    iLaengeNeu = getLaengeNeu(frohDBFeld.m_iLaenge, frohDBFeld.m_iDecLen, slistDBFeld.Item(strDateiname_Referenz).Item(strFeldname_Referenz).m_iLaenge, slistDBFeld.Item(strDateiname_Referenz).Item(strFeldname_Referenz).m_iDecLen, intModLaenge, bAenderFeldDez, ifielddez, ireffielddez)
                                    iDecLenNeu = getDecLenNeu(frohDBFeld.m_iDecLen, slistDBFeld.Item(strDateiname_Referenz).Item(strFeldname_Referenz).m_iDecLen, bAenderFeldDez, ifielddez, ireffielddez)
                                    iAnzGeaendert = NeuesFeld(frmKompletteüberTragung, dbUPFLEN.FeldDateiname, strFeld, frohDBFeld.m_strTyp, iLaengeNeu, iDecLenNeu, False, "")

                                    If iAnzGeaendert > 0 Then
                                        iAnzFeldProDatei += 1
                                        lngAnzGeaendertKomplett += iAnzGeaendert  '20150326
                                    End If
                                End If
                            Next
                        End If

                        ' Change-transfer table, handled the same way as the complete-transfer
                        ' one.
                        If (frmAenderungsUebertragung IsNot Nothing) And
                           breAenderungsUebertragungExists Then

                            For Each strFeld As String In liNeuesFeld

                                frohDBFeld = Nothing
                                For Each aFeldInfo As CodeBase.FIELD4INFO In frmAenderungsUebertragung
                                    If aFeldInfo.fName.ToUpper = strFeld Then
                                        frohDBFeld = New DBFeld(strFeld, aFeldInfo.ftype, aFeldInfo.flength, aFeldInfo.fdecimals)
                                        Exit For
                                    End If
                                Next

                                If frohDBFeld IsNot Nothing Then

                                    iLaengeNeu = getLaengeNeu(frohDBFeld.m_iLaenge, frohDBFeld.m_iDecLen, slistDBFeld.Item(strDateiname_Referenz).Item(strFeldname_Referenz).m_iLaenge, slistDBFeld.Item(strDateiname_Referenz).Item(strFeldname_Referenz).m_iDecLen, intModLaenge, bAenderFeldDez, ifielddez, ireffielddez)
                                    iDecLenNeu = getDecLenNeu(frohDBFeld.m_iDecLen, slistDBFeld.Item(strDateiname_Referenz).Item(strFeldname_Referenz).m_iDecLen, bAenderFeldDez, ifielddez, ireffielddez)

                                    'Feld in der Änderungsdatenbank anpassen
                                    iAnzGeaendert = NeuesFeld(frmAenderungsUebertragung, dbUPFLEN.FeldDateiname, strFeld, frohDBFeld.m_strTyp, iLaengeNeu, iDecLenNeu, False, "")
                                    If iAnzGeaendert > 0 Then
                                        iAnzFeldProDatei += 1
                                        lngAnzGeaendertAenderung += iAnzGeaendert  '20150326
                                    End If
                                End If
                            Next
                        End If
                    End If
                    'Nächster Datensatz
                    dbUPFLEN.Skip(1)
                    Exit Do
                Loop
            End While

            'Datenbanken speichern
            If bFelderAendern Then
                For Each db4Datei As DB4Update In db4UpdateDateien
                    If db4Datei.m_iGeaendert > 0 Then
                        Me.lblDatenbank.Text = db4Datei.m_strDateiname
                        AendereDatei(db4Datei.m_fieldinfo, db4Datei.m_strDateiname, cgDateiPfad, db4Datei.m_slistFunktionenNeu, db4Datei.m_slistFunktionenAenderung)
                    End If
                Next

                If lngAnzGeaendertKomplett > 0 Then
                    Me.lblDatenbank.Text = strDateiname
                    AendereDatei(frmKompletteüberTragung, strDateiname, cgPfadKomplettUebertragung, Nothing, Nothing)
                End If
                If lngAnzGeaendertAenderung > 0 Then
                    Me.lblDatenbank.Text = strDateiname
                    AendereDatei(frmAenderungsUebertragung, strDateiname, cgPfadAenderungsUebertragung, Nothing, Nothing)
                End If
            End If

        End While


        Finally
        ' Finally closes the control table even when an exception leaves the loops, such as a
        ' duplicate SortedList key.
        dbUPFLEN.SchliesseDatei(True)
        End Try

        Return iAnzFeldProDatei

    End Function
#End Region

End Class
