' Wraps one table file and its separate .ntx index files in a record-oriented object. OeffneDatei
' opens the table, builds missing or empty index files, rebuilds damaged ones and selects the
' active index tag. After that, the navigation, search and typed field accessors work on the
' current record through the handle kept in db. Index names, expressions, filters and RecNoOpt
' flags sit in four parallel arrays that IndicesAusDictioLesen fills from a shared cache of the
' dictio table, loaded once. Callers set cDatenbankName and fill the index slots before
' OeffneDatei; SchliesseDatei, Reindex, IndexAnlegen and IndexUndDateiDatumSetzen close the table,
' so it must be opened again before record calls.
Imports Microsoft
Imports System.Windows.Forms
Imports System.IO
Imports System.Data.OleDb
Imports System.Data.Odbc

Imports PrineRen.globale_Variablen
Imports PrineRen.globale_HIS_Funktionen
Imports PrineRen.globale_Funktionen

Public Class CHISDatenbank

    ''' <summary>
    ''' Holds the value returned by Oeffne; every record, field and index call in this class passes
    ''' it on, so it is only meaningful while lGeoeffnet is True.
    ''' </summary>
    Friend db As Integer
    ''' <summary>
    ''' Guards OeffneDatei against opening twice and SchliesseDatei against closing a table that is
    ''' not open.
    ''' </summary>
    Private lGeoeffnet As Boolean
    Private rc As Short
    ''' <summary>
    ''' The ImmerOffen argument of the last OeffneDatei call, kept so Reindex can reopen with the
    ''' same setting.
    ''' </summary>
    Private lOpenMode As Boolean = False
    Private lAlwaysOpen As Boolean ' Variable, die Anweisungen aus der Software, eine Tabelle unter welchen Umständen auch immer (neues Recycling, etc.) offen zu halten oder eben nicht in kritischen Situationen, zu überschreiben
    Friend cDateiPfad As String = ""
    Friend cDatenbankName As String = ""

    ''' <summary>
    ''' Highest valid slot of the index arrays, so each array has m_iMaxIndexAnzahl + 1 entries;
    ''' IndicesAusDictioLesen enlarges it when the dictio lists more indices.
    ''' </summary>
    Private m_iMaxIndexAnzahl As Integer = 10
    ''' <summary>
    ''' Slot i of cIndexName, cIndexAusdruck, lIndexRecNoOpt and cFilterAusdruck describes the same
    ''' index; an empty name marks a free slot, and slot 0 is the tag OeffneDatei selects by
    ''' default.
    ''' </summary>
    Friend cIndexName(m_iMaxIndexAnzahl) As String
    Friend cIndexAktiv As String = ""
    Friend cIndexAusdruck(m_iMaxIndexAnzahl) As String
    Friend lIndexRecNoOpt(m_iMaxIndexAnzahl) As Boolean
    Friend cFilterAusdruck(m_iMaxIndexAnzahl) As String
    Private lExclusive As Boolean = False
    Private cIndex As String
    Private lNurLesen As Boolean = False
    ''' <summary>
    ''' Shared by all instances: dictio rows grouped by upper-case table name, loaded on first need
    ''' and kept until a constructor passes NeuEinlesen.
    ''' </summary>
    Private Shared m_Dictio As Collections.Generic.SortedList(Of String, Collections.Generic.List(Of INDEXINFO)) = Nothing
    Private m_bFeldRecNoOpt As Boolean = False
    Private m_bFeldIstIndexMandant As Boolean = False '1210968
    ''' <summary>
    ''' Shared size passed to every IndexErzeugen call; replaced by the RECOPTSIZE value from
    ''' Global.ini when the dictio cache is loaded.
    ''' </summary>
    Private Shared m_iRecOptSize As Integer = 10000 '1273173

    ''' <summary>
    ''' One dictio row describing an index; only Name, Expression, Filter and RecNoOpt are copied
    ''' into the slot arrays.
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

    ''' <summary>
    ''' Leaves all index slots empty, so an instance made this way opens its table without indices
    ''' unless slots are filled by hand.
    ''' </summary>
    Sub New()

        lGeoeffnet = False
        lAlwaysOpen = 0

    End Sub

    ''' <summary>
    ''' Loads the shared dictio cache. cDatenbankName is still empty here, and rows with an empty
    ''' table name are never cached, so every slot ends up cleared; a later IndicesAusDictioLesen
    ''' call, after the name is set, fills the slots.
    ''' </summary>
    Sub New(ByVal DictioPfad As String, Optional ByVal NeuEinlesen As Boolean = False)

        lGeoeffnet = False
        lAlwaysOpen = 0

        ' 0804142 - Der Index der globalen m_Dictio wird neu eingelesen, so kann er nach einer Strukturänderung erneut erzeugt werden
        If NeuEinlesen Then
            m_Dictio = Nothing
        End If

        IndicesAusDictioLesen(, DictioPfad)

    End Sub

    ''' <summary>
    ''' Checks only the .dbf file under cDateiPfad, not the index files.
    ''' </summary>
    Function ExistiertDatei() As Boolean

        ExistiertDatei = GibtEsDatei(cDateiPfad & cDatenbankName & ".dbf")

    End Function

    ''' <summary>
    ''' Returns db. When the table is already open, only the stored mode settings are updated; the
    ''' table is not reopened with them.
    ''' </summary>
    Function OeffneDatei(Optional ByVal ImmerOffen As Boolean = 0, Optional ByVal DateiPfad As String = "",
                         Optional ByVal Exclusive As Boolean = 0, Optional ByVal IndexName As String = "",
                         Optional ByVal NurLesen As Boolean = 0) As Integer

        Dim iErr As Integer
        Dim i4 As Integer
        Dim dRcAccess(m_iMaxIndexAnzahl) As Integer
        Dim lNeuErzeugt(m_iMaxIndexAnzahl) As Boolean
        Dim StartIndex As Integer
        Dim iRc2 As Short
        Dim tInfo As System.IO.FileInfo
        Dim tInfo2 As System.IO.FileInfo = New System.IO.FileInfo("IndexError.txt")
        Dim tLog As System.IO.StreamWriter

        ' These are stored before the open check, so Reindex later reopens with whatever the most
        ' recent call passed.
        lNurLesen = NurLesen
        lExclusive = Exclusive
        lOpenMode = ImmerOffen
        cIndex = IndexName

        If lGeoeffnet = False Then

            If DateiPfad <> "" Then
                cDateiPfad = DateiPfad
            End If

            ' First pass: before the table opens, each named slot gets an index file. A
            ' zero-length file is deleted, and a missing file is built with access mode 1, which
            ' is then set back to 0.
            For StartIndex = LBound(cIndexName) To UBound(cIndexName)

                If cIndexName(StartIndex) <> "" Then

                    tInfo = New System.IO.FileInfo(cDateiPfad & cIndexName(StartIndex) & ".ntx")

                    Try

                        ' Any exception from the length check or the delete is swallowed, so a
                        ' locked file simply goes on to the existence test below.
                        If GibtEsDatei(cDateiPfad & cIndexName(StartIndex) & ".ntx") AndAlso tInfo.Length = 0 Then
                            LoescheDatei(cDateiPfad & cIndexName(StartIndex) & ".ntx", Nothing)
                        End If
                    Catch Exc As Exception
                    End Try

                    If Not GibtEsDatei(cDateiPfad & cIndexName(StartIndex) & ".ntx") Then
                        rc = code4accessMode(cb, 1)
                        IndexErzeugen(cDateiPfad, cDatenbankName, cIndexName(StartIndex), cIndexAusdruck(StartIndex),
                                      False, False, True, lIndexRecNoOpt(StartIndex), m_iRecOptSize, cFilterAusdruck(StartIndex), False) '1273173
                        rc = code4accessMode(cb, 0)
                    End If
                End If
            Next StartIndex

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

            ' Access mode and read-only flag must be set before Oeffne, because they apply to the
            ' open that follows.
            db = Oeffne(cb, cDatenbankName, cDateiPfad, True)

            If lNurLesen Then
                d4optimize(db, 1)
            End If

            ' Second pass: each index file is opened with error reporting switched off. The
            ' previous code4errOff setting is restored right away, and the error code is then read
            ' and handled here.
            For StartIndex = LBound(cIndexName) To UBound(cIndexName)

                If cIndexName(StartIndex) <> "" Then

                    iRc2 = code4errOff(cb, 1)
                    dRcAccess(StartIndex) = i4open(db, cDateiPfad & cIndexName(StartIndex) & ".ntx")
                    code4errOff(cb, iRc2)
                    iErr = code4errorCode(cb, -5)
                    ' Every negative result is appended to IndexError.txt in the working
                    ' directory, with the table, index name and expression, before it is handled.
                    If iErr < 0 Then
                        tLog = tInfo2.AppendText
                        tLog.Write(New String("#", 80) & vbNewLine)
                        tLog.Write(Now.ToShortDateString & " " & Now.ToLongTimeString & " Fehler: " & iErr & vbNewLine)
                        tLog.Write(New String(" ", 19) & " Datei: " & cDatenbankName & vbNewLine)
                        tLog.Write(New String(" ", 19) & " Index: " & cIndexName(StartIndex) & " (" & cIndexAusdruck(StartIndex) & ")" & vbNewLine)
                        tLog.Flush()
                        tLog.Close()
                    End If
                    ' These three codes trigger a rebuild: delete the file, close the table,
                    ' rebuild the index, reopen the table, then restart the pass. Any other
                    ' negative code is only cleared, and that index stays unopened.
                    Select Case iErr
                        Case -330, -310, -210
                            ' Each slot is rebuilt at most once per open, so a rebuild that still
                            ' fails does not start the loop over again.
                            If lNeuErzeugt(StartIndex) Then
                                code4errorCode(cb, 0)
                                Exit Select
                            End If
                            lNeuErzeugt(StartIndex) = True
                            tLog = tInfo2.AppendText

                            code4errorCode(cb, 0)
                            tLog.Write(New String(" ", 19) & " Versuch: IndexDatei löschen" & vbNewLine)
                            LoescheDatei(cDateiPfad & cIndexName(StartIndex) & ".ntx", Nothing)
                            If Not GibtEsDatei(cDateiPfad & cIndexName(StartIndex) & ".ntx") Then
                                tLog.Write(New String(" ", 19) & " IndexDatei wurde erfolgreich  gelöscht" & vbNewLine)
                            Else
                                tLog.Write(New String(" ", 19) & " IndexDatei wurde NICHT gelöscht" & vbNewLine)
                            End If

                            ' The table is closed before the rebuild and reopened afterwards, so
                            ' index files already attached in this pass are dropped and must be
                            ' opened again.
                            d4close(db)
                            code4accessMode(cb, 1)
                            tLog.Write(New String(" ", 19) & " Versuch: IndexDatei erzeugen" & vbNewLine)
                            IndexErzeugen(cDateiPfad, cDatenbankName, cIndexName(StartIndex),
                                          cIndexAusdruck(StartIndex), True, False, True, lIndexRecNoOpt(StartIndex), m_iRecOptSize, cFilterAusdruck(StartIndex), False) '1273173

                            If GibtEsDatei(cDateiPfad & cIndexName(StartIndex) & ".ntx") Then
                                tLog.Write(New String(" ", 19) & " IndexDatei vorhanden" & vbNewLine)
                            Else
                                tLog.Write(New String(" ", 19) & " IndexDatei NICHT vorhanden" & vbNewLine)
                            End If
                            If lExclusive Then
                                code4accessMode(cb, 1)
                            Else
                                code4accessMode(cb, 0)
                            End If

                            db = Oeffne(cb, cDatenbankName, cDateiPfad, True)
                            ' Setting the counter one below the lower bound makes Next restart the
                            ' pass at the first slot, so every index file is attached to the new
                            ' handle.
                            StartIndex = LBound(cIndexName) - 1
                            tLog.Flush()
                            tLog.Close()

                        Case Is < 0
                            code4errorCode(cb, 0)
                    End Select


                End If

            Next StartIndex

            ' Tag choice: an empty IndexName selects slot 0, "-" leaves no active tag, and any
            ' other name is looked up with d4tag without checking it against the slots. With no
            ' index in slot 0, none of these runs and cIndexAktiv keeps its old value.
            If cIndexName(0) <> "" Then
                If IndexName = "" Then
                    i4 = d4tag(db, cIndexName(0))
                    d4tagSelect(db, i4)
                    cIndexAktiv = cIndexName(0)
                ElseIf IndexName = "-" Then
                    cIndexAktiv = ""
                Else
                    i4 = d4tag(db, IndexName)
                    d4tagSelect(db, i4)
                    cIndexAktiv = IndexName
                End If
            End If

            lGeoeffnet = True

        End If

        OeffneDatei = db

        ' lAlwaysOpen latches: once an always-open call has set it, later calls without ImmerOffen
        ' do not clear it; only SchliesseDatei resets it.
        If lAlwaysOpen = False Then
            If Not IsNothing(lOpenMode) Then
                lAlwaysOpen = lOpenMode
            End If
        End If

    End Function

    ''' <summary>
    ''' With the default bForceClose = True an open table is always closed; only
    ''' SchliesseDatei(False) leaves an always-open table open. Returns 0 when nothing was closed,
    ''' otherwise the result of d4close.
    ''' </summary>
    Function SchliesseDatei(Optional ByVal bForceClose As Boolean = True) As Short

        If (lGeoeffnet And (Not lAlwaysOpen Or bForceClose)) Then

            lGeoeffnet = 0
            lAlwaysOpen = 0

            SchliesseDatei = d4close(db)

        Else
            SchliesseDatei = 0
        End If

    End Function

    ReadOnly Property DatenbankName() As String
        Get
            DatenbankName = cDatenbankName
        End Get
    End Property

    ''' <summary>
    ''' Any nonzero result of d4bof counts as True; EOF below follows the same rule.
    ''' </summary>
    ReadOnly Property BOF() As Boolean
        Get
            If d4bof(db) = 0 Then
                BOF = False
            Else
                BOF = True
            End If

        End Get
    End Property

    ReadOnly Property EOF() As Boolean
        Get

            If d4eof(db) = 0 Then
                EOF = False
            Else
                EOF = True
            End If

        End Get
    End Property

    Sub Delete()
        d4delete(db)
    End Sub

    Function Deleted() As Boolean
        If d4deleted(db) = 0 Then
            Deleted = False
        Else
            Deleted = True
        End If
    End Function


    ''' <summary>
    ''' True when d4top returns 0; GoBottom, Go and Pack use the same 0-means-success rule.
    ''' </summary>
    Function GoTop() As Boolean
        If d4top(db) = 0 Then
            GoTop = True
        Else
            GoTop = False
        End If
    End Function

    ''' <summary>
    ''' Positions on the first record in tag order that is not marked deleted, or at EOF when every
    ''' record is deleted.
    ''' </summary>
    Sub GoHISTop()
        d4top(db)
        Do While d4deleted(db) <> 0 And Not EOF
            d4skip(db, 1)
        Loop

    End Sub


    Function GoBottom() As Boolean
        If d4bottom(db) = 0 Then
            GoBottom = True
        Else
            GoBottom = False
        End If
    End Function

    'Sprung auf einen leeren Datensatz am Ende der Datei
    'Datensatz ist EOF = True
    Sub GoLeer()

        ' Skipping one record past the bottom leaves the cursor past the last record. If d4bottom
        ' fails, nothing moves.
        If d4bottom(db) = 0 Then
            Skip()
        End If

    End Sub

    Sub Recall()
        d4recall(db)
    End Sub

    Function Go(ByVal nSatzNr As Integer) As Boolean
        If d4go(db, nSatzNr) = 0 Then
            Go = True
        Else
            Go = False
        End If
    End Function

    Function Pack() As Boolean
        If d4pack(db) = 0 Then
            Pack = True
        Else
            Pack = False
        End If
    End Function

    ''' <summary>
    ''' Returns the raw d4skip code. A negative count moves backwards in the order of the active
    ''' tag.
    ''' </summary>
    Function Skip(Optional ByVal nAnzahlSaetze As Integer = 1) As Short
        Skip = d4skip(db, nAnzahlSaetze)
    End Function

    Function RecNo() As Integer
        RecNo = d4recNo(db)
    End Function

    ''' <summary>
    ''' With Recycling, the first record in the current order is checked: if it is marked deleted it
    ''' is recalled and reused, and the result is 0 without a new record. Records blanked and
    ''' deleted by SatzLoesch can be reused this way when they come first. Either way, AZSetz stamps
    ''' the current record afterwards.
    ''' </summary>
    Function AppendBlank(Optional ByVal Recycling As Boolean = True) As Short
        If Recycling Then
            d4top(db)
            If d4deleted(db) Then
                d4recall(db)
                AppendBlank = 0
            Else
                AppendBlank = d4appendBlank(db)
            End If
        Else
            AppendBlank = d4appendBlank(db)
        End If
        Me.AZSetz()
    End Function

    ''' <summary>
    ''' Stamps the optional AZ, AZDAT and AZZEIT fields of the current record. Field-name errors are
    ''' switched off meanwhile and the previous setting is restored at the end, so a missing field
    ''' just makes d4field return a value that is not positive.
    ''' </summary>
    Sub AZSetz()
        Dim err As Short
        Dim AZSec As Integer
        Dim Zahl1, Zahl2, Zahl3, Zahl4 As Integer
        err = code4errFieldName(cb, 0)

        If d4field(db, "AZ") > 0 Then
            ' AZSec counts seconds since the fixed DateSerial start date and is written to AZ as
            ' four characters, lowest byte first. For AZSec = 100000: Zahl1 = 160, Zahl3 = 134,
            ' Zahl2 = 1, Zahl4 = 0, and 160 + 134*256 + 1*65536 = 100000.
            AZSec = DateDiff(DateInterval.Day, DateSerial(1992, 1, 1), Now.Date)
            AZSec = Now.Second + Now.Minute * 60 + Now.Hour * 3600 + AZSec * 86400
            Zahl1 = AZSec - CInt(Int(AZSec / 256)) * 256
            Zahl2 = CInt(Int(AZSec / 256))
            Zahl3 = Zahl2 - CInt(Int(Zahl2 / 256)) * 256
            Zahl4 = CInt(Int(Zahl2 / 256))
            Zahl2 = Zahl4 - CInt(Int(Zahl4 / 256)) * 256
            Zahl4 = CInt(Int(Zahl4 / 256))
            f4assign(d4field(db, "AZ"), _
                     Chr(Zahl1) & Chr(Zahl3) & Chr(Zahl2) & Chr(Zahl4))
        End If

        If d4field(db, "AZDAT") > 0 Then
            SetStringFeld(db, "AZDAT", Today.ToString("yyyyMMdd"))
        End If

        If d4field(db, "AZZEIT") > 0 Then
            SetStringFeld(db, "AZZEIT", TimeOfDay.ToString("HHmmss"))
        End If

        code4errFieldName(cb, err)


    End Sub

    Function RecCount() As Integer
        RecCount = d4recCount(db)
    End Function

    ''' <summary>
    ''' The name is matched case-insensitively against the slots, but d4tag receives it as given. An
    ''' empty name selects tag 0 and clears cIndexAktiv, yet still returns False; an unknown name
    ''' changes nothing and returns False.
    ''' </summary>
    Function SetzeIndex(ByVal IndexName As String) As Boolean
        Dim i As Integer
        Dim lGefunden As Boolean = False
        If IndexName = String.Empty Then
            d4tagSelect(db, 0)
            cIndexAktiv = ""
        Else
            For i = LBound(cIndexName) To UBound(cIndexName)
                If UCase(cIndexName(i)) = UCase(IndexName) Then
                    d4tagSelect(db, d4tag(db, IndexName))
                    cIndexAktiv = IndexName
                    lGefunden = True
                    Exit For
                End If
            Next
        End If
        Return lGefunden
    End Function

    Public ReadOnly Property IndexAktiv() As String
        Get
            Return cIndexAktiv
        End Get
    End Property

    ''' <summary>
    ''' On a miss, the cursor moves past the last record, so a failed search leaves EOF True instead
    ''' of a nearby record.
    ''' </summary>
    Function Suche(ByVal cSuche As String) As Boolean

        If d4seek(db, cSuche) = 0 Then
            Suche = True
        Else
            GoBottom()
            Skip()
            Suche = False
        End If
    End Function

    ''' <summary>
    ''' Passes back the raw d4seek code and leaves the cursor where the seek put it, for callers
    ''' that tell the results apart.
    ''' </summary>
    Function SucheRC(ByVal strSuche As String) As Integer
        SucheRC = d4seek(db, strSuche)
    End Function

    ''' <summary>
    ''' Return codes 0 and 2 both count as found; any other code returns False without moving the
    ''' cursor as Suche does.
    ''' </summary>
    Function SucheSoft(ByVal cSuche As String) As Boolean

        Dim iRC As Integer
        '-2 = Seek war erfolgreich, mehrere passende Schlüssel gefunden
        ' 0 = Key gefunden
        ' sonst: kein Key gefunden

        iRC = d4seek(db, cSuche)
        If iRC = 0 Or iRC = 2 Then
            SucheSoft = True
        Else
            SucheSoft = False
        End If
    End Function

    Public Function SeekDouble(ByVal Suche As Double) As Boolean
        If d4seekDouble(db, Suche) = 0 Then
            SeekDouble = True
        Else
            SeekDouble = False
        End If
    End Function

    Function Flush() As Short
        Flush = d4flush(db)
    End Function

    ''' <summary>
    ''' Builds one index file with access mode 1 and then sets mode 0. The table is force-closed
    ''' first and is not reopened, and the new index is not added to any slot.
    ''' </summary>
    Sub IndexAnlegen(ByVal IndexName As String, ByVal IndexAusdruck As String,
                     Optional ByVal DialogAnzeigen As Boolean = 0, Optional ByVal RecNoOpt As Boolean = False)

        SchliesseDatei()
        rc = code4accessMode(cb, 1)
        IndexErzeugen(cDateiPfad, cDatenbankName, IndexName, IndexAusdruck, DialogAnzeigen, False, True, RecNoOpt, m_iRecOptSize, "", False)
        rc = code4accessMode(cb, 0)
    End Sub

    Sub SetStringF(ByVal strFeldName As String, ByVal cFeldInhalt As String)
        SetStringFeld(db, strFeldName, cFeldInhalt)
    End Sub

    Function GetStringF(ByVal strFeldName As String) As String
        GetStringF = GetStringFeld(db, strFeldName)

    End Function

    Sub SetMemoF(ByVal strFeldName As String, ByVal cFeldInhalt As String)
        SetMemoFeld(db, strFeldName, cFeldInhalt)
    End Sub

    Function GetMemoF(ByVal strFeldName As String) As String
        GetMemoF = GetMemoFeld(db, strFeldName)

    End Function

    Function GetStringFTrim(ByVal strFeldName As String) As String
        GetStringFTrim = GetStringFeldTrim(db, strFeldName)

    End Function

    Function GetLongF(ByVal strFeldName As String) As Integer
        GetLongF = GetLongFeld(db, strFeldName)
    End Function

    Sub SetLongF(ByVal strFeldName As String, ByVal nFeldInhalt As Integer)
        SetLongFeld(db, strFeldName, nFeldInhalt)

    End Sub

    Sub AddLongF(ByVal strFeldName As String, ByVal nFeldInhalt As Integer)
        AddLongFeld(db, strFeldName, nFeldInhalt)
    End Sub

    Function GetIntF(ByVal strFeldName As String) As Integer
        GetIntF = GetIntFeld(db, strFeldName)
    End Function

    Sub SetIntF(ByVal strFeldName As String, ByVal nFeldInhalt As Integer)
        SetIntFeld(db, strFeldName, nFeldInhalt)

    End Sub

    Sub AddIntF(ByVal strFeldName As String, ByVal nFeldInhalt As Integer)
        AddIntFeld(db, strFeldName, nFeldInhalt)
    End Sub

    Function GetBoolF(ByVal strFeldName As String) As Boolean
        GetBoolF = GetBoolFeld(db, strFeldName)
    End Function

    Sub SetBoolF(ByVal strFeldName As String, ByVal lFeldInhalt As Boolean)
        SetBoolFeld(db, strFeldName, lFeldInhalt)

    End Sub

    Public Function GetDoubleF(ByVal strFeldName As String) As Double
        GetDoubleF = GetDoubleFeld(db, strFeldName)
    End Function

    Public Sub SetDoubleF(ByVal strFeldName As String, ByVal nFeldInhalt As Double)
        SetDoubleFeld(db, strFeldName, nFeldInhalt)
    End Sub

    Public Sub AddDoubleF(ByVal strFeldName As String, ByVal nFeldInhalt As Double)
        AddDoubleFeld(db, strFeldName, nFeldInhalt)
    End Sub

    Function GetDateF(ByVal strFeldName As String) As Date
        Return GetDateFeld(db, strFeldName)
    End Function

    Sub SetDateF(ByVal strFeldName As String, ByVal dFeldInhalt As Date)
        SetDateFeld(db, strFeldName, dFeldInhalt)
    End Sub

    ''' <summary>
    ''' Creates cDateiName with the same field layout as this table and copies records from the
    ''' current one to the end in the order of the active tag. The result only tells whether the new
    ''' file was created, not whether every record was copied.
    ''' </summary>
    Function ErzeugeKopie(ByVal cDateiName As String) As Boolean

        Dim idb As Integer
        Dim FI(d4numFields(db) - 1) As FIELD4INFO
        Dim dFI As Integer
        Dim i As Integer
        Dim rc As Short
        Dim iFdCopy As Integer
        Dim iRecNo As Integer
        Dim iInfo As Integer

        ' d4fieldJ counts fields from 1 while FI counts from 0, hence the i + 1.
        For i = 0 To d4numFields(db) - 1
            dFI = d4fieldJ(db, i + 1)
            FI(i).fName = f4name(dFI)
            FI(i).ftype = Chr(f4type(dFI))
            FI(i).flength = f4len(dFI)
            FI(i).fdecimals = f4decimals(dFI)
            FI(i).fnulls = 0


        Next

        idb = d4createData(cb, cDateiName, FI)

        If idb Then
            ErzeugeKopie = True
            If d4eof(db) = 0 Then
                iRecNo = d4recNo(db)
                ' A record number of -1 means no current record, so the copy starts at the top
                ' instead.
                If iRecNo = -1 Then
                    d4top(db)
                    iRecNo = d4recNo(db)
                End If
                If iRecNo > 0 Then
                    rc = d4bottom(db)
                    rc = d4go(db, iRecNo)
                    Do While rc = 0
                        d4appendStart(idb, 0)
                        d4blank(idb)

                        For i = 1 To d4numFields(db)
                            iInfo = d4fieldJ(db, i)
                            ' Target fields are found by name; type code 77 (the letter M) is
                            ' copied as memo text, and all other types are copied with
                            ' f4assignField.
                            iFdCopy = d4field(idb, f4name(iInfo))

                            If f4type(iInfo) = 77 Then
                                Dim strInfo As String = f4memoStr(iInfo)
                                f4memoAssign(iFdCopy, strInfo)
                            Else
                                f4assignField(iFdCopy, iInfo)
                            End If

                        Next

                        d4append(idb)
                        rc = d4skip(db, 1)
                    Loop
                End If
            End If
        Else
            ErzeugeKopie = False
        End If
        d4close(idb)
    End Function

    ''' <summary>
    ''' Duplicates the current record into a record from AppendBlank (a recalled deleted one when
    ''' recycling applies) and returns its number. The cursor ends on the source record.
    ''' </summary>
    Function ErzeugeSatzKopie() As Integer

        Dim FI(d4numFields(db) - 1) As FIELD4INFO
        Dim dFI As Integer
        Dim i As Integer
        dFI = 0
        Dim iFdCopy As Integer
        Dim iRecNo As Integer
        Dim iInfo As Integer
        Dim strInfo As String

        For i = 0 To d4numFields(db) - 1
            dFI = d4fieldJ(db, i + 1)
            FI(i).fName = f4name(dFI)
            FI(i).ftype = Chr(f4type(dFI))
            FI(i).flength = f4len(dFI)
            FI(i).fdecimals = f4decimals(dFI)
            FI(i).fnulls = 0
        Next

        iRecNo = RecNo()
        AppendBlank()

        iFdCopy = RecNo()

        ' A field handle reads and writes the current record, so each field is read on the source
        ' record, then the cursor moves to the copy to assign it, and it moves back for the next
        ' field.
        For i = 1 To d4numFields(db)
            Go(iRecNo)

            iInfo = d4fieldJ(db, i)

            If f4type(iInfo) = 77 Then

                strInfo = f4memoStr(iInfo)
                Go(iFdCopy)
                f4memoAssign(iInfo, strInfo)
            Else

                strInfo = f4memoStr(iInfo)
                Go(iFdCopy)
                f4assign(iInfo, strInfo)

            End If

        Next

        Go(iRecNo)
        ErzeugeSatzKopie = iFdCopy

    End Function

    Function Zap() As Short
        ' Passes record 1 through the current record count, so every record is removed.
        Zap = d4zap(db, 1, d4recCount(db))
    End Function

    ''' <summary>
    ''' Registers a name and expression in the first empty slot; with no free slot nothing happens.
    ''' The index file is only built by the next OeffneDatei that finds it missing, and the return
    ''' value is always 0.
    ''' </summary>
    Function TempIndex(ByVal IndexName As String, ByVal IndexAusdruck As String) As Short

        Dim i As Integer

        For i = LBound(cIndexName) To UBound(cIndexName)
            If cIndexName(i) = "" Then
                cIndexName(i) = IndexName
                cIndexAusdruck(i) = IndexAusdruck
                Exit For
            End If
        Next

        TempIndex = Nothing

    End Function

    ''' <summary>
    ''' Blanks every field before marking the record deleted, so it holds no old data and can be
    ''' reused by AppendBlank; AZSetz then stamps the deletion time.
    ''' </summary>
    Sub SatzLoesch()

        Dim i As Short


        For i = 1 To d4numFields(db)

            f4blank(d4fieldJ(db, i))

        Next

        d4delete(db)

        AZSetz()

    End Sub

    ''' <summary>
    ''' Field-name errors are switched off only for this probe, so an unknown name yields a zero
    ''' reference instead of an error.
    ''' </summary>
    Function GibtEsFeld(ByVal strFeldName As String) As Boolean

        Dim iErr As Short
        Dim iRef As Integer

        iErr = code4errFieldName(cb, 0)
        ' Prüfen, ob Feldinhalt gesetzt werden kann
        iRef = d4field(db, strFeldName)
        code4errFieldName(cb, iErr)
        If iRef = 0 Then
            GibtEsFeld = False
        Else
            GibtEsFeld = True
        End If

    End Function

    ''' <summary>
    ''' Force-closes the table, rebuilds every named slot's index with access mode 1 and then mode 0
    ''' around each rebuild, and reopens with the settings stored by the last OeffneDatei. Warten is
    ''' passed to IndexErzeugen for each rebuild.
    ''' </summary>
    Sub Reindex(Optional ByVal Warten As Boolean = True)

        Dim StartIndex As Integer

        SchliesseDatei(1)

        For StartIndex = LBound(cIndexName) To UBound(cIndexName)
            If cIndexName(StartIndex) <> "" Then
                rc = code4accessMode(cb, 1)
                IndexErzeugen(cDateiPfad, cDatenbankName, cIndexName(StartIndex),
                              cIndexAusdruck(StartIndex), False, False, Warten, lIndexRecNoOpt(StartIndex), m_iRecOptSize, cFilterAusdruck(StartIndex), False)
                rc = code4accessMode(cb, 0)
            End If
        Next StartIndex


        OeffneDatei(lOpenMode, cDateiPfad, lExclusive, cIndex)

    End Sub


    ''' <summary>
    ''' Force-closes the table and gives the .dbf and every existing index file the same last-write
    ''' time, so their timestamps match. A failure on an index file is ignored, but a failure on the
    ''' .dbf is not caught.
    ''' </summary>
    Sub IndexUndDateiDatumSetzen()

        Dim StartIndex As Integer
        Dim datum As Date = Now
        Dim tInfo As System.IO.FileInfo

        SchliesseDatei(1)

        tInfo = New System.IO.FileInfo(cDateiPfad & cDatenbankName & ".dbf")
        tInfo.LastWriteTime = datum

        For StartIndex = LBound(cIndexName) To UBound(cIndexName)
            If cIndexName(StartIndex) <> "" And GibtEsDatei(cDateiPfad & cIndexName(StartIndex) & ".ntx") Then
                Try
                    tInfo = New System.IO.FileInfo(cDateiPfad & cIndexName(StartIndex) & ".ntx")
                    tInfo.LastWriteTime = datum
                Catch

                End Try

            End If
        Next StartIndex

    End Sub

    ''' <summary>
    ''' StartIndex is the upper-case index name that should end up in slot 0. An empty StartIndex
    ''' means the table's own name is used.
    ''' </summary>
    Sub IndicesAusDictioLesen(Optional StartIndex As String = "", Optional DictioPfad As String = "")
        If StartIndex = String.Empty Then
            StartIndex = cDatenbankName.ToUpper()
        Else
            StartIndex = StartIndex.ToUpper()
        End If
        'INDEXINFO aus dateien der Dictio lesen, sofern noch nicht geschehen

        If m_Dictio Is Nothing Then
            ' The cache is loaded only once. The path defaults to cgDateiPfad and gets a trailing
            ' backslash, and Global.ini is read from its USER subfolder.
            If DictioPfad = String.Empty Then DictioPfad = cgDateiPfad
            If Not DictioPfad.EndsWith("\") Then DictioPfad = DictioPfad & "\"
            m_iRecOptSize = HISValInt(HoleIniWert("REINDEX", "RECOPTSIZE", "10000", 10, DictioPfad & "USER\Global.ini")) '11.02.2014 - 1273173

            m_Dictio = New Collections.Generic.SortedList(Of String, Collections.Generic.List(Of INDEXINFO))
            ' This helper instance has no index slots, so dictio is read in physical record order.
            Dim dictiodb As New CHISDatenbank
            dictiodb.cDatenbankName = "dictio"
            dictiodb.OeffneDatei(1, DictioPfad)
            ' These optional columns are probed once; without them, the RecNoOpt and IndexMandant
            ' flags stay False for every row.
            m_bFeldRecNoOpt = dictiodb.GibtEsFeld("RECNO_OPT") '1203480
            m_bFeldIstIndexMandant = dictiodb.GibtEsFeld("IDXMANDANT") '1210968
            dictiodb.GoTop()
            While Not dictiodb.EOF
                Dim datei As String = dictiodb.GetStringFTrim("datei").ToUpper()
                If Not dictiodb.Deleted AndAlso datei <> String.Empty Then
                    Dim i As New INDEXINFO
                    i.Datei = datei
                    ' Names are upper-cased and lose their .NTX extension, so they match the slot
                    ' names that OeffneDatei later extends with .ntx.
                    i.Name = dictiodb.GetStringFTrim("name").ToUpper().Replace(".NTX", "")
                    i.Expression = dictiodb.GetStringFTrim("expression")
                    i.Filter = dictiodb.GetStringFTrim("filter")
                    i.Unique = dictiodb.GetBoolF("unique")
                    i.Descending = dictiodb.GetBoolF("descending")
                    i.Recycling = dictiodb.GetIntF("recycling")

                    i.RecNoOpt = m_bFeldRecNoOpt AndAlso dictiodb.GetBoolF("recno_opt") '1203480
                    i.IndexMandant = m_bFeldIstIndexMandant AndAlso dictiodb.GetBoolF("idxmandant") '1210968

                    If Not m_Dictio.ContainsKey(datei) Then m_Dictio.Add(datei, New Collections.Generic.List(Of INDEXINFO))
                    m_Dictio.Item(datei).Add(i)
                End If
                dictiodb.Skip()
            End While
            dictiodb.SchliesseDatei()
        End If
        Dim iAnzahlIndices As Integer = 0
        If m_Dictio.ContainsKey(cDatenbankName.ToUpper()) Then
            ' When the dictio lists more indices than there are slots, all four arrays grow
            ' together to Count - 1, keeping their contents.
            If m_Dictio.Item(cDatenbankName.ToUpper()).Count > m_iMaxIndexAnzahl Then
                m_iMaxIndexAnzahl = m_Dictio.Item(cDatenbankName.ToUpper()).Count - 1
                ReDim Preserve cIndexName(m_iMaxIndexAnzahl)
                ReDim Preserve cIndexAusdruck(m_iMaxIndexAnzahl)
                '1203480
                ReDim Preserve lIndexRecNoOpt(m_iMaxIndexAnzahl)
                '1183375
                ReDim Preserve cFilterAusdruck(m_iMaxIndexAnzahl)
            End If
            For Each i As INDEXINFO In m_Dictio.Item(cDatenbankName.ToUpper())
                If i.Datei = cDatenbankName.ToUpper() Then
                    ' A match that is not first swaps places with slot 0. Rows A, B, C with
                    ' StartIndex C fill A, B, then A moves to slot 2 and C to slot 0, giving C, B,
                    ' A.
                    If iAnzahlIndices > 0 AndAlso i.Name = StartIndex Then
                        ' bei Index Filter soll der gefilterte Index immer an erster Stelle stehen!
                        cIndexName(iAnzahlIndices) = cIndexName(0)
                        cIndexAusdruck(iAnzahlIndices) = cIndexAusdruck(0)
                        lIndexRecNoOpt(iAnzahlIndices) = lIndexRecNoOpt(0) '1203480
                        cFilterAusdruck(iAnzahlIndices) = cFilterAusdruck(0) '1183375
                        cIndexName(0) = i.Name
                        cIndexAusdruck(0) = i.Expression
                        lIndexRecNoOpt(0) = i.RecNoOpt '1203480
                        cFilterAusdruck(0) = i.Filter '1183375

                    Else
                        cIndexName(iAnzahlIndices) = i.Name
                        cIndexAusdruck(iAnzahlIndices) = i.Expression
                        lIndexRecNoOpt(iAnzahlIndices) = i.RecNoOpt '1203480
                        cFilterAusdruck(iAnzahlIndices) = i.Filter '1183375
                    End If
                    iAnzahlIndices += 1
                End If
            Next
        End If

        'alle weiteren Indices als INDEX='' deklarieren, da globales Array diese noch enthalten kann
        While iAnzahlIndices <= m_iMaxIndexAnzahl
            cIndexName(iAnzahlIndices) = ""
            cIndexAusdruck(iAnzahlIndices) = ""
            lIndexRecNoOpt(iAnzahlIndices) = False '1203480
            cFilterAusdruck(iAnzahlIndices) = "" '1183375
            iAnzahlIndices += 1
        End While
    End Sub

    ''' <summary>
    ''' Date and time come from two separate Now calls, written as yyyyMMdd and HHmmss strings.
    ''' </summary>
    Sub SetzeErfassungsDatum()
        SetStringFeld(db, "ERFDAT", DateTime.Now.ToString("yyyyMMdd"))
        SetStringFeld(db, "ERFZEIT", DateTime.Now.ToString("HHmmss"))
    End Sub

    Sub SetzeErfassungsBenutzer(iBenutzer As Integer)
        ' The width given to StrZero is the length of the value currently read from ERFBENUTZ, so
        ' the new user number gets the same number of characters.
        SetStringFeld(db, "ERFBENUTZ", StrZero(iBenutzer, GetStringFeld(db, "ERFBENUTZ").Length))
    End Sub

    Sub SetzeAenderungsDatum()
        SetStringFeld(db, "AENDDAT", Now.ToString("yyyyMMdd"))
        SetStringFeld(db, "AENDZEIT", Now.ToString("HHmmss"))
    End Sub

    Sub SetzeAenderungsBenutzer(iBenutzer As Integer)
        ' The width given to StrZero is the length of the value currently read from AENDBENUTZ, as
        ' in SetzeErfassungsBenutzer.
        SetStringFeld(db, "AENDBENUTZ", StrZero(iBenutzer, GetStringFeld(db, "AENDBENUTZ").Length))
    End Sub

End Class
