' Runs once when the form is first shown, moves old log files into Debug\QuabeTraUpdate, and then
' takes one of two paths chosen by the constructor argument. With "/ZIP_DATEIEN" it backs up the
' database files in cgDateiPfad through the SaxZIP control, either into one archive or into one
' archive per .DBF, depending on their total size. Otherwise it walks the DBUPCHEK update table
' record by record, grouped by file name, and for each existing table and its numbered multi-user
' copies it estimates the record length after the listed fields are added or widened. Files whose
' projected size crosses the limit are logged and counted in ngAnzahlDateien. SchreibeProtokoll
' writes every step to the text box and a dated log file, and the form closes itself when done.
Option Explicit On

Public Class frmMain

    ''' <summary>
    ''' Guards the Shown handler. It is set only on the check path, before the long-running check
    ''' starts.
    ''' </summary>
    Private lGeladen As Boolean = False
    Private m_strParameter As String = String.Empty

    ''' <summary>
    ''' Both flags come from an exact, case-sensitive comparison in the constructor, so at most one
    ''' is True. Any other argument, including an empty one, selects the plain check.
    ''' </summary>
    Private m_bUA_Check As Boolean = False
    Private m_bZipDateien As Boolean = False

    ''' <summary>
    ''' Default name only: both branches of the Shown handler replace it with a dated path before
    ''' the first SchreibeProtokoll call.
    ''' </summary>
    Private strProtokolldatei As String = "SysaZoProtokoll.txt"
    ''' <summary>
    ''' Holds one table's field layout and two record lengths: the current sum of field widths and a
    ''' projected sum that pruefeUpdateFelderAusDatenbank grows field by field. If the table cannot
    ''' be opened, m_vFieldindfo stays Nothing, and the caller treats that as failure and removes
    ''' the entry.
    ''' </summary>
    Private Class Datei4Update
        ' Klasse zum Zugriff auf neue Datenbankstrukturen

        Public m_strDateiname As String
        Public m_vFieldindfo(0) As FIELD4INFO
        Public m_iLaengeAktuell As Integer
        Public m_iLaengeNeu As Integer

        Public Sub New(ByVal strDateiname As String)

            Dim db As Integer = 0

            m_strDateiname = strDateiname
            ' Reset to Nothing so that a failed open is detectable by the caller, even though the
            ' declaration allocates one element.
            m_vFieldindfo = Nothing
            m_iLaengeAktuell = 0
            m_iLaengeNeu = 0


            db = globale_HIS_Funktionen.Oeffne(cb, Me.m_strDateiname, cgDateiPfad, True)
            ' Only a handle greater than zero counts as opened. The fields are read and the handle
            ' closed before summing. Example: widths 10, 8 and 40 give m_iLaengeAktuell = 58, and
            ' m_iLaengeNeu starts at 58.
            If db > 0 Then
                Call LeseFelder(db)
                d4close(db)
                ' Gesamtlänge der Datei4 ermitteln (für Update)
                For f As Integer = 0 To m_vFieldindfo.Length - 1
                    Me.m_iLaengeAktuell += CInt(m_vFieldindfo(f).flength)
                Next f
                ' Länge nach Update
                Me.m_iLaengeNeu = Me.m_iLaengeAktuell
            End If

        End Sub
        ''' <summary>
        ''' The field functions are 1-based, so array slot i holds field i + 1. f4type yields a
        ''' character code, which is stored as a one-character string. With zero fields, ReDim to -1
        ''' gives an empty array and both lengths stay 0.
        ''' </summary>
        Private Sub LeseFelder(ByVal db As Integer)

            Dim iFeldAnzahl As Integer
            Dim Field4 As Integer

            iFeldAnzahl = d4numFields(db)
            ReDim m_vFieldindfo(iFeldAnzahl - 1)
            For i As Integer = 0 To iFeldAnzahl - 1
                Field4 = d4fieldJ(db, i + 1)
                Me.m_vFieldindfo(i).fName = f4name(Field4)
                Me.m_vFieldindfo(i).ftype = CStr(Chr(f4type(Field4)))
                Me.m_vFieldindfo(i).flength = f4len(Field4)
                Me.m_vFieldindfo(i).fdecimals = f4decimals(Field4)
                Me.m_vFieldindfo(i).fnulls = 0
            Next i

        End Sub
    End Class  'Datei4Update

    Public Sub New(ByVal strParameter As String)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        m_strParameter = strParameter
        ' The parameter must match exactly, e.g. "/ua_check" selects neither mode.
        m_bUA_Check = (m_strParameter = "/UA_CHECK")
        m_bZipDateien = (m_strParameter = "/ZIP_DATEIEN")

    End Sub

    ''' <summary>
    ''' Read from SYSTEM.MEM on the check path only. When True, the KUNDEN fields listed in
    ''' pruefeUpdateFelderAusDatenbank are left out of the size estimate.
    ''' </summary>
    Private m_bDorraTor As Boolean = False
    ''' <summary>
    ''' Wired to Shown despite its name. The Debug folders are relative to the working directory,
    ''' while old logs are searched in Application.StartupPath.
    ''' </summary>
    Private Sub frmMain_Activated(sender As Object, e As System.EventArgs) Handles MyBase.Shown
        If ((Not lGeladen)) Then

            ' Debug-Pfad anlegen
            If (Not IO.Directory.Exists("Debug")) Then
                IO.Directory.CreateDirectory("Debug")
            End If
            If (Not IO.Directory.Exists("Debug\QuabeTraUpdate")) Then
                IO.Directory.CreateDirectory("Debug\QuabeTraUpdate")
            End If

            ' 'verschieben' statt kopieren ... keine rumliegenden Dateien ...
            ' alte Protokolldateien verschieben
            For Each strFile As String In IO.Directory.GetFiles(Application.StartupPath, "SysaZoProtkoll.txt")
                ' File.Move throws when the target already exists. The exception is swallowed and
                ' the file stays where it is.
                Try
                    IO.File.Move(strFile, "Debug\QuabeTraUpdate\" & IO.Path.GetFileName(strFile))
                Catch ex As Exception
                End Try
            Next

            ' und auch alte Protokolldateien 'verschieben' statt kopieren :  SysaZoProtokoll.txt ... überall hin kopiert ... ->
            ' verschieben statt kopieren ... keine rumliegenden Dateien ...
            For Each strFile As String In IO.Directory.GetFiles(Application.StartupPath, "SysaZoProtokoll.txt")
                Try
                    IO.File.Move(strFile, "Debug\QuabeTraUpdate\" & IO.Path.GetFileName(strFile))
                Catch ex As Exception
                End Try
            Next

            If (m_bZipDateien) Then

                ' The yyyyMMdd stamp gives one log per day, and later runs on the same day append
                ' to it.
                Me.strProtokolldatei = "Debug\QuabeTraUpdate\QuabeTraUpdateZipDateien_" & Date.Now.ToString("yyyyMMdd") & ".txt"
                Call Me.zipDateien()

            Else

                Me.strProtokolldatei = "Debug\QuabeTraUpdate\SysaZoProtokoll_" & Date.Now.ToString("yyyyMMdd") & ".txt"
                Me.m_bDorraTor = TaldeVik.DBMem.GetMemBool("SYSTEM.MEM", "P_EORCHETR")

                Call SchreibeProtokoll(StrDup(80, "#"))

                If (m_bUA_Check) Then
                    Call SchreibeProtokoll("START Check Datenbank-Update für Umsatzanalyse")
                Else
                    Call SchreibeProtokoll("START Check Datenbank-Update")
                End If

                ' Set before the check, whose DoEvents calls pump messages, so the handler cannot
                ' start the check a second time.
                lGeladen = True
                Call pruefeUpdateFelderAusDatenbank()

                If (m_bUA_Check) Then
                    Call SchreibeProtokoll("ENDE Check Datenbank-Update für Umsatzanalyse")
                Else
                    Call SchreibeProtokoll("ENDE Check Datenbank-Update")
                End If
                Call SchreibeProtokoll("")

            End If

            ' Reached on both paths, so the form ends itself after the work without user input.
            Me.Close()

        End If
    End Sub

    ''' <summary>
    ''' Relies on DBUPCHEK records for one file name being consecutive. The inner loop consumes one
    ''' run of equal names, so a name appearing in two separate runs would be checked twice, each
    ''' time with only part of its fields.
    ''' </summary>
    Private Sub pruefeUpdateFelderAusDatenbank()

        Dim dateien4Update As System.Collections.Generic.SortedList(Of String, Datei4Update)
        Dim strDateiname As String
        Dim strMbDateiname As String
        Dim strFeldname As String
        Dim wFeldtyp As String
        Dim wFeldlaenge As Integer

        Dim bWeiter As Boolean

        Dim colUpdate As New System.Collections.Generic.List(Of String) 'Collection zum Hinzufügen von Dateien in ein Update

        Dim strSuchdatei As String
        Dim strFile As String
        Dim iSuchlaenge As Integer
        Dim iStartIndex As Integer
        Dim iAnzahlZeichen As Integer

        Dim oUpdateListe As System.Collections.Generic.SortedList(Of String, System.Collections.Generic.List(Of String)) = Nothing
        ' The list exists only when m_bDorraTor is True. The AndAlso chain in the inner loop tests
        ' that flag first, so the Nothing list is never touched.
        If (m_bDorraTor) Then
            oUpdateListe = New System.Collections.Generic.SortedList(Of String, System.Collections.Generic.List(Of String))
            ' durch Orchestrator umbenannte Felder ...
            oUpdateListe.Add("KUNDEN", New System.Collections.Generic.List(Of String))
            oUpdateListe("KUNDEN").Add("BEMERK1")
            oUpdateListe("KUNDEN").Add("BEMERK2")
            oUpdateListe("KUNDEN").Add("BEMERK3")
            oUpdateListe("KUNDEN").Add("BEMERK4")
            oUpdateListe("KUNDEN").Add("BEMERK5")
            oUpdateListe("KUNDEN").Add("ANREDESIE")
            oUpdateListe("KUNDEN").Add("ANREDEDU")
            oUpdateListe("KUNDEN").Add("ANREDEIHR")
            oUpdateListe("KUNDEN").Add("ANREDESIEL")
            oUpdateListe("KUNDEN").Add("ANREDEDUL")
            oUpdateListe("KUNDEN").Add("ANREDEIHRL")
            oUpdateListe("KUNDEN").Add("KRED_INST")
            oUpdateListe("KUNDEN").Add("KONTOINH")
            oUpdateListe("KUNDEN").Add("GROESSE")
            oUpdateListe("KUNDEN").Add("WEITE")
            oUpdateListe("KUNDEN").Add("ABSATZ")
            oUpdateListe("KUNDEN").Add("TELEFAX")
            oUpdateListe("KUNDEN").Add("TELEFAXL")
            oUpdateListe("KUNDEN").Add("LEITCODE")
            oUpdateListe("KUNDEN").Add("KONTO")
            oUpdateListe("KUNDEN").Add("RABATT")
            oUpdateListe("KUNDEN").Add("ABR_SUMME")
            oUpdateListe("KUNDEN").Add("ANREDE")
            oUpdateListe("KUNDEN").Add("ANREDEL")
            oUpdateListe("KUNDEN").Add("TITEL")
            oUpdateListe("KUNDEN").Add("TITELL")
        End If

        Dim oUpdate As New CHISDBUpdate("DBUPCHEK")

        oUpdate.OeffneDatei(False, cgDateiPfad, True, "", False)
        ' The bar maximum is the total record count, but only records that are actually evaluated
        ' advance it, so skipped records leave it short of the maximum.
        Me.ProgressBar1.Maximum = oUpdate.RecCount
        Me.ProgressBar1.Value = Me.ProgressBar1.Minimum
        Application.DoEvents()

        oUpdate.GoTop()
        Do While (Not oUpdate.EOF)
            'zuerst alle bestehenden Datenbanken einlesen
            dateien4Update = New System.Collections.Generic.SortedList(Of String, Datei4Update)
            ' Trimmed and upper-cased once here and compared in the same form in the inner loop,
            ' which ends the group.
            strDateiname = oUpdate.FeldDateiname.Trim.ToUpper

            lblDatenbank.Text = strDateiname
            lblAktion.Text = ""
            Application.DoEvents()

            ' When the .DBF is missing or filtered out, dateien4Update stays empty. The inner loop
            ' still runs and consumes this file's records, keeping the cursor in step.
            If IO.File.Exists(cgDateiPfad & strDateiname & ".DBF") Then
                ' In UA mode only tables starting with UA_ are evaluated. Otherwise every table
                ' listed is evaluated.
                If (Not m_bUA_Check OrElse strDateiname.ToUpper.StartsWith("UA_")) Then
                    dateien4Update.Add(strDateiname, New Datei4Update(strDateiname))
                    If (dateien4Update.Item(strDateiname).m_vFieldindfo Is Nothing) Then
                        dateien4Update.Remove(strDateiname)
                        Call SchreibeProtokoll("Datei " & strDateiname & " konnte nicht geöffnet werden!")
                    End If

                    'alle ggf. vorhandenen Mehrbenutzerdatenbanken einlesen
                    Select Case strDateiname.ToUpper
                        ' For each table with multi-user copies: a search mask, the exact length
                        ' of a matching name including ".dbf", and the position and width of its
                        ' numeric suffix. Example: UA_B0012.dbf has 12 characters and Substring(4,
                        ' 4) = "0012", so it is taken.
                        Case "UA_BEST"
                            strSuchdatei = "UA_B*.dbf"
                            iSuchlaenge = 12
                            iStartIndex = 4
                            iAnzahlZeichen = 4
                        Case "UA_UMS"
                            strSuchdatei = "UA_U*.dbf"
                            iSuchlaenge = 10
                            iStartIndex = 4
                            iAnzahlZeichen = 2
                        Case "UA_DISP"
                            strSuchdatei = "UA_D*.dbf"
                            iSuchlaenge = 12
                            iStartIndex = 4
                            iAnzahlZeichen = 4
                        Case "KUNDEN"
                            strSuchdatei = "KUNDEN*.dbf"
                            iSuchlaenge = 12
                            iStartIndex = 6
                            iAnzahlZeichen = 2
                        Case Else
                            strSuchdatei = ""
                            iSuchlaenge = 0
                            iStartIndex = 0
                            iAnzahlZeichen = 0
                    End Select

                    ' Tables without copies skip the search but still get their field check at
                    ' WEITER.
                    If (strSuchdatei = String.Empty) Then GoTo WEITER

                    Dim strTeil As String


                    For Each strFile In SafeDir(cgDateiPfad & strSuchdatei, vbNormal)
                        ' The length test excludes the base table itself, e.g. UA_BEST.dbf (11) or
                        ' KUNDEN.dbf (10). UA_UMS.dbf does have 10 characters, but its suffix "MS"
                        ' fails IsNumeric below.
                        If strFile.Length = iSuchlaenge Then
                            Try
                                strMbDateiname = IO.Path.GetFileNameWithoutExtension(strFile)
                                strTeil = strFile.Substring(iStartIndex, iAnzahlZeichen)
                                ' A suffix of zero, e.g. "00", is ignored. A duplicate key makes
                                ' SortedList.Add throw, and the Catch drops that file silently.
                                If IsNumeric(strTeil) AndAlso CInt(strTeil) > 0 Then
                                    dateien4Update.Add(strMbDateiname, New Datei4Update(strMbDateiname))
                                    If (dateien4Update.Item(strMbDateiname).m_vFieldindfo Is Nothing) Then
                                        dateien4Update.Remove(strMbDateiname)
                                        Call SchreibeProtokoll("Datei " & strMbDateiname & " konnte nicht geöffnet werden!")
                                    End If
                                End If
                            Catch ex As Exception

                            End Try
                        End If
                    Next strFile
                End If
            End If
