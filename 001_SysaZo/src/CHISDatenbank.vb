' Wraps one dBASE-style data file (.dbf) with its .ntx index files behind record navigation, seek,
' field get/set and maintenance calls, all through the handle db. The index names, expressions,
' filters and record-number flags come from a "dictio" table that is read once per process into
' the shared cache m_Dictio; IndicesAusDictioLesen copies this file's entries into the parallel
' index arrays. OeffneDatei then rebuilds missing or empty index files, opens the data file and
' every listed index, and selects a tag. Record writes go through AppendBlank or SatzLoesch, which
' both stamp AZ, AZDAT and AZZEIT via AZSetz. Close with SchliesseDatei before rebuilding indexes
' or touching file times.
Option Strict Off

Imports System.IO

Public Class CHISDatenbank

    ''' <summary>
    ''' Data-file handle from Oeffne; every navigation and field call passes it, so it is meaningful
    ''' only while lGeoeffnet is True.
    ''' </summary>
    Friend db As Integer
    Dim lGeoeffnet As Boolean
    Dim rc As Short
    ''' <summary>
    ''' Latched into lAlwaysOpen at the end of OeffneDatei, so that a plain SchliesseDatei(False)
    ''' leaves the file open.
    ''' </summary>
    Dim lOpenMode As Boolean = False
    Dim lAlwaysOpen As Boolean

    ''' <summary>
    ''' Used as a plain prefix for file names ("path" &amp; name &amp; ".dbf"), so it must already
    ''' end with the path separator.
    ''' </summary>
    Friend cDateiPfad As String = ""
    Friend cDatenbankName As String = ""

    'Für Indexe
    Dim m_iMaxIndexAnzahl As Integer = 10
    ''' <summary>
    ''' The four index arrays are parallel: slot i of each describes one index, and a slot with an
    ''' empty name is skipped. Slot 0 is the tag OeffneDatei selects by default. The bound starts at
    ''' 10, so each array has 11 slots; IndicesAusDictioLesen enlarges them.
    ''' </summary>
    Friend cIndexName(m_iMaxIndexAnzahl) As String

    Friend cIndexAktiv As String = ""
    Friend cIndexAusdruck(m_iMaxIndexAnzahl) As String
    Friend lIndexRecNoOpt(m_iMaxIndexAnzahl) As Boolean
    Friend cFilterAusdruck(m_iMaxIndexAnzahl) As String

    Dim lExclusive As Boolean = False
    Dim cIndex As String
    Dim lNurLesen As Boolean = False

    Dim m_bFeldRecNoOpt As Boolean = False
    Dim m_bFeldIstIndexMandant As Boolean = False
    ''' <summary>
    ''' Shared by all instances: upper-cased data-file name mapped to its index entries from the
    ''' dictio table. Nothing means not yet loaded.
    ''' </summary>
    Private Shared m_Dictio As SortedList(Of String, List(Of INDEXINFO)) = Nothing
    ''' <summary>
    ''' Passed to every IndexErzeugen call; IndicesAusDictioLesen replaces the default from the
    ''' RECOPTSIZE entry in the REINDEX section of USER\Global.ini.
    ''' </summary>
    Private Shared m_iRecOptSize As Integer = 10000

    ''' <summary>
    ''' One row of the dictio table. Only Name, Expression, Filter and RecNoOpt are copied into the
    ''' instance arrays.
    ''' </summary>
    Private Structure INDEXINFO
        Dim Datei As String
        Dim Name As String
        Dim Expression As String
        Dim Filter As String
        Dim Unique As Boolean
        Dim Descending As Boolean
        Dim Recycling As Integer
        Dim RecNoOpt As Boolean
        Dim IndexMandant As Boolean
    End Structure


    Public Sub New()
        lGeoeffnet = False
        lAlwaysOpen = False
    End Sub


    ''' <summary>
    ''' Since cDatenbankName is still empty here, the call only fills the shared cache and clears
    ''' every index slot. A caller that sets cDatenbankName afterwards must call
    ''' IndicesAusDictioLesen again to load its own indexes. NeuEinlesen=True drops the cache so the
    ''' dictio table is read again.
    ''' </summary>
    Public Sub New(ByVal DictioPfad As String, Optional ByVal NeuEinlesen As Boolean = False)
        lGeoeffnet = False
        lAlwaysOpen = False

        If NeuEinlesen Then
            m_Dictio = Nothing
        End If
        IndicesAusDictioLesen("", DictioPfad)

    End Sub


    Public Function ExistiertDatei() As Boolean
        Return GibtEsDatei(cDateiPfad & cDatenbankName & ".dbf")
    End Function


    ''' <summary>
    ''' Returns the handle. If the file is already open, it returns the existing db without
    ''' reopening, but the mode fields set just below are still overwritten by this call's
    ''' arguments.
    ''' </summary>
    Public Function OeffneDatei(Optional ByVal ImmerOffen As Boolean = False, Optional ByVal DateiPfad As String = "", Optional ByVal Exclusive As Boolean = False, Optional ByVal IndexName As String = "", Optional ByVal NurLesen As Boolean = False) As Integer

        Dim iTagNR(m_iMaxIndexAnzahl) As Integer
        Dim iTagLoop As Integer
        Dim SrcInfo As FileInfo
        Dim SrcInfo_RC As IO.FileInfo = New IO.FileInfo("IndexError.txt")

        Dim sW As StreamWriter
        Dim iVorigerDSBehandlung As Short
        Dim iFehler As Short
        Dim lNeuErzeugt(m_iMaxIndexAnzahl) As Boolean

        lNurLesen = NurLesen
        lExclusive = Exclusive
        lOpenMode = ImmerOffen
        cIndex = IndexName

        If Not lGeoeffnet Then

            If DateiPfad <> "" Then cDateiPfad = DateiPfad

            ' A zero-length .ntx is deleted, so the next check sees it as missing and rebuilds it.
            ' Errors from checking or deleting are swallowed, and the existence test that follows
            ' decides.
            For iTagLoop = LBound(cIndexName) To UBound(cIndexName)
                If cIndexName(iTagLoop) <> "" Then
                    SrcInfo = New FileInfo(cDateiPfad & cIndexName(iTagLoop) & ".ntx")
                    Try
                        If GibtEsDatei(cDateiPfad & cIndexName(iTagLoop) & ".ntx") Then
                            If SrcInfo.Length = 0 Then
                                LoescheDatei(cDateiPfad & cIndexName(iTagLoop) & ".ntx", Nothing)
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                    If Not GibtEsDatei(cDateiPfad & cIndexName(iTagLoop) & ".ntx") Then
                        ' Each build runs in access mode 1 and then drops back to 0; the real mode
                        ' for the open is set after the loop.
                        rc = code4accessMode(cb, 1)
                        IndexErzeugen(cDateiPfad, cDatenbankName, cIndexName(iTagLoop), cIndexAusdruck(iTagLoop), , , , lIndexRecNoOpt(iTagLoop), m_iRecOptSize, cFilterAusdruck(iTagLoop))
                        rc = code4accessMode(cb, 0)
                    End If
                End If
            Next iTagLoop
            If lExclusive Then
                rc = code4accessMode(cb, 1)
            Else
                rc = code4accessMode(cb, 0)
            End If

            If lNurLesen Then
                code4readOnly(cb, 1)
            Else
                code4readOnly(cb, 0)
            End If

            ' The access mode and read-only flag must be set before Oeffne, because they apply to
            ' this open. d4optimize is turned on only for read-only opens.
            db = Oeffne(cb, cDatenbankName, cDateiPfad)
            If lNurLesen Then
                d4optimize(db, 1)
            End If

            For iTagLoop = LBound(cIndexName) To UBound(cIndexName)
                If cIndexName(iTagLoop) <> "" Then
                    ' Error reporting is switched off around i4open and the previous setting is
                    ' restored, so a broken index does not raise the library's own error handling.
                    ' The code left behind is then read into iFehler, and a negative value is
                    ' written to IndexError.txt in the current working directory.
                    iVorigerDSBehandlung = code4errOff(cb, 1)
                    iTagNR(iTagLoop) = i4open(db, cDateiPfad & cIndexName(iTagLoop) & ".ntx")
                    Call code4errOff(cb, iVorigerDSBehandlung)
                    iFehler = code4errorCode(cb, -5)
                    If iFehler < 0 Then
                        sW = SrcInfo_RC.AppendText()
                        sW.Write(New String("#", 80) & vbCrLf)
                        sW.Write(Now.ToShortDateString() & " " & Now.ToLongTimeString() & " Fehler: " & iFehler & vbCrLf)
                        sW.Write(New String(" ", 19) & " Datei: " & cDatenbankName & vbCrLf)
                        sW.Write(New String(" ", 19) & " Index: " & cIndexName(iTagLoop) & " (" & cIndexAusdruck(iTagLoop) & ")" & vbCrLf)
                        sW.Flush()
                        sW.Close()
                    End If
                    ' Once an index has been rebuilt, lNeuErzeugt makes its code count as 0, so a
                    ' second failure on the same index is not rebuilt again. This keeps the
                    ' restart below from looping forever.
                    Select Case If(lNeuErzeugt(iTagLoop), CShort(0), iFehler)
                        Case -330, -310, -210
                            sW = SrcInfo_RC.AppendText()
                            Call code4errorCode(cb, 0)
                            sW.Write(New String(" ", 19) & " Versuch: IndexDatei löschen" & vbCrLf)
                            ' Recovery for the three listed codes: delete the index, close the
                            ' data file, rebuild the index in access mode 1, then reopen with the
                            ' caller's access mode. Each step's outcome is appended to the same
                            ' log block.
                            Call LoescheDatei(cDateiPfad & cIndexName(iTagLoop) & ".ntx", Nothing)
                            If Not GibtEsDatei(cDateiPfad & cIndexName(iTagLoop) & ".ntx") Then
                                sW.Write(New String(" ", 19) & " IndexDatei wurde erfolgreich  gelöscht" & vbCrLf)
                            Else
                                sW.Write(New String(" ", 19) & " IndexDatei wurde NICHT gelöscht" & vbCrLf)
                            End If
                            Call d4close(db)
                            Call code4accessMode(cb, 1)
                            sW.Write(New String(" ", 19) & " Versuch: IndexDatei erzeugen" & vbCrLf)
                            Call IndexErzeugen(cDateiPfad, cDatenbankName, cIndexName(iTagLoop), cIndexAusdruck(iTagLoop), True, False, True, lIndexRecNoOpt(iTagLoop), m_iRecOptSize, cFilterAusdruck(iTagLoop))
                            If GibtEsDatei(cDateiPfad & cIndexName(iTagLoop) & ".ntx") Then
                                sW.Write(New String(" ", 19) & " IndexDatei vorhanden" & vbCrLf)
                            Else
                                sW.Write(New String(" ", 19) & " IndexDatei NICHT vorhanden" & vbCrLf)
                            End If
                            If lExclusive Then
                                Call code4accessMode(cb, 1)
                            Else
                                Call code4accessMode(cb, 0)
                            End If
                            db = Oeffne(cb, cDatenbankName, cDateiPfad)
                            lNeuErzeugt(iTagLoop) = True
                            ' The data file was reopened, so every index opened so far on the old
                            ' handle is gone. Setting the counter to one below the lower bound
                            ' makes Next restart the loop at the first slot and reopen them all.
                            iTagLoop = LBound(cIndexName) - 1
                            sW.Flush()
                            sW.Close()
                        Case Else
                            ' Any other error, and one that a rebuild did not cure, stays in the
                            ' log above and is cleared, so that later calls do not see it.
                            Call code4errorCode(cb, 0)
                    End Select
                End If
            Next iTagLoop

            ' IndexName "" selects the first slot's tag, "-" leaves the file in record order with
            ' no active tag, and any other name selects that tag. Nothing is selected when slot 0
            ' is empty.
            If cIndexName(0) <> "" Then
                If IndexName = "" Then
                    iTagNR(0) = d4tag(db, cIndexName(0))
                    Call d4tagSelect(db, iTagNR(0))

                    cIndexAktiv = cIndexName(0)
                ElseIf IndexName = "-" Then
                    cIndexAktiv = ""
                Else
                    iTagNR(0) = d4tag(db, IndexName)
                    Call d4tagSelect(db, iTagNR(0))
                    cIndexAktiv = IndexName
                End If

            End If

            lGeoeffnet = True
        End If

        OeffneDatei = db

        ' Once lAlwaysOpen is True, later opens cannot clear it; only SchliesseDatei resets it.
        If Not (lAlwaysOpen) Then
            If Not (IsNothing(lOpenMode)) Then
                lAlwaysOpen = lOpenMode
            End If
        End If

    End Function

    ''' <summary>
    ''' With the default bForceClose=True, it closes whenever the file is open. With False, it
    ''' closes only files not opened as always-open. Returns 0 when nothing was closed, else the
    ''' d4close result.
    ''' </summary>
    Public Function SchliesseDatei(Optional ByVal bForceClose As Boolean = True) As Short

        If (lGeoeffnet And ((Not (lAlwaysOpen)) Or (bForceClose))) Then

            lGeoeffnet = False
            lAlwaysOpen = False
            SchliesseDatei = d4close(db)
        Else
            SchliesseDatei = 0
        End If

    End Function

    Public ReadOnly Property DatenbankName() As String
        Get
            DatenbankName = cDatenbankName
        End Get
    End Property

    ''' <summary>
    ''' Maps the library's integer flag to a Boolean: nonzero becomes True. EOF and Deleted follow
    ''' the same pattern.
    ''' </summary>
    Public ReadOnly Property BOF() As Boolean
        Get
            If d4bof(db) = 0 Then
                BOF = 0
            Else
                BOF = 1
            End If
        End Get
    End Property

    Public ReadOnly Property EOF() As Boolean
        Get
            If d4eof(db) = 0 Then
                EOF = 0
            Else
                EOF = 1
            End If
        End Get
    End Property


    Sub Delete()

        Call d4delete(db)

    End Sub

    Function Deleted() As Boolean

        If d4deleted(db) = 0 Then
            Deleted = 0
        Else
            Deleted = 1
        End If

    End Function

    ''' <summary>
    ''' Inverts the library convention: a return of 0 means success and gives True. GoBottom, Go and
    ''' Pack work the same way.
    ''' </summary>
    Function GoTop() As Boolean

        If d4top(db) = 0 Then
            GoTop = 1
        Else
            GoTop = 0
        End If

    End Function

    ''' <summary>
    ''' Moves to the first record in the current order that is not marked deleted. If every record
    ''' is deleted, it stops at EOF.
    ''' </summary>
    Sub GoHISTop()

        Call d4top(db)
        Do While d4deleted(db) <> 0 And EOF <> True
            Call d4skip(db, 1)
        Loop

    End Sub

    Function GoBottom() As Boolean

        If d4bottom(db) = 0 Then
            GoBottom = 1
        Else
            GoBottom = 0
        End If

    End Function

    ''' <summary>
    ''' Skipping past the last record leaves the file at EOF, the position an empty-record check
    ''' sees.
    ''' </summary>
    Sub GoLeer()
        If d4bottom(db) = 0 Then Skip()
    End Sub


    Sub Recall()

        Call d4recall(db)

    End Sub

    Function Go(ByVal nSatzNr As Integer) As Boolean

        If d4go(db, nSatzNr) = 0 Then
            Go = 1
        Else
            Go = 0
        End If

    End Function

    Function Pack() As Boolean

        If d4pack(db) = 0 Then
            Pack = 1
        Else
            Pack = 0
        End If

    End Function

    Function Skip(Optional ByVal nAnzahlSaetze As Integer = 1) As Short
        Skip = d4skip(db, nAnzahlSaetze)
    End Function

    Function RecNo() As Integer
        RecNo = d4recNo(db)
    End Function

    ''' <summary>
    ''' With Recycling, the first record in the current order is reused when it is marked deleted:
    ''' it is recalled and 0 is returned instead of a new record being appended. This pairs with
    ''' SatzLoesch, which blanks and deletes records. Both paths end with the AZ stamp.
    ''' </summary>
    Function AppendBlank(Optional ByVal Recycling As Boolean = True) As Short

        If Recycling = True Then
            Call d4top(db)
            If d4deleted(db) <> 0 Then
                Call d4recall(db)
                AppendBlank = 0
            Else
                AppendBlank = d4appendBlank(db)
            End If
        Else
            AppendBlank = d4appendBlank(db)
        End If
        Call AZSetz()

    End Function

    Public Sub AZSetz()
        '*  Setzt AZ im Datensatz (dbf-Feld min 4 Zeichen)
        '*  und AZDAT, AZZEIT auf akt. Datum
        '*  kann natürlich auch nur aufgerufen werden, um in
        '*  ein bestehend Datensatz AZDAT, AZZEIT aktualisieren
        Dim rc As Short
        Dim iGetMinutes, iGetHours As Integer
        Dim highbyte, bbyte1, bbyte2 As Integer
        Dim Tage As Integer
        Dim cString As String
        Dim TIME_BEREICH As Integer

        '* merkt sich Fehlerbehandlung
        rc = code4errFieldName(cb, 0)

        If d4field(db, "AZ") > 0 Then

            ' Whole days since 1 January 1992; TIME_BEREICH adds today's seconds to these days
            ' times 86400.
            Tage = CInt(DateDiff(DateInterval.Day, DateSerial(1992, 1, 1), Now.Date, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))

            TIME_BEREICH = Now.Second + Now.Minute * 60 + Now.Hour * 3600 + (Tage * 86400)
            ' The seconds count is split into four bytes, lowest first, by repeated division by
            ' 256. For example, 1000 gives 232 (1000 - 3*256), then 3, 0, 0. Chr of each byte
            ' builds the 4-character AZ value, so the field needs at least 4 characters.
            iGetMinutes = TIME_BEREICH - (CInt(Int(TIME_BEREICH / 256)) * 256)
            iGetHours = CInt(Int(TIME_BEREICH / 256))

            highbyte = iGetHours - (CInt(Int(iGetHours / 256)) * 256)
            bbyte1 = CInt(Int(iGetHours / 256))
            bbyte2 = bbyte1 - (CInt(Int((bbyte1) / 256)) * 256)
            bbyte1 = CInt(Int(bbyte1 / 256))
            cString = Chr(iGetMinutes) & Chr(highbyte) & Chr(bbyte2) & Chr(bbyte1)

            Call f4assign(d4field(db, "AZ"), cString)

        End If

        If d4field(db, "AZDAT") > 0 Then
            SetStringFeld(db, "AZDAT", Today.ToString("yyyyMMdd"))
        End If

        If d4field(db, "AZZEIT") > 0 Then
            SetStringFeld(db, "AZZEIT", TimeOfDay.ToString("HHmmss"))
        End If

        Call code4errFieldName(cb, rc)

    End Sub

    Function RecCount() As Integer

        RecCount = d4recCount(db)

    End Function

    ''' <summary>
    ''' An empty name clears the active tag. Otherwise the name, compared case-insensitively, must
    ''' be one of the listed index slots; it returns False and keeps the current tag when it is not.
    ''' </summary>
    Function SetzeIndex(ByVal IndexName As String) As Boolean
        Dim iTagLoop As Integer
        Dim iTagNR As Integer

        SetzeIndex = False

        If IndexName = String.Empty Then
            d4tagSelect(db, 0)
            cIndexAktiv = ""
        Else
            For iTagLoop = LBound(cIndexName) To UBound(cIndexName)
                If UCase(cIndexName(iTagLoop)) = UCase(IndexName) Then
                    iTagNR = d4tag(db, IndexName)
                    d4tagSelect(db, iTagNR)
                    cIndexAktiv = IndexName
                    SetzeIndex = True
                    Exit For
                End If
            Next
        End If


    End Function

    ReadOnly Property IndexAktiv() As String
        Get
            IndexAktiv = cIndexAktiv
        End Get
    End Property

    ''' <summary>
    ''' On a miss, the record pointer is moved past the last record, so callers see EOF rather than
    ''' whatever position the seek left.
    ''' </summary>
    Function Suche(ByVal cSuche As String) As Boolean

        If d4seek(db, cSuche) = 0 Then
            Suche = True
        Else
            Call GoBottom()
            Skip(1)
            Suche = False
        End If

    End Function


    Function SucheRC(ByVal strSuche As String) As Integer

        SucheRC = d4seek(db, strSuche)

    End Function

    Function SucheSoft(ByVal cSuche As String) As Boolean
        Dim rc As Integer

        rc = d4seek(db, cSuche)
        ' Return codes 0 and 2 both count as success; any other code gives False. SucheRC passes
        ' the raw code through for callers that need to tell them apart.
        If rc = 0 Or rc = 2 Then
            Return True
        Else
            Return False
        End If

    End Function

    Function SeekDouble(ByVal Suche As Double) As Boolean
        Dim rc As Short

        rc = d4seekDouble(db, Suche)
        If rc = 0 Then
            Return True
        Else
            Return False
        End If


    End Function

    Function Flush() As Short

        Dim rc As Short

        rc = d4flush(db)

        Return rc

    End Function

    ''' <summary>
    ''' Leaves the file closed and does not add the index to the slot arrays, so OeffneDatei opens
    ''' it only if it is also listed there.
    ''' </summary>
    Sub IndexAnlegen(ByVal IndexName As String, ByVal IndexAusdruck As String, Optional ByVal DialogAnzeigen As Boolean = False, Optional ByVal RecNoOpt As Boolean = False)
        '* Index einrichten
        '* erwartet wird IndexName ("ARTIND01"...) und Expression

        SchliesseDatei()

        rc = code4accessMode(cb, 1)
        Call IndexErzeugen(cDateiPfad, cDatenbankName, IndexName, IndexAusdruck, DialogAnzeigen, False, True, RecNoOpt, m_iRecOptSize)
        rc = code4accessMode(cb, 0)

    End Sub


    Sub SetStringF(ByVal strFeldName As String, ByVal cFeldInhalt As String)

        Call SetStringFeld(db, strFeldName, cFeldInhalt)

    End Sub


    Function GetStringF(ByVal strFeldName As String) As String
        GetStringF = GetStringFeld(db, strFeldName)
    End Function

    Sub SetMemoF(ByVal strFeldName As String, ByVal cFeldInhalt As String)

        Call SetMemoFeld(db, strFeldName, cFeldInhalt)

    End Sub


    Function GetMemoF(ByVal strFeldName As String) As String

        GetMemoF = GetMemoFeld(db, strFeldName)

    End Function

    Function GetStringFTrim(ByVal strFeldName As String) As String
        GetStringFTrim = GetStringFeldTrim(db, strFeldName)
    End Function


    Sub SetLongF(ByVal strFeldName As String, ByVal nFeldInhalt As Integer)

        Call SetLongFeld(db, strFeldName, nFeldInhalt)

    End Sub

    Sub AddLongF(ByVal strFeldName As String, ByVal nFeldInhalt As Integer)

        Call AddLongFeld(db, strFeldName, nFeldInhalt)

    End Sub


    Function GetLongF(ByVal strFeldName As String) As Integer
        GetLongF = GetLongFeld(db, strFeldName)
    End Function

    Function GetIntF(ByVal strFeldName As String) As Int32
        GetIntF = GetIntFeld(db, strFeldName)
    End Function


    Sub SetIntF(ByVal strFeldName As String, ByVal nFeldInhalt As Int32)

        SetIntFeld(db, strFeldName, nFeldInhalt)

    End Sub

    Sub AddIntF(ByVal strFeldName As String, ByVal nFeldInhalt As Int32)

        Call AddIntFeld(db, strFeldName, nFeldInhalt)

    End Sub


    Function GetBoolF(ByVal strFeldName As String) As Boolean

        GetBoolF = GetBoolFeld(db, strFeldName)

    End Function


    Sub SetBoolF(ByVal strFeldName As String, ByVal lFeldInhalt As Boolean)

        SetBoolFeld(db, strFeldName, lFeldInhalt)

    End Sub

    Function GetDoubleF(ByVal strFeldName As String) As Double

        GetDoubleF = GetDoubleFeld(db, strFeldName)

    End Function


    Sub SetDoubleF(ByVal strFeldName As String, ByVal nFeldInhalt As Double)

        SetDoubleFeld(db, strFeldName, nFeldInhalt)

    End Sub

    Sub AddDoubleF(ByVal strFeldName As String, ByVal nFeldInhalt As Double)


        Call AddDoubleFeld(db, strFeldName, nFeldInhalt)

    End Sub

    Function GetDateF(ByVal strFeldName As String) As Date

        GetDateF = GetDateFeld(db, strFeldName)

    End Function


    Sub SetDateF(ByVal strFeldName As String, ByVal dFeldInhalt As Date)

        SetDateFeld(db, strFeldName, dFeldInhalt)

    End Sub

    ''' <summary>
    ''' Copies the current record and every following one, in the active tag's order, into a new
    ''' file that has this file's field layout. When the record number is -1, copying starts at the
    ''' top. At EOF, only the empty structure is created.
    ''' </summary>
    Function ErzeugeKopie(ByVal cDateiName As String) As Boolean

        Dim FieldTarget(d4numFields(db) - 1) As FIELD4INFO
        Dim iFeldLoop As Integer
        Dim iFeldPtr As Integer
        Dim iKopie As Integer
        Dim nRueckKehrCode As Short
        Dim iSatzNr As Integer
        Dim iFeldPtrKopie As Integer
        Dim cStringWert As String

        For iFeldLoop = 0 To d4numFields(db) - 1
            iFeldPtr = d4fieldJ(db, CShort(iFeldLoop + 1))

            FieldTarget(iFeldLoop).fName = f4name(iFeldPtr)
            FieldTarget(iFeldLoop).ftype = Chr(f4type(iFeldPtr))
            FieldTarget(iFeldLoop).flength = f4len(iFeldPtr)
            FieldTarget(iFeldLoop).fdecimals = f4decimals(iFeldPtr)
            FieldTarget(iFeldLoop).fnulls = 0
        Next iFeldLoop


        iKopie = d4createData(cb, cDateiName, FieldTarget)

        If iKopie Then
            ErzeugeKopie = True

            If d4eof(db) = 0 Then
                iSatzNr = d4recNo(db)
                If iSatzNr = -1 Then
                    d4top(db)
                    iSatzNr = d4recNo(db)
                End If

                If iSatzNr > 0 Then
                    nRueckKehrCode = d4bottom(db)
                    nRueckKehrCode = d4go(db, iSatzNr)

                    Do While nRueckKehrCode = 0
                        d4appendStart(iKopie, 0)
                        d4blank(iKopie)

                        For iFeldLoop = 1 To d4numFields(db)
                            iFeldPtr = d4fieldJ(db, CShort(iFeldLoop))
                            ' Fields are matched by name between source and copy. Memo fields go
                            ' through their string value; every other field is assigned field to
                            ' field.
                            iFeldPtrKopie = d4field(iKopie, f4name(iFeldPtr))
                            If f4type(iFeldPtr) = Asc("M") Then
                                cStringWert = f4memoStr(iFeldPtr)
                                f4memoAssign(iFeldPtrKopie, cStringWert)
                            Else
                                Call f4assignField(iFeldPtrKopie, iFeldPtr)
                            End If
                        Next iFeldLoop

                        d4append(iKopie)
                        nRueckKehrCode = d4skip(db, 1)
                    Loop
                End If
            End If

        Else
            ErzeugeKopie = False
        End If

        Call d4close(iKopie)

    End Function


    ''' <summary>
    ''' Returns the record number of the duplicate. AppendBlank may reuse a deleted record, so that
    ''' number can be an old one.
    ''' </summary>
    Function ErzeugeSatzKopie() As Integer

        Dim FieldTarget(d4numFields(db) - 1) As FIELD4INFO
        Dim iFeldLoop As Integer
        Dim iFeldPtr As Integer
        Dim cStringWert As String
        Dim iSatzNr As Integer
        Dim iNeueSatzNummer As Integer

        For iFeldLoop = 0 To d4numFields(db) - 1
            iFeldPtr = d4fieldJ(db, CShort(iFeldLoop + 1))

            FieldTarget(iFeldLoop).fName = f4name(iFeldPtr)
            FieldTarget(iFeldLoop).ftype = Chr(f4type(iFeldPtr))
            FieldTarget(iFeldLoop).flength = f4len(iFeldPtr)
            FieldTarget(iFeldLoop).fdecimals = f4decimals(iFeldPtr)
            FieldTarget(iFeldLoop).fnulls = 0
        Next iFeldLoop

        iSatzNr = RecNo()
        Call AppendBlank()
        iNeueSatzNummer = RecNo()

        ' The pointer switches between the source and new record for each field, since field
        ' values are read from and written to the current record. Every field is read as a string,
        ' so the copy also carries the source's AZ stamp over the one AppendBlank wrote. The
        ' pointer ends back on the source record.
        For iFeldLoop = 1 To d4numFields(db)
            Call Go(iSatzNr)
            iFeldPtr = d4fieldJ(db, CShort(iFeldLoop))
            If f4type(iFeldPtr) = Asc("M") Then
                cStringWert = f4memoStr(iFeldPtr)
                Call Go(iNeueSatzNummer)
                f4memoAssign(iFeldPtr, cStringWert)
            Else
                cStringWert = f4memoStr(iFeldPtr)
                Call Go(iNeueSatzNummer)
                Call f4assign(iFeldPtr, cStringWert)
            End If
        Next iFeldLoop
        Call Go(iSatzNr)

        ErzeugeSatzKopie = iNeueSatzNummer

    End Function

    Function Zap() As Short

        ' Removes records 1 through the current record count, which is every record.
        Zap = d4zap(db, 1, d4recCount(db))

    End Function

    ''' <summary>
    ''' Only registers the name and expression in the first empty slot; nothing is built or opened
    ''' until the next OeffneDatei or Reindex. Nothing is registered when all slots are used, and
    ''' the result is always 0.
    ''' </summary>
    Function TempIndex(ByVal IndexName As String, ByVal IndexAusdruck As String) As Short

        Dim iTagLoop As Integer

        For iTagLoop = LBound(cIndexName) To UBound(cIndexName)
            If cIndexName(iTagLoop) = "" Then
                cIndexName(iTagLoop) = IndexName
                cIndexAusdruck(iTagLoop) = IndexAusdruck

                Exit For
            End If
        Next

        TempIndex = 0

    End Function

    ''' <summary>
    ''' Leaves a blank, deleted, freshly stamped record, which AppendBlank can later recall and
    ''' reuse.
    ''' </summary>
    Sub SatzLoesch()
        Dim iFeldNr As Int16

        For iFeldNr = 1 To d4numFields(db)
            f4blank(d4fieldJ(db, iFeldNr))
        Next

        d4delete(db)
        AZSetz()

    End Sub


    Function GibtEsFeld(ByVal strFeldName As String) As Boolean
        Dim rc As Short
        Dim nFeldNr As Integer

        ' Missing-name errors are suppressed for the probe, so an absent field gives 0 and False
        ' instead of an error.
        rc = code4errFieldName(cb, 0)
        nFeldNr = d4field(db, strFeldName)
        Call code4errFieldName(cb, rc)

        GibtEsFeld = nFeldNr <> 0

    End Function

    ''' <summary>
    ''' Rebuilds every listed index with the file closed, then reopens it with the stored mode, path
    ''' and tag. NurLesen is not passed, so the reopen uses its default of False.
    ''' </summary>
    Sub Reindex(Optional ByVal Warten As Boolean = True)
        Dim iTagLoop As Integer

        SchliesseDatei()

        For iTagLoop = LBound(cIndexName) To UBound(cIndexName)
            If cIndexName(iTagLoop) <> "" Then
                rc = code4accessMode(cb, 1)
                Call IndexErzeugen(cDateiPfad, cDatenbankName, cIndexName(iTagLoop), cIndexAusdruck(iTagLoop), , , Warten, lIndexRecNoOpt(iTagLoop), m_iRecOptSize, cFilterAusdruck(iTagLoop))
                rc = code4accessMode(cb, 0)
            End If
        Next iTagLoop
        OeffneDatei(lOpenMode, cDateiPfad, lExclusive, cIndex)

    End Sub

    Sub IndexUndDateiDatumSetzen()
        Dim NeuDatum As Date
        Dim iTagLoop As Integer
        Dim SrcInfo As FileInfo

        NeuDatum = Now

        ' The file is closed first so that the timestamps set here are not replaced by a later
        ' write through the handle. Every index file gets the same moment as the .dbf, but only
        ' index-file failures are caught.
        SchliesseDatei()

        SrcInfo = New FileInfo(cDateiPfad & cDatenbankName & ".dbf")

        SrcInfo.LastWriteTime = NeuDatum

        For iTagLoop = LBound(cIndexName) To UBound(cIndexName)
            If cIndexName(iTagLoop) <> "" And GibtEsDatei(cDateiPfad & cIndexName(iTagLoop) & ".ntx") Then
                Try
                    SrcInfo = New FileInfo(cDateiPfad & cIndexName(iTagLoop) & ".ntx")
                    SrcInfo.LastWriteTime = NeuDatum
                Catch ex As Exception

                End Try
            End If
        Next iTagLoop

    End Sub

    ''' <summary>
    ''' Loads the shared dictio cache if needed, then fills this instance's index slots from the
    ''' entries for cDatenbankName. StartIndex, or the data-file name when none is given, names the
    ''' index that should end up in slot 0.
    ''' </summary>
    Public Sub IndicesAusDictioLesen(Optional ByVal StartIndex As String = "", Optional ByVal DictioPfad As String = "")
        Dim objDictio As CHISDatenbank
        Dim objIndex As INDEXINFO
        Dim sDatei As String
        Dim iIndexZaehler As Integer

        If StartIndex = String.Empty Then
            StartIndex = cDatenbankName.ToUpper
        Else
            StartIndex = StartIndex.ToUpper
        End If

        If m_Dictio Is Nothing Then
            If DictioPfad = String.Empty Then DictioPfad = cgDateiPfad
            If Not DictioPfad.EndsWith("\") Then DictioPfad &= "\"
            ' The first instance to load the cache also sets the shared RECOPTSIZE for all
            ' instances.
            m_iRecOptSize = HISValInt(HoleIniWert("REINDEX", "RECOPTSIZE", "10000", , DictioPfad & "USER\Global.ini"))

            m_Dictio = New SortedList(Of String, List(Of INDEXINFO))

            ' A separate instance opens the dictio table. It uses the parameterless constructor,
            ' which does not touch m_Dictio, so there is no recursion.
            objDictio = New CHISDatenbank
            objDictio.cDatenbankName = "dictio"
            objDictio.OeffneDatei(True, DictioPfad)

            ' Older dictio tables may lack these columns; the flags stay False there instead of
            ' reading absent fields.
            m_bFeldRecNoOpt = objDictio.GibtEsFeld("RECNO_OPT")
            m_bFeldIstIndexMandant = objDictio.GibtEsFeld("IDXMANDANT")

            objDictio.GoTop()
            Do While Not objDictio.EOF
                sDatei = objDictio.GetStringFTrim("datei").ToUpper

                ' Deleted rows and rows without a file name are skipped. Names are upper-cased and
                ' ".NTX" is stripped, so lookups and StartIndex comparisons are case-insensitive.
                If Not objDictio.Deleted AndAlso sDatei <> String.Empty Then
                    objIndex = Nothing
                    objIndex.Datei = sDatei
                    objIndex.Name = objDictio.GetStringFTrim("name").ToUpper.Replace(".NTX", "")
                    objIndex.Expression = objDictio.GetStringFTrim("expression")
                    objIndex.Filter = objDictio.GetStringFTrim("filter")
                    objIndex.Unique = objDictio.GetBoolF("unique")
                    objIndex.Descending = objDictio.GetBoolF("descending")
                    objIndex.Recycling = objDictio.GetIntF("recycling")
                    objIndex.RecNoOpt = (m_bFeldRecNoOpt AndAlso objDictio.GetBoolF("recno_opt"))
                    objIndex.IndexMandant = (m_bFeldIstIndexMandant AndAlso objDictio.GetBoolF("idxmandant"))
                    If Not m_Dictio.ContainsKey(sDatei) Then
                        m_Dictio.Add(sDatei, New List(Of INDEXINFO))
                    End If
                    m_Dictio(sDatei).Add(objIndex)
                End If
                objDictio.Skip()
            Loop

            objDictio.SchliesseDatei()
        End If

        iIndexZaehler = 0

        If m_Dictio.ContainsKey(cDatenbankName.ToUpper) Then
            ' The bound is raised to count-1 only when the entries outnumber the current bound.
            ' For example, 12 entries give bound 11 (slots 0..11), while 11 entries already fit in
            ' the 11 existing slots.
            If m_Dictio(cDatenbankName.ToUpper).Count > m_iMaxIndexAnzahl Then
                m_iMaxIndexAnzahl = m_Dictio(cDatenbankName.ToUpper).Count - 1
                ReDim Preserve cIndexName(m_iMaxIndexAnzahl)
                ReDim Preserve cIndexAusdruck(m_iMaxIndexAnzahl)
                ReDim Preserve lIndexRecNoOpt(m_iMaxIndexAnzahl)
                ReDim Preserve cFilterAusdruck(m_iMaxIndexAnzahl)
            End If
            For Each objIndex In m_Dictio(cDatenbankName.ToUpper)
                If objIndex.Datei = cDatenbankName.ToUpper Then
                    ' When StartIndex is found at a later position, that entry moves to slot 0 and
                    ' the former slot-0 entry takes its place. For example, entries A, B, C with
                    ' StartIndex C end up as C, B, A.
                    If iIndexZaehler > 0 Then
                        If objIndex.Name = StartIndex Then
                            cIndexName(iIndexZaehler) = cIndexName(0)
                            cIndexAusdruck(iIndexZaehler) = cIndexAusdruck(0)
                            lIndexRecNoOpt(iIndexZaehler) = lIndexRecNoOpt(0)
                            cFilterAusdruck(iIndexZaehler) = cFilterAusdruck(0)

                            cIndexName(0) = objIndex.Name
                            cIndexAusdruck(0) = objIndex.Expression
                            lIndexRecNoOpt(0) = objIndex.RecNoOpt
                            cFilterAusdruck(0) = objIndex.Filter
                        Else
                            cIndexName(iIndexZaehler) = objIndex.Name
                            cIndexAusdruck(iIndexZaehler) = objIndex.Expression
                            lIndexRecNoOpt(iIndexZaehler) = objIndex.RecNoOpt
                            cFilterAusdruck(iIndexZaehler) = objIndex.Filter
                        End If
                    Else
                        cIndexName(iIndexZaehler) = objIndex.Name
                        cIndexAusdruck(iIndexZaehler) = objIndex.Expression
                        lIndexRecNoOpt(iIndexZaehler) = objIndex.RecNoOpt
                        cFilterAusdruck(iIndexZaehler) = objIndex.Filter
                    End If
                    iIndexZaehler += 1
                End If
            Next
        End If

        ' The remaining slots are cleared so that entries from an earlier call or a temporary
        ' index do not survive.
        While iIndexZaehler <= m_iMaxIndexAnzahl
            cIndexName(iIndexZaehler) = ""
            cIndexAusdruck(iIndexZaehler) = ""
            lIndexRecNoOpt(iIndexZaehler) = False
            cFilterAusdruck(iIndexZaehler) = ""
            iIndexZaehler += 1
        End While
    End Sub


    Public Sub SetzeErfassungsDatum()

        SetStringFeld(db, "ERFDAT", Date.Now().ToString("yyyyMMdd"))
        SetStringFeld(db, "ERFZEIT", Date.Now().ToString("HHmmss"))

    End Sub

    Public Sub SetzeErfassungsBenutzer(ByVal iBenutzer As Integer)

        ' The number is formatted by StrZero with a width equal to the length of the value
        ' GetStringFeld currently returns for that field.
        SetStringFeld(db, "ERFBENUTZ", StrZero(iBenutzer, GetStringFeld(db, "ERFBENUTZ").Length))

    End Sub

    Public Sub SetzeAenderungsDatum()

        SetStringFeld(db, "AENDDAT", Now.ToString("yyyyMMdd"))
        SetStringFeld(db, "AENDZEIT", Now.ToString("HHmmss"))

    End Sub

    Public Sub SetzeAenderungsBenutzer(ByVal iBenutzer As Integer)

        SetStringFeld(db, "AENDBENUTZ", StrZero(iBenutzer, GetStringFeld(db, "AENDBENUTZ").Length))

    End Sub


End Class
