' Extends or shrinks the quantity fields of the tables listed in DBUPGRXX.
' Update_HISGR4_HISGR5_HISGR40_HISGR19_HISPERS6 asks for two confirmations and creates an empty
' TEMPDBUP table. Felder_HISGR4_HISGR5_HISGR40_HISGR19_HISPERS6 then fills it with one entry per
' target field, and the table is passed on to NeueFelderAusDatenbank and IndexdateienPruefen. The
' table and field names come from erzeugeFelderlisteBGR, and each table's current definitions
' serve as templates. Names containing * are expanded into numbered size fields, up to the highest
' index getMaxGr finds in GROESSEN. The mode selects widths 4 or 5, added indexes 20 to 40, or
' zero-length entries for those indexes.
Imports System.Collections.Generic
Imports System.IO
Imports System.Windows.Forms

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Klassendeklarationen und -zuweisungen"
    ''' <summary>
    ''' Plain holder for one field definition: name, type, length and decimals exactly as passed to
    ''' the constructor.
    ''' </summary>
    Private Class DBFeld
        Public m_strName As String       'Name
        Public m_strTyp As String        'Typ
        Public m_iLaenge As Integer      'Field length
        Public m_iDecLen As Integer      'Field decimals (if char field >0: M-field)

        Public Sub New(ByVal strName As String, ByVal strTyp As String, ByVal iLaenge As Integer, ByVal iDecLen As Integer)
            m_strName = strName
            m_strTyp = strTyp
            m_iLaenge = iLaenge
            m_iDecLen = iDecLen
        End Sub
    End Class

    ''' <summary>
    ''' Per-table holder: the file name, its field definitions, a count of rows needing changes, and
    ''' two string-keyed lists of field functions for new and changed fields.
    ''' </summary>
    Private Class DB4Update
        Public m_strDateiname As String                                     'Dateiname
        Public m_fieldinfo() As CodeBase.FIELD4INFO = Nothing       'Felddefinition aus DBF-Datei
        Public m_iGeaendert As Integer = 0                                  'Anzahl Zeilen mit notwendigen Veränderungen
        Public m_slistFunktionenNeu As SortedList(Of String, FeldFunktion) = Nothing
        Public m_slistFunktionenAenderung As SortedList(Of String, FeldFunktion) = Nothing

        Public Sub New(ByVal strDateiname As String)
            m_strDateiname = strDateiname
        End Sub
    End Class

    Private Class FeldFunktion
        Public m_strFeld As String
        Public m_strFunktion As String

        Sub New(ByVal strFeld As String, ByVal strFunktion As String)
            m_strFeld = strFeld
            m_strFunktion = strFunktion
        End Sub
    End Class
#End Region

#Region "Variablendeklarationen"
    'Liste aller neuen Felder
#End Region

#Region "Konstante Deklarationen"
#End Region

