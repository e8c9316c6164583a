''' <summary>
''' Provides typed read and write helpers for named fields of a table's current record through
''' CodeBase calls. It also opens DBF tables with repair and lock handling, copies and recreates
''' table structures, stamps and decodes the four-character AZ time field, and builds NTX indexes.
''' Most helpers work the same way: they switch off the field-name error on the module-level handle
''' cb, find the field with d4field, show a German message and return a neutral value when the field
''' is missing, then switch the setting back. Field handles act on the current record, so callers
''' must position the table first. AZ holds seconds since the epoch date in the code, stored low
''' byte first; AZSetz writes it, and AZ2Datum and DBFKopieren read it.
''' </summary>
<CLSCompliant(False)> Public Module globale_HIS_Funktionen

    '#####################################################################################
    'String-Funktionen
    '#####################################################################################
    Function GetStringFeldTrim(ByRef db As Integer, ByVal strFeldName As String) As String

        Dim feld As Integer
        Dim i As Short

        ' Passing 0 stops the library from raising its own error for an unknown field name. A
        ' missing field then shows only as d4field returning 0, which the message below reports.
        ' The previous setting is kept in i.
        i = code4errFieldName(cb, 0)
        feld = d4field(db, strFeldName)

        If feld = 0 Then
            MsgBox("Feld " + Chr(34) + strFeldName + Chr(34) + " in Datei " + Chr(34) + d4alias(db) + Chr(34) + " nicht gefunden !")
            GetStringFeldTrim = ""
        Else
            ' The padded fixed-width text is trimmed before the OEM-to-ANSI conversion, so
            ' trailing blanks never reach the caller.
            GetStringFeldTrim = Oem2Ansi(Trim(f4str(feld)), False)
        End If

        ' Switches unknown-field errors back on for CodeBase calls made outside these helpers.
        Call code4errFieldName(cb, -1)

    End Function

    Function GetStringFeld(ByRef db As Integer, ByVal strFeldName As String) As String

        Dim feld As Integer
        Dim i As Short

        i = code4errFieldName(cb, 0)
        feld = d4field(db, strFeldName)

        If feld = 0 Then
            MsgBox("Feld " + Chr(34) + strFeldName + Chr(34) + " in Datei " + Chr(34) + d4alias(db) + Chr(34) + " nicht gefunden !")
            GetStringFeld = ""
        Else
            ' Unlike GetStringFeldTrim, the padding is kept, so the result has the full field
            ' width.
            GetStringFeld = Oem2Ansi(f4str(feld), False)
        End If

        Call code4errFieldName(cb, -1)

    End Function

    Function GetStringFeldI(ByRef db As Integer, ByVal strFeldName As String) As String

        Dim feld As Integer
        ' Returns the raw field text without OEM conversion and without changing the field-name
        ' error setting. The matching setter is SetStringFeldI.
        feld = d4field(db, strFeldName)
        If feld = 0 Then
            MsgBox("Feld " + Chr(34) + strFeldName + Chr(34) + " in Datei " + Chr(34) +
            d4alias(db) + Chr(34) + " nicht gefunden !")
            Return ""
        End If
        Return f4str(feld)

    End Function

    Sub SetStringFeld(ByRef db As Integer, ByVal strFeldName As String, ByVal strFeldInhalt As String)

        Dim feld As Integer
        Dim i As Short

        i = code4errFieldName(cb, 0)
        ' The value is converted from ANSI to OEM and written into the current record, so the
        ' table must already be positioned, or a record appended, before the call.
        feld = d4field(db, strFeldName)
        If feld = 0 Then
            MsgBox("Feld " + Chr(34) + strFeldName + Chr(34) + " in Datei " + Chr(34) +
            d4alias(db) + Chr(34) + " nicht gefunden !")
        Else : f4assign(feld, Ansi2Oem(strFeldInhalt))
        End If

        ' Unlike most helpers here, this one restores the saved setting i instead of -1.
        Call code4errFieldName(cb, i)
    End Sub

    Sub SetStringFeldI(ByRef db As Integer, ByVal strFeldName As String, ByVal strFeldInhalt As String)

        Dim feld As Integer
        ' Writes the text unconverted, mirroring GetStringFeldI, and leaves the field-name error
        ' setting as it is.
        feld = d4field(db, strFeldName)
        If feld = 0 Then
            MsgBox("Feld " + Chr(34) + strFeldName + Chr(34) + " in Datei " + Chr(34) +
            d4alias(db) + Chr(34) + " nicht gefunden !")
        Else : f4assign(feld, strFeldInhalt)
        End If
    End Sub

    '#####################################################################################
    'Memo-String-Funktionen
    '#####################################################################################
    Function GetMemoFeld(ByRef db As Integer, ByVal strFeldName As String) As String

        Dim feld As Integer
        Dim i As Short

        i = code4errFieldName(cb, 0)
        ' Memo contents are read with f4memoStr and converted from OEM to ANSI. A missing field
        ' gives an empty string.
        feld = d4field(db, strFeldName)
        If feld = 0 Then
            MsgBox("Feld " + Chr(34) + strFeldName + Chr(34) + " in Datei " + Chr(34) +
            d4alias(db) + Chr(34) + " nicht gefunden !")
            GetMemoFeld = ""
        Else : GetMemoFeld = Oem2Ansi(f4memoStr(feld), False)
        End If

        Call code4errFieldName(cb, -1)

    End Function

    Sub SetMemoFeld(ByRef db As Integer, ByVal strFeldName As String, ByVal strFeldInhalt As String)

        Dim feld As Integer
        Dim i As Short

        i = code4errFieldName(cb, 0)
        ' Memo text is converted to OEM before f4memoAssign, the reverse of GetMemoFeld.
        feld = d4field(db, strFeldName)

        If feld = 0 Then
            MsgBox("Feld " + Chr(34) + strFeldName + Chr(34) + " in Datei " + Chr(34) +
            d4alias(db) + Chr(34) + " nicht gefunden !")
        Else : f4memoAssign(feld, Ansi2Oem(strFeldInhalt))
        End If

        Call code4errFieldName(cb, -1)
    End Sub

    '#####################################################################################
    'Long-Funktionen get/set/add
    '#####################################################################################
    Function GetLongFeld(ByRef db As Integer, ByVal strFeldName As String) As Integer

        Dim feld As Integer
        Dim i As Short

        i = code4errFieldName(cb, 0)
        feld = d4field(db, strFeldName)
        If feld = 0 Then
            MsgBox("Feld " + Chr(34) + strFeldName + Chr(34) + " in Datei " + Chr(34) +
            d4alias(db) + Chr(34) + " nicht gefunden !")
            GetLongFeld = 0
        Else
            ' A missing field returns 0, so callers can tell it from a stored zero only by the
            ' message box.
            GetLongFeld = f4long(feld)
        End If

        Call code4errFieldName(cb, -1)

    End Function

    Sub SetLongFeld(ByRef db As Integer, ByVal strFeldName As String, ByVal iFeldInhalt As Integer)

        Dim feld As Integer
        Dim i As Short

        i = code4errFieldName(cb, 0)
        feld = d4field(db, strFeldName)

        If feld = 0 Then
            MsgBox("Feld " + Chr(34) + strFeldName + Chr(34) + " in Datei " + Chr(34) +
            d4alias(db) + Chr(34) + " nicht gefunden !")
        Else : f4assignLong(feld, iFeldInhalt)
        End If

        Call code4errFieldName(cb, -1)
    End Sub

    Sub AddLongFeld(ByRef db As Integer, ByVal strFeldName As String, ByVal iFeldInhalt As Integer)
        Dim feld As Integer
        Dim i As Short

        i = code4errFieldName(cb, 0)

        ' Read-modify-write on the current record: for example, stored 40 with iFeldInhalt -15
        ' becomes 25, so negative amounts subtract.
        feld = d4field(db, strFeldName)

        If feld = 0 Then
            MsgBox("Feld " + Chr(34) + strFeldName + Chr(34) + " in Datei " + Chr(34) +
            d4alias(db) + Chr(34) + " nicht gefunden !")
        Else : f4assignLong(feld, f4long(feld) + iFeldInhalt)
        End If

        Call code4errFieldName(cb, -1)
    End Sub

    '#####################################################################################
    'Integer-Funktionen get/set/add
    '#####################################################################################
    Function GetIntFeld(ByRef db As Integer, ByVal strFeldName As String) As Integer

        Dim feld As Integer
        Dim i As Short

        i = code4errFieldName(cb, 0)
        ' Behaves like GetLongFeld; both read through f4long.
        feld = d4field(db, strFeldName)

        If feld = 0 Then
            MsgBox("Feld " + Chr(34) + strFeldName + Chr(34) + " in Datei " + Chr(34) +
            d4alias(db) + Chr(34) + " nicht gefunden !")
            GetIntFeld = 0
        Else : GetIntFeld = f4long(feld)
        End If

        Call code4errFieldName(cb, -1)
    End Function

    Sub SetIntFeld(ByRef db As Integer, ByVal strFeldName As String, ByVal iFeldInhalt As Integer)
        Dim feld As Integer
        Dim i As Short

        i = code4errFieldName(cb, 0)
        feld = d4field(db, strFeldName)

        If feld = 0 Then
            MsgBox("Feld " + Chr(34) + strFeldName + Chr(34) + " in Datei " + Chr(34) +
            d4alias(db) + Chr(34) + " nicht gefunden !")
        Else : f4assignLong(feld, iFeldInhalt)
        End If

        Call code4errFieldName(cb, -1)
    End Sub

    Sub AddIntFeld(ByRef db As Integer, ByVal strFeldName As String, ByVal iFeldInhalt As Integer)
        Dim feld As Integer
        Dim i As Short

        i = code4errFieldName(cb, 0)

        ' Same arithmetic as AddLongFeld, for example 7 + 3 stores 10.
        feld = d4field(db, strFeldName)

        If feld = 0 Then
            MsgBox("Feld " + Chr(34) + strFeldName + Chr(34) + " in Datei " + Chr(34) +
            d4alias(db) + Chr(34) + " nicht gefunden !")
        Else : f4assignLong(feld, f4long(feld) + iFeldInhalt)
        End If

        Call code4errFieldName(cb, -1)
    End Sub

    '#####################################################################################
    'UInt64-Funktionen get/set/add
    '#####################################################################################
    Function GetUInt64Feld(ByRef db As Integer, ByVal strFeldName As String) As System.UInt64

        Dim feld As Integer
        Dim ui64Rueckgabe As System.UInt64 = 0
        Dim strText As String
        Dim i As Short

        i = code4errFieldName(cb, 0)
        feld = d4field(db, strFeldName)

        If feld = 0 Then
            MsgBox("Feld " + Chr(34) + strFeldName + Chr(34) + " in Datei " + Chr(34) + d4alias(db) + Chr(34) + " nicht gefunden !")
        Else
            ' The value is parsed from the field text instead of going through f4long, whose
            ' result here is an Integer.
            strText = Trim(f4str(feld))
            ' Blank or non-numeric text leaves 0. Text that IsNumeric accepts but UInt64 cannot
            ' hold, such as "-5" or "1.5", also gives 0, because TryParse resets the result when
            ' it fails.
            If strText <> String.Empty AndAlso IsNumeric(strText) Then System.UInt64.TryParse(strText, ui64Rueckgabe)
        End If

        Call code4errFieldName(cb, -1)

        GetUInt64Feld = ui64Rueckgabe

    End Function

    Sub SetUInt64Feld(ByRef db As Integer, ByVal strFeldName As String, ByVal iFeldInhalt As System.UInt64)

        Dim feld As Integer
        Dim i As Short

        i = code4errFieldName(cb, 0)
        feld = d4field(db, strFeldName)

        If feld = 0 Then
            MsgBox("Feld " + Chr(34) + strFeldName + Chr(34) + " in Datei " + Chr(34) + d4alias(db) + Chr(34) + " nicht gefunden !")
        Else
            ' The number is stored as plain decimal text; for example 12345 becomes "12345".
            f4assign(feld, iFeldInhalt.ToString)
        End If

        Call code4errFieldName(cb, -1)
    End Sub

    '#####################################################################################
    'Boolean-Funktionen get/set
    '#####################################################################################
    Function GetBoolFeld(ByRef db As Integer, ByVal strFeldName As String) As Boolean

        Dim feld As Integer
        Dim i As Short

        i = code4errFieldName(cb, 0)
        feld = d4field(db, strFeldName)

        If feld = 0 Then
            MsgBox("Feld " + Chr(34) + strFeldName + Chr(34) + " in Datei " + Chr(34) +
            d4alias(db) + Chr(34) + " nicht gefunden !")
            GetBoolFeld = False
        ElseIf UCase(f4str(feld)) = "T" Or UCase(f4str(feld)) = "Y" Then
            GetBoolFeld = True
        Else
            GetBoolFeld = False
        End If

        Call code4errFieldName(cb, -1)
    End Function

    Sub SetBoolFeld(ByRef db As Integer, ByVal strFeldName As String, ByVal bFeldInhalt As Boolean)
        Dim feld As Integer
        Dim i As Short

        i = code4errFieldName(cb, 0)
        feld = d4field(db, strFeldName)
        If feld = 0 Then
            MsgBox("Feld " + Chr(34) + strFeldName + Chr(34) + " in Datei " + Chr(34) +
            d4alias(db) + Chr(34) + " nicht gefunden !")
        Else
            ' Always writes "T" or "F", so the value reads back through GetBoolFeld unchanged.
            If bFeldInhalt = True Then f4assign(feld, "T") Else f4assign(feld, "F")
        End If

        Call code4errFieldName(cb, -1)
    End Sub

    '#####################################################################################
    'Double-Funktionen get/set/add
    '#####################################################################################
    Function GetDoubleFeld(ByRef db As Integer, ByVal strFeldName As String) As Double

        Dim feld As Integer
        Dim i As Short

        i = code4errFieldName(cb, 0)
        feld = d4field(db, strFeldName)

        If feld = 0 Then
            MsgBox("Feld " + Chr(34) + strFeldName + Chr(34) + " in Datei " + Chr(34) +
            d4alias(db) + Chr(34) + " nicht gefunden !")
            GetDoubleFeld = 0
        Else
            ' A missing field gives 0, the same as a stored zero.
            GetDoubleFeld = f4double(feld)
        End If

        Call code4errFieldName(cb, -1)
    End Function

    Sub SetDoubleFeld(ByRef db As Integer, ByVal strFeldName As String, ByVal dFeldInhalt As Double)
        Dim feld As Integer
        Dim i As Short

        i = code4errFieldName(cb, 0)
        feld = d4field(db, strFeldName)

        If feld = 0 Then
            MsgBox("Feld " + Chr(34) + strFeldName + Chr(34) + " in Datei " + Chr(34) +
            d4alias(db) + Chr(34) + " nicht gefunden !")
        Else
            f4assignDouble(feld, dFeldInhalt)
        End If

        Call code4errFieldName(cb, -1)
    End Sub

    Sub AddDoubleFeld(ByRef db As Integer, ByVal strFeldName As String, ByVal dFeldInhalt As Double)
        Dim feld As Integer
        Dim i As Short

        i = code4errFieldName(cb, 0)

        ' Adds to the current value of the current record; for example 2.5 plus 0.25 stores 2.75.
        feld = d4field(db, strFeldName)

        If feld = 0 Then
            MsgBox("Feld " + Chr(34) + strFeldName + Chr(34) + " in Datei " + Chr(34) +
            d4alias(db) + Chr(34) + " nicht gefunden !")
        Else : f4assignDouble(feld, f4double(feld) + dFeldInhalt)
        End If

        Call code4errFieldName(cb, -1)
    End Sub

    '#####################################################################################
    'Date-Funktionen get/set
    '#####################################################################################
    Function GetDateFeld(ByRef db As Integer, ByVal strFeldName As String) As Date
        Dim feld As Integer
        Dim strTemp As String
        Dim i As Short

        i = code4errFieldName(cb, 0)
        feld = d4field(db, strFeldName)

        If feld = 0 Then
            MsgBox("Feld " + Chr(34) + strFeldName + Chr(34) + " in Datei " + Chr(34) +
            d4alias(db) + Chr(34) + " nicht gefunden !")
            ' A missing field gives the current date and time, not an empty date.
            GetDateFeld = Now
        Else
            strTemp = f4str(feld)
            ' The field holds CCYYMMDD text. Eight blanks, or text whose leading number is 0 such
            ' as "00000000", count as empty and return Nothing, the Date default. Otherwise
            ' date4year, date4month and date4day split the text into parts for DateSerial.
            If strTemp = "        " Or Val(strTemp) = 0 Then
                GetDateFeld = Nothing
            Else : GetDateFeld = DateSerial(CInt(date4year(strTemp)), CInt(date4month(strTemp)), CInt(date4day(strTemp)))
            End If
        End If

        Call code4errFieldName(cb, -1)
    End Function

    Sub SetDateFeld(ByRef db As Integer, ByVal strFeldName As String, ByVal dFeldInhalt As Date)
        Dim feld As Integer
        Dim i As Short

        i = code4errFieldName(cb, 0)
        feld = d4field(db, strFeldName)
        If feld = 0 Then
            MsgBox("Feld " + Chr(34) + strFeldName + Chr(34) + " in Datei " + Chr(34) +
            d4alias(db) + Chr(34) + " nicht gefunden !")
        Else
            ' Nothing is written as eight blanks, the form GetDateFeld reads back as Nothing.
            ' Other dates are written as yyyyMMdd text.
            If dFeldInhalt = Nothing Then
                f4assign(feld, "        ")
            Else
                f4assign(feld, dFeldInhalt.ToString("yyyyMMdd"))
            End If
        End If

        Call code4errFieldName(cb, -1)
    End Sub


    '#####################################################################################
    'Prüfen, ob es ein bestimmtes Feld gibt
    '#####################################################################################
    Function GibtEsFeld(ByRef db As Integer, ByVal strFeldName As String) As Boolean
        Dim lFeld As Integer
        Dim i As Short

        i = code4errFieldName(cb, 0)
        ' Shows no message box, so it can probe optional fields; DBFKopieren uses it to test for
        ' satznr.
        lFeld = d4field(db, strFeldName)

        If lFeld = 0 Then GibtEsFeld = False Else GibtEsFeld = True

        Call code4errFieldName(cb, -1)
    End Function

    '#####################################################################################
    'Datei öffnen
    '#####################################################################################
    Function Oeffne(ByVal cb As Integer, ByVal cDateiName As String, ByVal cPfad As String, Optional ByVal Warten As Boolean = True) As Integer
        Dim Datei As Integer
        Dim Abbruch As Boolean

        Dim err As Short

        'Wenn die übergebene Datei ein DBF ist, wird die Extension abgeschnitten
        If UCase(Right(cDateiName, 4)) = ".DBF" Then cDateiName = Left(cDateiName, Len(cDateiName) - 4)


        ' The extension is stripped first so both "X" and "X.DBF" work. Existence is checked on
        ' the .dbf name, so a missing file returns 0 before any CodeBase call.
        Dim fi As System.IO.FileInfo = New System.IO.FileInfo(cPfad & cDateiName & ".dbf")
        If Not fi.Exists Then
            MessageBox.Show("Die Datei " & cPfad & cDateiName & " wurde nicht gefunden !")
            Return 0
        End If
        ' code4errOff with 1 suppresses the library's error display while opening. The previous
        ' setting is restored right after, and the result is read from code4errorCode instead.
        err = code4errOff(cb, 1)

        Datei = d4open(cb, cPfad & cDateiName)
        Call code4errOff(cb, err)

        ' Codes 0 and 70 keep the handle from the first open. Code 70 then goes to the wait loop
        ' below.
        Select Case code4errorCode(cb, -5)
            Case 0, 70 ' (0) Datei geöffnet bzw. (70) gesperrt

            Case -200 'Datei korrupt
                'Datei ist korrupt.
                'Versuchen, mit korrdb zu korrigieren.

                'korrdb.exe im Programmverzeichnis nicht vorhanden
                If Not GibtEsDatei("korrdb.exe") Then
                Else
                    ' Repair runs only when korrdb.exe is present. Otherwise nothing is done here
                    ' and the file is simply opened again below.
                    If Environment.Is64BitOperatingSystem Then
                        'Wenn es ein 64-Bit-OS ist, wird DOSBOX aufgerufen, um die korrdb mit einer 32-Bit-ausführbaren Datei zu starten
                        'Wenn die Datei korrdb64.bat vorhanden ist, dann mit dieser
                        If Not GibtEsDatei("korrdb64.bat") Then
                            MsgBox("Datei " & cPfad & cDateiName & ".dbf ist defekt und kann nicht repariert werden, da das Programm für die Korrektur unter 64-bit nicht vorhanden ist.")
                        Else
                            ' The repair is waited for, so the reopen below reads the repaired file.
                            Process.Start("dosbox.exe", "-conf emulat64.his -c ""korrdb64.bat " & cPfad & cDateiName & """").WaitForExit()
                            Application.DoEvents()
                        End If

                    Else
                        'Es ist ein 32-Bit-OS, deshalb korrdb ins Datenverzeichnis kopieren und direkt aufrufen
                        LoescheDatei(cgDateiPfad & "korrdb.exe", Nothing)
                        ' On a 32-bit system the repair program is copied into the data directory
                        ' cgDateiPfad and started there with the bare file name as argument. The
                        ' code waits for it to finish and deletes the copy again; any older copy
                        ' was removed just before.
                        DateiKopieren("korrdb.exe", cgDateiPfad & "korrdb.exe", Nothing)
                        Process.Start(New ProcessStartInfo(cgDateiPfad & "korrdb.exe", cDateiName) With {.WorkingDirectory = cgDateiPfad}).WaitForExit()
                        Application.DoEvents()
                        LoescheDatei(cgDateiPfad & "korrdb.exe", Nothing)
                    End If
                End If
                'DB-Datei muss anschliessend mit d4open neu geöffnet werden

                code4errorCode(cb, 0)
                ' The error code is reset to 0 before reopening, so the status checked below comes
                ' only from this second open.
                Datei = d4open(cb, cPfad & cDateiName)
                'Ende Datei ist korrupt

            Case Else
                ' Any other error also gets exactly one more open attempt.
                code4errorCode(cb, 0)
                Datei = d4open(cb, cPfad & cDateiName)
        End Select

        Abbruch = False
        ' Retries while the file reports 70 (locked), the user has not cancelled and waiting was
        ' requested. With Warten false, a locked file makes the function return 0 at once.
        While code4errorCode(cb, -5) = 70 And Abbruch = False And Warten = True
            'Sperrmeldung protokollieren
            Dim fiSperrmeldung As New System.IO.FileInfo("sperrmeldung.txt")
            ' Each lock is logged as date, time and file name appended to sperrmeldung.txt. The
            ' path is relative, so the file lands in the process's current directory.
            Dim swSperrmeldung As System.IO.StreamWriter = fiSperrmeldung.AppendText()
            swSperrmeldung.Write(Now.ToShortDateString & " " & Now.ToLongTimeString & " " & cDateiName & vbCrLf)
            swSperrmeldung.Flush()
            swSperrmeldung.Close()

            Dim frmDateiGesperrt As New frmDateiGesperrt
            frmDateiGesperrt.LabelDateiname.Text = cDateiName
            ' The modal dialog blocks until the user retries or cancels. Its bAbbruch flag decides
            ' whether the loop goes on, and each pass resets the error code before the next open.
            frmDateiGesperrt.ShowDialog()
            Abbruch = frmDateiGesperrt.bAbbruch
            frmDateiGesperrt.Close()
            frmDateiGesperrt.Dispose()
            code4errorCode(cb, 0)
            Datei = d4open(cb, cPfad & cDateiName)
        End While
        ' Callers get 0 for a missing, cancelled or still-locked file, and the table handle
        ' otherwise. The cb parameter here hides the module-level cb used by the other helpers.
        If Abbruch = True Or code4errorCode(cb, -5) = 70 Then Return 0 Else Return Datei
    End Function

    'Datum aus dem Arbeitzeitfeld auslesen
    Public Function AZ2Datum(ByVal AZ As String) As Date

        ' The first four characters of the AZ text form an unsigned seconds count, low byte first,
        ' from the epoch date in the code. For example, character codes 128, 81, 1, 0 give
        ' ((0·256+1)·256+81)·256+128 = 86400, exactly one day after the epoch.
        Dim B0, B1, B2, B3 As Integer

        'Datum aus dem Arbeitzeitfeld auslesen
        B0 = Asc(Mid(AZ, 1, 1))
        B1 = Asc(Mid(AZ, 2, 1))
        B2 = Asc(Mid(AZ, 3, 1))
        B3 = Asc(Mid(AZ, 4, 1))

        Dim Sekunden As Long
        ' Only the last multiplication uses Long. The inner part is at most 16777215, which fits
        ' in an Integer.
        Sekunden = (((B3 * 256 + B2) * 256 + B1) * 256L) + B0

        AZ2Datum = #1/1/1992#.AddSeconds(Sekunden)
    End Function

    'DBF kopieren
    Public Function DBFKopieren(ByVal dbOrg As Long, ByVal dbKopie As Long, ByVal SaetzeAbAZDatum As Date,
        ByVal KomplettUebertragen As Boolean, ByVal AddLog As CTxtProtokoll,
        ByRef ProgressBar As Windows.Forms.ProgressBar, ByRef Label As Windows.Forms.Label,
        ByRef lAbbruch As Boolean, ByVal AZIndexGeoeffnet As Boolean) As Long

        'dbOrg DB, die kopiert werden soll
        'dbKopie DB, in die kopiert werden soll
        'SaetzeAbAZDatum hier muss ein Datum als Datentyp übergeben werden
        'KomplettUebertragen wenn true, werden alle Sätze übertragen, unabhaengig vom AZ-Feld
        'ProgressBar, Label zeigen den aktuellen Satz an
        'lAbbruch muss initialisiert sein auf false
        'AZIndexGeoeffnet gibt an, ob der AZ-Index geöffnet ist

        Dim AZWert As Long
        Dim AZOrg As Long
        Dim iZaehler As Integer
        Dim SaetzeNummer As Boolean
        Dim iFeld As Short
        Dim rc As Short
        Dim lSatz As Long
        Dim iFehler As Short
        Dim strMemo As String
        Dim strAZ As String = ""
        Dim deltaSekunden, deltaTage As Long
        Dim B0, B1, B2, B3 As Short
        Dim SaetzeKopiert As Long = 0
        Dim iAnzahl As Integer
        Dim iIntervall As Integer = 100

        ' Field-name errors stay off for the whole copy because target lookups by name may fail.
        ' The saved setting is restored on both exit paths.
        iFehler = code4errFieldName(cb, 0)

        'Für alle Felder merken, ob es Memos sind
        Dim iAnzFelder As Integer = d4numFields(CInt(dbOrg)) - 1
        ' Three parallel arrays are indexed by source field position. They hold the source handle,
        ' the target handle of the same name (0 when the copy lacks that field), and whether the
        ' field is a memo, which must be copied as a string instead of with f4assignField.
        Dim felder(iAnzFelder) As Long
        Dim orgs(iAnzFelder) As Long
        Dim memo(iAnzFelder) As Boolean
        For iFeld = 0 To iAnzFelder
            felder(iFeld) = d4fieldJ(CInt(dbOrg), iFeld + 1) 'felder zeigt auf die dbf dbOrg
            orgs(iFeld) = d4field(CInt(dbKopie), f4name(felder(iFeld))) 'orgs zeigt auf die dbf dbKopie

            If f4type(CInt(felder(iFeld))) = Asc("M") Then
                memo(iFeld) = True
            Else
                memo(iFeld) = False
            End If
        Next

        If Not KomplettUebertragen Then
            AZOrg = d4field(CInt(dbOrg), "AZ")

            ' A date-filtered copy needs the source AZ field. Without it, the function logs the
            ' problem, restores the setting and reports 0 records copied.
            If AZOrg = 0 Then
                AddLog.WriteLine("---------- ACHTUNG ---------- Originaldatei hat kein AZ-Feld !", False, 1, False)

                rc = code4errFieldName(cb, iFehler)
                Return 0
            End If
        End If

        ' When the target has a satznr column, as ErzeugeDBFKopie adds for non-complete copies,
        ' each copied record stores its source record number there.
        If GibtEsFeld(dbKopie, "satznr") Then
            SaetzeNummer = True
        End If

        'Min.-Wert des String-Feldes "AZ" so berechnen, dass es größer als der
        'des Übergabedatums ist
        deltaTage = DateDiff(DateInterval.Day, #1/1/1992#, SaetzeAbAZDatum)
        If deltaTage < 0 Then deltaTage = 0
        ' The threshold is the start of the day after SaetzeAbAZDatum. A date two days after the
        ' epoch gives deltaTage 2 and deltaSekunden 3·86400 = 259200, so only records stamped from
        ' the following midnight on qualify. Dates before the epoch clamp to 0, giving 86400.
        deltaSekunden = (deltaTage + 1) * 86400

        rc = d4bottom(CInt(dbOrg))
        ' After d4bottom, the last record number serves as the total for the progress bar range.
        iAnzahl = d4recNo(CInt(dbOrg))
        If ProgressBar IsNot Nothing Then
            ProgressBar.Minimum = 1
            ProgressBar.Maximum = iAnzahl
        End If
        ' Progress updates and DoEvents happen every iIntervall records. For 2,000,000 records
        ' this gives 400·10 = 4000; at or below about 50,000 records the minimum of 100 applies.
        iIntervall = max(100, CInt(iAnzahl / 5000) * 10)

        If AZIndexGeoeffnet And Not KomplettUebertragen Then
            'Über den AZ-Index auf das Datum positionieren
            rc = d4seek(CInt(dbOrg), SaetzeAbAZDatum.ToString("yyyyMMdd"))
            ' With the AZ index in use, d4seek on the date text moves near the first wanted
            ' record. rc is set to 0 so the loop starts wherever the seek left the table, and the
            ' AZ test inside the loop still filters each record.
            rc = 0
        Else
            rc = d4top(CInt(dbOrg))
        End If

        'Jetzt alle Sätze in die neue Tabelle kopieren
        Do While rc = 0
            If Not KomplettUebertragen Then
                strAZ = f4str(AZOrg)
                B0 = Asc(Mid(strAZ, 1, 1))
                B1 = Asc(Mid(strAZ, 2, 1))
                B2 = Asc(Mid(strAZ, 3, 1))
                B3 = Asc(Mid(strAZ, 4, 1))
                ' The bytes are combined the same way as in AZ2Datum. If the arithmetic throws,
                ' AZWert is set to the threshold so the record passes the date test, and the
                ' damaged field is logged.
                Try
                    AZWert = ((B3 * 256 + B2) * 256 + B1) * 256L + B0
                Catch ex As Exception
                    AZWert = deltaSekunden
                    If AddLog IsNot Nothing Then
                        AddLog.WriteLine("kaputtes AZ-Feld !", True, 1, False)
                    End If
                End Try
            End If

            Try
                ' The controls update only on interval boundaries. Any exception from them is
                ' ignored so a display problem never stops the copy.
                If ProgressBar IsNot Nothing AndAlso iZaehler >= iIntervall Then
                    ProgressBar.Value = d4recNo(CInt(dbOrg))
                End If
                If Label IsNot Nothing AndAlso iZaehler >= iIntervall Then
                    Label.Text = CStr(d4recNo(CInt(dbOrg)))
                End If
            Catch ex As Exception
            End Try

            ' And binds tighter than Or. A record is copied when its stamp reaches the threshold
            ' and its AZ text is not four blanks, or always in a complete copy.
            If AZWert >= deltaSekunden And strAZ <> "    " Or KomplettUebertragen Then
                SaetzeKopiert += 1
                lSatz = d4recNo(CInt(dbOrg))
                ' A blank record is appended to the target and marked deleted if the source record
                ' is, so the deletion mark carries over before the fields are filled.
                d4appendBlank(CInt(dbKopie))
                If d4deleted(CInt(dbOrg)) <> 0 Then
                    d4delete(CInt(dbKopie))
                End If
                If SaetzeNummer Then
                    SetIntFeld(dbKopie, "satznr", CInt(lSatz))
                End If
                For iFeld = 0 To iAnzFelder
                    ' Target handles of 0 mark fields the copy does not have, and those are
                    ' skipped. Memos go through a string; all other types use f4assignField.
                    If orgs(iFeld) <> 0 Then
                        If memo(iFeld) Then
                            strMemo = f4memoStr(felder(iFeld))
                            f4memoAssign(CInt(orgs(iFeld)), strMemo)
                        Else
                            f4assignField(CInt(orgs(iFeld)), CInt(felder(iFeld)))
                        End If
                    End If
                Next
            End If

            ' d4skip returns non-zero after the last record, which ends the loop.
            rc = d4skip(CInt(dbOrg), 1)
            If iZaehler >= iIntervall Then
                Application.DoEvents()
                iZaehler = 0
            Else
                iZaehler += 1
            End If
            ' lAbbruch is checked after every record, so a cancel made during DoEvents stops the
            ' copy before the next record. The function returns the count of records appended.
            If lAbbruch Then Exit Do
        Loop

        rc = code4errFieldName(cb, iFehler)
        Return SaetzeKopiert
    End Function

    'Leere Kopie der Dateistruktur erzeugen
    Public Function ErzeugeDBFKopie(ByVal dbVon As Integer, ByVal Pfad As String, ByVal KomplettUebertragen As Boolean, ByVal AddLog As CTxtProtokoll) As Integer
        Dim FeldInfo() As CodeBase.FIELD4INFO
        Dim iFeld As Integer
        Dim lFeld As Long
        Dim strAlias As String = d4alias(dbVon)
        Dim iZiel As Integer

        ' The field list for d4createData is built from the source structure. For a non-complete
        ' copy, a numeric SATZNR field (8 digits, no decimals) is placed first and the source
        ' fields shift by one slot, which is why that array is one entry larger.
        If KomplettUebertragen Then
            ReDim FeldInfo(d4numFields(dbVon) - 1)
            iZiel = 0
        Else
            ReDim FeldInfo(d4numFields(dbVon))
            FeldInfo(0).fName = "SATZNR"
            FeldInfo(0).ftype = "N"
            FeldInfo(0).flength = 8
            FeldInfo(0).fdecimals = 0
            FeldInfo(0).fnulls = 0
            iZiel = 1
        End If

        For iFeld = 0 To d4numFields(dbVon) - 1
            lFeld = d4fieldJ(dbVon, iFeld + 1)
            FeldInfo(iZiel).fName = f4name(lFeld)
            FeldInfo(iZiel).ftype = Chr(f4type(CInt(lFeld)))
            FeldInfo(iZiel).flength = f4len(CInt(lFeld))
            FeldInfo(iZiel).fdecimals = f4decimals(CInt(lFeld))
            FeldInfo(iZiel).fnulls = 0
            iZiel += 1
        Next

        ' The new file takes the source alias as its name inside Pfad. A result of 0 means
        ' creation failed and is logged with the library's error code.
        Dim lNeueDatei As Long = d4createData(cb, Pfad & strAlias, FeldInfo)
        If lNeueDatei = 0 Then
            AddLog.WriteLine("Datei >" & strAlias & "< konnte nicht erzeugt werden. Fehlercode: " & Str(code4errorCode(cb, -5)), True, 1, False)
        End If
        Return CInt(lNeueDatei)
    End Function

    'Felder des aktuellen Satzes gleichen Namens kopieren
    Public Sub CopyFields(ByVal dbOrg As Integer, ByVal dbKopie As Integer)
        Dim lFeldOrg, lFeldKopie As Integer
        Dim strMemo As String
        Dim iFeld As Short
        ' Copies the current source record into the current target record by field name, without
        ' appending. Fields the target lacks are skipped while name errors are switched off.
        Dim iFehler As Short = code4errFieldName(cb, 0)

        For iFeld = 1 To d4numFields(dbOrg)
            lFeldOrg = d4fieldJ(dbOrg, iFeld)
            lFeldKopie = d4field(dbKopie, f4name(lFeldOrg))
            If lFeldKopie <> 0 Then
                If f4type(lFeldOrg) = Asc("M") Then
                    strMemo = f4memoStr(lFeldOrg)
                    f4memoAssign(lFeldKopie, strMemo)
                Else
                    f4assignField(lFeldKopie, lFeldOrg)
                End If
            End If
        Next

        code4errFieldName(cb, iFehler)
    End Sub

    'Arbeitszeitfelder des aktuellen Satzes setzen
    Public Sub AZSetz(ByVal cb As Integer, ByVal db As Integer)
        Dim iFehler As Integer = code4errFieldName(cb, 0)
        Dim iTage, lSekunden, B0, B1, B2, B3 As Integer

        If d4field(db, "AZ") > 0 Then
            ' Seconds since the epoch: for example, one day plus 1000 seconds gives 86400 + 1000 =
            ' 87400.
            iTage = CInt(DateDiff(DateInterval.Day, #1/1/1992#, Today))
            lSekunden = Second(TimeOfDay) + Minute(TimeOfDay) * 60 + Hour(TimeOfDay) * 3600 + iTage * 86400
            ' Splits the count into four bytes, low byte first, by repeated division by 256, the
            ' reverse of AZ2Datum. For 87400: B0 = 87400 − 341·256 = 104, then 341 gives B1 = 85,
            ' then 1 gives B2 = 1 and B3 = 0.
            B0 = CInt(lSekunden - Int(lSekunden / 256) * 256)
            lSekunden = CInt(Int(lSekunden / 256))
            B1 = CInt(lSekunden - Int(lSekunden / 256) * 256)
            lSekunden = CInt(Int(lSekunden / 256))
            B2 = CInt(lSekunden - Int(lSekunden / 256) * 256)
            lSekunden = CInt(Int(lSekunden / 256))
            B3 = lSekunden
            Dim lFeld As Integer
            lFeld = d4field(db, "AZ")
            f4assign(lFeld, Chr(B0) & Chr(B1) & Chr(B2) & Chr(B3))
        End If

        ' AZDAT and AZZEIT are optional text fields holding the date as yyyyMMdd and the time as
        ' HHmmss. Each is written only when the table has it.
        If d4field(db, "AZDAT") > 0 Then
            SetStringFeld(db, "AZDAT", Today.ToString("yyyyMMdd"))
        End If

        If d4field(db, "AZZEIT") > 0 Then
            SetStringFeld(db, "AZZEIT", TimeOfDay.ToString("HHmmss"))
        End If

        code4errFieldName(cb, iFehler)
    End Sub

    'Auf den ersten nicht gelöschten Satz positionieren
    Public Sub GoTop(ByRef db As Integer)
        Dim rc As Short

        ' Starts at the first record and skips forward while the record is marked deleted. If
        ' every record is deleted, the loop stops when d4skip returns non-zero, leaving the table
        ' past the end.
        rc = d4top(db)
        While d4deleted(db) And rc = 0
            rc = d4skip(db, 1)
        End While
    End Sub

    '#####################################################################################
    'Index erzeugen
    '#####################################################################################
    Public Function IndexErzeugen(ByVal strPfad As String, ByVal strDateiName As String, ByVal strIndexName As String, ByVal strIndexAusdruck As String,
        Optional ByVal bDialogAnzeigen As Boolean = True, Optional ByVal bIndexDatumPruefen As Boolean = False,
        Optional ByVal bWarten As Boolean = True, Optional ByVal bRecNoOpt As Boolean = False,
        Optional ByVal iRecOptSize As Integer = 10000, Optional ByVal strFilterAusdruck As String = "",
        Optional ByVal bIndexAufbauPruefen As Boolean = False) As Boolean

        Dim db As Integer
        Dim rc As Integer
        Dim TagInfo(1) As CodeBase.TAG4INFO
        Dim frmIndex As New frmIndexAnzeigen
        ' Starts as true, so when neither check flag is set the index is always rebuilt.
        Dim bNeuErzeugen As Boolean = True
        Dim fiIndex As System.IO.FileInfo
        Dim bErgebnis As Boolean = False

        strPfad = strPfad.Trim()
        strDateiName = strDateiName.Trim()
        strIndexName = strIndexName.Trim()
        strIndexAusdruck = strIndexAusdruck.Trim()

        If bIndexDatumPruefen OrElse bIndexAufbauPruefen Then
            bNeuErzeugen = False
            ' When checks are requested and the .dbf is missing, bNeuErzeugen stays false and the
            ' function reports success without building anything. A missing .ntx forces a rebuild.
            If Dir(strPfad & strDateiName & ".dbf", FileAttribute.Normal) <> "" Then
                bNeuErzeugen = Not GibtEsDatei(strPfad & strIndexName & ".ntx")

                'Ist die Datei neuer als der Index?
                If Not bNeuErzeugen Then
                    If bIndexDatumPruefen Then
                        Dim fiDatei As New System.IO.FileInfo(strPfad & strDateiName & ".dbf")
                        fiIndex = New System.IO.FileInfo(strPfad & strIndexName & ".ntx")
                        ' Rebuilds when the table was written later than the index file.
                        bNeuErzeugen = fiDatei.LastWriteTime > fiIndex.LastWriteTime
                    End If
                End If

                'Stimmen Indexausdruck und Filter im Index überein?
                If Not bNeuErzeugen Then
                    If bIndexAufbauPruefen Then
                        Dim bytAusdruck(255) As Byte
                        Dim bytZwischen(5) As Byte
                        Dim bytFilter(255) As Byte
                        ' Reads the stored key expression and filter text from fixed offsets in
                        ' the .ntx header. The file is opened read-only with ReadWrite sharing so
                        ' other users keep their access.
                        Dim fs As New System.IO.FileStream(strPfad & strIndexName & ".ntx", System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
                        fs.Seek(22, System.IO.SeekOrigin.Begin)
                        fs.Read(bytAusdruck, 0, 255)
                        fs.Read(bytZwischen, 0, 5)
                        fs.Read(bytFilter, 0, 255)
                        fs.Close()

                        Dim ascii As New System.Text.ASCIIEncoding
                        Dim strAusdruckIndex As String = ascii.GetString(bytAusdruck).ToUpper().Trim()
                        Dim strFilterIndex As String = ascii.GetString(bytFilter).ToUpper().Trim()
                        ' Each text is cut at its first NUL character. Both are upper-cased and
                        ' trimmed so they can be compared with the requested values.
                        strAusdruckIndex = strAusdruckIndex.Substring(0, strAusdruckIndex.IndexOf(ControlChars.NullChar))
                        strFilterIndex = strFilterIndex.Substring(0, strFilterIndex.IndexOf(ControlChars.NullChar))

                        If strAusdruckIndex <> strIndexAusdruck.ToUpper().Trim() Then
                            ' With bRecNoOpt, the stored expression may carry the
                            ' +STR(RECNO(),7,0) suffix this function adds for large tables, so
                            ' that form also counts as a match.
                            If bRecNoOpt Then
                                If strAusdruckIndex <> strIndexAusdruck.ToUpper().Trim() & "+STR(RECNO(),7,0)" Then
                                    bNeuErzeugen = True
                                End If
                            Else
                                bNeuErzeugen = True
                            End If
                        End If
                        ' A filter that differs from the requested one also forces a rebuild.
                        bNeuErzeugen = bNeuErzeugen OrElse strFilterIndex <> strFilterAusdruck.ToUpper().Trim()
                    End If
                End If
            End If
        End If

        If bNeuErzeugen Then
            ' The progress form is shown without blocking and refreshed at once so it paints
            ' before the long index build starts.
            If bDialogAnzeigen Then
                frmIndex = New frmIndexAnzeigen
                frmIndex.LabelDatei.Text = strDateiName
                frmIndex.LabelIndexdatei.Text = strIndexName
                frmIndex.Show()
                frmIndex.Refresh()
            End If

            ' Opening goes through Oeffne, so lock waiting and repair apply. A handle of 0 means
            ' nothing is built and the result stays false.
            db = Oeffne(cb, strDateiName, strPfad, bWarten)
            If db > 0 Then
                ' Any old .ntx and .cgp files are deleted before creating, and the .cgp is deleted
                ' again afterwards.
                LoescheDatei(strPfad & strIndexName & ".ntx", Nothing)
                LoescheDatei(strPfad & strIndexName & ".cgp", Nothing)

                TagInfo(0).name = strPfad & strIndexName & ".ntx"
                ' The record-number suffix is added only when requested, when the table has more
                ' than iRecOptSize records, and when the expression does not already contain it.
                ' With the default 10000 and a table of 25000 records, "NAME" becomes
                ' "NAME+STR(RECNO(),7,0)".
                If bRecNoOpt AndAlso d4recCount(db) > iRecOptSize AndAlso strIndexAusdruck.ToUpper().IndexOf("STR(RECNO(),7,0)") = -1 Then
                    TagInfo(0).expression = strIndexAusdruck & "+STR(RECNO(),7,0)"
                Else
                    TagInfo(0).expression = strIndexAusdruck
                End If
                TagInfo(0).filter_Renamed = strFilterAusdruck

                Try
                    ' An exception from i4create leaves rc at 0, which is then handled like a
                    ' failed create.
                    rc = i4create(db, "", TagInfo)
                Catch ex As Exception
                End Try

                d4close(db)
                ' The table is closed first. An rc of 0 counts as failure and any partial .ntx is
                ' removed; otherwise the result is true.
                If rc = 0 Then
                    LoescheDatei(strPfad & strIndexName & ".ntx", Nothing)
                Else
                    bErgebnis = True
                End If
                LoescheDatei(strPfad & strIndexName & ".cgp", Nothing)
            End If

            If bDialogAnzeigen Then
                frmIndex.Close()
            End If
        Else
            bErgebnis = True
        End If

        Return bErgebnis
    End Function

    'Satz leeren, löschen und Arbeitszeit setzen
    Public Sub SatzLoesch(ByVal cb As Integer, ByVal db As Integer)
        Dim iFeld As Short

        ' Clears every field, sets the deletion mark, then stamps AZ, AZDAT and AZZEIT. Stamping
        ' last keeps the time fields from being blanked by the loop.
        For iFeld = 1 To d4numFields(db)
            f4blank(d4fieldJ(db, iFeld))
        Next
        d4delete(db)
        AZSetz(cb, db)
    End Sub

End Module
