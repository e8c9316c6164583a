' Collects the customers of one client that pass a configurable filter into a sorted list that
' maps customer number to "NAME2, NAME1" text. The filter switches and values are held in fields
' and are loaded and saved per INI section by leseINI and schreibeINI. sucheKunden uses them in
' one of two ways: it walks the customer table, optionally limited to a number range, or, when the
' marker filter is on, it walks the marker element table and looks each customer up. It applies
' the range and feature checks to every record found and shows a cancellable progress form during
' the scan.
Imports System.Windows.Forms
Imports TaldeVik.DBCode
Imports TaldeVik.DBDatei
Imports HISForm.Tools
Imports MiroRo.Misc

''' <summary>
''' Funktionsansatz ist das reine Suchen der Kunden.
''' Soll eine Liste erstellt werden (sortiert nach Zeitpkt.) benötigen wir einen anderen Ansatz (evtl. Begin bei
''' geg. Zeitpkt. und dann sortierte Indices verwenden)
''' </summary>
''' <remarks></remarks>
Public Class Gutschein_KundenFilter


#Region "Properties ------------------------------------------------------------------------------"

    ''' <summary>
    ''' The width of a customer number. The constructor replaces it with the configured length.
    ''' </summary>
    Private m_iLenKundNr As Integer = 6
    Private m_strMandant As String = ""
    Private m_strIniDatei As String = ""

    '##################################
    ' FILTER
    '##################################

    ' KUNDENNUMMER
    Private m_bKundenNr As Boolean = False
    ''' <summary>
    ''' The range bounds are inclusive. The constructor resets the upper bound to all nines of the
    ''' configured width.
    ''' </summary>
    Private m_iKundenNrVon As Integer = 1
    Private m_iKundenNrBis As Integer = 999999


    ' FILTER_MERKMALE
    Private m_bMerkmale As Boolean = False
    ''' <summary>
    ''' The accepted feature values. A customer passes if any of its nine feature fields is in this
    ''' list; leseINI stores the list sorted and without duplicates.
    ''' </summary>
    Private m_listMerkmaleOK As New List(Of Integer)

    ' FILTER_MERKER
    Private m_bMerker As Boolean = False
    ''' <summary>
    ''' The selected marker numbers. sucheKunden formats them into marker IDs before seeking.
    ''' </summary>
    Private m_listMerkerOK As New List(Of Integer)


#End Region

#Region "New und Dispose -------------------------------------------------------------------------"

    Public Sub New(ByVal strMandant As String, ByVal strIniDatei As String)
        Me.m_strMandant = strMandant
        Me.m_strIniDatei = strIniDatei
        ' In der AI_Einstellung kann die Laenge der KundenNummer unter "Nummernkreise->Kunden" 
        ' auf dem Form "Nummern" eingestellt werden.
        Me.m_iLenKundNr = MiroRo.Misc.AI_Einstellungen.LenKundenNr
        Me.m_iKundenNrVon = 1
        ' The upper bound is all nines of the configured width, so width 6 gives 999999. A width
        ' of 10 or more does not fit Int32, and Convert.ToInt32 throws OverflowException.
        Me.m_iKundenNrBis = Convert.ToInt32(New String("9"c, Me.m_iLenKundNr))
    End Sub

#End Region