#Region "Update HISGR4, HISGR5, HISGR40, HISGR19 und HISPERS6"
    ''' <summary>
    ''' strModus is compared here as passed, while the Felder_ method upper-cases it first;
    ''' answering No to either question returns before any file is touched.
    ''' </summary>
    Private Sub Update_HISGR4_HISGR5_HISGR40_HISGR19_HISPERS6(strModus As String)
        If MessageBox.Show("Wurde eine Sicherung der DBF- und DBT-Dateien aus dem DATEIEN-Verzeichnis durchgeführt?", "Frage", _
                           MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.Yes Then
            SchreibeProtokoll("Antwort zu Frage Sicherung durchgeführt: Ja", False)

            'Anfrage, ob der Update wirklich durchgeführt werden soll
            Dim strQuestionText As String = ""
            Select Case strModus
                Case m_strParameter_HISGR4
                    strQuestionText = "Soll wirklich die Erweiterung der Mengenfelder auf 4 Stellen durchgeführt werden?"
                Case m_strParameter_HISGR5
                    strQuestionText = "Soll wirklich die Erweiterung der Mengenfelder auf 5 Stellen durchgeführt werden?"
                Case m_strParameter_HISGR40
                    strQuestionText = "Sollen die Datenbanken wirklich um die Felder für Größenindex 20-40 ergänzt werden?"
                Case m_strParameter_HISGR19
                    strQuestionText = "Sollen die Felder für Größenindex 20-40 wirklich aus den Datenbanken entfernt werden?"
            End Select

            If MessageBox.Show(strQuestionText, "Frage", MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.Yes Then
                SchreibeProtokoll("Antwort zu Frage Funktion durchführen: Ja" & vbCrLf & "Funktion wird gestartet", False)

                'Leere Datei ohne Definitionen anlegen
                erzeugeLeereDBUPDATE("TEMPDBUP")

                'Vergleich der Felder durchführen
                'Dabei neue Felder in DBF TEMPDBUPDATE einsetzen
                Felder_HISGR4_HISGR5_HISGR40_HISGR19_HISPERS6("TEMPDBUP", strModus)
                ' TEMPDBUP is first created empty, then filled and closed by the call above, and
                ' only after that is it passed by name here.
                NeueFelderAusDatenbank(True, False, "TEMPDBUP")

                ' With zero entries nothing is updated and only the protocol lines are written.
                If slistUpdateFelderHIS.Count > 0 Then
                    'Indizes prüfen, Dateien entsprechend sperren
                    'Update + Indizierung nur für die Dateien, die in slistUpdateFelderHIS zu finden sind
                    IndexdateienPruefen(False, True, False, Nothing, False)
                Else
                    'Keine Felder vorhanden
                    'Fehler ausgeben
                    SchreibeProtokoll("Es sind keine Felderweiterungen nötig", True)
                End If
                SchreibeProtokoll("Funktion beendet", True)

            Else
                SchreibeProtokoll("Antwort zu Frage Funktion durchführen: Nein", False)
                SchreibeProtokoll("Funktion wird abgebrochen", True)
            End If
        Else
            SchreibeProtokoll("Antwort zu Frage Sicherung durchgeführt: Nein" & vbCrLf & "Funktion wird abgebrochen", False)
            MessageBox.Show("Bitte führen Sie zunächst eine Sicherung der DBF- und DBT-Dateien aus dem DATEIEN-Verzeichnis durch und starten diese Funktion dann erneut.")
            SchreibeProtokoll("Bitte führen Sie zunächst eine Sicherung der DBF- und DBT-Dateien aus dem DATEIEN-Verzeichnis durch und starten diese Funktion dann erneut.", True)
        End If
    End Sub

    ''' <summary>
    ''' Writes one entry into the strDateiDBUPDATE table for each target field; lNeuNr counts across
    ''' all tables, so every entry gets a distinct running number.
    ''' </summary>
    Private Sub Felder_HISGR4_HISGR5_HISGR40_HISGR19_HISPERS6(strDateiDBUPDATE As String, strModus As String)
        Dim strDateiname As String
        Dim lFileHandle As Integer
        Dim FIELDS4() As CodeBase.FIELD4INFO = Nothing
        Dim lNeuNr As Integer = 0
        Dim strFormat As String = "{0:D04}"

        'Maximale Größenanzahl bestimmen
        Dim iMaxGr As Integer = getMaxGr()

        strModus = strModus.ToUpper()

        ' HISPERS6 returns before anything is opened, leaving the table created by the caller
        ' without entries.
        If strModus = "HISPERS6" Then
            Exit Sub
        End If

        lblAktion.Text = "Ermittle Liste der zu ändernden Felder"
        SchreibeProtokoll("Ermittle Liste der zu ändernden Felder" & vbCrLf, True)

        ' The result is Nothing for modes without a DBUPGRXX column, and an empty list when
        ' DBUPGRXX cannot be opened.
        Dim slistZuUpdateFeldHIS As SortedList(Of String, List(Of String)) = erzeugeFelderlisteBGR(strModus)

        If slistZuUpdateFeldHIS Is Nothing Then
            SchreibeProtokoll("FEHLER bei Ermittlung der zu ändernden Felder!" & vbCrLf, True)
        End If

        'Datei anlegen
        Dim DBUp = New CHISDBUpdate(strDateiDBUPDATE)
        DBUp.OeffneDatei(False, cgDateiPfad, True, "", False)
        ' Builds the number format from the FeldID length: with a length of 4 the result is
        ' {0:D04}, so entry 7 becomes 0007.
        strFormat = String.Format("{{0:D0{0}}}", DBUp.FeldID.Length)

        'Ermittle die Feldlänge, die den Mengenziffern zugewiesen werden soll
        Dim iFeldLaenge As Integer
        Select Case strModus
            Case m_strParameter_HISGR4
                iFeldLaenge = 4
            Case m_strParameter_HISGR5
                iFeldLaenge = 5
            Case Else
                iFeldLaenge = 3 'nur für die Sicherheit, auch Case Else ist hier m_strParameter_HISGR40 oder m_strParameter_HISGR19
        End Select

        'Durchlaufe aktuelle Dateienliste, wenn Datei vorhanden: untersuche Felder
        For Each kvp As KeyValuePair(Of String, List(Of String)) In slistZuUpdateFeldHIS

            strDateiname = kvp.Key
            'Felder einlesen
            lFileHandle = Oeffne(CodeBaseHandle, strDateiname, cgDateiPfad, True)
            If lFileHandle > 0 Then
                LeseFelder(lFileHandle, FIELDS4)
                ' Only the field definitions are needed, so the table is closed right after
                ' reading them into FIELDS4.
                CodeBase.d4close(lFileHandle)
                Dim bInLDaten As Boolean
                Dim bInADaten As Boolean
                Dim bInBDaten As Boolean
                'Durchsuche Felder auf Vorhandensein des * im Feldnamen
                For Each strNewField As String In kvp.Value
                    For Each CheckField As CodeBase.FIELD4INFO In FIELDS4
                        ' A field matches when its name equals the list entry, or when the entry
                        ' contains * and the name equals it with * replaced by 1: BGR* matches an
                        ' existing BGR1. That field is the template for type, length and decimals.
                        If CheckField.fName.ToUpper = strNewField.ToUpper OrElse _
                           (strNewField.ToUpper.Contains("*") AndAlso _
                           CheckField.fName.ToUpper = strNewField.ToUpper.Replace("*", "1")) Then
                            bInLDaten = True
                            ' The A and B flags record whether the table's DBF exists under
                            ' cgPfadKomplettUebertragung or cgPfadAenderungsUebertragung.
                            bInADaten = File.Exists(cgPfadKomplettUebertragung & strDateiname & ".DBF")
                            bInBDaten = File.Exists(cgPfadAenderungsUebertragung & strDateiname & ".DBF")
                            Select Case strModus
                                Case m_strParameter_HISGR40
                                    ' For ARTDAT only the BGR* pattern keeps the two transfer
                                    ' flags; every other ARTDAT field gets False for both,
                                    ' whatever exists on disk.
                                    If strDateiname.ToUpper = "ARTDAT" Then
                                        bInADaten = strNewField.ToUpper = "BGR*"
                                        bInBDaten = strNewField.ToUpper = "BGR*"
                                    End If
                                    If strNewField.ToUpper.Contains("*") Then
                                        ' Adds 21 entries, indexes 20 to 40, each copying the
                                        ' template's type, length and decimals; Replace converts
                                        ' the integer, so BGR* with 25 gives BGR25.
                                        For iGrIndex As Integer = 20 To 40
                                            lNeuNr += 1
                                            DBUp.NeuesFeld(strDateiname, strNewField.ToUpper.Replace("*", iGrIndex), _
                                                           CheckField.ftype, CheckField.flength, CheckField.fdecimals, _
                                                           bInLDaten, bInADaten, bInBDaten, _
                                                           False, _
                                                           "", "", "", _
                                                           String.Format(strFormat, lNeuNr))
                                        Next
                                    End If
                                Case m_strParameter_HISGR19
                                    If strNewField.ToUpper.Contains("*") Then
                                        For iGrIndex As Integer = 20 To 40
                                            lNeuNr += 1
                                            ' Uses the same 21 names as HISGR40, but with length
                                            ' and decimals 0 instead of the template's values. The
                                            ' caller's prompt describes this mode as removing
                                            ' these fields. ARTDAT gets no special flags here.
                                            DBUp.NeuesFeld(strDateiname, strNewField.ToUpper.Replace("*", iGrIndex), _
                                                           CheckField.ftype, 0, 0, _
                                                           bInLDaten, bInADaten, bInBDaten, _
                                                           False, _
                                                           "", "", "", _
                                                           String.Format(strFormat, lNeuNr))
                                        Next
                                    End If
                                Case m_strParameter_HISGR4, _
                                     m_strParameter_HISGR5

                                    If strDateiname.ToUpper = "ARTDAT" Then
                                        bInADaten = strNewField.ToUpper = "BGR*"
                                        bInBDaten = strNewField.ToUpper = "BGR*"
                                    End If


                                    ' Character fields get the function text PUTGR with the target
                                    ' field's own name; other types get an empty function text.
                                    ' Both take iFeldLaenge as the new length and keep the
                                    ' template's decimals.
                                    If CheckField.ftype = "C" Then

                                        'Prüfe, welche Felder dieser Länge im Datensatz gebraucht werden
                                        If CheckField.fName.ToUpper = strNewField.ToUpper Then
                                            lNeuNr += 1
                                            DBUp.NeuesFeld(strDateiname, strNewField, _
                                                           CheckField.ftype, iFeldLaenge, CheckField.fdecimals, _
                                                           bInLDaten, bInADaten, bInBDaten, _
                                                           False, _
                                                           "", "", "PUTGR(" & strNewField & ")", _
                                                           String.Format(strFormat, lNeuNr))
                                        ElseIf strNewField.ToUpper.Contains("*") Then
                                            'Für charakter-Felder
                                            For iGrIndex As Integer = 1 To iMaxGr
                                                ' The expansion runs from 1 to iMaxGr: if GROESSEN
                                                ' knows GR1 to GR25, BGR* yields BGR1 to BGR25, each
                                                ' with PUTGR on its own name.
                                                lNeuNr += 1
                                                DBUp.NeuesFeld(strDateiname, strNewField.ToUpper.Replace("*", iGrIndex), _
                                                               CheckField.ftype, iFeldLaenge, CheckField.fdecimals, _
                                                               bInLDaten, bInADaten, bInBDaten, _
                                                               False, _
                                                               "", "", "PUTGR(" & strNewField.ToUpper.Replace("*", iGrIndex) & ")", _
                                                               String.Format(strFormat, lNeuNr))
                                            Next
                                        End If
                                    Else
                                        If CheckField.fName.ToUpper = strNewField.ToUpper Then
                                            lNeuNr += 1
                                            DBUp.NeuesFeld(strDateiname, strNewField, _
                                                           CheckField.ftype, iFeldLaenge, CheckField.fdecimals, _
                                                           bInLDaten, bInADaten, bInBDaten, _
                                                           False, _
                                                           "", "", "", _
                                                           String.Format(strFormat, lNeuNr))
                                        ElseIf strNewField.ToUpper.Contains("*") Then
                                            For iGrIndex As Integer = 1 To iMaxGr
                                                lNeuNr += 1
                                                DBUp.NeuesFeld(strDateiname, strNewField.ToUpper.Replace("*", iGrIndex), _
                                                               CheckField.ftype, iFeldLaenge, CheckField.fdecimals, _
                                                               bInLDaten, bInADaten, bInBDaten, _
                                                               False, _
                                                               "", "", "", _
                                                               String.Format(strFormat, lNeuNr))
                                            Next
                                        End If
                                    End If
                            End Select
                            ' Leaves the scan at the first matching field, so a list entry
                            ' produces its entries at most once per table.
                            Exit For
                        End If
                    Next
                Next

            End If
        Next
        ' Closes the entry table after all tables have been scanned, so it is complete before the
        ' caller goes on.
        DBUp.SchliesseDatei(True)

    End Sub

    ''' <summary>
    ''' Groups field names by table name from DBUPGRXX, both trimmed and upper-cased, keeping rows
    ''' whose mode column holds 1. Rows with an empty name are skipped and duplicates dropped; for
    ''' example, rows ARTDAT/BGR* twice give ARTDAT with one BGR*.
    ''' </summary>
    Private Function erzeugeFelderlisteBGR(strModus As String) As SortedList(Of String, List(Of String))
        Dim strDateiname As String
        Dim strFeldname As String
        Dim strSpalte As String
        Dim slistFelderTest As New SortedList(Of String, List(Of String))
        Dim lFileHandle As Integer
        Dim iStatus As Short

        ' HISGR4 and HISGR5 share the column HISGR4_5, and HISGR40 and HISGR19 share HISGR40_19;
        ' any other mode returns Nothing.
        Select Case strModus
            Case m_strParameter_HISGR4
                strSpalte = "HISGR4_5"
            Case m_strParameter_HISGR5
                strSpalte = "HISGR4_5"
            Case m_strParameter_HISGR40
                strSpalte = "HISGR40_19"
            Case m_strParameter_HISGR19
                strSpalte = "HISGR40_19"
            Case Else
                erzeugeFelderlisteBGR = Nothing
                Exit Function
        End Select

        ' If DBUPGRXX cannot be opened, the empty list is returned and the caller writes no
        ' entries.
        lFileHandle = Oeffne(CodeBaseHandle, "DBUPGRXX", cgDateiPfad, True)
        If lFileHandle > 0 Then
            iStatus = CodeBase.d4top(lFileHandle)
            ' The scan continues while d4top or d4skip reports status 0; any nonzero status ends
            ' it.
            While iStatus = 0
                strDateiname = GetStringFeldTrim(lFileHandle, "DATEINAME").ToUpper()
                strFeldname = GetStringFeldTrim(lFileHandle, "FELDNAME").ToUpper()
                If strDateiname <> String.Empty AndAlso strFeldname <> String.Empty AndAlso _
                   GetStringFeldTrim(lFileHandle, strSpalte) = "1" Then
                    If Not slistFelderTest.ContainsKey(strDateiname) Then
                        slistFelderTest.Add(strDateiname, New List(Of String))
                    End If
                    If Not slistFelderTest(strDateiname).Contains(strFeldname) Then
                        slistFelderTest(strDateiname).Add(strFeldname)
                    End If
                End If
                iStatus = CodeBase.d4skip(lFileHandle, 1)
            End While
            CodeBase.d4close(lFileHandle)
        End If

        erzeugeFelderlisteBGR = slistFelderTest
    End Function

    ''' <summary>
    ''' Returns 19 unless GROESSEN has consecutive fields above it. With GR20 to GR25 present it
    ''' returns 25, but a gap stops the search: GR20 missing and GR21 present still gives 19. It
    ''' also returns 19 when GROESSEN cannot be opened.
    ''' </summary>
    Private Function getMaxGr() As Integer
        Dim lFileHandle As Integer
        Dim fields() As CodeBase.FIELD4INFO = Nothing
        'Anfänglicher Wert der Größenanzahl
        getMaxGr = 19

        'Dateiname ohne .DBF bzw. .DBT und ohne Pfad
        lFileHandle = Oeffne(CodeBaseHandle, "GROESSEN", cgDateiPfad, True)
        If lFileHandle > 0 Then
            'Felder einlesen
            LeseFelder(lFileHandle, fields)
            CodeBase.d4close(lFileHandle)

            'Felder durchlaufen und checken, ob ggf. weitere Größen-Felder bekannt sind
            Dim composerR As Integer = getMaxGr + 1
            ' Each pass looks for GRn with n one above the current maximum. A hit leaves the field
            ' scan through the GoTo and raises getMaxGr, while a miss leaves getMaxGr below
            ' composerR and ends the loop.
            While composerR = getMaxGr + 1
                For Each field As CodeBase.FIELD4INFO In fields
                    ' The field name is upper-cased, so a lower-case gr20 also counts.
                    If field.fName.ToUpper = "GR" & composerR Then
                        getMaxGr = composerR
                        GoTo outC
                    End If
                Next
outC:
                If getMaxGr <> composerR Then
                    Exit While
                End If
                composerR += 1
            End While
        End If
    End Function
#End Region

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block lets the base form dispose itself even if disposing the components
        ' throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.BStart = New System.Windows.Forms.Button()
        Me.TBProtokoll = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblLetzterSatz = New System.Windows.Forms.Label()
        Me.lblErsterSatz = New System.Windows.Forms.Label()
        Me.lblSatzNr = New System.Windows.Forms.Label()
        Me.lblAktion = New System.Windows.Forms.Label()
        Me.lblDatenbank = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'BStart
        '
        Me.BStart.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BStart.Location = New System.Drawing.Point(444, 373)
        Me.BStart.Margin = New System.Windows.Forms.Padding(2)
        Me.BStart.Name = "BStart"
        Me.BStart.Size = New System.Drawing.Size(56, 19)
        Me.BStart.TabIndex = 0
        Me.BStart.Text = "Start"
        Me.BStart.UseVisualStyleBackColor = True
        '
        'TBProtokoll
        '
        Me.TBProtokoll.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TBProtokoll.Location = New System.Drawing.Point(9, 140)
        Me.TBProtokoll.Margin = New System.Windows.Forms.Padding(2)
        Me.TBProtokoll.Multiline = True
        Me.TBProtokoll.Name = "TBProtokoll"
        Me.TBProtokoll.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TBProtokoll.Size = New System.Drawing.Size(492, 224)
        Me.TBProtokoll.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(103, 7)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(110, 19)
        Me.Label1.TabIndex = 3
        '
        'lblLetzterSatz
        '
        Me.lblLetzterSatz.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblLetzterSatz.Location = New System.Drawing.Point(449, 116)
        Me.lblLetzterSatz.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblLetzterSatz.Name = "lblLetzterSatz"
        Me.lblLetzterSatz.Size = New System.Drawing.Size(51, 15)
        Me.lblLetzterSatz.TabIndex = 23
        Me.lblLetzterSatz.Text = "100"
        Me.lblLetzterSatz.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblErsterSatz
        '
        Me.lblErsterSatz.Location = New System.Drawing.Point(144, 116)
        Me.lblErsterSatz.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblErsterSatz.Name = "lblErsterSatz"
        Me.lblErsterSatz.Size = New System.Drawing.Size(50, 15)
        Me.lblErsterSatz.TabIndex = 22
        Me.lblErsterSatz.Text = "1"
        '
        'lblSatzNr
        '
        Me.lblSatzNr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSatzNr.Location = New System.Drawing.Point(268, 116)
        Me.lblSatzNr.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblSatzNr.Name = "lblSatzNr"
        Me.lblSatzNr.Size = New System.Drawing.Size(94, 15)
        Me.lblSatzNr.TabIndex = 21
        Me.lblSatzNr.Text = "50"
        Me.lblSatzNr.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblAktion
        '
        Me.lblAktion.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAktion.Location = New System.Drawing.Point(143, 45)
        Me.lblAktion.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblAktion.Name = "lblAktion"
        Me.lblAktion.Size = New System.Drawing.Size(356, 36)
        Me.lblAktion.TabIndex = 20
        '
        'lblDatenbank
        '
        Me.lblDatenbank.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDatenbank.Location = New System.Drawing.Point(143, 7)
        Me.lblDatenbank.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblDatenbank.Name = "lblDatenbank"
        Me.lblDatenbank.Size = New System.Drawing.Size(296, 23)
        Me.lblDatenbank.TabIndex = 19
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(7, 45)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(136, 15)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "durchgeführte Aktion"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(7, 7)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(136, 15)
        Me.Label3.TabIndex = 17
        Me.Label3.Text = "Prüfe Datenbank"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(146, 89)
        Me.ProgressBar1.Margin = New System.Windows.Forms.Padding(2)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(354, 19)
        Me.ProgressBar1.TabIndex = 16
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(510, 401)
        Me.Controls.Add(Me.lblLetzterSatz)
        Me.Controls.Add(Me.lblErsterSatz)
        Me.Controls.Add(Me.lblSatzNr)
        Me.Controls.Add(Me.lblAktion)
        Me.Controls.Add(Me.lblDatenbank)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TBProtokoll)
        Me.Controls.Add(Me.BStart)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "HIS::Win Datenbankupdate"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
