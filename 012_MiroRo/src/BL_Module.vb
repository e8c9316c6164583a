' Keeps the SQL database in step with the program's dbf files and turns evaluation plans into
' branch (Filiale) lists. pruefeTabellen runs the SQL scripts named in an order file through the
' shared HIS_SQL command. KonvertiereParameter copies the rows of wparam.dbf into SQL parameter
' records and deletes SQL rows that are no longer in the file. HoleFilialListeZuPlan turns a
' plan's selection filter into a sorted list of branch numbers and can rewrite the stored filter.
' HoleEMailFilialen and HoleKassenDokumentenVersandFilialen map such a list to e-mail addresses or
' register numbers, and the caller keeps a last-write time that these two functions update once
' the source file has changed.
Imports MiroRo.HISDatenbanken_TaldeVik_VB
Imports MiroRo.Basisdaten
Imports MiroRo.Basisdaten.AI_Filiale

Public Module BL_Module
    ''' <summary>
    ''' Shared connection wrapper whose sqlCommand1 runs every script in pruefeTabellen; the module
    ''' never assigns it, so it must be set before pruefeTabellen is called, and its connection type
    ''' and Schema decide which script folder is read and how the scripts are rewritten.
    ''' </summary>
    <CLSCompliant(False)>
    Public HIS_SQL As LANVONO.HISSQL

    ''' <summary>
    ''' Prüft ob die Tabellen bei MS SQL vorhanden sind und legt diese 
    ''' bei Bedarf an
    ''' </summary>
    ''' <param name="strException"></param>
    ''' <returns></returns>
    ''' <remarks>Alle Tabellen beginnen mit "tbl_"</remarks>
    Public Function pruefeTabellen(ByRef strException As String) As Boolean
        ' Returns True only when every listed script has run; on the first exception the remaining
        ' files are skipped, strException receives the full exception text and the result is
        ' False, while statements already executed stay applied.
        Dim strError As String
        Dim strBefehl As String
        Dim strSql = String.Empty
        Dim strSql2 = String.Empty

        ' Relative path, so the script folder is resolved against the process's current directory.
        Const strReportManagerSQLPfad As String = "sqlstatements\HisReportManager"
        strException = ""

        Try
            'Ausführen der Befehle aus dem Verzeichnis "SQLStatements"
            Dim arrGrunddatenErzeugen As String() = System.IO.File.ReadAllLines(strReportManagerSQLPfad & "\Reihenfolge.txt")
            Dim strFile As String = ""
            For Each strBefehl In arrGrunddatenErzeugen
                ' Lines starting with "--" are comments in the order file and are skipped.
                If Not strBefehl.StartsWith("--") Then
                    ' The same script name is looked up in a subfolder per database type, e.g.
                    ' tbl_x.sql becomes sqlstatements\HisReportManager\MariaDB\tbl_x.sql on a
                    ' MariaDB connection.
                    Select Case HIS_SQL.sqlCommand1.Connection.connectionType
                        Case Global.HisSqlLib.HisConnection.DBType.SQLServer
                            strFile = strReportManagerSQLPfad & "\SQLServer\" & strBefehl
                        Case Global.HisSqlLib.HisConnection.DBType.MariaDB
                            strFile = strReportManagerSQLPfad & "\MariaDB\" & strBefehl
                    End Select
                    strSql = System.IO.File.ReadAllText(strFile)
                    ' Every script except tbl_sprachen.sql has its "[dbo]." prefixes rewritten to
                    ' the configured schema, e.g. "[dbo].tbl_a" becomes "[rep].tbl_a" when Schema
                    ' is "rep"; tbl_sprachen.sql keeps its schema as written.
                    If strBefehl <> "tbl_sprachen.sql" Then
                        If HIS_SQL.Schema <> "dbo" Then
                            strSql = strSql.Replace("[dbo].", "[" & HIS_SQL.Schema & "].")
                        End If
                    End If

                    ' GO is a batch separator for SQL Server tools, not a statement the server
                    ' accepts. A file that contains the marker on a line of its own is split on
                    ' the line break followed by it.
                    strSql2 = String.Empty
                    ' The lowercase marker is checked first and Contains is case-sensitive, so a
                    ' file is split on only one spelling; a file that has both "go" and "GO" lines
                    ' is split only on the lowercase ones.
                    If strSql.Contains(vbCrLf & "go") Then
                        strSql2 = vbCrLf & "go"
                    ElseIf strSql.Contains(vbCrLf & "GO") Then
                        strSql2 = vbCrLf & "GO"
                    End If
                    If strSql2 = String.Empty Then
                        HIS_SQL.sqlCommand1.CommandText = strSql
                        HIS_SQL.sqlCommand1.ExecuteNonQuery()
                    Else
                        Dim strSQl_Stmt As String
                        Dim arrSQLStmt() As String
                        ' Auftrennen des Files nach Befehl getrennt (meist GO)
                        arrSQLStmt = Split(strSql, strSql2)

                        ' Abarbeiten jedes einzelnen Befehls
                        For Each strSQl_Stmt In arrSQLStmt
                            ' Pieces that are empty or only whitespace, such as the text after a
                            ' trailing GO, are not sent to the server.
                            If strSQl_Stmt.Trim <> String.Empty Then
                                HIS_SQL.sqlCommand1.CommandText = strSQl_Stmt
                                HIS_SQL.sqlCommand1.ExecuteNonQuery()
                            End If
                        Next
                    End If
                End If
            Next

            pruefeTabellen = True

        Catch exError As Exception
            strException = exError.ToString
            pruefeTabellen = False
        End Try

    End Function

    ''' <summary>
    ''' konvertiert die Parameter aus einer DB File in eine SQL Tabelle
    ''' </summary>
    ''' <param name="bKonvertierungErzwingen"></param>
    Public Sub KonvertiereParameter(bKonvertierungErzwingen As Boolean)
        ' The conversion reruns only when forced or when either stored timestamp is older than the
        ' last write time of wparam.dbf; both timestamps are written only at the very end, so an
        ' exception part-way leaves them unchanged and the next call converts again.
        Dim dtMDFileWriteTime As DateTime
        dtMDFileWriteTime = IO.File.GetLastWriteTime(cgDateiPfad & "wparam.dbf")

        ' Konvertieren nur wenn Datum geändert
        If bKonvertierungErzwingen OrElse
                LANVONO.ProgrammVariable.HoleVariableDatumZeit("LetzteSQLKonvertierungParameter", Nothing, 0) < dtMDFileWriteTime OrElse
                    LANVONO.ProgrammVariable.HoleVariableDatumZeit("LetzteSQLKonvertierungLastWriteTimeWPARAM", Nothing, 0) < dtMDFileWriteTime Then
            ' The dbf is walked from its first record; each record is matched to an existing SQL
            ' parameter by list number and parameter number, or becomes a new one.
            Dim objParamDB As New CTaldeVik_WParam

            ' Dateien zur Konvertierung mit DB Files öffnen
            objParamDB.OeffneDatei(True, cgDateiPfad, False, "", False)

            objParamDB.GoHISTop()
            Dim nLaengeAuswID, nLaengeParaNr As Integer

            Do Until objParamDB.EOF()

                Dim paramObj As MiroRo.LANVONO.AuswertungenParameter
                paramObj = LANVONO.AuswertungenParameter.HoleParameterNrVonAuswertung(HISValInt(objParamDB.FeldListNr), HISValInt(objParamDB.FeldParNr), 1)

                If paramObj Is Nothing Then
                    paramObj = New LANVONO.AuswertungenParameter
                End If
                With paramObj

                    .AuswertungID = HISValInt(objParamDB.FeldListNr)
                    .Nummer = HISValInt(objParamDB.FeldParNr)
                    .Bezeichnung = objParamDB.FeldName.Trim
                    .Wert = objParamDB.FeldWert.Trim
                    .Minimum = objParamDB.FeldMin.Trim
                    .Maximum = objParamDB.FeldMax.Trim

                    .Laenge = objParamDB.FeldLaenge

                    ' Single-letter codes in the dbf are mapped to enum values; an unknown
                    ' FedasEAS or sub-type code falls back to nichts or NichtDefiniert.
                    Select Case objParamDB.FeldFedasEAS
                        Case "E" : .FedasEAS = LANVONO.AuswertungenParameter.FedasEASTyp.EAS
                        Case "F" : .FedasEAS = LANVONO.AuswertungenParameter.FedasEASTyp.Fedas
                        Case Else : .FedasEAS = LANVONO.AuswertungenParameter.FedasEASTyp.nichts
                    End Select
                    Select Case objParamDB.FeldTyp
                        Case "A" : .Typ = LANVONO.AuswertungenParameter.ParameterTyp.Auswahl
                        Case "D" : .Typ = LANVONO.AuswertungenParameter.ParameterTyp.Datum
                        Case "L" : .Typ = LANVONO.AuswertungenParameter.ParameterTyp.Logisch
                        Case "N" : .Typ = LANVONO.AuswertungenParameter.ParameterTyp.Numerisch
                        Case "C" : .Typ = LANVONO.AuswertungenParameter.ParameterTyp.Text
                        ' An unknown type code only shows an error; the record is still saved, and
                        ' Typ keeps whatever value the object already had.
                        Case Else
                            LANVONO.Ereignisprotokoll.ZeigeFehler(0, "Unbekannter Parametertyp bei Liste " & objParamDB.FeldListNr, Nothing, "Fehler")
                    End Select
                    Select Case objParamDB.FeldUnterTyp
                        Case "D" : .UnterTyp = LANVONO.AuswertungenParameter.ParameterUnterTyp.Datum
                        Case "V" : .UnterTyp = LANVONO.AuswertungenParameter.ParameterUnterTyp.VonDatum
                        Case "B" : .UnterTyp = LANVONO.AuswertungenParameter.ParameterUnterTyp.BisDatum
                        Case "S" : .UnterTyp = LANVONO.AuswertungenParameter.ParameterUnterTyp.Saison
                        Case "T" : .UnterTyp = LANVONO.AuswertungenParameter.ParameterUnterTyp.Saison1
                        Case "U" : .UnterTyp = LANVONO.AuswertungenParameter.ParameterUnterTyp.Saison2
                        Case "M" : .UnterTyp = LANVONO.AuswertungenParameter.ParameterUnterTyp.Monat
                        Case "N" : .UnterTyp = LANVONO.AuswertungenParameter.ParameterUnterTyp.VonMonat
                        Case "O" : .UnterTyp = LANVONO.AuswertungenParameter.ParameterUnterTyp.BisMonat
                        Case "J" : .UnterTyp = LANVONO.AuswertungenParameter.ParameterUnterTyp.Jahr
                        Case "K" : .UnterTyp = LANVONO.AuswertungenParameter.ParameterUnterTyp.VonJahr
                        Case "L" : .UnterTyp = LANVONO.AuswertungenParameter.ParameterUnterTyp.BisJahr
                        Case Else : .UnterTyp = LANVONO.AuswertungenParameter.ParameterUnterTyp.NichtDefiniert
                    End Select
                End With

                ' The ID is read before Speichern, so the check below sees whether the record
                ' existed before saving; the plan parameters then use the ID as it stands after
                ' saving.
                Dim lngParameterID As Int64 = paramObj.ParameterID
                LANVONO.AuswertungenParameter.Speichern(paramObj)

                ' nur wenn eine neue Auswertung angelegt wurde, muss der gleichzeitig erstellte Parameter (Standard-Datei) nicht auch noch evtl. manuell
                'angelegt werden. (Wenn die Liste in der Datei geändert wurde, wird hier immer ein Parameter neu angelegt => muss vorerst bleiben)
                If lngParameterID = -1 Then
                    ' da bereits ein Parameter mit PARANR angelegt wurde, wird noch keiner angelegt. Um hier einen Parameter zu erzeugen,
                    'der auch zu einem Plan gehört, muss hier einer angelegt werden.

                    For Each oPlan In LANVONO.AuswertungsPlan.HoleAllePlaene().Where(Function(p) p.ListeNr = paramObj.AuswertungID)
                        ' Every plan whose ListeNr matches the new parameter's evaluation gets its
                        ' own copy of the parameter value, set to NichtAnpassen.
                        LANVONO.AuswertungsParameter.SpeichereParameter(New LANVONO.AuswertungsParameter With {.ParameterID = paramObj.ParameterID, .Wert = paramObj.Wert, .Anpassungsart = LANVONO.AuswertungsParameter.AnpassungsartTyp.NichtAnpassen}, oPlan.PlanID)
                    Next

                End If
                ' Skip must come last in the loop body, otherwise the same record would be read
                ' again and the loop would not reach EOF.
                objParamDB.Skip(1)
            Loop

            ' The key widths come from the length of the list and parameter number field strings
            ' read after the loop; SQL values are zero-padded to those widths, e.g. evaluation 7
            ' and number 3 with widths 4 and 2 give the search key "000703".
            nLaengeAuswID = objParamDB.FeldListNr.Length
            nLaengeParaNr = objParamDB.FeldParNr.Length

            ' alle Parameter in der SQL Datenbank suchen und wenn nicht in der DB.File vorhanden dann löschen
            Dim paramList = LANVONO.AuswertungenParameter.HoleAlleParameter(1)
            For Each kommobj In paramList
                Dim strSuchKey As String
                strSuchKey = kommobj.AuswertungID.ToString.PadLeft(nLaengeAuswID, "0") &
                            kommobj.Nummer.ToString.PadLeft(nLaengeParaNr, "0")
                ' Each SQL parameter whose key is not found in the dbf is deleted together with
                ' its per-plan values, so the SQL side ends up holding only what the file holds.
                If Not objParamDB.Suche(strSuchKey) Then
                    LANVONO.AuswertungenParameter.LöscheParameter(kommobj)
                    LANVONO.AuswertungsParameter.LoescheParameterListenNr(kommobj.AuswertungID, kommobj.Nummer)
                End If
            Next

            objParamDB.SchliesseDatei(True)

            ' merken des letzten Scannvorganges in der Datenbank
            LANVONO.ProgrammVariable.SpeichereVariableDatumZeit("LetzteSQLKonvertierungParameter", Now, 0)
            LANVONO.ProgrammVariable.SpeichereVariableDatumZeit("LetzteSQLKonvertierungLastWriteTimeWPARAM", dtMDFileWriteTime, 0)
        End If
    End Sub

    ''' <summary>
    ''' bekommt einen Auswertungsplan und listet alle dazu gehördenden filialen auf
    ''' </summary>
    ''' <param name="oPlan">auswertungsplan</param>
    ''' <param name="bAktualisieren">liste bei BA vor/nach von od. BA aktuell aktualisieren (auch Filterliste)</param>
    ''' <returns></returns>
    Public Function HoleFilialListeZuPlan(oPlan As LANVONO.AuswertungsPlan, bAktualisieren As Boolean) As List(Of String)
        ' On the normal path, returns the explicitly listed branch numbers in filter order; once a
        ' range is set, or groups are present while bAktualisieren is True, the result is rebuilt
        ' from group matches plus range matches and sorted.
        Dim listFilialen As New List(Of String)
        Dim listGrFilialen As New List(Of String)
        Dim listGrFirmen As New List(Of String)
        Dim listGrFiliGroups As New List(Of String)

        Dim strVonBA As String = ""
        Dim strBisBA As String = ""
        Dim bIsBA As Boolean = False
        ' Index of the first explicitly listed branch number in the filter, so that rewritten
        ' numbers can be inserted where the old ones stood.
        Dim intPosElemBA As Integer = -1

        ' Filialauswahl
        Dim oSelekt = LANVONO.AuswertungsSelektion.HoleSelektion(oPlan.SelektionID, 1)
        ' Assumes the selection has at least one filter list; only FilterListe(0) is read and
        ' rewritten.
        For filterEle As Integer = 0 To oSelekt.FilterListe(0).Filter.FilterElemente.Count - 1
            With oSelekt.FilterListe(0).Filter.FilterElemente(filterEle)

                If .InfoTyp = LANVONO.AuswertungsFilter.FilterInfoTyp.Filiale_Nummer Then
                    ' Kennung 1 and 2 give an inclusive range; 3 and 4 give the same bounds but
                    ' set bIsBA, which selects the branches outside the range; any other Kennung
                    ' is an explicit branch number.
                    Select Case .Kennung
                        Case 1 'BA Vo
                            strVonBA = .Attribut.Trim
                        Case 2 'BA Bis
                            strBisBA = .Attribut.Trim
                        Case 3  ' nicht BA vo
                            bIsBA = True
                            strVonBA = .Attribut.Trim
                        Case 4  ' nicht BA bis
                            bIsBA = True
                            strBisBA = .Attribut.Trim
                        Case Else
                            listFilialen.Add(.Attribut.Trim)
                            If intPosElemBA = -1 Then
                                intPosElemBA = filterEle
                            End If
                    End Select
                End If

                ' Group entries by branch, by firm or by named branch group are collected only
                ' when bAktualisieren is True, so without it groups never affect the result.
                If bAktualisieren Then
                    If .InfoTyp = LANVONO.AuswertungsFilter.FilterInfoTyp.Filiale_Gruppe_Filiale Then
                        listGrFilialen.Add(.Attribut.Trim)
                    End If
                    If .InfoTyp = LANVONO.AuswertungsFilter.FilterInfoTyp.Filiale_Gruppe_Firma Then
                        listGrFirmen.Add(.Attribut.Trim)
                    End If
                    If .InfoTyp = LANVONO.AuswertungsFilter.FilterInfoTyp.Filiale_Gruppe_Filigroup Then
                        listGrFiliGroups.Add(.Attribut.Trim)
                    End If
                End If

            End With

        Next

        ' prüfen ob BA belegt wurde
        Dim bBAGeaendert = Not (strVonBA = String.Empty OrElse strBisBA = String.Empty)
        Dim bFilGroupGeaendert = (listGrFilialen.Count > 0 OrElse listGrFirmen.Count > 0 OrElse listGrFiliGroups.Count > 0)
        If bBAGeaendert OrElse (bFilGroupGeaendert AndAlso bAktualisieren) Then

            ' DB_Handler initaliseren        
            Dim oFilialenDB As TaldeVik.DBDatei = Nothing
            Try
                Dim listNeueFilialen As New List(Of String)
                Dim listRemoveFiliale As New List(Of String)
                Dim bIsFound As Boolean

                ' Default key widths for the FGRUPFIL lookup, replaced by the field widths of that
                ' file when it opens.
                Dim nLaengeFilGrp As Integer = 4
                Dim nLaengeFili As Integer = 3

                ' Länge bestimmen
                If (listGrFiliGroups.Count > 0) Then
                    oFilialenDB = New TaldeVik.DBDatei("FGRUPFIL")
                    If (oFilialenDB.isValid()) Then
                        oFilialenDB.select("FGRUPFIL")
                        nLaengeFilGrp = oFilialenDB.GetStr("NAME").Length
                        nLaengeFili = oFilialenDB.GetStr("FILIALE").Length
                    End If
                End If

                ' Filialauswahl aus Gruppen anpassen        
                For Each objFiliale In getObjList()
                    Dim strFilialeNummer As String = objFiliale.getNummer

                    If (bFilGroupGeaendert) Then
                        bIsFound = listNeueFilialen.Contains(strFilialeNummer)

                        ' Gruppe Betrachtung
                        If (Not bIsFound AndAlso listGrFilialen.Count > 0) Then
                            bIsFound = listGrFilialen.Contains(strFilialeNummer)
                        End If

                        If (Not bIsFound AndAlso listGrFirmen.Count > 0) Then
                            bIsFound = listGrFirmen.Contains(objFiliale.getFirma)
                        End If

                        ' GruppenName Betrachtung
                        If (Not bIsFound AndAlso listGrFiliGroups.Count > 0) Then
                            For Each strFilGrpName As String In listGrFiliGroups
                                ' The key is the group name padded to the name width followed by
                                ' the branch number padded to its width, e.g. "NORD" and "7" with
                                ' widths 6 and 3 give "NORD  7  ".
                                If (oFilialenDB.HISSeek(strFilGrpName.PadRight(nLaengeFilGrp) &
                                                strFilialeNummer.PadRight(nLaengeFili)) = TaldeVik.DBCode.__r4success) Then
                                    bIsFound = True
                                    Exit For
                                End If
                            Next
                        End If
                    Else
                        bIsFound = False
                    End If

                    If (bIsFound AndAlso Not listNeueFilialen.Contains(strFilialeNummer)) Then
                        ' neue Filialnummer einfügen
                        listNeueFilialen.Add(strFilialeNummer)
                    End If

                    If (bBAGeaendert) Then
                        bIsFound = listRemoveFiliale.Contains(strFilialeNummer)
                        If (bIsBA) Then
                            ' Bounds are compared as strings, so numbers compare correctly only at
                            ' equal width: with the range "010" to "050", branch "023" is inside,
                            ' but "9" counts as above "050".
                            bIsFound = (strFilialeNummer < strVonBA OrElse strFilialeNummer > strBisBA)
                        Else
                            bIsFound = (strFilialeNummer >= strVonBA AndAlso strFilialeNummer <= strBisBA)
                        End If
                    Else
                        bIsFound = False
                    End If

                    If (bIsFound AndAlso Not listRemoveFiliale.Contains(strFilialeNummer)) Then
                        ' neue Filialnummer einfügen
                        listRemoveFiliale.Add(strFilialeNummer)
                    End If
                Next

                If bAktualisieren Then
                    If (bFilGroupGeaendert) Then   ' neue Filialnummer einfügen
                        ' The stored filter is rewritten only when the group result differs from
                        ' the explicit numbers, either in count or because an old number is
                        ' missing from the new list.
                        Dim bFGroupGeaendert = (Not (listFilialen.Count = listNeueFilialen.Count))
                        If Not bFGroupGeaendert Then
                            For Each strNummer As String In listFilialen
                                If Not listNeueFilialen.Contains(strNummer) Then
                                    bFGroupGeaendert = True
                                    Exit For
                                End If
                            Next
                        End If

                        If bFGroupGeaendert Then
                            ' löschen alle Filialen die nicht in der Liste sind
                            If bFilGroupGeaendert Then
                                If bAktualisieren Then
                                    ' Walks backwards so that RemoveAt does not shift indexes
                                    ' still to be visited; only Filiale_Nummer elements with
                                    ' Kennung 0 are removed, so range bounds and other element
                                    ' types stay.
                                    For i As Integer = oSelekt.FilterListe(0).Filter.FilterElemente.Count - 1 To 0 Step -1
                                        If (oSelekt.FilterListe(0).Filter.FilterElemente(i).InfoTyp = LANVONO.AuswertungsFilter.FilterInfoTyp.Filiale_Nummer AndAlso oSelekt.FilterListe(0).Filter.FilterElemente(i).Kennung = 0) Then
                                            oSelekt.FilterListe(0).Filter.FilterElemente.RemoveAt(i)
                                        End If
                                    Next

                                    ' Without an explicit branch element the numbers go to the end.
                                    If intPosElemBA = -1 Then intPosElemBA = oSelekt.FilterListe(0).Filter.FilterElemente.Count
                                    ' New elements get consecutive LfdNr values starting at 1 and
                                    ' are inserted one after another from intPosElemBA onwards,
                                    ' keeping their order in listNeueFilialen.
                                    For filterEle As Integer = 0 To listNeueFilialen.Count - 1
                                        Dim oFilterNr As New LANVONO.AuswertungsFilter.FilterElement
                                        oFilterNr.InfoTyp = LANVONO.AuswertungsFilter.FilterInfoTyp.Filiale_Nummer
                                        oFilterNr.Kennung = 0
                                        oFilterNr.LfdNr = filterEle + 1
                                        oFilterNr.Attribut = listNeueFilialen(filterEle)
                                        oFilterNr.CustPropID = 0
                                        oSelekt.FilterListe(0).Filter.FilterElemente.Insert(intPosElemBA + filterEle, oFilterNr)
                                    Next

                                    ' The stored elements are deleted before the full in-memory
                                    ' list is saved again, so the saved filter mirrors oSelekt
                                    ' exactly.
                                    LANVONO.AuswertungsFilter.LoescheFilterElemente(oSelekt.FilterListe(0).Filter.FilterID)
                                    LANVONO.AuswertungsFilter.SpeichereFilterElemente(oSelekt.FilterListe(0).Filter)
                                End If
                            End If
                        End If
                    End If
                End If
                ' The explicitly listed numbers are replaced, not merged: the result is the group
                ' matches plus any range matches not already present. If an exception occurs
                ' before this point, the explicit numbers are returned unchanged.
                listFilialen = listNeueFilialen
                For Each strNummer As String In listRemoveFiliale
                    If Not listFilialen.Contains(strNummer) Then
                        listFilialen.Add(strNummer)
                    End If
                Next
                listFilialen.Sort()

            Catch ex As Exception
                LANVONO.Ereignisprotokoll.ZeigeFehler(0, "Ein Fehler beim Ermitteln der Filialen zum Auswertungsplan ist aufgetreten.", ex, "Fehler")
            Finally
                ' The group file is opened only when named groups are present, so it may be
                ' Nothing here; it is closed only if it opened validly, but it is always disposed.
                If oFilialenDB IsNot Nothing Then
                    If oFilialenDB.isValid Then
                        oFilialenDB.close()
                    End If
                    oFilialenDB.Dispose()
                End If
            End Try
        End If

        Return listFilialen
    End Function

    ''' <summary>
    ''' holt alle E-MailAdressen der Filialen, die in listFilialen aufgeführt wurden
    ''' </summary>
    ''' <param name="listFilialen"></param>
    ''' <param name="dtLastWriteTime"></param>
    ''' <returns></returns>
    Public Function HoleEMailFilialen(listFilialen As List(Of String),
                                      ByRef dtLastWriteTime As DateTime) As System.Collections.Generic.SortedList(Of String, String)
        ' holen der Email-Adresssen aus der Filiale
        Dim sortListFilialeEMail As New System.Collections.Generic.SortedList(Of String, String)
        Dim strFilnr As String
        Dim fileinfo As IO.FileInfo
        Dim dtFileTime As DateTime
        Dim bGeandert As Boolean

        ' Each returned entry maps a branch number to its trimmed e-mail address; keys come back
        ' sorted, branches with an empty address are left out, and only the first entry for a
        ' number is kept.
        fileinfo = New IO.FileInfo(IO.Path.Combine(TaldeVik.DBCode.GetDBF, "FILIALEN.DBF"))
        dtFileTime = fileinfo.LastWriteTime
        ' An unset DateTime equals Nothing, so a first call with a default date always counts as
        ' changed; the flag is passed to getObjList and, when set, moves the caller's timestamp
        ' forward to the file's time.
        bGeandert = (dtLastWriteTime = Nothing OrElse dtLastWriteTime < dtFileTime)

        Dim arrAllFilial = getObjList(SortModus.sort_nr, bGeandert)
        For Each oFilial In arrAllFilial
            strFilnr = oFilial.getNummer
            If listFilialen.Contains(strFilnr) AndAlso
                    Not sortListFilialeEMail.ContainsKey(strFilnr) AndAlso
                        Not oFilial.getEMail.Trim = String.Empty Then
                sortListFilialeEMail.Add(strFilnr, oFilial.getEMail.Trim)
            End If
        Next
        If bGeandert Then
            ' Eintrag als erledigt markieren 
            dtLastWriteTime = dtFileTime
        End If

        Return sortListFilialeEMail
    End Function

    ''' <summary>
    ''' Maps each requested branch to the distinct register numbers that have document dispatch
    ''' enabled; branches with no such register do not appear, and the last-write time handling
    ''' follows HoleEMailFilialen but uses FILSTAT.DBF.
    ''' </summary>
    Public Function HoleKassenDokumentenVersandFilialen(listFilialen As List(Of String), ByRef dtLastWriteTime As DateTime) As System.Collections.Generic.SortedList(Of String, List(Of String))
        ' holen der enthaltenen Kassen aus der Filiale die Dokumentenversand nutzen
        Dim sortListFiliaKasse As New System.Collections.Generic.SortedList(Of String, List(Of String))
        Dim strFilnr As String
        Dim strKasseNr As String
        Dim dtFileTime As DateTime

        Dim fileinfo As New IO.FileInfo(IO.Path.Combine(TaldeVik.DBCode.GetDBF, "FILSTAT.DBF"))
        dtFileTime = fileinfo.LastWriteTime
        Dim bGeandert As Boolean = (dtLastWriteTime = Nothing OrElse dtLastWriteTime < dtFileTime)

        Dim arrAllKassen = AI_Kasse.getObjList(bGeandert)
        For Each oKasse In arrAllKassen

            strFilnr = oKasse.getFiliale
            If listFilialen.Contains(oKasse.getFiliale) Then
                If (oKasse.getDokumentenVersand) Then
                    strKasseNr = oKasse.getNummer
                    ' The list for a branch is created on its first matching register, and
                    ' duplicate register numbers are added only once.
                    If Not sortListFiliaKasse.ContainsKey(strFilnr) Then
                        sortListFiliaKasse.Add(strFilnr, New List(Of String))
                    End If
                    If Not sortListFiliaKasse(strFilnr).Contains(strKasseNr) Then
                        sortListFiliaKasse(strFilnr).Add(strKasseNr)
                    End If
                End If
            End If
        Next

        If bGeandert Then
            ' Eintrag als erledigt markieren 
            dtLastWriteTime = dtFileTime
        End If

        Return sortListFiliaKasse
    End Function


End Module