#Region "Methods    ------------------------------------------------------------------------------"

    Public ReadOnly Property Mandant() As String
        Get
            Return Me.m_strMandant
        End Get
    End Property

    Public Property KundenNr() As Boolean
        Get
            Return Me.m_bKundenNr
        End Get
        Set(ByVal value As Boolean)
            Me.m_bKundenNr = value
        End Set
    End Property

    Public Property KundenNrVon() As Integer
        Get
            Return Me.m_iKundenNrVon
        End Get
        Set(ByVal value As Integer)
            Me.m_iKundenNrVon = value
        End Set
    End Property

    Public Property KundenNrBis() As Integer
        Get
            Return Me.m_iKundenNrBis
        End Get
        Set(ByVal value As Integer)
            Me.m_iKundenNrBis = value
        End Set
    End Property

    Public Property Merkmale() As Boolean
        Get
            Return Me.m_bMerkmale
        End Get
        Set(ByVal value As Boolean)
            Me.m_bMerkmale = value
        End Set
    End Property

    ''' <summary>
    ''' The setter keeps the caller's list instance, so later changes the caller makes to that list
    ''' act on the filter.
    ''' </summary>
    Public Property MerkmaleOK() As List(Of Integer)
        Get
            Return Me.m_listMerkmaleOK
        End Get
        Set(ByVal value As List(Of Integer))
            Me.m_listMerkmaleOK = value
        End Set
    End Property

    Public Property Merker() As Boolean
        Get
            Return Me.m_bMerker
        End Get
        Set(ByVal value As Boolean)
            Me.m_bMerker = value
        End Set
    End Property

    Public Property MerkerOK() As List(Of Integer)
        Get
            Return Me.m_listMerkerOK
        End Get
        Set(ByVal value As List(Of Integer))
            Me.m_listMerkerOK = value
        End Set
    End Property


    ''' <summary>
    ''' Does nothing when no INI file was given. The range defaults are the current field values, so
    ''' missing keys keep whatever the constructor or a setter put there, while missing lists become
    ''' empty.
    ''' </summary>
    Public Sub leseINI(ByVal strSection As String)
        If (Me.m_strIniDatei <> String.Empty) Then
            Me.m_bKundenNr = (MiroRoNET.GetIni(strSection, "KundenNr", 0, Me.m_strIniDatei) = 1)
            Me.m_iKundenNrVon = MiroRoNET.GetIni(strSection, "KundenNrVon", Me.m_iKundenNrVon, Me.m_strIniDatei)
            Me.m_iKundenNrBis = MiroRoNET.GetIni(strSection, "KundenNrBis", Me.m_iKundenNrBis, Me.m_strIniDatei)
            Me.m_bMerkmale = (MiroRoNET.GetIni(strSection, "Merkmale", 0, Me.m_strIniDatei) = 1)
            ' The comma list is parsed, deduplicated and sorted, so "7, 3,x,7" becomes [3, 7].
            Me.m_listMerkmaleOK = KommaString2ListeInt(MiroRoNET.GetIni(strSection, "MerkmaleOK", "", Me.m_strIniDatei))
            Me.m_listMerkmaleOK.Sort()
            Me.m_bMerker = (MiroRoNET.GetIni(strSection, "Merker", 0, Me.m_strIniDatei) = 1)
            Me.m_listMerkerOK = KommaString2ListeInt(MiroRoNET.GetIni(strSection, "MerkerOK", "", Me.m_strIniDatei))
            Me.m_listMerkerOK.Sort()
        End If
    End Sub

    ''' <summary>
    ''' Returns False without writing anything when no INI file was given, and True otherwise.
    ''' </summary>
    Public Function schreibeINI(ByVal strSection As String) As Boolean
        Dim bRueckgabe As Boolean

        If (Me.m_strIniDatei = String.Empty) Then
            bRueckgabe = False
        Else
            MiroRoNET.SetIni(If(Me.m_bKundenNr, "1", "0"), strSection, "KundenNr", Me.m_strIniDatei)
            MiroRoNET.SetIni(Me.m_iKundenNrVon, strSection, "KundenNrVon", Me.m_strIniDatei)
            MiroRoNET.SetIni(Me.m_iKundenNrBis, strSection, "KundenNrBis", Me.m_strIniDatei)
            MiroRoNET.SetIni(If(Me.m_bMerkmale, "1", "0"), strSection, "Merkmale", Me.m_strIniDatei)
            MiroRoNET.SetIni(ListeInt2KommaString(Me.m_listMerkmaleOK), strSection, "MerkmaleOK", Me.m_strIniDatei)
            MiroRoNET.SetIni(If(Me.m_bMerker, "1", "0"), strSection, "Merker", Me.m_strIniDatei)
            MiroRoNET.SetIni(ListeInt2KommaString(Me.m_listMerkerOK), strSection, "MerkerOK", Me.m_strIniDatei)
            bRueckgabe = True
        End If

        Return bRueckgabe
    End Function

    ''' <summary>
    ''' Returns the number of customers found in any of these cases. It returns -2 if a needed table
    ''' cannot be opened or selected, 0 if no selected marker belongs to this client, and -1 with an
    ''' emptied list if the user cancels. An exception ends the scan and is swallowed, so the count
    ''' of customers collected so far is returned.
    ''' </summary>
    Public Function sucheKunden(ByRef slistKunden As SortedList(Of String, String), _
                                Optional ByRef frmParent As Form = Nothing) As Int32
        Dim iRueckgabe As Integer
        ' Builds a zero-padding format from the configured width. Width 6 gives {0:D06}, which
        ' turns 42 into 000042.
        Dim strFormatKundenNummer As String = String.Format("{{0:D0{0}}}", AI_Einstellungen.LenKundenNr)
        Dim strFormatMerkerID As String = "{0:D04}"

        ' slistKunden-Parameter initialisieren
        If slistKunden Is Nothing Then
            slistKunden = New SortedList(Of String, String)
        Else
            slistKunden.Clear()
        End If

        Const strWaitMeldung As String = "Lade Kundenliste"
        Dim iAnzahlMax As Integer
        Dim iWaitWertStep As Integer
        Dim iWaitWertStepZaehler As Integer
        Dim strKundenNummer As String

        ' The padded upper bound for the textual range comparison. It is empty when the range
        ' filter is off.
        Dim strKundenNummerBis As String = If(Me.m_bKundenNr, String.Format(strFormatKundenNummer, Me.m_iKundenNrBis), "")
        Dim bOK As Boolean = True
        ' Holds the formatted marker IDs that pass the client check. The scan keeps only marker
        ' element records whose ID appears here.
        Dim listKundenNummer As New List(Of String)
        Dim strKMerkeleID As String
        ' DB-Dateien
        Dim db_KUNDEN As TaldeVik.DBDatei = Nothing, db_KMERKER As TaldeVik.DBDatei = Nothing
        Dim db_KMERKELE As TaldeVik.DBDatei = Nothing, dbCurrent As TaldeVik.DBDatei = Nothing
        Dim Wait As AI_WaitForm = Nothing

        Try
            ' KUNDEN
            db_KUNDEN = New TaldeVik.DBDatei("KUNDEN")
            ' Customers are selected and sought on the index KDMANR followed by the client, such
            ' as KDMANR01 for client 01.
            If (Not db_KUNDEN.isValid) OrElse (db_KUNDEN.select(String.Format("KDMANR{0}", Me.m_strMandant)) <> DBCode.__r4success) Then
                Return -2
            End If

            ' KMERKER und KMERKELE
            If (Me.m_bMerker) Then
                ' The marker ID width is taken from the length of the ID field in the current
                ' KMERKER record after select. IDs are then padded to that width, so a 4-character
                ' field gives {0:D04}.
                db_KMERKER = New TaldeVik.DBDatei("KMERKER")
                If (Not db_KMERKER.isValid) OrElse (db_KMERKER.select("KMERKER") <> DBCode.__r4success) Then
                    Return -2
                End If
                ' Formatierungs-String fuer einen Merker-Index (ID in der KMERKELE)
                strFormatMerkerID = String.Format("{{0:D0{0}}}", db_KMERKER.GetStr("ID").Length)
                db_KMERKELE = New TaldeVik.DBDatei("KMERKELE")
                If (Not db_KMERKELE.isValid) OrElse (db_KMERKELE.select("KMERKELE") <> DBCode.__r4success) Then
                    Return -2
                End If
            End If

            ' Waitform anzeigen ...
            Wait = New AI_WaitForm
            Wait.NoEscape = False
            Wait.m_ProgressBar.Style = ProgressBarStyle.Continuous
            Wait.Text = ""
            Wait.MeldText = strWaitMeldung
            Wait.NachfrageAbbrechen = True
            Wait.Show()
            ' ... und "Prozentbalken" initialisieren
            iWaitWertStep = 1
            iWaitWertStepZaehler = 0
            iAnzahlMax = 0

            If (Me.m_bMerker) Then
                ' Ueber KMERKELE aufteilen: NUR die Kunden finden, die in der KMERKELE hinterlegt sind
                ' Anzahl aller Kunden in den selektierten Merkern bestimmen
                For Each iMerker As Integer In Me.m_listMerkerOK
                    ' Merkerindex berechnen und setzen (Key in der KMERKELE)
                    strKMerkeleID = String.Format(strFormatMerkerID, iMerker)
                    ' A marker counts only if its record is found and belongs to this client. Its
                    ' ANZ_KUNDEN value is then added to the progress maximum.
                    If (db_KMERKER.HISSeek(strKMerkeleID) = DBCode.__r4success) _
                        AndAlso (db_KMERKER.GetStr("MANDANT") = Me.m_strMandant) Then
                        listKundenNummer.Add(strKMerkeleID)
                        iAnzahlMax += db_KMERKER.GetInt("ANZ_KUNDEN")
                    End If
                Next

                ' An empty marker selection also ends here with 0, and the Finally block still
                ' closes the tables and the form.
                If (listKundenNummer.Count = 0) Then
                    ' keine Kunden im Merker selektiert
                    Return 0
                End If

                ' The list is sorted so that the scan of KMERKELE starts at the smallest
                ' qualifying marker ID.
                listKundenNummer.Sort()
                db_KMERKELE.HISSeek(listKundenNummer(0))
                dbCurrent = db_KMERKELE
            Else
                ' Ganz normal alle Kunden des Mandanten durchsuchen
                If (Me.m_bKundenNr) Then
                    ' With the range filter, the progress maximum is the size of the range, so 100
                    ' to 199 gives 100.
                    iAnzahlMax = (Me.m_iKundenNrBis - Me.m_iKundenNrVon + 1)
                    ' erste Kundennummer selektieren
                    db_KUNDEN.HISSeek(String.Format(strFormatKundenNummer, Me.m_iKundenNrVon))
                Else
                    iAnzahlMax = db_KUNDEN.recCount
                    db_KUNDEN.HISTop()
                End If
                dbCurrent = db_KUNDEN
            End If

            ' Waitform init
            iWaitWertStep = getWaitStep(iAnzahlMax)
            ' Math.Max keeps the range non-empty when the maximum is 0.
            Wait.setRange(0, Math.Max(iAnzahlMax, 1), iWaitWertStep)
            Wait.Value = Wait.Minimum
            Wait.NoEscape = False
            Wait.NachfrageAbbrechen = True
            Wait.Show()

            While ((Not Wait.Cancelled) AndAlso (Not dbCurrent.eof))
                If (Me.m_bMerker) Then
                    ' Skips marker element records of markers that were not selected. At end of
                    ' file, the check below leaves the scan.
                    While ((Not listKundenNummer.Contains(dbCurrent.GetStr("ID"))) AndAlso (Not dbCurrent.eof))
                        dbCurrent.HISSkip()
                    End While

                    ' KMERKELE - keine weiteren Merker gefunden
                    If (dbCurrent.eof) Then
                        Exit While
                    End If

                    ' Kunden in KUNDEN
                    If db_KUNDEN.HISSeek(dbCurrent.GetStr("NUMMER")) <> DBCode.__r4success Then
                        ' A marker element whose customer number is not found in KUNDEN is passed
                        ' over without advancing the progress bar.
                        dbCurrent.HISSkip()
                        Continue While
                    End If
                End If

                ' Anzeige der Fortschritts- und Abbruchform
                WaitStepIt(Wait, iWaitWertStep, iWaitWertStepZaehler)

                strKundenNummer = (db_KUNDEN.GetTrim("NUMMER"))

                bOK = True
                ' ***
                ' *** Entscheidungsbaum
                ' ***
                If (bOK) Then
                    ' Rejects empty numbers and numbers already collected, so a customer held in
                    ' two selected markers is added once.
                    bOK = (strKundenNummer <> String.Empty) AndAlso (Not slistKunden.ContainsKey(strKundenNummer))
                End If

                If (bOK AndAlso Me.m_bKundenNr) Then
                    ' In the plain scan the index is ordered, so the first number past the bound
                    ' ends the loop. In marker mode records follow marker order, so only this
                    ' record is skipped. In the plain scan the lower bound is applied by the
                    ' initial seek.
                    bOK = (String.Compare(strKundenNummer, strKundenNummerBis) <= 0)
                    If (bOK AndAlso Me.m_bMerker) Then
                        bOK = (String.Compare(strKundenNummer, String.Format(strFormatKundenNummer, Me.m_iKundenNrVon)) >= 0)
                    End If
                    ' kompletter Kundennummernbereich geprueft
                    If ((Not bOK) AndAlso (Not Me.m_bMerker)) Then
                        ' EOF
                        Call db_KUNDEN.goEof()
                        Exit While
                    End If
                End If

                ' An empty feature list leaves this filter without effect even when it is switched
                ' on.
                If (bOK AndAlso Me.m_bMerkmale AndAlso (Me.m_listMerkmaleOK.Count > 0)) Then
                    bOK = (Me.m_listMerkmaleOK.Contains(db_KUNDEN.GetInt("MERKMAL1")) _
                        OrElse Me.m_listMerkmaleOK.Contains(db_KUNDEN.GetInt("MERKMAL2")) _
                        OrElse Me.m_listMerkmaleOK.Contains(db_KUNDEN.GetInt("MERKMAL3")) _
                        OrElse Me.m_listMerkmaleOK.Contains(db_KUNDEN.GetInt("MERKMAL4")) _
                        OrElse Me.m_listMerkmaleOK.Contains(db_KUNDEN.GetInt("MERKMAL5")) _
                        OrElse Me.m_listMerkmaleOK.Contains(db_KUNDEN.GetInt("MERKMAL6")) _
                        OrElse Me.m_listMerkmaleOK.Contains(db_KUNDEN.GetInt("MERKMAL7")) _
                        OrElse Me.m_listMerkmaleOK.Contains(db_KUNDEN.GetInt("MERKMAL8")) _
                        OrElse Me.m_listMerkmaleOK.Contains(db_KUNDEN.GetInt("MERKMAL9")))
                End If

                ' Verifizierung der benoetigten Felder
                If bOK AndAlso (strKundenNummer <> String.Empty) AndAlso (Not slistKunden.ContainsKey(strKundenNummer)) Then
                    ' The value joins NAME2 and NAME1 with a comma and a space, so NAME2 B and
                    ' NAME1 A give "B, A".
                    slistKunden.Add(strKundenNummer, String.Format("{0}, {1}", db_KUNDEN.GetTrim("NAME2"), db_KUNDEN.GetTrim("NAME1")))
                End If

                ' Fortschritt bzw. naechster Kunde
                dbCurrent.HISSkip()
            End While

            ' On cancel the partial result is discarded, so the caller gets an empty list together
            ' with -1.
            If (Wait.Cancelled) Then
                slistKunden.Clear()
                Return -1
            End If
        Catch ex As Exception
        Finally
            ' DBDatei schließen
            If (db_KUNDEN IsNot Nothing) Then
                ' Each table is closed only if it is valid, but it is disposed whenever it was
                ' created, including after the early returns.
                If (db_KUNDEN.isValid()) Then
                    db_KUNDEN.close()
                End If
                db_KUNDEN.Dispose()
            End If
            If (db_KMERKER IsNot Nothing) Then
                If (db_KMERKER.isValid()) Then
                    db_KMERKER.close()
                End If
                db_KMERKER.Dispose()
            End If
            If (db_KMERKELE IsNot Nothing) Then
                If (db_KMERKELE.isValid()) Then
                    db_KMERKELE.close()
                End If
                db_KMERKELE.Dispose()
            End If
            ' WaitForm schliessen
            If (Wait IsNot Nothing) Then
                ' The wait form, once created, is also closed on the early returns inside Try.
                Wait.Close()
                Wait.Dispose()
            End If
        End Try

        ' Anzahl der gefundenen Kunden
        iRueckgabe = slistKunden.Count

        Return iRueckgabe
    End Function

    '#############################################################################
    '##### Waitform Funktionen
    '#############################################################################
    Private Function getWaitStep(ByVal iAnzahlMax As Integer) As Integer
        Dim iSchritt As Integer = 1

        ' Limits the progress bar to about 5000 steps. For example, 12000 records give a step of
        ' 3, so the bar advances once every third record.
        If (iAnzahlMax > 5000) Then
            iSchritt = CInt(Math.Ceiling(iAnzahlMax / 5000.0))
        End If

        Return iSchritt
    End Function

    ''' <summary>
    ''' Counts records and advances the bar only when the counter reaches the step, then restarts
    ''' the counter. The counter is passed ByRef so it carries across calls.
    ''' </summary>
    Private Sub WaitStepIt(ByRef wait As AI_WaitForm, ByVal iWaitStep As Integer, _
                           ByRef iWaitStepZaehler As Integer)
        ' Increment der Fortschrittsform
        iWaitStepZaehler += 1
        If (iWaitStepZaehler = iWaitStep) Then
            wait.stepIt()
            iWaitStepZaehler = 0
        End If
    End Sub

    '#############################################################################
    '##### List<Int32> <-> Kommastring Konvertierung
    '#############################################################################
    Public Shared Function ListeInt2KommaString(ByVal listListeInt As List(Of Int32)) As String
        Dim strRueckgabe As String = ""

        If (listListeInt IsNot Nothing) Then
            For Each iNext As Int32 In listListeInt
                strRueckgabe &= iNext.ToString() & ","
            Next
            ' Nothing gives an empty string. [3, 7] becomes "3,7" once the trailing comma is
            ' trimmed.
            strRueckgabe = strRueckgabe.TrimEnd(","c)
        End If

        Return strRueckgabe
    End Function


    Private Shared Function KommaString2ListeInt(ByVal strKommaString As String) As List(Of Int32)
        Dim listRueckgabe As New List(Of Int32)

        If (strKommaString IsNot Nothing) AndAlso (strKommaString.Length > 0) Then
            ' Empty parts are dropped, and each remaining part is trimmed. A part is kept only if
            ' it parses as Int32 and is not already present, so values keep the order in which
            ' they first appear.
            Dim strChecked() As String = strKommaString.Split(CType(",", Char()), StringSplitOptions.RemoveEmptyEntries)
            Dim iCurrentParseValue As Int32

            For i As Integer = 0 To strChecked.Length - 1
                Dim strCurrentOZ As String = strChecked(i).Trim()
                If (Int32.TryParse(strCurrentOZ, iCurrentParseValue) AndAlso _
                        (Not listRueckgabe.Contains(iCurrentParseValue))) Then
                    listRueckgabe.Add(iCurrentParseValue)
                End If
            Next
        End If

        Return listRueckgabe
    End Function


#End Region

End Class
