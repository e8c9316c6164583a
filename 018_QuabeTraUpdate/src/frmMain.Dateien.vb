' Restructures dBase tables for the main form through the d4/f4 table functions on the shared
' CodeBaseHandle. NeuesFeld checks one wanted field against an in-memory FIELD4INFO list and adds,
' resizes or removes its entry, returning 0 to 3 so a caller can tell whether the list changed.
' AendereDatei builds a new table from such a list, copies every record by field name, applies
' optional field functions and swaps the files, keeping the previous table as tempdat2.
' ErzeugeDatei creates a fresh table from a list, checkDoppelteFelder rebuilds tables whose two
' field readings differ in count, and the last two checks rewrite values in ARTI_ART and PERSPROV.
' Shared state includes cgDateiPfad, the minimum lengths cached in m_slistVerkuerzenMinLen, the
' one-shot reindex flag and the slistVar lookups used by the field functions.
Option Strict Off
Option Explicit On

Imports System.IO

Partial Public Class frmMain
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rückgabewerte:
    ''' 0 = Felddefinition war bereits OK
    ''' 1 = Feld wurde neu angelegt
    ''' 2 = Feldlänge wurde geändert
    ''' 3 = Feld wurde entfernt
    ''' </summary>
    Private Function NeuesFeld(ByRef fieldinfo() As FIELD4INFO, _
                               ByVal strDateiName As String, _
                               ByVal strName As String, _
                               ByVal strTyp As String, _
                               ByVal iLaenge As Short, _
                               ByVal iDecimal As Short, _
                               Optional ByVal bVerkuerzen As Boolean = False, _
                               Optional ByVal strInfo As String = "") As Short

        Dim cRet As Short ' Rückgabewert
        Dim i As Integer
        Dim bFeldExist As Boolean = False

        ' Names are trimmed so that the case-insensitive compare against fieldinfo and the
        ' DBUPFLEN lookup do not depend on padding.
        strName = strName.Trim
        strDateiName = strDateiName.Trim
        strInfo = strInfo.Trim

        ' Refresh repaints the form so the status text shows while the work that follows blocks
        ' the UI thread.
        lblAktion.Text = "Prüfe ob Feld " & strName & " vorhanden..."
        Me.Refresh()


        ' Bei Verkürzung Feldlänge auf MinLen anheben, wenn die Feldlänge wg. noch nicht migrierten Sätzen grösser sein muss
        If bVerkuerzen Then

            ' Bisher durch Such in der gesamten CDX-Indexdatei ermittelt
            ' Dies dauerte so lange, dass dafür eine eigene Datei DBUPFLEN.dbf angelegt wurde

            Dim myDBUpdateFeldlaenge As New CHISDBUpdateFeldlaenge("DBUPFLEN")
            ' DBUPFLEN maps the table and field being shortened to a reference table and field; it
            ' is closed again before that reference table is opened below.
            myDBUpdateFeldlaenge.OeffneDatei(False, cgDateiPfad, True, "", False)
            ' Reindex in Abhängigkeit von der Versionsnummer beim Aufruf von OpenDB
            If m_bDBUpdateFeldlaenge_Reindex Then
                ' Clearing the flag after the first reindex means later NeuesFeld calls reuse the
                ' index until the flag is set again.
                myDBUpdateFeldlaenge.Reindex(True)
                m_bDBUpdateFeldlaenge_Reindex = False
            End If

            Dim strAltdatei As String
            Dim strAltfeld As String
            strAltdatei = ""
            strAltfeld = ""

            ' Only a hit fills strAltdatei and strAltfeld; otherwise both stay empty, the whole
            ' minimum-length step is skipped and iLaenge stays unchanged.
            If myDBUpdateFeldlaenge.SucheDateinameFeldname(strDateiName, strName) Then
                strAltdatei = myDBUpdateFeldlaenge.FeldRefDateiname.ToUpper.Trim
                strAltfeld = myDBUpdateFeldlaenge.FeldRefFeldname.ToUpper.Trim
            End If

            myDBUpdateFeldlaenge.SchliesseDatei(True)

            ' Speichern des Min-Len für spätere Aufrufe
            If Not strAltdatei = String.Empty AndAlso Not strAltfeld = String.Empty Then
                ' m_slistVerkuerzenMinLen caches per reference table and field: -1 means not
                ' looked up yet, 0 means looked up but the table is missing, cannot be opened or
                ' lacks the field, and a positive value is the field's length in the reference
                ' table.
                If Not m_slistVerkuerzenMinLen.ContainsKey(strAltdatei) Then
                    m_slistVerkuerzenMinLen.Add(strAltdatei, New SortedList(Of String, Short))
                End If

                If Not m_slistVerkuerzenMinLen(strAltdatei).ContainsKey(strAltfeld) Then
                    m_slistVerkuerzenMinLen(strAltdatei).Add(strAltfeld, -1)
                End If

                ' Only the first request for a pair opens the reference table; setting 0 before
                ' the lookup means a failed lookup is not retried on later calls.
                If m_slistVerkuerzenMinLen(strAltdatei)(strAltfeld) = -1 Then
                    m_slistVerkuerzenMinLen(strAltdatei)(strAltfeld) = 0
                    If File.Exists(cgDateiPfad & strAltdatei & ".DBF") Then
                        Dim iDat As Integer
                        ' Oeffne returns a positive handle on success; LeseFelder fills fld with
                        ' that table's field layout, and the handle is closed right away.
                        iDat = globale_HIS_Funktionen.Oeffne(CodeBaseHandle, strAltdatei, cgDateiPfad, True)

                        Dim fld() As FIELD4INFO = Nothing
                        If iDat > 0 Then
                            LeseFelder(iDat, fld)
                            d4close(iDat)
                        Else
                            SchreibeProtokoll("Datei " & cgDateiPfad & strAltdatei & " konnte nicht geöffnet werden!", True)
                        End If
                        If Not fld Is Nothing Then
                            For Each f As FIELD4INFO In fld
                                ' The name is compared upper-case because strAltfeld was
                                ' upper-cased when read from DBUPFLEN.
                                If f.fName.ToUpper = strAltfeld Then
                                    m_slistVerkuerzenMinLen(strAltdatei)(strAltfeld) = f.flength
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If

                ' Example: shortening to 10 while the reference field is still 15 long gives
                ' iLaenge = Max(10, 15) = 15, so the shortening never goes below the reference
                ' length.
                If m_slistVerkuerzenMinLen(strAltdatei)(strAltfeld) > 0 Then
                    iLaenge = Math.Max(iLaenge, m_slistVerkuerzenMinLen(strAltdatei)(strAltfeld))
                End If
            End If
        End If

        ' 06.12.2010 Erweiterung um cRet = 3, wenn alte Feldlänge 0,0 
        '       alte Lösung hat Feld nur entfernt, wenn gewünschte Feldlänge ebenfalls 0
        '       falls gewünscht  Feldlänge 0,0, aber ungleich 0,0 in Datenbank, wurde bisher nichts entfernt!

        i = 0
        ' The starting value is the result when the name is not in the list: 1 (add) for a real
        ' length, 0 for a 0,0 request, since an absent field needs no removal.
        If iLaenge = 0 AndAlso iDecimal = 0 Then
            cRet = 0
        Else
            cRet = 1
        End If
        ' The scan stops on the first case-insensitive name match or when i passes the upper
        ' bound; a Nothing list skips it and keeps the starting result. Because i is incremented
        ' after a match too, the matched entry sits at i - 1 afterwards.
        Do While Not bFeldExist And Not fieldinfo Is Nothing
            If UBound(fieldinfo) >= i Then
                If fieldinfo(i).fName.ToUpper = strName.ToUpper Then
                    '06.12.2010 - Erweiterung
                    '               falls Feldlaenge 0,0, aber ungleich 0,0 in Datenbank, wurde bisher nichts entfernt, 
                    '               sondern wieder Feldlänge angepasst
                    If iLaenge = 0 AndAlso iDecimal = 0 Then
                        ' ich will ein Feld der Laenge 0,0, es muss weg
                        cRet = 3
                        bFeldExist = True
                    ElseIf fieldinfo(i).ftype = strTyp AndAlso fieldinfo(i).flength = iLaenge AndAlso fieldinfo(i).fdecimals = iDecimal Then
                        ' Felddefinition war noch OK
                        cRet = 0
                        bFeldExist = True
                    Else
                        ' Feldlänge wurde geändert
                        cRet = 2
                        bFeldExist = True
                    End If
                End If
            Else
                ' Past the end without a match the flag only ends the loop; cRet keeps its
                ' starting value.
                bFeldExist = True
                ' Feld muss neu angelegt werden
            End If
            i = i + 1
        Loop

        ' These hold the entry's values before the change, so the code can tell when widening or
        ' shortening leaves the entry as it was.
        Dim iLaengeInDB As Integer
        Dim iDecimalInDB As Integer

        Select Case cRet
            Case 1
                ' Feld wurde neu angelegt
                SchreibeProtokoll("Erzeuge neues Feld " & strDateiName & " / " & strName & " (" & strInfo & ")", True)
                ' ReDim Preserve on a Nothing array yields a one-element array, so the first field
                ' of a new list lands at index 0; otherwise the array grows by one and the new
                ' entry goes last.
                If fieldinfo Is Nothing Then
                    ReDim Preserve fieldinfo(0)
                Else
                    ReDim Preserve fieldinfo(UBound(fieldinfo) + 1)
                End If
                i = UBound(fieldinfo)
                With fieldinfo(i)
                    .fName = strName
                    .flength = iLaenge
                    .fdecimals = iDecimal
                    .ftype = strTyp
                    .fnulls = 0
                End With
            Case 2
                ' Feldlänge wurde geändert
                ' Rückgabe Unterfunktion i entspricht i + 1
                SchreibeProtokoll("Ändere Feldlänge für Feld " & strDateiName & "/" & strName & " (" & strInfo & ")", True)
                ' A resize is applied only when the type stays the same; the entry at i - 1 is the
                ' match found by the scan.
                If fieldinfo(i - 1).ftype = strTyp Then
                    ' Nur bei gleichem Typ Strukturänderung durchführen
                    iLaengeInDB = fieldinfo(i - 1).flength
                    iDecimalInDB = fieldinfo(i - 1).fdecimals
                    ' Without bVerkuerzen the entry can only grow: max keeps the larger of the
                    ' current and wanted values, e.g. current 20,2 and wanted 15,3 become 20,3.
                    If bVerkuerzen Then
                        ' ACHTUNG!
                        ' Bei Verkürzung muss die Dateigröße ggf. verkleinert werden!
                        ' Nur so ist der Restaura möglich!
                        fieldinfo(i - 1).flength = iLaenge
                        fieldinfo(i - 1).fdecimals = iDecimal
                    Else
                        fieldinfo(i - 1).flength = max(fieldinfo(i - 1).flength, iLaenge)
                        fieldinfo(i - 1).fdecimals = max(fieldinfo(i - 1).fdecimals, iDecimal)
                    End If
                    ' If the entry ends unchanged, e.g. a wanted 15 against 20 without
                    ' bVerkuerzen, the result drops to 0 so the caller sees no structural change.
                    If iLaengeInDB = fieldinfo(i - 1).flength AndAlso iDecimalInDB = fieldinfo(i - 1).fdecimals Then
                        ' Wenn es nichts zu tun gibt, Feld auslassen
                        SchreibeProtokoll("  Feld wird übersprungen!", True)
                        SchreibeProtokoll("  Länge in Datenbank (" & iLaengeInDB & "," & iDecimalInDB & ") größer als Ziellänge (" & iLaenge & "," & iDecimal & ")", True)
                        cRet = 0
                    End If
                Else
                    ' Ausnahmen erlauben
                    Dim bAusnahmeOK As Boolean = False
                    ' The only type change allowed is ERFDAT or AENDDAT going from D to C, both
                    ' with length 8 and no decimals; the entry's type is switched and the result
                    ' stays 2.
                    If strName.ToUpper = "ERFDAT" OrElse strName.ToUpper = "AENDDAT" Then
                        If fieldinfo(i - 1).ftype = "D" AndAlso strTyp = "C" AndAlso fieldinfo(i - 1).flength = 8 AndAlso iLaenge = 8 AndAlso fieldinfo(i - 1).fdecimals = 0 AndAlso iDecimal = 0 Then
                            ' Erlaube dieses Feld zu aendern
                            fieldinfo(i - 1).ftype = strTyp
                            bAusnahmeOK = True
                        End If
                    End If

                    ' Any other type change leaves the entry untouched, shows a blocking message
                    ' box and returns 0.
                    If Not bAusnahmeOK Then
                        ' Nur bei gleichem Typ Strukturänderung durchführen
                        ' Ein Dialogfenster öffnen und ein Feld überspringen
                        MessageBox.Show("Typ-Änderung (" & fieldinfo(i - 1).ftype & "->" & strTyp & ") nicht zulässig! Feld wird übersprungen!", "FEHLER", MessageBoxButtons.OK)
                        SchreibeProtokoll("  Typ-Änderung (" & fieldinfo(i - 1).ftype & "->" & strTyp & ") nicht zulässig! Feld wird übersprungen!", True)
                        cRet = 0
                    End If
                End If
            Case 3

                ' Feld soll entfernt werden
                SchreibeProtokoll("Entferne Feld " & strDateiName & " / " & strName & " (" & strInfo & ")", True)
                ' The new array is one element shorter than the old one, which fits exactly when
                ' the name occurs once.
                Dim fieldinfoNeu(UBound(fieldinfo) - 1) As FIELD4INFO
                Dim iFi As Integer = 0

                For i = 0 To UBound(fieldinfo)
                    ' Every entry whose name differs (case-insensitive) is copied in its old
                    ' order, member by member.
                    If fieldinfo(i).fName.ToUpper <> strName.ToUpper Then
                        fieldinfoNeu(iFi).fName = fieldinfo(i).fName
                        fieldinfoNeu(iFi).flength = fieldinfo(i).flength
                        fieldinfoNeu(iFi).fdecimals = fieldinfo(i).fdecimals
                        fieldinfoNeu(iFi).ftype = fieldinfo(i).ftype
                        fieldinfoNeu(iFi).fnulls = fieldinfo(i).fnulls
                        iFi += 1
                    End If
                Next

                ' Leeres Ende entfernen
                Do While UBound(fieldinfoNeu) >= 0 AndAlso fieldinfoNeu(UBound(fieldinfoNeu)).fName = String.Empty
                    ReDim Preserve fieldinfoNeu(UBound(fieldinfoNeu) - 1)
                Loop

                ' Replacing the ByRef array hands the shortened list back to the caller; trailing
                ' slots with an empty name, left when the name occurred more than once, were
                ' dropped just before.
                fieldinfo = fieldinfoNeu

            Case Else
                ' 0 Feld wurde nicht verändert

        End Select

        ' The caller receives the final code, where a 2 may already have been turned into 0 above.
        NeuesFeld = cRet

    End Function

    ''' <summary>
    ''' Jeder Aufruf legt im übergebenen Pfad die Dateien tempdat.dbf und tempdat2.dbf an
    ''' </summary>
    Private Sub AendereDatei(ByRef fieldinfo() As FIELD4INFO, _
                             ByVal strDateiName As String, _
                             ByVal strPfad As String, _
                             Optional ByVal slistFunktionenNeu As SortedList(Of String, FeldFunktion) = Nothing, _
                             Optional ByVal slistFunktionenAenderung As SortedList(Of String, FeldFunktion) = Nothing)

        ' Rebuilds strDateiName in strPfad with the layout in fieldinfo: records are written into
        ' a new tempdat table, then the original .dbf and .dbt become tempdat2 and tempdat takes
        ' the original name. strPfad is joined directly to file names, so it must end with its
        ' separator.
        Dim iCodeBaseError As Short
        Dim iFeldnameFehler As Short
        Dim iDat1 As Integer
        Dim iDat2 As Integer
        Dim iRet As Short

        ' The brackets are needed because VB names are case-insensitive and iF would otherwise
        ' read as the keyword If.
        Dim [iF] As Integer
        Dim iFDat1 As Integer
        Dim iFDat2 As Integer
        Dim iG As Integer
        Dim iH As Integer
        Dim iI As Integer
        Dim iLen As Integer

        Dim strTemp As String

        ' These lists remember across all records whether a name used by RIGHT or LEFT exists in
        ' the old table or only in the new one, so the probe with field-name errors switched off
        ' runs once per name.
        Dim strAlteFelder As List(Of String) = New List(Of String)
        Dim strNeueFelder As List(Of String) = New List(Of String)

        strPfad = strPfad.Trim

        lblAktion.Text = "Erweitere Datei ..."
        SchreibeProtokoll("Erweitere Datei " & strDateiName, True)
        Me.Refresh()

        Try
            ' Leftovers of an earlier run are deleted first so that d4createData can create
            ' tempdat; a failed delete only shows a message and processing goes on.
            File.Delete(strPfad & "tempdat.dbf")
        Catch ex As Exception
            MsgBox("Fehler beim Löschen von Tempdat.dbf " & ex.Message)
        End Try
        Try
            File.Delete(strPfad & "tempdat.dbt")
        Catch ex As Exception
            MsgBox("Fehler beim Löschen von Tempdat.dbt " & ex.Message)
        End Try
        ' The new table is created from fieldinfo; on failure the method returns before the old
        ' table is opened, leaving all files untouched.
        iDat2 = d4createData(CodeBaseHandle, strPfad & "tempdat", fieldinfo)
        If iDat2 = 0 Then
            SchreibeProtokoll("Datei " & strPfad & "tempdat konnte nicht erzeugt werden !", True)
            Exit Sub
        End If
        iDat1 = globale_HIS_Funktionen.Oeffne(CodeBaseHandle, strDateiName, strPfad, True)

        ' Moving to the last record makes d4recNo return the highest record number, which serves
        ' as the progress bar maximum and record count.
        iRet = d4bottom(iDat1)
        ProgressBar1.Maximum = d4recNo(iDat1)
        iG = d4recNo(iDat1)
        ' Progress interval is CInt(iG / 5000) * 10, at least 1. Example: 120000 records give 24 *
        ' 10 = 240, so the display updates every 240th record; 2000 records give CInt(0.4) = 0 and
        ' thus an interval of 1.
        iI = max(1, CInt((iG / 5000)) * 10)

        lblLetzterSatz.Text = iG
        lblLetzterSatz.Refresh()
        ' Field-name errors are switched off and the old setting saved, so d4field returns 0 for
        ' names missing in the other table instead of raising an error; the setting is restored
        ' after the loop.
        iCodeBaseError = code4errFieldName(CodeBaseHandle, 0)
        iRet = d4top(iDat1)
        ' d4top and d4skip return 0 while positioned on a record; any other value ends the loop.
        Do While iRet = 0

            iH = d4recNo(iDat1)
            ' The display is repainted on the first record, on every record of tables under 1000
            ' records, and otherwise on every iI-th record; DoEvents keeps the form responsive.
            If iH = 1 Or iG < 1000 Or iH Mod iI = 0 Then
                ProgressBar1.Value = iH
                lblSatzNr.Text = iH
                lblSatzNr.Refresh()
                Application.DoEvents()
            End If
            ' Each source record yields exactly one new record started blank, so fields the old
            ' table lacks stay blank unless a function fills them.
            d4appendStart(iDat2, 0)
            d4blank(iDat2)
            ' Kommt ein gelöschter Satz rein, so soll er nur als solches im Ergebnis auftauchen
            ' Alle weiteren Befehle würden nichts verändern, insbesondere keine Felder die WORKSTATION enthalten!
            Dim bDeleted As Boolean = d4deleted(iDat1) > 0
            ' Fields are matched by name with d4field; a source field with no counterpart in the
            ' new layout is dropped.
            For [iF] = 1 To d4numFields(iDat1)
                iFDat1 = d4fieldJ(iDat1, [iF])
                iFDat2 = d4field(iDat2, f4name(iFDat1))
                If iFDat2 > 0 Then
                    ' Memo fields are copied through their string value, since their text lives in
                    ' the .dbt file; all other types use f4assignField.
                    If Not f4type(iFDat1) = Asc("M") Then

                        ' Wenn die Datei umstrukturiert wird, dann werden Felder die ERFDAT und AENDDAT heissen müssen
                        ' vom Typ C sein und nicht vom typ D. Dadurch kann es passieren, daß das Datum wie folgt ankommt!
                        ' DATEI IST VEALTET -> BAUSTELLE
                        ' 2006.04.26
                        ' Sonst kommt das hier an:  "2006428" -> 4 Byte leer und den Rest so wie er kommt


                        If f4name(iFDat1).ToUpper = "ERFDAT" OrElse f4name(iFDat1).ToUpper = "AENDDAT" Then
                            ' A D-typed ERFDAT or AENDDAT going into a C field is copied as its
                            ' f4str string; every other combination uses the plain field copy.
                            If f4type(iFDat1) = Asc("D") AndAlso f4type(iFDat2) = Asc("C") Then
                                strTemp = f4str(iFDat1)
                                f4assign(iFDat2, strTemp)
                            Else
                                f4assignField(iFDat2, iFDat1)
                            End If
                        Else
                            f4assignField(iFDat2, iFDat1)
                        End If

                    Else
                        strTemp = f4memoStr(iFDat1)
                        f4memoAssign(iFDat2, strTemp)
                    End If

                End If
            Next

            ' Neue Funktionen
            ' Geben was in slistFunktionenNeu ist, dann ändern
            ' sonst NICHTS tun!
            If (Not bDeleted) And (Not slistFunktionenNeu Is Nothing) Then
                For Each item As KeyValuePair(Of String, FeldFunktion) In slistFunktionenNeu
                    With item.Value

                        ' Zielfeld feststellen 
                        iFDat2 = d4field(iDat2, .m_strFeld)

                        If .m_strFunktion.ToUpper.StartsWith("FIELD(") AndAlso .m_strFunktion.ToUpper.EndsWith(")") Then
                            strTemp = .m_strFunktion.Substring(6, .m_strFunktion.Length - 7)
                            ' FIELD reads its source from the new record, so it sees values
                            ' already copied or set by earlier functions in this loop.
                            iFDat1 = d4field(iDat2, strTemp)
                            If Not f4type(iFDat1) = Asc("M") Then
                                f4assignField(iFDat2, iFDat1)
                            Else
                                strTemp = f4memoStr(iFDat1)
                                f4memoAssign(iFDat2, strTemp)
                            End If
                        ElseIf .m_strFunktion.ToUpper.StartsWith("VARSTR(") AndAlso .m_strFunktion.ToUpper.EndsWith(")") Then
                            strTemp = .m_strFunktion.Substring(7, .m_strFunktion.Length - 8)
                            ' VARSTR, VARDBL and VARINT look the argument up in slistVarStr,
                            ' slistVarDbl and slistVarInt; a missing key leaves the target as
                            ' copied.
                            If slistVarStr.ContainsKey(strTemp) Then
                                f4assign(iFDat2, slistVarStr(strTemp))
                            End If
                        ElseIf .m_strFunktion.ToUpper.StartsWith("VARDBL(") AndAlso .m_strFunktion.ToUpper.EndsWith(")") Then
                            strTemp = .m_strFunktion.Substring(7, .m_strFunktion.Length - 8)
                            If slistVarDbl.ContainsKey(strTemp) Then
                                f4assignDouble(iFDat2, slistVarDbl(strTemp))
                            End If
                        ElseIf .m_strFunktion.ToUpper.StartsWith("VARINT(") AndAlso .m_strFunktion.ToUpper.EndsWith(")") Then
                            strTemp = .m_strFunktion.Substring(7, .m_strFunktion.Length - 8)
                            If slistVarInt.ContainsKey(strTemp) Then
                                f4assignLong(iFDat2, slistVarInt(strTemp))
                            End If
                        ElseIf .m_strFunktion.ToUpper.StartsWith("CONSTSTR(") AndAlso .m_strFunktion.ToUpper.EndsWith(")") Then
                            ' CONSTSTR writes the argument text itself, e.g. CONSTSTR(J) writes J.
                            strTemp = .m_strFunktion.Substring(9, .m_strFunktion.Length - 10)
                            f4assign(iFDat2, strTemp)
                        End If


                    End With
                Next
            End If

            ' Change functions run after all new-field functions, so they can read fields those
            ' functions filled.
            If (Not bDeleted) And (Not slistFunktionenAenderung Is Nothing) Then
                For Each item As KeyValuePair(Of String, FeldFunktion) In slistFunktionenAenderung
                    With item.Value

                        ' Zielfeld feststellen 
                        iFDat2 = d4field(iDat2, .m_strFeld)

                        ' PUTGR with an empty argument uses the target field itself as source;
                        ' only a C-typed source is handled.
                        If .m_strFunktion.ToUpper.StartsWith("PUTGR(") AndAlso .m_strFunktion.ToUpper.EndsWith(")") Then
                            strTemp = .m_strFunktion.Substring(6, .m_strFunktion.Length - 7)

                            If strTemp = String.Empty Then
                                strTemp = .m_strFeld
                            End If

                            iFDat1 = d4field(iDat2, strTemp)
                            If f4type(iFDat1) = Asc("C") Then
                                ' The numeric value is right-aligned to the target length, e.g. 42
                                ' into a field of length 6 becomes four spaces and 42; a value of
                                ' 0 gives an empty string.
                                If f4long(iFDat1) <> 0 Then
                                    strTemp = CStr(f4long(iFDat1)).PadLeft(f4len(iFDat2))
                                Else
                                    strTemp = ""
                                End If
                                f4assign(iFDat2, strTemp)
                            End If

                        ' STRZERO reads a C field of the new record; a blank value stays as read,
                        ' otherwise its numeric value is formatted with ToStringZero at the target
                        ' field's length.
                        ElseIf .m_strFunktion.ToUpper.StartsWith("STRZERO(") AndAlso .m_strFunktion.ToUpper.EndsWith(")") Then
                            strTemp = .m_strFunktion.Substring(8, .m_strFunktion.Length - 9)

                            iFDat1 = d4field(iDat2, strTemp)

                            If f4type(iFDat1) = Asc("C") Then
                                strTemp = f4str(iFDat1)

                                If Not strTemp.Trim = String.Empty Then
                                    strTemp = f4long(iFDat1).ToStringZero(f4len(iFDat2))
                                End If

                                f4assign(iFDat2, strTemp)
                            End If

                        ElseIf .m_strFunktion.ToUpper.StartsWith("RIGHT(") AndAlso .m_strFunktion.ToUpper.EndsWith(")") Then
                            ' RIGHT(FELD,10)   --> Zielfeldlänge
                            ' RIGHT(FELD,20)   --> Zielfeldlänge 19

                            strTemp = .m_strFunktion.Substring(6, .m_strFunktion.Length - 7)

                            ' An optional length follows the comma; without one, the target length
                            ' is used. E.g. RIGHT(NR,10) gives the argument NR,10, iLen 10 and
                            ' source name NR.
                            If .m_strFunktion.ToUpper.Contains(",") Then
                                iLen = HISValInt(strTemp.Substring(strTemp.IndexOf(",") + 1))
                                strTemp = strTemp.Substring(0, strTemp.IndexOf(","))
                            Else
                                iLen = f4len(iFDat2)
                            End If

                            ' A name found in the old table is read from the old record; a name
                            ' that exists only in the new layout is read from the new record.
                            If strAlteFelder.Contains(strTemp) Then
                                iFDat1 = d4field(iDat1, strTemp)
                            ElseIf strNeueFelder.Contains(strTemp) Then
                                iFDat1 = d4field(iDat2, strTemp)
                            Else
                                ' For a name not seen before, field-name errors are forced off for
                                ' one probe of the old table and then restored, and the result
                                ' decides which cache list the name joins.
                                iFeldnameFehler = code4errFieldName(CodeBaseHandle, 0)
                                iFDat1 = d4field(iDat1, strTemp)
                                code4errFieldName(CodeBaseHandle, iFeldnameFehler)
                                If iFDat1 > 0 Then
                                    strAlteFelder.Add(strTemp)
                                Else
                                    strNeueFelder.Add(strTemp)
                                    iFDat1 = d4field(iDat2, strTemp)
                                End If
                            End If

                            ' Es gibt für jedes Feld drei Test: Existiert es, ist es bereits migriert worden, 
                            ' ist es nagelneu?
                            If f4type(iFDat1) = Asc("C") Then
                                strTemp = f4str(iFDat1)
                                If Not strTemp.Trim = String.Empty Then
                                    ' Lässt nur von rechts genau die werte zu
                                    ' ACHTUNG Es können auch ggf. Leerzeichen mitkommen
                                    ' in Feldern die verflucht lang sind!
                                    If Not strTemp.Length <= iLen Then
                                        ' Only longer values are cut, e.g. ABCDEFGHIJKL (12
                                        ' characters) with iLen 10 keeps the last ten, CDEFGHIJKL;
                                        ' trailing blanks of a padded field count as characters.
                                        strTemp = strTemp.Substring(strTemp.Length - iLen)
                                    End If
                                End If
                                f4assign(iFDat2, strTemp)
                            End If

                        ElseIf .m_strFunktion.ToUpper.StartsWith("LEFT(") AndAlso .m_strFunktion.ToUpper.EndsWith(")") Then
                            ' LEFT(FELD,5)   --> Zielfeldlänge
                            ' LEFT(FELD,10)  --> Zielfeldlänge 9

                            strTemp = .m_strFunktion.Substring(5, .m_strFunktion.Length - 6)
                            ' LEFT parses its argument and finds its source field exactly as RIGHT
                            ' does.
                            If .m_strFunktion.ToUpper.Contains(",") Then
                                iLen = HISValInt(strTemp.Substring(strTemp.IndexOf(",") + 1))
                                strTemp = strTemp.Substring(0, strTemp.IndexOf(","))
                            Else
                                iLen = f4len(iFDat2)
                            End If

                            If strAlteFelder.Contains(strTemp) Then
                                iFDat1 = d4field(iDat1, strTemp)
                            ElseIf strNeueFelder.Contains(strTemp) Then
                                iFDat1 = d4field(iDat2, strTemp)
                            Else
                                iFeldnameFehler = code4errFieldName(CodeBaseHandle, 0)
                                iFDat1 = d4field(iDat1, strTemp)
                                code4errFieldName(CodeBaseHandle, iFeldnameFehler)
                                If iFDat1 > 0 Then
                                    strAlteFelder.Add(strTemp)
                                Else
                                    strNeueFelder.Add(strTemp)
                                    iFDat1 = d4field(iDat2, strTemp)
                                End If
                            End If

                            ' Es gibt für jedes Feld drei Test: Existiert es, ist es bereits migriert worden, 
                            ' ist es nagelneu?
                            If f4type(iFDat1) = Asc("C") Then
                                strTemp = f4str(iFDat1)
                                ' Bei Leerstring ist Substring ungültig
                                If Not strTemp.Trim = String.Empty Then
                                    If Not strTemp.Length <= iLen Then
                                        ' With the same twelve characters and iLen 5, LEFT keeps
                                        ' ABCDE.
                                        strTemp = strTemp.Substring(0, iLen)
                                    End If
                                End If
                                f4assign(iFDat2, strTemp)
                            End If

                        ElseIf .m_strFunktion.ToUpper = "CYVIMEXBESTNR10" Then
                            ' #FELD#BH_LFINER#Funktion#CYVIMEXBESTNR10#Typ#C#DatenbankANY
                            ' Vorstehendes Beispiel dient zur Erweiterung der Bestellnummer des Schuhlieferanten um 1 Stelle 

                            iFDat1 = iFDat2 ' .m_strFeld steht bereits in iFDat2!
                            ' The value rewritten is the target field as already copied from the
                            ' old record: its first three characters, then a 0, then the next six,
                            ' e.g. ABC123456 becomes ABC0123456.
                            If f4type(iFDat1) = Asc("C") Then
                                strTemp = f4str(iFDat1)
                                If Not strTemp.Trim = String.Empty Then
                                    strTemp = strTemp.Substring(0, 3) & "0" & strTemp.Substring(3, 6)
                                End If
                                f4assign(iFDat2, strTemp)
                            End If


                        End If

                    End With
                Next
            End If


            ' The record is appended only after all functions; a deleted source record is appended
            ' and then marked deleted, so the copy keeps its state.
            d4append(iDat2)

            If bDeleted Then
                d4delete(iDat2)
            End If

            iRet = d4skip(iDat1, 1)
        Loop
        ' Both tables are closed before any file is moved.
        d4close(iDat1)
        d4close(iDat2)

        ' This puts back the field-name error setting saved before the loop.
        iRet = code4errFieldName(CodeBaseHandle, iCodeBaseError)

        Try
            ' The previous backup is removed so that the current original can take the name
            ' tempdat2; after success, tempdat2 holds the table as it was before this call until
            ' the next call.
            File.Delete(strPfad & "tempdat2.dbf")
        Catch ex As Exception
            MsgBox("Fehler beim Löschen von Tempdat2.dbf " & ex.Message)
        End Try
        Try
            File.Delete(strPfad & "tempdat2.dbt")
        Catch ex As Exception
            MsgBox("Fehler beim Löschen von Tempdat2.dbt " & ex.Message)
        End Try
        Try

            ' Swap order: first the original .dbf goes to tempdat2.dbf, then tempdat.dbf takes the
            ' original name; if the second move fails, the backup is moved back.
            File.Move(strPfad & strDateiName & ".dbf", strPfad & "tempdat2.dbf")
            Try
                File.Move(strPfad & "tempdat.dbf", strPfad & strDateiName & ".dbf")
                ' An existing memo file is moved to tempdat2.dbt; if placing the new memo file
                ' fails, including when tempdat.dbt does not exist and FileInfo.Length throws, the
                ' old memo file is moved back to the original name.
                If File.Exists(strPfad & strDateiName & ".dbt") Then
                    Try
                        File.Move(strPfad & strDateiName & ".dbt", strPfad & "tempdat2.dbt")
                        Try
                            ' Kann sein das tempdat nicht existiert, weil  da ein Memofeld drin ist
                            ' memo -> nichts -> memo oder hier entsteht das memo erst neu!
                            If New FileInfo(strPfad & "tempdat.dbt").Length = 4 Then
                                File.Copy(cgDateiPfad & "DUMMY.dbt", strPfad & strDateiName & ".dbt")
                            Else
                                File.Move(strPfad & "tempdat.dbt", strPfad & strDateiName & ".dbt")
                            End If
                        Catch ex1 As Exception
                            File.Move(strPfad & "tempdat2.dbt", strPfad & strDateiName & ".dbt")
                        End Try
                    Catch ex2 As Exception
                        MsgBox("Die Datei " & strDateiName & " konnte nicht korrekt erweitert werden. Evtl. ist diese Datei von einem anderen Arbeitsplatz geöffnet. Bitte schliessen Sie die entsprechende Anwendung, und versuchen Sie es dann nochmals.")
                    End Try
                ElseIf File.Exists(strPfad & "tempdat.dbt") Then
                    Try
                        ' Only a new table that has a memo when the old one had none comes here;
                        ' the copy rule matches 578, and errors are reported.
                        If New FileInfo(strPfad & "tempdat.dbt").Length = 4 Then
                            File.Copy(cgDateiPfad & "DUMMY.dbt", strPfad & strDateiName & ".dbt")
                        Else
                            File.Move(strPfad & "tempdat.dbt", strPfad & strDateiName & ".dbt")
                        End If
                    Catch ex As Exception
                        SchreibeProtokoll("Die Memodatei zu " & strDateiName & " konnte nicht erzeugt werden. " & ex.Message, True)
                    End Try
                End If
            Catch ex3 As Exception
                File.Move(strPfad & "tempdat2.dbf", strPfad & strDateiName & ".dbf")
            End Try
        Catch ex4 As Exception
            MsgBox("Die Datei " & strDateiName & " konnte nicht korrekt erweitert werden. Evtl. ist diese Datei von einem anderen Arbeitsplatz geöffnet. Bitte schliessen Sie die entsprechende Anwendung, und versuchen Sie es dann nochmals.")
        End Try

    End Sub

    ''' <summary>
    ''' Creates an empty table cPfad &amp; cDateiName with the given field layout and closes it at
    ''' once; a failure only shows a message.
    ''' </summary>
    Private Sub ErzeugeDatei(ByVal cDateiName As String, ByRef fieldinfo() As FIELD4INFO, ByVal cPfad As String)

        lblAktion.Text = "Erzeuge Datei " & cDateiName
        SchreibeProtokoll("Erzeuge Datei " & cDateiName & vbCrLf, True)
        Me.Refresh()
        Dim iDat As Integer = d4createData(CodeBaseHandle, cPfad & cDateiName, fieldinfo)
        If iDat = 0 Then
            MsgBox("Datei " & cDateiName & " konnte nicht erzeugt werden !")
        End If
        d4close(iDat)

    End Sub

    Private Sub checkDoppelteFelder()
        Dim cSuch As String
        Dim fldvorher() As FIELD4INFO = Nothing
        Dim fldnachher() As FIELD4INFO = Nothing
        Dim iDat As Integer
        ' Each .dbf in cgDateiPfad is opened and read twice with LeseFelder, the second time with
        ' the extra argument True; when the second list is shorter, the table is rebuilt from that
        ' list through AendereDatei, which copies values by field name.
        For Each cSuch In SafeDir(cgDateiPfad & "*.dbf", Microsoft.VisualBasic.FileAttribute.Normal)
            iDat = globale_HIS_Funktionen.Oeffne(CodeBaseHandle, cSuch, cgDateiPfad, True)
            If iDat > 0 Then

                LeseFelder(iDat, fldvorher)
                LeseFelder(iDat, fldnachher, True)
                d4close(iDat)
                If fldnachher.Length < fldvorher.Length Then
                    AendereDatei(fldnachher, Path.GetFileNameWithoutExtension(cSuch), cgDateiPfad)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Walks every record of ARTI_ART, deleted ones included, and sets BUCHEN to J wherever it is
    ''' blank; nothing happens if the table cannot be opened.
    ''' </summary>
    Private Sub checkARTIART_BUCHEN()

        ' Umgang mit "TRUE"-Wert, wenn das Feld noch nicht belegt war

        Dim iDat As Integer
        Dim iRet As Short
        iDat = globale_HIS_Funktionen.Oeffne(CodeBaseHandle, "ARTI_ART", cgDateiPfad, True)
        If iDat > 0 Then

            iRet = d4top(iDat)
            Do While iRet = 0
                If GetStringFeldTrim(iDat, "BUCHEN") = String.Empty Then
                    SetStringFeld(iDat, "BUCHEN", "J")
                End If
                iRet = d4skip(iDat, 1)
            Loop
            d4close(iDat)
        End If
    End Sub

    ''' <summary>
    ''' Rewrites PERSNUMMER in non-deleted PERSPROV records whose trimmed value is shorter than the
    ''' reference width, and returns how many records changed; the result is 0 when the table cannot
    ''' be opened.
    ''' </summary>
    Private Function checkPERSPROV_NUMMER() As Integer
        Dim icount As Integer = 0
        Dim iDat As Integer
        Dim iRet As Short
        Dim iStlen As Integer = 6
        iDat = globale_HIS_Funktionen.Oeffne(CodeBaseHandle, "PERSPROV", cgDateiPfad, True)
        If iDat > 0 Then
            iRet = d4top(iDat)
            ' The width is the untrimmed length of the first record's PERSNUMMER; e.g. with width
            ' 6 a value of 42 trims to length 2 < 6, so the record is rewritten with StrZero of 42
            ' at width 6 and counted.
            iStlen = GetStringFeld(iDat, "PERSNUMMER").Length
            Do While iRet = 0
                If d4deleted(iDat) = 0 Then
                    If GetStringFeldTrim(iDat, "PERSNUMMER").Length < iStlen Then
                        icount += 1
                        SetStringFeld(iDat, "PERSNUMMER", StrZero(HISValInt(GetStringFeldTrim(iDat, "PERSNUMMER")), iStlen))
                    End If
                End If
                iRet = d4skip(iDat, 1)
            Loop
            d4close(iDat)
        End If
        Return icount
    End Function

End Class