WEITER:
            Do While (strDateiname = oUpdate.FeldDateiname.Trim.ToUpper)
                ' A record is evaluated unless the flag is on and the field is listed for this
                ' table; listed records are just skipped.
                If (Not (m_bDorraTor AndAlso oUpdateListe.ContainsKey(strDateiname) AndAlso oUpdateListe(strDateiname).Contains(oUpdate.FeldFeldname.Trim.ToUpper))) Then

                    For Each mDatei4Update In dateien4Update.Values
                        'auf Field4-Änderungen prüfen
                        bWeiter = False
                        strFeldname = oUpdate.FeldFeldname.Trim.ToUpper
                        lblAktion.Text = strFeldname
                        Application.DoEvents()

                        wFeldtyp = oUpdate.FeldFeldTyp
                        wFeldlaenge = oUpdate.FeldFeldLaenge

                        ' The name comparison is case-insensitive.
                        For f As Integer = 0 To mDatei4Update.m_vFieldindfo.Length - 1
                            'ist das Feld in der Datei enthalten?
                            If mDatei4Update.m_vFieldindfo(f).fName.ToUpper = strFeldname.ToUpper Then
                                'Feld ist in der Datei enthalten
                                bWeiter = True
                                ' Only widening counts: existing width 10 and update width 30 add
                                ' 20, while update width 8 adds 0 because of Math.Max, so a field
                                ' never shrinks the estimate.
                                mDatei4Update.m_iLaengeNeu += Math.Max(0, wFeldlaenge - mDatei4Update.m_vFieldindfo(f).flength)
                                Exit For
                            End If
                        Next f
                        'Feld ist in der 4-Datei NICHT enthalten
                        If Not bWeiter Then mDatei4Update.m_iLaengeNeu += wFeldlaenge
                    Next 'Datei4 für Update bearbeiten

                    ' The cursor advances only after every file of the group has seen this record,
                    ' so all copies are judged against the same field list.
                    oUpdate.Skip(+1)
                    Me.ProgressBar1.Value += 1
                    Application.DoEvents()

                Else
                    oUpdate.Skip(+1)
                End If

            Loop 'Update-Datenbank satzweise lesen

            For Each oDatei4Update As Datei4Update In dateien4Update.Values
                ' Only tables whose record length grows are considered. In UA mode every such
                ' table is listed without a size test.
                If oDatei4Update.m_iLaengeNeu > oDatei4Update.m_iLaengeAktuell Then
                    If m_bUA_Check Then
                        ' Einfach mal annehmen ;-)
                        colUpdate.Add(oDatei4Update.m_strDateiname)
                    Else
                        Dim oDB4 As New IO.FileInfo(cgDateiPfad & oDatei4Update.m_strDateiname & ".DBF")
                        ' The file size is scaled by the ratio of new to current record length.
                        ' Example: 1,500,000,000 bytes with length 100 growing to 140 gives
                        ' 2,100,000,000. That is above 2,000,000,000, so the table is listed.
                        Dim iGroesseNeu As Double = CDbl(oDB4.Length / oDatei4Update.m_iLaengeAktuell * oDatei4Update.m_iLaengeNeu)
                        If (iGroesseNeu > 2000000000) Then
                            colUpdate.Add(oDatei4Update.m_strDateiname)
                            Call SchreibeProtokoll("Datei " & oDatei4Update.m_strDateiname & " kann nicht erweitert werden!")
                        End If
                    End If
                End If
            Next

        Loop
        oUpdate.SchliesseDatei(True)

        ' Global result for the caller: the number of tables listed, in either mode.
        ngAnzahlDateien = colUpdate.Count

        If colUpdate.Count > 0 Then
            strFile = ""
            For Each strDateiname In colUpdate
                strFile &= "- " & strDateiname & vbNewLine
            Next strDateiname
            ' The dialog appears only outside UA mode. In UA mode the outcome is reported only
            ' through ngAnzahlDateien.
            If Not m_bUA_Check Then
                MessageBox.Show("Folgende Datenbanken können nicht erweitert werden. Update wird abgebrochen. Bitte wenden Sie sich an Hotline." & vbNewLine & vbNewLine & strFile)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Appends to the text box and refreshes it so the log shows during long loops. It then opens
    ''' the log file in append mode for this single time-stamped line and closes it again, so
    ''' earlier lines are already on disk if a later step fails.
    ''' </summary>
    Private Sub SchreibeProtokoll(ByVal cText As String)
        Me.TBProtokoll.AppendText(cText & vbNewLine)
        Me.TBProtokoll.Refresh()
        Application.DoEvents()
        Dim sw1 As New IO.StreamWriter(Me.strProtokolldatei, True)
        sw1.WriteLine(Now.ToLongTimeString & " " & cText)
        sw1.Close()
    End Sub

    Private Sub zipDateien()

        Dim strAlleDateien() As String
        Dim lAllePdfDateien As Long
        ' 15 MB is 15,728,640 bytes. Below this the whole set goes into one Dateien.zip; otherwise
        ' each table gets its own archive.
        Dim lMaxSize As Long = 15 * 1024 * 1024 '15 Megabyte

        strAlleDateien = IO.Directory.GetFiles(cgDateiPfad, "*.db?")
        Me.Text = "Datenbank-Sicherung für Mandanten-Update"
        lAllePdfDateien = 0

        For Each strFile In strAlleDateien
            Dim fileinfo1 As New IO.FileInfo(strFile)
            ' The total is summed in bytes, the unit of the limit.
            lAllePdfDateien += fileinfo1.Length
        Next strFile

        Dim strZiel As String

        strZiel = cgDateiPfad

        If Not IO.Directory.Exists(strZiel & "Backup") Then
            IO.Directory.CreateDirectory(strZiel & "Backup")
        End If

        strZiel &= "Backup\"
        ' The stamp includes seconds, so each run gets its own backup folder.
        Dim strDatum As String = Date.Now.ToString("yyyyMMdd_HHmmss")

        If Not IO.Directory.Exists(strZiel & "UpdateMandant_" & strDatum) Then
            IO.Directory.CreateDirectory(strZiel & "UpdateMandant_" & strDatum)
        End If

        strZiel &= "UpdateMandant_" & strDatum & "\"

        Call SchreibeProtokoll("Sicherung wird erstellt nach " & strZiel & "...")

        If lAllePdfDateien < lMaxSize Then
            ' statt mit Winzip ziehmal mit SaxZIP ZIPpen
            Call Me.zipDateien_SaxZip(strZiel)
        Else
            ' statt mit Winzip ziehmal mit SaxZIP ZIPpen
            Call Me.zipDateien_SaxZip(strZiel, strAlleDateien)
        End If


    End Sub
    ''' <summary>
    ''' Builds one archive of every *.db? file directly in cgDateiPfad, without subfolders. Result 0
    ''' means success; any other code is logged with both the zip and the unzip description.
    ''' </summary>
    Private Sub zipDateien_SaxZip(ByVal strZipFolderName As String)

        ' https://www.componentsource.de/produkte/saxzip-activex
        ' man könnte statt ZIPpen auch ein Textausgabe machen!

        ProgressBar1.Minimum = 0
        ProgressBar1.Value = ProgressBar1.Minimum
        ' The range is 0 to 100 because the Statistics event reports a percentage.
        ProgressBar1.Maximum = 100

        Me.lblDatenbank.Text = cgDateiPfad & "*.DB?"

        Dim strZipFileName As String = strZipFolderName & "Dateien.zip"

        With SaxZIP
            ' Seriennummer für dieses Produkt fest angeben
            .SerialNumber = "<SAXZIP-SERIAL>"
            .StorePaths = True
            ' The trailing backslash is removed from cgDateiPfad before it is passed as the source
            ' folder.
            .SourceDirectory = cgDateiPfad.TrimEnd("\"c)
            .ZipFileName = strZipFileName
            .IncludeFileMask = "*.db?"
            .ExcludeFileMask = ""
            .SkipFilesBeforeDate = ""
            .RecurseSubDirectories = False
        End With

        Dim itResult As Integer = 0

        Try
            itResult = SaxZIP.Add()

            If (itResult = 0) Then
                Call SchreibeProtokoll("Ergebnis: ok")
            Else
                Call SchreibeProtokoll("Ergebnis: Fehler " & itResult & " " & SaxZIP.GetUnzipErrorDescription(itResult) & " / " & SaxZIP.GetZipErrorDescription(itResult))
            End If

        Catch ex As Exception
            MsgBox("Fehler beim ZIPpen der PDF-Dateien aufgetreten :" & vbNewLine & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Called with every *.db? file, but only .DBF entries start an archive. Its mask is the table
    ''' name plus .db?, so files sharing that base name go into the same zip named after the table.
    ''' </summary>
    Private Sub zipDateien_SaxZip(ByVal strZipFolderName As String, ByVal vstrDateien() As String)

        ' https://www.componentsource.de/produkte/saxzip-activex
        ' man könnte statt ZIPpen auch ein Textausgabe machen!

        Dim lAnzDatei As Integer = 1

        ProgressBar1.Minimum = 0
        ProgressBar1.Value = ProgressBar1.Minimum
        ProgressBar1.Maximum = 100

        For Each strDatei In vstrDateien
            ' The counter covers all files passed in, including non-DBF ones, so the label shows
            ' the position in the full list.
            Me.lblDatenbank.Text = "Datei " & lAnzDatei & " / " & vstrDateien.Length & ": " & IO.Path.GetFileName(strDatei)
            If IO.Path.GetExtension(strDatei).ToUpper = ".DBF" Then
                Call SchreibeProtokoll("  " & System.IO.Path.GetFileName(strDatei))


                With SaxZIP
                    ' Seriennummer für dieses Produkt fest angeben
                    .SerialNumber = "<SAXZIP-SERIAL>"
                    .StorePaths = True
                    .SourceDirectory = cgDateiPfad.TrimEnd("\"c)
                    .ZipFileName = strZipFolderName & System.IO.Path.GetFileNameWithoutExtension(strDatei) & ".zip"
                    .IncludeFileMask = System.IO.Path.GetFileNameWithoutExtension(strDatei) & ".db?"
                    .ExcludeFileMask = ""
                    .SkipFilesBeforeDate = ""
                    .RecurseSubDirectories = False
                End With

                Dim itResult As Integer = 0

                Try
                    itResult = SaxZIP.Add()

                    If (itResult = 0) Then
                        Call SchreibeProtokoll("  OK")
                    Else
                        Call SchreibeProtokoll("  FEHLER: " & itResult & " " & SaxZIP.GetUnzipErrorDescription(itResult) & " / " & SaxZIP.GetZipErrorDescription(itResult))
                    End If


                Catch ex As Exception
                    MsgBox("Fehler beim ZIPpen der Dateien aufgetreten :" & vbNewLine & ex.Message)
                End Try

            End If
            ' Incremented for every file, archived or not, to keep the label position consistent.
            lAnzDatei += 1
        Next
    End Sub

    ''' <summary>
    ''' Keeps the form responsive while SaxZIP.Add runs.
    ''' </summary>
    Private Sub SaxZIP_ProcessMessages(sender As Object, e As AxSAXZIPLib._DSaxZIPEvents_ProcessMessagesEvent) Handles SaxZIP.ProcessMessages
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Feeds the bar set to 0 to 100 by both archive routines.
    ''' </summary>
    Private Sub SaxZIP_Statistics(sender As Object, e As AxSAXZIPLib._DSaxZIPEvents_StatisticsEvent) Handles SaxZIP.Statistics
        ' Progress-Bar setzen

        ProgressBar1.Value = CInt(e.totalPercent)

    End Sub
End Class
