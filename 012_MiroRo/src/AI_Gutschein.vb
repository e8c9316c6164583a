' Reads and writes voucher records in the GUTSCHN table and their movement rows in the GUTSCHNH
' table, using DBDatei handles. An instance is bound to one voucher: load positions a long-lived
' handle on a record number, and each getter and setter works on that record only while isGueltig
' is true. Single-field setters wrap one Put in HISLock and unlock, while aendereGutschein applies
' a batch of changes and appends one change row to GUTSCHNH for each field whose value actually
' differs. The shared methods create vouchers, find free numbers, top up balances and build
' filtered lists, resolving customer and personnel names through cached handles that they close at
' the end. History rows are tied to their voucher only through the text key NUMMER followed by
' KASSE, so every writer and reader must use the same formatting of both parts.
Imports System.Data.SqlTypes
Imports TaldeVik
Imports HisUsr

''' <summary>Gutschein-Daten</summary>
''' <remarks>--- GUTSCHN ---</remarks>
Public Class AI_Gutschein


#Region "Felder"

    ''' <summary>
    ''' Movement codes stored in the BEW_ART column of GUTSCHNH. erstelleGutscheinHistorie_Aenderung
    ''' writes the literal 9, which matches AENDERUNG. The public erstelleGutscheinHistorie takes
    ''' iBewArt as a plain Integer, so nothing checks that a caller's value is one of these members.
    ''' </summary>
    Public Enum BEW_ART
        AUSGESTELLT = 1
        AUFGELADEN = 2
        EINGELOEST = 3
        GESPERRT = 4
        ENTSPERRT = 5
        AENDERUNG = 9
    End Enum

    ''' <summary>Enum für die Art einer Änderung (bei einer Historienbuchung)</summary>
    Public Enum AENDERUNG_ART
        ''' <summary>
        ''' Kinds of change stored in AEND_ART of a change row, next to WERT_ALT and WERT_NEU.
        ''' aendereGutschein uses each of the nine members for exactly one field. A stored 0 means
        ''' the row carries no change data, and getHistorieData relies on this when it decides
        ''' whether to read the old and new values.
        ''' </summary>
        AENDERUNG_ART = 1
        AENDERUNG_MEHRZWECK_EINZWECK = 2
        AENDERUNG_KUNDE = 3
        AENDERUNG_PERSONAL = 4
        AENDERUNG_GUELTIGAB = 5
        AENDERUNG_GUELTIGBIS = 6
        AENDERUNG_TEILEINLOESBAR = 7
        AENDERUNG_WIEDERAUFLADBAR = 8
        AENDERUNG_BARAUSZAHLBAR = 9

    End Enum


    Private m_iSperre As Integer
    ''' <summary>
    ''' Table handle owned by this instance. load creates it on first use, checkGutschn opens it
    ''' once, and later loads reuse it. Every instance getter and setter reads or writes whatever
    ''' record the handle is currently on. Only Dispose(True) releases it.
    ''' </summary>
    Private m_GUTSCHN As DBDatei

    ''' <summary>
    ''' Set by Dispose(Boolean), so a second Dispose call returns at once and the table handle is
    ''' released at most once.
    ''' </summary>
    Private m_bDisposed As Boolean

    ''' <summary>
    ''' Record number of the loaded voucher, or 0 when none is loaded. aendereGutschein refuses to
    ''' run unless the record number it is given equals this value.
    ''' </summary>
    Private m_iSatzNr As Integer
    ''' <summary>
    ''' Gate checked first by every instance accessor. It is false after construction and after a
    ''' failed load. While it is false, getters return a sentinel (empty string, 0, Date.MinValue,
    ''' Integer.MinValue or Double.MinValue) and setters return False without locking or writing
    ''' anything.
    ''' </summary>
    Private m_bIstGueltig As Boolean

    ''' <summary>
    ''' Built once per type from the configured customer-number length. The doubled braces survive
    ''' String.Format as literal braces, so a length of 6 yields "{0:D06}", and formatting 42 with
    ''' it gives "000042". setKundenNr, erstelleGutschein, aendereGutschein and getKundenDaten all
    ''' format with it, so stored KUNDE values and lookup keys have the same width.
    ''' </summary>
    Private Shared m_strFormatKundenNr As String = String.Format("{{0:D0{0}}}", Misc.AI_Einstellungen.LenKundenNr)

#End Region

#Region "Konstruktion/Destruktion"

    ''' <summary>Konstruktor</summary>
    Public Sub New()
        ' Only resets the flags; no table is opened here. An instance built this way stays invalid
        ' until load succeeds.
        Call init()
    End Sub

    ''' <summary>Konstruktor</summary>
    ''' <param name="iSatzNr">Satzpointer des Sperr/Entsperr-Datensatzes</param>
    Public Sub New(ByVal iSatzNr As Integer)
        Call init()
        ' The Boolean result of load is discarded. Callers must check isGueltig after construction
        ' to learn whether the record number was usable.
        Call load(iSatzNr)
    End Sub

    ''' <summary>Lädt den Gutschein mit dem übergebenen Satzpointer.</summary>
    ''' <param name="iSatzNr">Satzpointer des Gutscheins</param>
    ''' <returns>True, wenn der Gutschein gültig geladen wurde, sonst False</returns>
    Public Function load(ByVal iSatzNr As Integer) As Boolean
        ' Validity and record number are cleared before anything else. A failed load therefore
        ' never leaves the instance pointing at a voucher loaded earlier.
        m_bIstGueltig = False
        m_iSatzNr = 0

        ' Record numbers start at 1. Zero or a negative value fails before any handle is created
        ' or any table opened.
        If iSatzNr <= 0 Then
            Return False
        End If

        ' The handle is created only once per instance. A second load on the same object reuses
        ' the already open table instead of opening it again.
        If m_GUTSCHN Is Nothing Then
            m_GUTSCHN = New DBDatei
        End If

        ' checkGutschn opens GUTSCHN only when the handle is not yet valid. AndAlso means go is
        ' attempted only after opening worked. Only a success code from go marks the instance
        ' valid and stores the record number; any other code leaves both at their cleared values.
        If checkGutschn() AndAlso m_GUTSCHN.go(iSatzNr) = DBCode.__r4success Then
            m_bIstGueltig = True
            m_iSatzNr = iSatzNr
        End If

        Return m_bIstGueltig
    End Function

    ''' <summary>Abrufen des IsGueltig-Status aller an der Klasse aufgerufenen Methoden.</summary>      
    Public ReadOnly Property isGueltig() As Boolean
        Get
            Return m_bIstGueltig
        End Get
    End Property

    ''' <summary>
    ''' Shared by both constructors. It sets the same state that a failed load leaves behind, and
    ''' also clears the disposed flag.
    ''' </summary>
    Private Sub init()
        m_bIstGueltig = False
        m_bDisposed = False
        m_iSatzNr = 0
    End Sub

    ''' <summary>Das Objekt freigeben (ohne Garbage Collector)</summary>
    Public Sub Dispose()
        ' Das Objekt freigeben (ohne Garbage Collector)
        Call Dispose(True)
        ' Runs after the table handle has been released and tells the runtime not to finalize this
        ' object.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>Das Objekt freigeben (ohne Garbage Collector)</summary>
    ''' <param name="disposing">
    ''' Die Methode unterscheidet zwischen einem expliziten und vom Garbage Collector aufgerufenen Aufruf der Dispose-Methode.
    ''' Bei einem expliziten Aufruf werden sowohl von .NET verwaltete und nicht verwaltete Ressourcen (freigeben).
    ''' </param>
    Protected Sub Dispose(ByVal disposing As Boolean)

        ' Die Ressourcen sind bereits freigegeben
        If m_bDisposed Then
            ' A repeated call ends here, so m_GUTSCHN.Dispose runs at most once for each instance.
            Exit Sub
        End If

        ' Only an explicit Dispose releases the table handle. With disposing False the object is
        ' merely marked as disposed and the handle is left alone.
        If (disposing) Then
            If m_GUTSCHN IsNot Nothing Then
                m_GUTSCHN.Dispose()
            End If
        End If

        ' Sicherstellen, dass die Ressourcen nur einmal freigeben werden
        m_bDisposed = True

    End Sub

    ''' <summary>
    ''' Precondition: m_GUTSCHN is not Nothing, which load guarantees before calling this. An
    ''' already valid handle is reused unchanged. Otherwise GUTSCHN is opened, and a failed open
    ''' returns False so load leaves the instance invalid.
    ''' </summary>
    Private Function checkGutschn() As Boolean
        If Not m_GUTSCHN.isValid Then
            ' Gutschein-Datenbank öffnen
            If m_GUTSCHN.OpenDatei("GUTSCHN") <> DBCode.__r4success Then
                Return False
            End If
        End If
        Return True
    End Function

#End Region

#Region "Eigenschaften"

    ''' <summary>Setzt die Sperre des Gutscheins.</summary>
    Public Function setSperre(ByVal bWert As Integer) As Boolean
        ' The Integer argument, despite its b prefix, goes into SPERRE unchanged; the list filters
        ' treat any value above 0 as blocked. Like every single-field setter in this class, this
        ' one brackets one Put with HISLock and unlock and unlocks on both outcomes. The result
        ' only reports Put's code: the HISLock result is not inspected, and neither SetAutoAZ nor
        ' SchreibeAZ is called.
        If Not isGueltig Then
            Return False
        End If
        m_GUTSCHN.HISLock()
        If m_GUTSCHN.Put("SPERRE", bWert) = DBCode.__r4success Then
            m_GUTSCHN.unlock()
            Return True
        Else
            m_GUTSCHN.unlock()
            Return False
        End If
    End Function

    ''' <summary>Abrufen der Gutscheinnummer.</summary>
    Public Function getNummer(ByRef strNummer As String) As Boolean
        ' The output is cleared before the validity check, so an invalid instance yields False
        ' together with an empty string. The ByRef overloads tell "no record" apart from a
        ' genuinely empty field value, which the function overloads cannot do.
        strNummer = String.Empty
        If Not isGueltig Then
            Return False
        End If
        strNummer = m_GUTSCHN.GetTrim("Nummer")
        Return True
    End Function

    ''' <summary>Abrufen der Gutscheinnummer.</summary>
    Public Function getNummer() As String
        If Not isGueltig Then
            Return String.Empty
        End If
        ' NUMMER is written with six zero-padded digits by erstelleGutschein, for example
        ' "000042". aendereGutschein turns it back into 42 with Convert.ToInt32 before writing
        ' change rows.
        Return m_GUTSCHN.GetTrim("Nummer")
    End Function

    ''' <summary>Abrufen der externen Gutscheinnummer.</summary>
    Public Function getNummerExtern(ByRef strNummerExtern As String) As Boolean
        strNummerExtern = String.Empty
        If Not isGueltig Then
            Return False
        End If
        ' Delegates to the function overload after its own validity check, so both overloads read
        ' NUMMER_EXT in the same trimmed way.
        strNummerExtern = getNummerExtern()
        Return True
    End Function

    ''' <summary>Abrufen der externen Gutscheinnummer.</summary>
    Public Function getNummerExtern() As String
        If Not isGueltig Then
            Return String.Empty
        End If
        Return m_GUTSCHN.GetTrim("NUMMER_EXT")
    End Function

    ''' <summary>Setzt die externe Gutscheinnummer.</summary>
    Public Function setNummerExtern(ByVal strNummerExtern As String) As Boolean
        If Not isGueltig Then
            Return False
        End If
        m_GUTSCHN.HISLock()
        ' Nothing here tests whether the external number is already in use. checkNummerExtern is
        ' the separate method that tests this, through the GUTSNREX index.
        If m_GUTSCHN.Put("NUMMER_EXT", strNummerExtern) = DBCode.__r4success Then
            m_GUTSCHN.unlock()
            Return True
        Else
            m_GUTSCHN.unlock()
            Return False
        End If
    End Function

    ''' <summary>Abrufen der ausgebenden Filiale.</summary>
    Public Function getAusFiliale(ByRef strFil As String) As Boolean
        strFil = String.Empty
        If Not isGueltig Then
            Return False
        End If
        ' FILIALE is the field that both list filters compare against strcAusgKassen.
        ' erstelleGutschein stores "000" in it.
        strFil = m_GUTSCHN.GetTrim("FILIALE")
        Return True
    End Function

    ''' <summary>Abrufen der ausgebenden Filiale.</summary>
    Public Function getAusFiliale() As String
        If Not isGueltig Then
            Return String.Empty
        End If
        Return m_GUTSCHN.GetTrim("FILIALE")
    End Function

    ''' <summary>Abrufen der einlösenden Filiale.</summary>
    Public Function getEingFiliale(ByRef strFil As String) As Boolean
        strFil = String.Empty
        If Not isGueltig Then
            Return False
        End If
        ' EINGFIL is the field that both list filters compare against strcEingKassen.
        strFil = m_GUTSCHN.GetTrim("EINGFIL")
        Return True
    End Function

    ''' <summary>Abrufen der einlösenden Filiale.</summary>
    Public Function getEingFiliale() As String
        If Not isGueltig Then
            Return String.Empty
        End If
        Return m_GUTSCHN.GetTrim("EINGFIL")
    End Function

    ''' <summary>Setzt die einlösende Filiale.</summary>
    Public Function setEingFil(ByVal strFil As String) As Boolean
        If Not isGueltig Then
            Return False
        End If
        m_GUTSCHN.HISLock()
        If m_GUTSCHN.Put("EINGFIL", strFil) = DBCode.__r4success Then
            m_GUTSCHN.unlock()
            Return True
        Else
            m_GUTSCHN.unlock()
            Return False
        End If
    End Function

    ''' <summary>Abrufen des Einlösedatums.</summary>
    Public Function getEingDatum(ByRef dtDatum As Date) As Boolean
        dtDatum = Date.MinValue
        If Not isGueltig Then
            Return False
        End If
        ' EINGAM also feeds getRestBetrag: a set date with no redeemed amount makes the remaining
        ' balance 0.
        dtDatum = m_GUTSCHN.GetDatum("EINGAM")
        Return True
    End Function

    ''' <summary>Abrufen des Einlösedatums.</summary>
    Public Function getEingDatum() As Date
        If Not isGueltig Then
            Return Date.MinValue
        End If
        Return m_GUTSCHN.GetDatum("EINGAM")
    End Function

    ''' <summary>Abrufen des Ausstellungsdatums.</summary>
    Public Function getAusDatum(ByRef dtDatum As Date) As Boolean
        dtDatum = Date.MinValue
        If Not isGueltig Then
            Return False
        End If
        ' erstelleGutschein writes the current day into this field when it creates the voucher.
        dtDatum = m_GUTSCHN.GetDatum("Datum")
        Return True
    End Function

    ''' <summary>Abrufen des Ausstellungsdatums.</summary>
    Public Function getAusDatum() As Date
        If Not isGueltig Then
            Return Date.MinValue
        End If
        Return m_GUTSCHN.GetDatum("Datum")
    End Function

    ''' <summary>Setzt das Einlösedatum.</summary>
    Public Function setEingDatum(ByVal dtDatum As Date) As Boolean
        If Not isGueltig Then
            Return False
        End If
        m_GUTSCHN.HISLock()
        ' Setting EINGAM while EINGBETRAG is still 0 is already enough for getRestBetrag to report
        ' a zero balance.
        If m_GUTSCHN.PutDatum("EINGAM", dtDatum) = DBCode.__r4success Then
            m_GUTSCHN.unlock()
            Return True
        Else
            m_GUTSCHN.unlock()
            Return False
        End If
    End Function

    ''' <summary>Abrufen des Gutscheinbetrags.</summary>
    Public Function getBetrag(ByRef dBetrag As Double) As Boolean
        ' A stored amount of 0 is valid. Callers that must tell "no record" apart from "zero
        ' amount" use the Boolean of this overload.
        dBetrag = 0
        If Not isGueltig Then
            Return False
        End If
        ' BETRAG is the issue amount only; top-ups are kept separately in AUFLBETRAG and are not
        ' included here.
        dBetrag = m_GUTSCHN.GetDouble("BETRAG")
        Return True
    End Function

    ''' <summary>Abrufen des Gutscheinbetrags.</summary>
    Public Function getBetrag() As Double
        If Not isGueltig Then
            Return 0
        End If
        Return m_GUTSCHN.GetDouble("BETRAG")
    End Function

    ''' <summary>Abrufen des eingelösten Betrags.</summary>
    Public Function getEingBetrag(ByRef dBetrag As Double) As Boolean
        dBetrag = 0
        If Not isGueltig Then
            Return False
        End If
        ' Read as stored. getRestBetrag subtracts this value from the issue amount plus top-ups,
        ' and the status filters compare it against the same sum.
        dBetrag = m_GUTSCHN.GetDouble("EINGBETRAG")
        Return True
    End Function

    ''' <summary>Abrufen des eingelösten Betrags.</summary>
    Public Function getEingBetrag() As Double
        If Not isGueltig Then
            Return 0
        End If
        Return m_GUTSCHN.GetDouble("EINGBETRAG")
    End Function

    ''' <summary>Abrufen des Restbetrags.</summary>
    Public Function getRestBetrag(ByRef dBetrag As Double) As Boolean
        dBetrag = 0
        If Not isGueltig Then
            Return False
        End If
        ' Delegates to the function overload, so both overloads apply the same three-case rule for
        ' the balance.
        dBetrag = getRestBetrag()
        Return True
    End Function

    ''' <summary>Abrufen des Restbetrags.</summary>
    Public Function getRestBetrag() As Double
        ' Three cases, tried in order. A positive EINGBETRAG gives BETRAG + AUFLBETRAG -
        ' EINGBETRAG, so 50 + 20 - 30 = 40. Otherwise a redemption date whose year is above 1
        ' (Date.MinValue has year 1) counts as fully redeemed and gives 0. Otherwise nothing was
        ' redeemed and the balance is BETRAG + AUFLBETRAG, so 50 + 20 = 70. Both sums are passed
        ' to globale_Funktionen.max together with 0.0.
        If Not isGueltig Then
            Return 0
        ElseIf m_GUTSCHN.GetDouble("EINGBETRAG") > 0 Then
            Return globale_Funktionen.max(0.0, m_GUTSCHN.GetDouble("BETRAG") + m_GUTSCHN.GetDouble("AUFLBETRAG") - m_GUTSCHN.GetDouble("EINGBETRAG"))
        ElseIf m_GUTSCHN.GetDatum("EINGAM").Year > 1 Then
            Return 0
        Else
            Return globale_Funktionen.max(0.0, m_GUTSCHN.GetDouble("BETRAG") + m_GUTSCHN.GetDouble("AUFLBETRAG"))
        End If
    End Function

    ''' <summary>Abrufen der Sperre.</summary>
    Public Function getSperre(ByRef iSperre As Integer) As Boolean
        ' Integer.MinValue is the "no record" sentinel and stays distinct from 0, which the
        ' filters read as not blocked.
        iSperre = Integer.MinValue
        If Not isGueltig Then
            Return False
        End If
        iSperre = m_GUTSCHN.GetInt("SPERRE")
        Return True
    End Function

    ''' <summary>Abrufen der Sperre.</summary>
    Public Function getSperre() As Integer
        If Not isGueltig Then
            Return Integer.MinValue
        End If
        Return m_GUTSCHN.GetInt("SPERRE")
    End Function

    ''' <summary>Abrufen des Sperrtextes.</summary>
    Public Function getSperrtext(ByRef strText As String) As Boolean
        strText = String.Empty
        If Not isGueltig Then
            Return False
        End If
        ' SPERR_TXT is read trimmed, so trailing padding from the fixed-width field is not
        ' returned.
        strText = m_GUTSCHN.GetTrim("SPERR_TXT")
        Return True
    End Function

    ''' <summary>Abrufen des Sperrtextes.</summary>
    Public Function getSperrtext() As String
        If Not isGueltig Then
            Return String.Empty
        End If
        Return m_GUTSCHN.GetTrim("SPERR_TXT")
    End Function

    ''' <summary>Setzt den Sperrtext.</summary>
    Public Function setSperrtext(ByVal strText As String) As Boolean
        If Not isGueltig Then
            Return False
        End If
        m_GUTSCHN.HISLock()
        If m_GUTSCHN.Put("SPERR_TXT", strText) = DBCode.__r4success Then
            m_GUTSCHN.unlock()
            Return True
        Else
            m_GUTSCHN.unlock()
            Return False
        End If
    End Function

    ''' <summary>Abrufen der Gutscheinart.</summary>
    Public Function getArt(ByRef iArt As Integer) As Boolean
        iArt = Integer.MinValue
        If Not isGueltig Then
            Return False
        End If
        ' The filters give arts 1 and 2 special treatment by combining them with the MwSt
        ' percentage, and aendereGutschein sets MWSTCODE according to the same two values.
        iArt = m_GUTSCHN.GetInt("ART")
        Return True
    End Function

    ''' <summary>Abrufen der Gutscheinart.</summary>
    Public Function getArt() As Integer
        If Not isGueltig Then
            Return Integer.MinValue
        End If
        Return m_GUTSCHN.GetInt("ART")
    End Function

    ''' <summary>Abrufen der ausgebenden Kasse.</summary>
    Public Function getAusKasse(ByRef strKasse As String) As Boolean
        strKasse = String.Empty
        If Not isGueltig Then
            Return False
        End If
        ' erstelleGutschein stores "000" in KASSE. Together with NUMMER it forms the key under
        ' which GUTSCHNH rows are found, and getNextNr counts voucher numbers per KASSE value.
        strKasse = m_GUTSCHN.GetTrim("KASSE")
        Return True
    End Function

    ''' <summary>Abrufen der ausgebenden Kasse.</summary>
    Public Function getAusKasse() As String
        If Not isGueltig Then
            Return String.Empty
        End If
        Return m_GUTSCHN.GetTrim("KASSE")
    End Function

    ''' <summary>Abrufen der Fremdwährung.</summary>
    Public Function getFremdwaehrung(ByRef strWaehrung As String) As Boolean
        strWaehrung = String.Empty
        If Not isGueltig Then
            Return False
        End If
        ' At creation, erstelleGutschein fills FREMDWAEHR with the mandant's currency.
        strWaehrung = m_GUTSCHN.GetTrim("FREMDWAEHR")
        Return True
    End Function

    ''' <summary>Abrufen der Fremdwährung.</summary>
    Public Function getFremdwaehrung() As String
        If Not isGueltig Then
            Return String.Empty
        End If
        Return m_GUTSCHN.GetTrim("FREMDWAEHR")
    End Function

    ''' <summary>Abrufen des Benutzers.</summary>
    Public Function getUser(ByRef strUser As String) As Boolean
        strUser = String.Empty
        If Not isGueltig Then
            Return False
        End If
        ' Holds the id of the user who created the voucher or last topped it up; both paths write
        ' it with PutZero.
        strUser = m_GUTSCHN.GetTrim("USER")
        Return True
    End Function

    ''' <summary>Abrufen des Benutzers.</summary>
    Public Function getUser() As String
        If Not isGueltig Then
            Return String.Empty
        End If
        Return m_GUTSCHN.GetTrim("USER")
    End Function

    ''' <summary>Abrufen des Flags 'Barauszahlbar'.</summary>
    Public Function getBarauszahlbar(ByRef strBarAus As String) As Boolean
        strBarAus = String.Empty
        If Not isGueltig Then
            Return False
        End If
        ' Returns the raw trimmed text, normally "1" or "0" as the setters store it. The function
        ' overload turns the same field into a Boolean.
        strBarAus = m_GUTSCHN.GetTrim("BARAUS")
        Return True
    End Function

    ''' <summary>Abrufen des Flags 'Barauszahlbar'.</summary>
    Public Function getBarauszahlbar() As Boolean
        If Not isGueltig Then
            Return False
        End If
        ' Only the exact text "1" counts as true; an empty field or any other text reads as False.
        Return m_GUTSCHN.GetTrim("BARAUS") = "1"
    End Function

    ''' <summary>Abrufen des Mandanten.</summary>
    Public Function getMandant() As String
        If Not isGueltig Then
            Return String.Empty
        End If
        ' erstelleGutschein stores MANDANT as two digits, for example "01" for mandant 1.
        Return m_GUTSCHN.GetTrim("MANDANT")
    End Function

    ''' <summary>Abrufen des Mandanten.</summary>
    Public Function getMandant(ByRef strMandant As String) As Boolean
        strMandant = String.Empty
        If Not isGueltig Then
            Return False
        End If
        strMandant = m_GUTSCHN.GetTrim("MANDANT")
        Return True
    End Function

    ''' <summary>Setzt das Flag 'Barauszahlbar'.</summary>
    Public Function setBarauszahlbar(ByVal bStatus As Boolean) As Boolean
        If Not isGueltig Then
            Return False
        End If
        m_GUTSCHN.HISLock()
        ' Booleans are stored as the text "1" or "0". This matches the comparison with "1" in the
        ' reading overloads and the value written by erstelleGutschein.
        If m_GUTSCHN.Put("BARAUS", If(bStatus, "1", "0")) = DBCode.__r4success Then
            m_GUTSCHN.unlock()
            Return True
        Else
            m_GUTSCHN.unlock()
            Return False
        End If
    End Function

    ''' <summary>Abrufen des Flags 'Wiederaufladbar'.</summary>
    Public Function getWiederaufladbar() As Boolean
        If Not isGueltig Then
            Return False
        End If
        ' Same "1"-only rule as getBarauszahlbar, applied to AUFLADBAR.
        Return m_GUTSCHN.GetTrim("AUFLADBAR") = "1"
    End Function

    ''' <summary>Setzt das Flag 'Wiederaufladbar'.</summary>
    Public Function setWiederaufladbar(ByVal bStatus As Boolean) As Boolean
        If Not isGueltig Then
            Return False
        End If
        m_GUTSCHN.HISLock()
        If m_GUTSCHN.Put("AUFLADBAR", If(bStatus, "1", "0")) = DBCode.__r4success Then
            m_GUTSCHN.unlock()
            Return True
        Else
            m_GUTSCHN.unlock()
            Return False
        End If
    End Function

    ''' <summary>Abrufen des Flags 'Teileinlösbar'.</summary>
    Public Function getTeileinloesbar() As Boolean
        If Not isGueltig Then
            Return False
        End If
        ' Same "1"-only rule, applied to TEILEINLOE.
        Return m_GUTSCHN.GetTrim("TEILEINLOE") = "1"
    End Function

    ''' <summary>Setzt das Flag 'Teileinlösbar'.</summary>
    Public Function setTeileinloesbar(ByVal bStatus As Boolean) As Boolean
        If Not isGueltig Then
            Return False
        End If
        m_GUTSCHN.HISLock()
        If m_GUTSCHN.Put("TEILEINLOE", If(bStatus, "1", "0")) = DBCode.__r4success Then
            m_GUTSCHN.unlock()
            Return True
        Else
            m_GUTSCHN.unlock()
            Return False
        End If
    End Function

    ''' <summary>Abrufen des Datums 'Gültig ab'.</summary>
    Public Function getGueltigAb(ByRef dtDatum As Date) As Boolean
        dtDatum = Date.MinValue
        If Not isGueltig Then
            Return False
        End If
        ' The filters treat Date.MinValue in this field as "no start date". The same value is also
        ' returned for an invalid instance.
        dtDatum = m_GUTSCHN.GetDatum("GUELT_AB")
        Return True
    End Function

    ''' <summary>Abrufen des Datums 'Gültig ab'.</summary>
    Public Function getGueltigAb() As Date
        If Not isGueltig Then
            Return Date.MinValue
        End If
        Return m_GUTSCHN.GetDatum("GUELT_AB")
    End Function

    ''' <summary>Setzt das Datum 'Gültig ab'.</summary>
    Public Function setGueltigAb(ByVal dtDatum As Date) As Boolean
        If Not isGueltig Then
            Return False
        End If
        m_GUTSCHN.HISLock()
        If m_GUTSCHN.PutDatum("GUELT_AB", dtDatum) = DBCode.__r4success Then
            m_GUTSCHN.unlock()
            Return True
        Else
            m_GUTSCHN.unlock()
            Return False
        End If
    End Function

    ''' <summary>Abrufen des Datums 'Gültig bis'.</summary>
    Public Function getGueltigBis(ByRef dtDatum As Date) As Boolean
        dtDatum = Date.MinValue
        If Not isGueltig Then
            Return False
        End If
        dtDatum = m_GUTSCHN.GetDatum("GUELT_BIS")
        Return True
    End Function

    ''' <summary>Abrufen des Datums 'Gültig bis'.</summary>
    Public Function getGueltigBis() As Date
        If Not isGueltig Then
            Return Date.MinValue
        End If
        Return m_GUTSCHN.GetDatum("GUELT_BIS")
    End Function

    ''' <summary>Setzt das Datum 'Gültig bis'.</summary>
    Public Function setGueltigBis(ByVal dtDatum As Date) As Boolean
        If Not isGueltig Then
            Return False
        End If
        m_GUTSCHN.HISLock()
        If m_GUTSCHN.PutDatum("GUELT_BIS", dtDatum) = DBCode.__r4success Then
            m_GUTSCHN.unlock()
            Return True
        Else
            m_GUTSCHN.unlock()
            Return False
        End If
    End Function

    ''' <summary>Abrufen des Aufladedatums.</summary>
    Public Function getAufladeDatum() As Date
        If Not isGueltig Then
            Return Date.MinValue
        End If
        ' aufladenGutschein sets AUFLAD_DAT to the current day on each top-up.
        Return m_GUTSCHN.GetDatum("AUFLAD_DAT")
    End Function

    ''' <summary>Setzt das Aufladedatum.</summary>
    Public Function setAufladeDatum(ByVal dtDatum As Date) As Boolean
        If Not isGueltig Then
            Return False
        End If
        m_GUTSCHN.HISLock()
        If m_GUTSCHN.PutDatum("AUFLAD_DAT", dtDatum) = DBCode.__r4success Then
            m_GUTSCHN.unlock()
            Return True
        Else
            m_GUTSCHN.unlock()
            Return False
        End If
    End Function

    ''' <summary>Abrufen des Aufladungsbetrags.</summary>
    Public Function getAufladungBetrag(ByRef dBetrag As Double) As Boolean
        dBetrag = 0
        If Not isGueltig Then
            Return False
        End If
        dBetrag = m_GUTSCHN.GetDouble("AUFLBETRAG")
        Return True
    End Function

    ''' <summary>Abrufen des Aufladungsbetrags.</summary>
    Public Function getAufladungBetrag() As Double
        If Not isGueltig Then
            Return 0
        End If
        ' AUFLBETRAG holds a running total, because aufladenGutschein adds each top-up to the
        ' stored value. Top-ups of 20 and then 30 read back as 50.
        Return m_GUTSCHN.GetDouble("AUFLBETRAG")
    End Function

    ''' <summary>Setzt den Aufladungsbetrag.</summary>
    Public Function setAufladungBetrag(ByVal dBetrag As Double) As Boolean
        If Not isGueltig Then
            Return False
        End If
        m_GUTSCHN.HISLock()
        ' Overwrites the running top-up total rather than adding to it. aufladenGutschein is the
        ' path that adds.
        If m_GUTSCHN.Put("AUFLBETRAG", dBetrag) = DBCode.__r4success Then
            m_GUTSCHN.unlock()
            Return True
        Else
            m_GUTSCHN.unlock()
            Return False
        End If
    End Function

    ''' <summary>Setzt den eingelösten Betrag.</summary>
    Public Function setEingBetrag(ByVal dBetrag As Double) As Boolean
        If Not isGueltig Then
            Return False
        End If
        m_GUTSCHN.HISLock()
        ' Overwrites EINGBETRAG. getRestBetrag and the status filters derive the balance and the
        ' redemption state from this value.
        If m_GUTSCHN.Put("EINGBETRAG", dBetrag) = DBCode.__r4success Then
            m_GUTSCHN.unlock()
            Return True
        Else
            m_GUTSCHN.unlock()
            Return False
        End If
    End Function

    ''' <summary>Abrufen der Kunden-Nummer.</summary>
    Public Function getKundenNr() As String
        If Not isGueltig Then
            Return String.Empty
        End If
        ' KUNDE is either zero-padded to the configured length or empty when the voucher has no
        ' customer.
        Return m_GUTSCHN.GetTrim("KUNDE")
    End Function

    ''' <summary>Abrufen der Personal-Nummer.</summary>
    Public Function getPersonalNr() As String
        If Not isGueltig Then
            Return String.Empty
        End If
        ' PERSNR is stored with six zero-padded digits. The list methods cut it to the configured
        ' personnel-number length before looking up the name.
        Return m_GUTSCHN.GetTrim("PERSNR")
    End Function

    ''' <summary>Setzt die Kunden-Nummer.</summary>
    Public Function setKundenNr(ByVal strKundNr As String) As Boolean
        If Not isGueltig Then
            Return False
        End If
        Dim strWert As String
        ' Convert.ToInt32 throws FormatException for empty or non-numeric text, so callers must
        ' pass a number string. With a length setting of 6, "42" is stored as "000042", while "0"
        ' or a negative number stores an empty KUNDE.
        If Convert.ToInt32(strKundNr) > 0 Then
            strWert = String.Format(m_strFormatKundenNr, Convert.ToInt32(strKundNr))
        Else
            strWert = String.Empty
        End If
        m_GUTSCHN.HISLock()
        If m_GUTSCHN.Put("KUNDE", strWert) = DBCode.__r4success Then
            m_GUTSCHN.unlock()
            Return True
        Else
            m_GUTSCHN.unlock()
            Return False
        End If
    End Function

    ''' <summary>Abrufen des MwSt-Codes.</summary>
    Public Function getMwSt(ByRef iMwSt As Integer) As Boolean
        iMwSt = Integer.MinValue
        If Not isGueltig Then
            Return False
        End If
        ' Integer.MinValue marks an invalid instance. aendereGutschein stores 0 here when it sets
        ' an art other than 1 or 2.
        iMwSt = m_GUTSCHN.GetInt("MWSTCODE")
        Return True
    End Function

    ''' <summary>Abrufen des MwSt-Codes.</summary>
    Public Function getMwSt() As Integer
        If Not isGueltig Then
            Return Integer.MinValue
        End If
        Return m_GUTSCHN.GetInt("MWSTCODE")
    End Function

    ''' <summary>Abrufen des MwSt-Prozentsatzes.</summary>
    Public Function getMwStProz(ByRef dMwStProz As Double) As Boolean
        dMwStProz = Double.MinValue
        If Not isGueltig Then
            Return False
        End If
        ' The art filters split arts 1 and 2 on whether this percentage is 0 or above 0.
        ' Double.MinValue marks an invalid instance.
        dMwStProz = m_GUTSCHN.GetDouble("MWST")
        Return True
    End Function

    ''' <summary>Abrufen des MwSt-Prozentsatzes.</summary>
    Public Function getMwStProz() As Double
        If Not isGueltig Then
            Return Double.MinValue
        End If
        Return m_GUTSCHN.GetDouble("MWST")
    End Function

    ''' <summary>Löscht den geladenen Gutschein.</summary>
    Public Function loeschGutschein() As Boolean
        ' bOK holds the delete result so that unlock runs on both outcomes before returning.
        Dim bOK As Boolean = False
        If Not isGueltig Then
            Return False
        End If
        m_GUTSCHN.HISLock()
        ' Deletes the record the handle is on. m_bIstGueltig and m_iSatzNr are not reset, so the
        ' instance still reports isGueltig as True after the delete.
        If m_GUTSCHN.LoeschSatz() = DBCode.__r4success Then
            bOK = True
        End If
        m_GUTSCHN.unlock()
        Return bOK
    End Function

#End Region

#Region "Datenfilter-Liste"

    ''' <summary>Abrufen der Liste der Filterdaten der Kopfsätze</summary>
    ''' <param name="strMandant">Kunden-Mandant</param>
    ''' <param name="filter">Die Gutschein_DataFilter-Struktur mit den Filterauswahlen</param>
    ''' <param name="Data">ArrayList mit den Gutschein_DataDB bzw. Gutschein_DataHistorie-Rückgaben (eine Rückgabe pro Satz)</param>
    ''' <param name="frmParent">Fenster-Formular, das den 'Wartebildschirm' während seiner Aktivität sperrt (Optional).</param>
    ''' <returns>Anzahl der aufgelädenen Daten (Sätze)</returns>
    ''' <remarks>Wird eine Exception geworfen, so enthält diese je nach Konstruktion die Fehlermeldungen
    ''' <list type="Bullet">
    ''' <item><description>Nummer: HISExc.GUT_DATEN</description></item>
    ''' <item><description>Parameter: (Message)</description></item>
    ''' </list>
    ''' </remarks>
    <CLSCompliant(False)> _
    Public Shared Function getFilterData(ByRef strMandant As String, ByRef filter As Gutschein_DataFilter, ByRef Data As ArrayList, Optional ByRef frmParent As Windows.Forms.Form = Nothing) As Integer

        ' Uses its own handle and shares nothing with any instance. The cached lookups below are
        ' local to this call too.
        Dim db_GU_Head As New DBDatei

        Dim gefunden As Boolean = False

        ' If GUTSCHN cannot be opened, 0 is returned before Data is touched.
        If db_GU_Head.OpenDatei("GUTSCHN") <> DBCode.__r4success Then
            Return 0
        End If

        ' The seek keys below are built as the mandant followed by the art, so this index has to
        ' order records that way. On failure the handle is disposed and 0 returned.
        If db_GU_Head.select("GUTARTM") <> DBCode.__r4success Then
            db_GU_Head.Dispose()
            Return 0
        End If

        ' The progress maximum is the record count of the whole table, while stepIt is called once
        ' for each record visited in the scan below.
        Dim aw As New HISForm.Tools.AI_WaitForm(frmParent, "Suche Gutscheine", db_GU_Head.recCount, 1)
        aw.NoEscape = False
        aw.NachfrageAbbrechen = True
        aw.Show()

        ' Personnel numbers are cut to this length before they are looked up by name.
        Dim iLen As Integer = Basisdaten.AI_Personal.getLenNummer()

        Dim strPersNr As String
        ' db_PERS and slistKunden are lookup caches. getPersonalName opens PERSONAL in db_PERS on
        ' first use, and getKundenDaten adds one opened handle per customer file name to
        ' slistKunden. Both stay open through the whole scan and are closed after it.
        Dim db_PERS As New DBDatei
        Dim slistKunden As New SortedList(Of String, DBDatei)

        ' Liste der zu lesenden Gutscheinarten
        Dim slistArtToRead As New List(Of Integer)
        Dim iArt As Integer
        ' Folds the tax variants 101 and 102 onto the base arts 1 and 2 and drops duplicates, so
        ' {1, 101, 2} becomes {1, 2}. Each art range is therefore scanned once, and
        ' IstSatzImFilter later decides per record between 1 and 101.
        For Each iArt In filter.listArt
            If iArt = 101 Then
                iArt = 1
            End If
            If iArt = 102 Then
                iArt = 2
            End If
            If Not slistArtToRead.Contains(iArt) Then
                slistArtToRead.Add(iArt)
            End If
        Next

        For Each iArt In slistArtToRead
            gefunden = False
            ' Art 0 means every art. The seek then uses the mandant alone, and the loop below
            ' walks every record of that mandant.
            If iArt = 0 Then
                If db_GU_Head.HISSeek(String.Format("{0}", strMandant)) = DBCode.__r4success Then
                    gefunden = True
                End If
            Else
                ' "{1,2:G}" right-aligns the art in two characters. Mandant "01" with art 1 gives
                ' the key "01 1", and with art 12 it gives "0112".
                If db_GU_Head.HISSeek(String.Format("{0}{1,2:G}", strMandant, iArt)) = DBCode.__r4success Then
                    gefunden = True
                End If
            End If

            ' Any seek result other than success skips this art entirely, so nothing of that art
            ' is returned.
            If Not gefunden Then
                Continue For
            End If

            ' Runs until the user cancels, the file ends, the mandant changes or, for a specific
            ' art, ART changes. MANDANT is read with GetStr, so strMandant has to equal that
            ' stored text exactly, including its width.
            Do While Not aw.Cancelled AndAlso Not db_GU_Head.eof AndAlso strMandant = db_GU_Head.GetStr("MANDANT") AndAlso (iArt = 0 OrElse db_GU_Head.GetInt("ART") = iArt)
                aw.stepIt()
                ' getGutscheinDataDB builds a new object for each record, so the entries added to
                ' Data are independent of each other.
                Dim GU_Daten As Gutschein_DataDB = getGutscheinDataDB(db_GU_Head)
                GU_Daten.iMwSt = db_GU_Head.GetInt("MWSTCODE")
                GU_Daten.dMwStProz = db_GU_Head.GetDouble("MWST")

                ' Datensatzprüfung anhand des Filters
                If IstSatzImFilter(filter, GU_Daten) = True Then

                    ' Kundendaten lesen
                    If GU_Daten.strKundNr.Trim <> String.Empty Then
                        ' The customer lookup runs only for records that passed the filter and
                        ' have a non-empty KUNDE. If the lookup fails, all customer fields stay
                        ' empty.
                        getKundenDaten(GU_Daten.strKundNr.Trim, slistKunden, GU_Daten.strKundName, GU_Daten.strMandant, _
                                       GU_Daten.strKundAnrede, GU_Daten.strKundTitel, GU_Daten.strKundVorname, _
                                       GU_Daten.strKundNachname, GU_Daten.strKundZusatz, GU_Daten.strKundFirma, _
                                       GU_Daten.strKundStrasse, GU_Daten.strKundLand, GU_Daten.strKundPLZ, _
                                       GU_Daten.strKundOrt)
                    End If

                    ' Und den Namen des Personals abrufen....
                    strPersNr = GU_Daten.strPersNr.Trim
                    If strPersNr <> String.Empty Then
                        ' Keeps the last iLen characters of the stored number, so "000042" with
                        ' iLen 4 becomes "0042". A trimmed number shorter than iLen makes
                        ' Substring throw.
                        GU_Daten.strPersNr = strPersNr.Substring(strPersNr.Length - iLen, iLen)
                        getPersonalName(GU_Daten.strPersNr, db_PERS, GU_Daten.strPersNname, iLen)
                    End If

                    Data.Add(GU_Daten)

                End If

                ' Advances along GUTARTM, so the next pass of the loop sees the next record in
                ' mandant and art order.
                db_GU_Head.HISSkip()

            Loop

        Next

        db_PERS.Dispose()

        Dim entry As KeyValuePair(Of String, TaldeVik.DBDatei)
        ' Every cached customer handle is closed if it is open and then disposed, including
        ' entries whose open attempt failed.
        For Each entry In slistKunden
            If entry.Value.isValid Then
                entry.Value.close()
            End If
            entry.Value.Dispose()
        Next

        db_GU_Head.Dispose()

        ' On cancel the whole list is cleared, including entries the caller had added before the
        ' call. Without a cancel, the returned count includes those earlier entries too.
        If aw.Cancelled Then
            Data.Clear()
        End If
        aw.Close()
        aw.Dispose()

        Return Data.Count

    End Function

    ''' <summary>Abrufen der Liste der vollständigen Gutschein_DataDB-Rückgaben der Strukturdatei GUTSCHN.</summary>
    ''' <param name="listSatzNr">Liste der Satzpointer der zu lesenden Strukturdatei-Sätze.</param>
    ''' <param name="slistSatzNrGutscheinData">SortedList(Integer, Gutschein_DataDB), in die die Daten übertragen werden sollen.</param>
    ''' <param name="frmParent">Fenster-Formular, das den 'Wartebildschirm' während seiner Aktivität sperrt (Optional).</param>
    ''' <returns>Anzahl der aufgelädenen Daten (=SortedList.Count), 0 bei einem Fehler.</returns>
    ''' <remarks>Das eingehende SortedList(Integer, Gutschein_DataDB) wird durchweg gecleared.<br/> 
    ''' Wird eine Exception geworfen, so enthält diese je nach Konstruktion die Fehlermeldungen
    ''' <list type="Bullet">
    ''' <item><description>Nummer: HISExc.GUT_DATEN</description></item>
    ''' <item><description>Parameter: (Message)</description></item>
    ''' </list>
    ''' </remarks>
    Public Shared Function getGutscheinData(ByRef listSatzNr As List(Of Integer), ByRef slistSatzNrGutscheinData As SortedList(Of Integer, Gutschein_DataDB), Optional ByRef frmParent As Windows.Forms.Form = Nothing) As Integer

        ' Reads a caller-chosen set of records by record number, with no filter, into a SortedList
        ' keyed by that number.
        Dim db_GU_Head As New DBDatei

        ' If opening fails, 0 is returned and the caller's SortedList is left as it was. It is
        ' cleared only once opening has worked.
        If db_GU_Head.OpenDatei("GUTSCHN") <> DBCode.__r4success Then
            Return 0 ' Fehlerrückgabe
        End If
        slistSatzNrGutscheinData.Clear()

        Dim aw As New HISForm.Tools.AI_WaitForm(frmParent, "Lese Gutscheine", listSatzNr.Count, 1)
        aw.NoEscape = True
        aw.NachfrageAbbrechen = True
        aw.Show()

        Dim iLen As Integer = Basisdaten.AI_Personal.getLenNummer
        Dim strPersNr As String
        Dim db_PERS As New DBDatei

        ' KUNDENNAME kann durch Anfügen der entsprechenden Dateien unbegrenzt lang sein.
        Dim slistKunden As New SortedList(Of String, DBDatei)
        Dim iGU_Nr As Integer
        Dim GU_Daten As Gutschein_DataDB
        ' The loop reads every number in listSatzNr and never looks at aw.Cancelled. A cancel only
        ' takes effect after the loop, when the result is cleared.
        For Each iGU_Nr In listSatzNr

            aw.stepIt()

            ' The result of go is not checked. If the jump fails, the snapshot is taken from
            ' wherever the handle currently is.
            db_GU_Head.go(iGU_Nr)
            GU_Daten = getGutscheinDataDB(db_GU_Head)

            If GU_Daten.strKundNr.Trim <> String.Empty Then
                getKundenDaten(GU_Daten.strKundNr.Trim, slistKunden, GU_Daten.strKundName, GU_Daten.strMandant, _
                               GU_Daten.strKundAnrede, GU_Daten.strKundTitel, GU_Daten.strKundVorname, _
                               GU_Daten.strKundNachname, GU_Daten.strKundZusatz, GU_Daten.strKundFirma, _
                               GU_Daten.strKundStrasse, GU_Daten.strKundLand, GU_Daten.strKundPLZ, _
                               GU_Daten.strKundOrt)
            End If

            ' Personalname ermitteln....
            strPersNr = GU_Daten.strPersNr.Trim
            If strPersNr <> String.Empty Then
                GU_Daten.strPersNr = strPersNr.Substring(strPersNr.Length - iLen, iLen)
                getPersonalName(GU_Daten.strPersNr, db_PERS, GU_Daten.strPersNname, iLen)
            End If

            ' SortedList.Add throws ArgumentException if listSatzNr holds the same record number
            ' twice, so the caller's list must not contain duplicates.
            slistSatzNrGutscheinData.Add(iGU_Nr, GU_Daten)

        Next

        db_PERS.Dispose()

        Dim entryKunden As KeyValuePair(Of String, TaldeVik.DBDatei)
        For Each entryKunden In slistKunden
            If entryKunden.Value.isValid Then
                entryKunden.Value.close()
            End If
            entryKunden.Value.Dispose()
        Next

        db_GU_Head.Dispose()

        ' After a cancel the caller receives an empty list and a count of 0, even though every
        ' record was read.
        If aw.Cancelled Then
            slistSatzNrGutscheinData.Clear()
        End If
        aw.Close()
        aw.Dispose()

        Return slistSatzNrGutscheinData.Count

    End Function

    ''' <summary>
    ''' Copies the current record of the passed handle into a new Gutschein_DataDB, record number
    ''' included, without moving the handle. The customer and personnel name fields start empty and
    ''' are filled by callers after the filter check, so lookups happen only for records that are
    ''' kept.
    ''' </summary>
    Private Shared Function getGutscheinDataDB(ByRef GUTSCHN As DBDatei) As Gutschein_DataDB
        getGutscheinDataDB = New Gutschein_DataDB With {.iSatzNr = GUTSCHN.recNo, _
                                                        .strMandant = GUTSCHN.GetTrim("MANDANT"), _
                                                        .iSperre = GUTSCHN.GetInt("SPERRE"), _
                                                        .strNummer = GUTSCHN.GetTrim("NUMMER"), _
                                                        .strNummerExtern = GUTSCHN.GetTrim("NUMMER_EXT"), _
                                                        .dtAusDatum = GUTSCHN.GetDatum("DATUM"), _
                                                        .strFil = GUTSCHN.GetTrim("FILIALE"), _
                                                        .strKasse = GUTSCHN.GetTrim("KASSE"), _
                                                        .dBetrag = GUTSCHN.GetDouble("BETRAG"), _
                                                        .iArt = GUTSCHN.GetInt("ART"), _
                                                        .dtEingDatum = GUTSCHN.GetDatum("EINGAM"), _
                                                        .dEingBetrag = GUTSCHN.GetDouble("EINGBETRAG"), _
                                                        .strEingFiliale = GUTSCHN.GetTrim("EINGFIL"), _
                                                        .strKundNr = GUTSCHN.GetTrim("KUNDE"), _
                                                        .strKundName = String.Empty, _
                                                        .strPersNr = GUTSCHN.GetTrim("PERSNR"), _
                                                        .strPersNname = String.Empty, _
                                                        .strFremdwaehrung = GUTSCHN.GetTrim("FREMDWAEHR"), _
                                                        .strSperrtext = GUTSCHN.GetTrim("SPERR_TXT"), _
                                                        .strUser = GUTSCHN.GetTrim("USER"), _
                                                        .iBarauszahlbar = GUTSCHN.GetInt("BARAUS"), _
                                                        .iTeileinloesbar = GUTSCHN.GetInt("TEILEINLOE"), _
                                                        .iWiederaufladbar = GUTSCHN.GetInt("AUFLADBAR"), _
                                                        .dtGueltigAb = GUTSCHN.GetDatum("GUELT_AB"), _
                                                        .dtGueltigBis = GUTSCHN.GetDatum("GUELT_BIS"), _
                                                        .dtAufladeDatum = GUTSCHN.GetDatum("AUFLAD_DAT"), _
                                                        .dAufladungBetrag = GUTSCHN.GetDouble("AUFLBETRAG"), _
                                                        .iMwSt = GUTSCHN.GetInt("MWSTCODE"), _
                                                        .dMwStProz = GUTSCHN.GetDouble("MWST")}
    End Function

    ''' <summary>
    ''' Computes one flag per filter group and accepts the record only when all of them are true. A
    ''' group switched off by selector value 0 passes. A selector value that no branch below handles
    ''' (iZRAusg 3, for example) leaves its flag False and so rejects every record.
    ''' </summary>
    Private Shared Function IstSatzImFilter(ByRef filter As Gutschein_DataFilter, ByRef data As Gutschein_DataDB) As Boolean
        Dim bArtOK As Boolean = False
        Dim bStatusOK As Boolean = False
        Dim bBetragOK As Boolean = False
        Dim bNummerExternOK As Boolean = False
        Dim bZRAusgOK As Boolean = False
        Dim bZREingOK As Boolean = False
        Dim bKasseAusgOK As Boolean = False
        Dim bKasseEingOK As Boolean = False
        Dim bGueltigAbOK As Boolean = False
        Dim bGueltigBisOK As Boolean = False
        Dim bKundenOK As Boolean = False
        Dim bParaOK1 As Boolean = True ' True, da auch, wenn Parametersuche nicht eingeschaltet ist
        Dim bParaOK2 As Boolean = True

        Dim strKundNr As String = ""

        ' Gutscheinart
        If filter.listArt.Contains(0) Then
            ' A 0 in listArt accepts every art and skips the tax split entirely.
            bArtOK = True
        Else
            If filter.listArt.Contains(data.iArt) OrElse filter.listArt.Contains(data.iArt + 100) Then
                ' ----------------------------------------------------------------------------------------
                ' Bei Gutscheinarten werden in der Filterliste nur 2 mögliche Codes verwaltet: mit und ohne MwSt.
                ' Für Ausselektion MwSt-Code: wird Gutschein ausselektiert, wenn entsprechender Mehrzweck/Einzweck-Code
                ' definiert und die Mwst. definiert ist. (und umgekehrt)
                ' Hier: 1=MehrZweck/2=EinZweck bleiben, 101=MehrZweck mit MwSt/102=EinZweck mit MwSt
                ' ----------------------------------------------------------------------------------------
                If data.iArt = 1 Then
                    ' Take listArt {1} and an art-1 voucher with 19 percent MwSt. Contains(1) lets
                    ' it into this branch, but "Contains(1) AndAlso 19 = 0" is False and 101 is
                    ' absent, so it is rejected. AndAlso binds more tightly than OrElse, so the
                    ' line reads as two alternatives.
                    bArtOK = filter.listArt.Contains(1) AndAlso data.dMwStProz = 0 OrElse filter.listArt.Contains(101) AndAlso data.dMwStProz > 0
                ElseIf data.iArt = 2 Then
                    bArtOK = filter.listArt.Contains(2) AndAlso data.dMwStProz = 0 OrElse filter.listArt.Contains(102) AndAlso data.dMwStProz > 0
                Else
                    ' Any other listed art passes here without regard to its MwSt.
                    bArtOK = True
                End If
            End If
        End If

        ' Status des Gutscheins
        If filter.bStatusEing AndAlso (data.dBetrag + data.dAufladungBetrag <= data.dEingBetrag) Then
            ' Fully redeemed means the redeemed amount reaches the issue amount plus top-ups, for
            ' example 50 + 20 <= 70. The three redemption states are tried in order, and the first
            ' one that matches sets the flag.
            bStatusOK = True
        ElseIf filter.bStatusTeilEing AndAlso (data.dEingBetrag > 0 AndAlso data.dEingBetrag < data.dBetrag + data.dAufladungBetrag) Then
            ' Partly redeemed means more than 0 but less than the issue amount plus top-ups, for
            ' example 30 of 70.
            bStatusOK = True
        ElseIf filter.bStatusOffen AndAlso (data.dEingBetrag = 0) Then
            ' Open means nothing has been redeemed; EINGAM is not looked at.
            bStatusOK = True
        End If

        ' Blocking overrides the redemption result. A record with SPERRE above 0 passes when
        ' bStatusGesperrt is set, even if no redemption state matched, and is rejected when it is
        ' not set, even if one did. So 50 issued, 50 redeemed, SPERRE 1 and only bStatusEing
        ' selected is rejected.
        If filter.bStatusGesperrt AndAlso (data.iSperre > 0) Then
            bStatusOK = True
        ElseIf Not filter.bStatusGesperrt AndAlso (data.iSperre > 0) Then
            bStatusOK = False
        End If

        ' Betragseingrenzung
        If filter.iAuswahlBetrag = 0 Then
            ' Only BETRAG is compared, with both bounds inclusive; top-ups do not count toward the
            ' range.
            bBetragOK = True
        Else
            If data.dBetrag >= filter.dBetragVon AndAlso data.dBetrag <= filter.dBetragBis Then
                bBetragOK = True
            End If
        End If

        ' Eingrenzung der externen Nummer
        If filter.iAuswahlNummerExtern = 0 Then
            bNummerExternOK = True
        Else
            ' An empty bound leaves that side open. Values are compared as strings, so "9" sorts
            ' after "10", and external numbers of different lengths are not compared numerically.
            If filter.strNummerExternVon = String.Empty OrElse (data.strNummerExtern >= filter.strNummerExternVon) Then
                If filter.strNummerExternBis = String.Empty OrElse (data.strNummerExtern <= filter.strNummerExternBis) Then
                    bNummerExternOK = True
                End If
            End If
        End If

        ' Eingrenzung des Zeitraums des Ausstellens
        If filter.iZRAusg = 0 Then
            ' Mode 1 is an inclusive range and mode 2 means "on or after". Any other nonzero mode
            ' rejects every record.
            bZRAusgOK = True
        ElseIf filter.iZRAusg = 1 Then
            If data.dtAusDatum >= filter.dtZRAusgVon AndAlso data.dtAusDatum <= filter.dtZRAusgBis Then
                bZRAusgOK = True
            End If
        ElseIf filter.iZRAusg = 2 Then
            If data.dtAusDatum >= filter.dtZRAusgSeit Then
                bZRAusgOK = True
            End If
        End If

        ' Eingrenzung des Zeitraums des Einlösens
        If filter.iZREing = 0 Then
            ' Same modes for EINGAM. A voucher whose redemption date reads as Date.MinValue fails
            ' both modes unless the lower bound is Date.MinValue as well.
            bZREingOK = True
        ElseIf filter.iZREing = 1 Then
            If data.dtEingDatum >= filter.dtZREingVon AndAlso data.dtEingDatum <= filter.dtZREingBis Then
                bZREingOK = True
            End If
        ElseIf filter.iZREing = 2 Then
            If data.dtEingDatum >= filter.dtZREingSeit Then
                bZREingOK = True
            End If
        End If

        ' Eingrenzung ausgebende Kasse nach Kassennummer
        If filter.iAusgKasse = 0 Then
            ' The issuing filter checks the FILIALE field against the strcAusgKassen collection.
            bKasseAusgOK = True
        ElseIf filter.strcAusgKassen.Contains(data.strFil) Then
            bKasseAusgOK = True
        End If

        ' Eingrenzung einlösende Kasse nach Kassennummer
        If filter.iEingKasse = 0 Then
            ' The redeeming filter checks EINGFIL against the strcEingKassen collection.
            bKasseEingOK = True
        ElseIf filter.strcEingKassen.Contains(data.strEingFiliale) Then
            bKasseEingOK = True
        End If

        ' Eingrenzung des Zeitraums der Gültigkeit ab
        If filter.iGueltigAb = 0 Then
            bGueltigAbOK = True
        ElseIf filter.iGueltigAb = 1 Then
            ' Date.MinValue means the voucher has no start date. bGueltigAbNurMitDatum decides, in
            ' both modes, whether such records are dropped (True) or kept (False).
            If data.dtGueltigAb = Date.MinValue Then
                If filter.bGueltigAbNurMitDatum Then
                    bGueltigAbOK = False
                Else
                    bGueltigAbOK = True
                End If
            Else
                If data.dtGueltigAb >= filter.dtGueltigAbVon AndAlso data.dtGueltigAb <= filter.dtGueltigAbBis Then
                    bGueltigAbOK = True
                End If
            End If
        ElseIf filter.iGueltigAb = 2 Then
            If data.dtGueltigAb = Date.MinValue Then
                If filter.bGueltigAbNurMitDatum Then
                    bGueltigAbOK = False
                Else
                    bGueltigAbOK = True
                End If
            Else
                If data.dtGueltigAb >= filter.dtGueltigAbSeit Then
                    bGueltigAbOK = True
                End If
            End If
        End If

        ' Eingrenzung des Zeitraums der Gültigkeit bis
        If filter.iGueltigBis = 0 Then
            bGueltigBisOK = True
        ElseIf filter.iGueltigBis = 1 Then
            ' Same rule for records that have no end date.
            If data.dtGueltigBis = Date.MinValue Then
                If filter.bGueltigBisNurMitDatum Then
                    bGueltigBisOK = False
                Else
                    bGueltigBisOK = True
                End If
            Else
                If data.dtGueltigBis >= filter.dtGueltigBisVon AndAlso data.dtGueltigBis <= filter.dtGueltigBisBis Then
                    bGueltigBisOK = True
                End If
            End If
        ElseIf filter.iGueltigBis = 2 Then
            If data.dtGueltigBis = Date.MinValue Then
                If filter.bGueltigBisNurMitDatum Then
                    bGueltigBisOK = False
                Else
                    bGueltigBisOK = True
                End If
            Else
                ' Mode 2 keeps end dates on or before dtGueltigBisSeit, the opposite direction
                ' from mode 2 of the start-date group.
                If data.dtGueltigBis <= filter.dtGueltigBisSeit Then
                    bGueltigBisOK = True
                End If
            End If
        End If

        ' Textvariable strKundNr ist nur als Übergabe an filter gedacht...
        ' Kundeneingrenzung
        If filter.iKunden = 0 Then
            bKundenOK = True
        Else
            strKundNr = data.strKundNr
            ' An empty KUNDE becomes "0", so a listKundenNr containing 0 selects vouchers without
            ' a customer. Convert.ToInt32 turns "000042" into 42 for the lookup and throws on
            ' non-numeric text.
            If strKundNr.Length = 0 Then
                strKundNr = "0"
            End If
            bKundenOK = filter.listKundenNr.Contains(Convert.ToInt32(strKundNr))
        End If

        ' Eigenschaften
        If filter.iParameter = 1 Then
            ' Barauszahlbar
            If (Not filter.bParaBarauszahlbar AndAlso data.iBarauszahlbar = 1) OrElse _
                (Not filter.bParaBarauszahlbarNein AndAlso data.iBarauszahlbar = 0) Then
                ' Each property has a yes switch and a no switch. A record is dropped when its
                ' value is 1 and the yes switch is off, or 0 and the no switch is off. Both
                ' switches on accept everything; stored values other than 0 and 1 always pass.
                bParaOK1 = False
            End If
            ' Teileinlösung möglich
            If (Not filter.bParaTeileinloesung AndAlso data.iTeileinloesbar = 1) OrElse _
                (Not filter.bParaTeileinloesungNein AndAlso data.iTeileinloesbar = 0) Then
                bParaOK2 = False
            End If
            ' Wiederaufladbar möglich
            If (Not filter.bParaWiederaufladbar AndAlso data.iWiederaufladbar = 1) OrElse _
                (Not filter.bParaWiederaufladbarNein AndAlso data.iWiederaufladbar = 0) Then
                ' The rechargeable check clears bParaOK2, the same flag as the partial-redemption
                ' check, so a failure of either one has the same effect on the result.
                bParaOK2 = False
            End If

        End If

        If bArtOK AndAlso bStatusOK AndAlso bBetragOK AndAlso bNummerExternOK AndAlso bZRAusgOK AndAlso _
            bZREingOK AndAlso bKasseAusgOK AndAlso bKasseEingOK AndAlso bGueltigAbOK AndAlso bGueltigBisOK AndAlso _
            bKundenOK AndAlso bParaOK1 AndAlso bParaOK2 AndAlso bParaOK2 Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

    ''' <summary>Dateispezifische Methode: Prüft, ob eine Gutscheinnummer noch zu vergeben wäre.</summary>
    ''' <param name="iNummer">Die zu prüfende Gutscheinnummer</param>
    ''' <returns>True, wenn die Gutscheinnummer noch verfügbar, sonst False</returns>
    Public Shared Function checkNummer(ByVal iNummer As Integer) As Boolean
        ' Opens a handle of its own; closes and disposes it on every exit path.
        Dim db_GUTSCHN As New DBDatei
        Dim strNummer As String

        ' Gutschein-Datenbank öffnen
        If db_GUTSCHN.OpenDatei("GUTSCHN") <> DBCode.__r4success Then
            ' False is also returned when the table cannot be opened, so False means either
            ' "already taken" or "could not check".
            Return False
        End If

        ' Auf Nummer-Index verfügen
        If db_GUTSCHN.select("GUTSCHN") <> DBCode.__r4success Then
            db_GUTSCHN.close()
            db_GUTSCHN.Dispose()
            Return False
        End If

        ' Uses the same six-digit form that erstelleGutschein writes into NUMMER, so 42 becomes
        ' "000042". The key contains the number only, not the Kasse.
        strNummer = String.Format("{0:D06}", iNummer)

        ' Ist diese Nummer bereits vergeben?
        If db_GUTSCHN.HISSeek(strNummer) = DBCode.__r4success Then
            ' An exact hit means the number already exists and is therefore not available.
            db_GUTSCHN.close()
            db_GUTSCHN.Dispose()
            Return False
        End If

        db_GUTSCHN.close()
        db_GUTSCHN.Dispose()
        Return True
    End Function

    ''' <summary>Dateispezifische Methode: Prüft, ob eine externe Gutscheinnummer noch zu vergeben wäre.</summary>
    ''' <param name="strNummerExtern">Die zu prüfende externe Gutscheinnummer</param>
    ''' <returns>True, wenn die Gutscheinnummer noch verfügbar, sonst False</returns>
    Public Shared Function checkNummerExtern(ByVal strNummerExtern As String) As Boolean

        ' Starts as True, so if opening the table or selecting GUTSNREX fails, the number is
        ' reported as available.
        Dim bOK As Boolean = True
        ' Using disposes the handle at the end, also when an exception escapes.
        Using db As New DBDatei("GUTSCHN")

            ' The key is padded with spaces to the width GetStr returns for NUMMER_EXT on the
            ' current record. With a 20-character field, "ABC" becomes "ABC" followed by 17
            ' spaces, so it can match the stored fixed-width value.
            If (db.OpenDatei("GUTSCHN") = DBCode.__r4success) AndAlso (db.select("GUTSNREX") = DBCode.__r4success) Then

                ' Ist diese Nummer bereits vergeben?
                bOK = (db.HISSeek(strNummerExtern.PadRight(db.GetStr("NUMMER_EXT").Length)) <> DBCode.__r4success)

            End If

            ' The explicit close happens only when the handle is valid, that is, when opening
            ' succeeded.
            If db.isValid Then
                db.close()
            End If

        End Using

        Return bOK

    End Function

    ''' <summary>Dateispezifische Methode: Erstellt einen neuen Gutschein.</summary>
    ''' <param name="strMandant">Mandant des Gutscheins</param>
    ''' <param name="iNummer">Nummer des Gutscheins (siehe <see cref="GUTSCHN.CheckNummer"/>)</param>
    ''' <param name="iArt">Art des Gutscheins (Werte siehe <see cref="Gutschein_DataDB.iArt"/>)</param>
    ''' <param name="dBetrag">Betrag des Gutscheins</param>
    ''' <param name="iKundNr">Kunden-Nr des Gutschein-Besitzers (Optional, 0 bei keiner Nummer)</param>
    ''' <param name="iPersNr">Personal-Nr des Gutschein-Besitzers (Optional, 0 bei keiner Nummer)</param>
    ''' <param name="bBarauszahlbar">Flag 'Barauszahlbar'</param>
    ''' <param name="bWiederaufladbar">Flag 'Wiederaufladbar'</param>
    ''' <param name="bTeileinloesbar">Flag 'Teileinlösbar'</param>
    ''' <param name="dtGueltigAb">Gültigkeitsdatum 'Gültig ab'</param>
    ''' <param name="dtGueltigBis">Gültigkeitsdatum 'Gültig bis'</param>
    ''' <param name="iMwst">MwSt-Code des Gutscheins</param>
    ''' <param name="dMwStProz">Prozentsatz des MwSt-Codes</param>
    ''' <param name="iSatzNr">Rückgabe der Satznummer des neuen Gutschein-Vorgangs (Optional)</param>
    ''' <param name="strNummerExtern">(Optional) Die externe Nummer des Gutscheins.</param>
    ''' <returns>True, wenn erfolgreich, sonst False</returns>
    ''' <remarks>Exception wird bei physischen Fehlern geworfen: Parameter = Message --> GUT_ERSTELL</remarks>
    ''' <exception cref="HisExc.HISException"/>
    '''<list type="Bullet">
    ''' <item><description>HisExc.GUT_ERSTELL (String): Eine physische Exception beim Erstellungsvorgang ist aufgetreten</description></item>
    ''' </list>
    ''' <seealso cref="AI_Gutschein.checkNummer" />
    Public Shared Function erstelleGutschein(ByVal strMandant As String, ByVal iNummer As Integer, ByVal iArt As Integer, _
                                             ByVal dBetrag As Double, ByVal iKundNr As Integer, ByVal iPersNr As Integer, _
                                             ByVal bBarauszahlbar As Boolean, ByVal bWiederaufladbar As Boolean, _
                                             ByVal bTeileinloesbar As Boolean, ByVal dtGueltigAb As Date, _
                                             ByVal dtGueltigBis As Date, ByVal iMwst As Integer, ByVal dMwStProz As Double, ByRef iSatzNr As Integer, _
                                             Optional ByVal strNummerExtern As String = "") As Boolean

        Dim db_GUTSCHN As New DBDatei
        Dim insNr As String

        ' iSatzNr stays 0 on every failure path and is set only after the new record has been
        ' written and unlocked.
        iSatzNr = 0

        Try

            ' Mandant initialisieren
            USR_HisMandant.Exemplar.Init()

            ' Strukturdatei öffnen und Nummer-Index belegen
            If db_GUTSCHN.OpenDatei("GUTSCHN") <> DBCode.__r4success Then Return False
            ' A Return inside Try still runs Finally, so the handle is closed and disposed on
            ' every exit, early ones included.
            If db_GUTSCHN.select("GUTSCHN") <> DBCode.__r4success Then Return False

            ' Gutscheinkopfdatensatz anfügen und sperren
            If db_GUTSCHN.NeuAppend <> DBCode.__r4success Then Return False
            ' The new record is locked right after it is appended, so the following Puts go to it.
            ' Their result codes are not checked; only a HISException is reported as failure.
            db_GUTSCHN.HISLock()

            ' Daten schreiben
            insNr = String.Format("{0:D06}", iNummer)
            ' Nothing here checks for a duplicate number; checkNummer and getNextNr are the
            ' methods that find a free one. The number is stored with six digits, so 42 becomes
            ' "000042".
            db_GUTSCHN.Put("NUMMER", insNr)
            ' The issuing Kasse is fixed at "000". getNextNr and the history key both use this
            ' value.
            db_GUTSCHN.Put("KASSE", "000") ' Ausgabe Kasse
            db_GUTSCHN.Put("NUMMER_EXT", strNummerExtern)

            ' The mandant is reformatted to two digits, so "1" becomes "01". A non-numeric mandant
            ' raises FormatException, which the HISException handler does not catch; it leaves the
            ' method after Finally has closed the handle.
            insNr = String.Format("{0:D02}", Convert.ToInt32(strMandant))
            db_GUTSCHN.Put("MANDANT", insNr)
            db_GUTSCHN.Put("ART", iArt)
            db_GUTSCHN.Put("Betrag", dBetrag) ' Gutscheinbetrag
            ' The owner numbers are written only when they are above 0. Otherwise KUNDE and PERSNR
            ' keep whatever the newly appended record starts with.
            If iKundNr > 0 Then
                insNr = String.Format(m_strFormatKundenNr, iKundNr)
                db_GUTSCHN.Put("KUNDE", insNr)
            End If

            If iPersNr > 0 Then
                insNr = String.Format("{0:D06}", iPersNr)
                db_GUTSCHN.Put("PERSNR", insNr)
            End If

            db_GUTSCHN.Put("FILIALE", "000") ' Ausgabe Filiale
            db_GUTSCHN.PutDatum("DATUM", Date.Today) ' Ausgabedatum
            ' USR_HisMandant.Exemplar was initialised at the start of the Try, before this user id
            ' is read.
            db_GUTSCHN.PutZero("USER", USR_HisMandant.Exemplar.GetId())

            ' Gültigkeitsdaten
            If dtGueltigAb <> Date.MaxValue Then
                ' Date.MaxValue means "no validity date" and writes nothing. Any other date is
                ' written as separate day, month and year values.
                db_GUTSCHN.PutDatum("GUELT_AB", dtGueltigAb.Day, dtGueltigAb.Month, dtGueltigAb.Year)
            End If
            If dtGueltigBis <> Date.MaxValue Then
                db_GUTSCHN.PutDatum("GUELT_BIS", dtGueltigBis.Day, dtGueltigBis.Month, dtGueltigBis.Year)
            End If

            ' Eigenschaften
            db_GUTSCHN.Put("TEILEINLOE", If(bTeileinloesbar, "1", "0"))
            ' Flags are stored as "1" or "0", matching how the getters read them back.
            db_GUTSCHN.Put("AUFLADBAR", If(bWiederaufladbar, "1", "0"))
            db_GUTSCHN.Put("BARAUS", If(bBarauszahlbar, "1", "0"))

            ' Währung
            db_GUTSCHN.Put("FREMDWAEHR", Basisdaten.AI_Mandant.getObject(strMandant).getWaehrung)

            ' Mehrwertsteuer-Code
            db_GUTSCHN.Put("MWSTCODE", iMwst)
            ' Mehrwertsteuer-Wert
            db_GUTSCHN.Put("MWST", dMwStProz)

            ' Datensatz schreiben
            db_GUTSCHN.SchreibeAZ()

            ' Datei unlocken
            db_GUTSCHN.unlock()

            ' Rückgabedaten setzen
            iSatzNr = db_GUTSCHN.recNo

        Catch ex As HisExc.HISException
            ' The exception is shown as a message and the method returns False. Finally still
            ' closes the handle, and iSatzNr keeps 0 unless the failure came after it was set.
            ex.DoMessageBox()
            Return False
        Finally
            ' Gutschein-Datenbank zumachen
            db_GUTSCHN.close()
            db_GUTSCHN.Dispose()
        End Try

        ' Reached only after SchreibeAZ and unlock completed without an exception; every early
        ' exit has already returned False.
        Return True
    End Function

    ''' <summary>Liest einen bestimmten Satz der Strukturdatei GUTSCHN aus.</summary>
    ''' <param name="iSatzNr">Satzpointer des ausulesenden Datensatzes.</param>
    ''' <param name="Data">Arraylist, in das der Datensatz übergeben wird.</param>
    ''' <returns>Anzahl der Datensätze in Data</returns>
    Public Shared Function getDatenSatz(ByVal iSatzNr As Integer, ByRef Data As ArrayList) As Integer
        ' Builds one full entry, including names, for a single record number and appends it to the
        ' caller's list.
        Dim db_GUTSCHN As New DBDatei

        ' Gutschein-Datenbank öffnen
        If db_GUTSCHN.OpenDatei("GUTSCHN") <> DBCode.__r4success Then
            Return 0
        End If

        ' Gutscheinsatz anspringen
        If db_GUTSCHN.go(iSatzNr) <> DBCode.__r4success Then
            ' An unreachable record number disposes the handle and returns 0, leaving Data
            ' unchanged.
            db_GUTSCHN.Dispose()
            Return 0
        End If

        Dim iLen As Integer = Basisdaten.AI_Personal.getLenNummer
        Dim strPersNr As String

        Dim GU_Daten As Gutschein_DataDB = getGutscheinDataDB(db_GUTSCHN)

        ' Kundennamen ermitteln....
        Dim objKunde As Kunden.AI_Kunde = Kunden.AI_Kunde.getObject(GU_Daten.strKundNr, GU_Daten.strMandant)
        ' The customer name comes from an AI_Kunde object instead of the cached-file lookup the
        ' list methods use. Only the "Name2, Name1" text is filled here; the address fields are
        ' left as getGutscheinDataDB created them.
        If objKunde Is Nothing Then
            GU_Daten.strKundName = String.Empty
        Else
            GU_Daten.strKundName = String.Format("{0}, {1}", objKunde.getName2, objKunde.getName1)
        End If
        ' Personalname ermitteln....
        strPersNr = GU_Daten.strPersNr.Trim
        If strPersNr <> String.Empty Then
            ' Same cut to the last iLen characters as in the list methods. The name comes from an
            ' AI_Personal object and is formatted as "Nachname, Vorname".
            GU_Daten.strPersNr = strPersNr.Substring(strPersNr.Length - iLen, iLen)
            Dim objPersonal As Basisdaten.AI_Personal = Basisdaten.AI_Personal.getObject(GU_Daten.strPersNr)
            If objPersonal Is Nothing Then
                strPersNr = String.Empty
            Else
                strPersNr = String.Format("{0}, {1}", objPersonal.getNachname, objPersonal.getVorname)
            End If
        End If
        ' When there is no PERSNR, strPersNr still holds the empty trimmed value, so the name
        ' field ends up empty as well.
        GU_Daten.strPersNname = strPersNr

        Data.Add(GU_Daten)
        db_GUTSCHN.Dispose()

        ' The count includes any entries Data held before this call.
        Return Data.Count
    End Function

    ''' <summary>Ermittelt die nächste mögliche Gutschein-Nummer</summary>
    ''' <param name="strKasse">Kasse, für die die Nummer ermittelt werden soll</param>
    ''' <param name="iNummer">Rückgabe der Nummer</param>
    ''' <returns>True, wenn erfolgreich, sonst False</returns>
    ''' <exception cref="HisExc.HISException"/>
    '''<list type="Bullet">
    ''' <item><description>HisExc.GUT_READ: Fehler beim Lesevorgang</description><item/>
    ''' </list>
    Public Shared Function getNextNr(ByVal strKasse As String, ByRef iNummer As Integer) As Boolean

        ' iNummer is 1 on entry. It keeps that value on the early failure returns and whenever the
        ' step back below fails.
        iNummer = 1

        Dim db_GUTSCHN As New DBDatei

        Try
            ' An empty Kasse returns False without opening the table.
            If strKasse = String.Empty Then
                Return False
            End If

            ' Gutschein-Datenbank öffnen
            If db_GUTSCHN.OpenDatei("GUTSCHN") <> DBCode.__r4success Then
                Return False ' Fehlerrückgabe
            End If

            ' Auf speziellen Nummerindex setzen
            If db_GUTSCHN.select("GUTSCHNR") <> DBCode.__r4success Then
                Return False
            End If

            Dim iNr As Integer
            Dim strSearchKey As String
            Dim iHISSeek As Integer

            ' The all-nines string cut to the NUMMER field width gives the highest possible
            ' number; width 6 gives NrMax 999999. The width must stay at nine digits or fewer for
            ' Convert.ToInt32 to hold the value.
            Dim strNachNummer As String = "999999999999"
            Dim iLenFx As Integer = db_GUTSCHN.GetFeldLen("NUMMER")
            Dim NrMax As Integer = Convert.ToInt32(strNachNummer.Substring(0, iLenFx))
            iNr = Convert.ToInt32(strKasse)
            ' The key is the three-digit Kasse followed by NrMax, so Kasse "5" with width 6 gives
            ' "005999999".
            strSearchKey = String.Format("{0:D03}{1}", iNr, strNachNummer.Substring(0, iLenFx))

            ' So muss der Index aufgebaut sein
            iHISSeek = db_GUTSCHN.HISSeek(strSearchKey)
            ' iHISSeek kann nur DBCode.__r4success, __r4after oder __r4eof sein. Springen, aber kein SQL-Fehler

            ' Unmittelbarer Seek immer um eins weniger!
            If iHISSeek = DBCode.__r4after OrElse iHISSeek = DBCode.__r4eof Then
                ' When the seek stops after the key or at the end of the file, one step back lands
                ' on the last key that sorts before it. If that record belongs to the same Kasse,
                ' the next number is its NUMMER plus 1, so 41 gives 42. If it belongs to another
                ' Kasse, numbering starts again at 1.
                If db_GUTSCHN.HISSkip(-1) = DBCode.__r4success Then
                    If iNr = db_GUTSCHN.GetInt("KASSE") Then
                        ' Nummer im aktuellen Bereich überschreiten
                        iNummer = db_GUTSCHN.GetInt("NUMMER") + 1
                    Else
                        ' Nummer neu initiieren
                        iNummer = 1
                    End If
                End If

            ElseIf iHISSeek = DBCode.__r4success Then
                ' Kunde ist auch "hinten angestellt", wenn eine Nummer da wäre!
                iNummer = NrMax + 1
            End If

            Dim iNrVorg As Integer = 0
            Dim iNrAktu As Integer = 0

            ' An exact hit on the all-nines key makes iNummer exceed NrMax. In that case the
            ' Kasse's vouchers are walked in number order and the first gap is returned, counting
            ' from 0. Numbers 1, 2, 4 give 3; numbers 2, 3 give 1.
            If iNummer > NrMax Then
                iHISSeek = db_GUTSCHN.HISSeek(String.Format("{0:D03}", iNr))
                If iHISSeek = DBCode.__r4success Then
                    Do Until db_GUTSCHN.eof OrElse db_GUTSCHN.GetInt("KASSE") <> iNr
                        iNrAktu = db_GUTSCHN.GetInt("NUMMER")
                        If (iNrAktu - iNrVorg) > 1 Then
                            iNummer = iNrVorg + 1
                            Return True
                        End If
                        iNrVorg = iNrAktu
                        db_GUTSCHN.HISSkip()
                    Loop
                End If
            End If

            ' If no gap exists, iNummer stays at NrMax + 1 and the method still returns True, so
            ' callers must compare the value against the field width themselves.
            Return True

        Catch ex As HisExc.HISException
            ' Zugriffsfehler o.ä.
            ex.DoMessageBox()
            Return False

        Finally
            ' Only Dispose runs here, on success, on failure and after a caught exception.
            db_GUTSCHN.Dispose()
        End Try

    End Function

    ''' <summary>Ermittelt den Personalnamen des übergebenen Personals.</summary>
    ''' <param name="strPersNr">Zu findende Personal-Nummer (ggfs. mit führenden Nullen)</param>
    ''' <param name="db">Bereits mit berechtigter PERSONAL-Datei belegte DBDatei bzw. Leer und durch die Funktion geöffnet</param>
    ''' <param name="strName">Variable, in die der Name eingeschrieben wird ("Nachname, Vorname")</param>
    ''' <param name="iLenPersNr">Länge der relevanten Personal-Nummer</param>
    ''' <returns>True, wenn erfolgreich gelesen, sonst false</returns>
    ''' <exception cref="HisExc.HISException"/>
    '''<list type="Bullet">
    ''' <item><description>HisExc.GUT_PERSONAL (String): Eine physische Exception beim Lesen des Personalnamens ist aufgetreten</description></item>
    ''' </list>
    <CLSCompliant(False)> _
    Public Shared Function getPersonalName(ByVal strPersNr As String, ByRef db As DBDatei, ByRef strName As String, ByVal iLenPersNr As Integer) As Boolean
        ' Looks up a personnel name through a handle the caller owns, so a list scan opens
        ' PERSONAL only once.
        Dim PersNr As Integer
        Dim strSuchbegriff As String

        Try
            ' The output is cleared first, so every failure path leaves an empty name behind.
            strName = String.Empty
            If strPersNr.Trim = String.Empty Then
                Return False
            End If

            ' The handle is opened and its PERSONAL index selected only while it is not valid.
            ' Once it is valid, later calls skip both steps, and disposing it remains the caller's
            ' job.
            If Not db.isValid Then
                ' Personal-Datenbank öffnen
                If db.OpenDatei("PERSONAL") <> DBCode.__r4success Then
                    Return False
                End If
                If db.select("PERSONAL") <> DBCode.__r4success Then
                    Return False
                End If
            End If

            ' The number is rebuilt at the requested width: iLenPersNr 4 gives "{0:D04}", and "42"
            ' or "0042" both become "0042". A value with or without leading zeros therefore yields
            ' the same key.
            Dim strFormat As String = String.Format("{{0:D0{0}}}", iLenPersNr)
            PersNr = Convert.ToInt32(strPersNr)
            strSuchbegriff = String.Format(strFormat, PersNr)
            If db.HISSeek(strSuchbegriff) = DBCode.__r4success Then
                ' On a hit the name is formatted as "Nachname, Vorname", both parts trimmed.
                strName = String.Format("{0}, {1}", db.GetTrim("NACHNAME"), db.GetTrim("VORNAME"))
                Return True
            Else
                Return False
            End If

        Catch ex As HisExc.HISException
            ' Zugriffsfehler o.ä.
            ex.DoMessageBox()
        End Try

        ' Reached only after a HISException has been shown.
        Return False

    End Function

    ''' <summary>Ermittelt die Kundendaten der übergebenen Kunden-Nummer-Daten (in kompletten Format).</summary>
    ''' <param name="strKundNr">Zu findende, nicht formatierte Kunden-Nummer</param>
    ''' <param name="slistDB_KUND">SortedList, in die die eingehende DBDatei(en) übertragen wird(werden).</param>
    ''' <param name="strName">Variable, in die der Name eingeschrieben wird ("Name2, Name1")</param>
    ''' <param name="strMandant">Mandant des Kunden</param>
    ''' <param name="strAnrede">Übertragene Anrede</param>
    ''' <param name="strTitel">Übertragener Titel</param>
    ''' <param name="strVorname">Übertragener Vorname (Name1)</param>
    ''' <param name="strNachname">Übertragener Nachname (Name2)</param>
    ''' <param name="strZusatz">Übertragener Zusatz</param>
    ''' <param name="strFirma">Übertragener Firmenname</param>
    ''' <param name="strStrasse">Übertragene Straße</param>
    ''' <param name="strLand">Übertragenes Land</param>
    ''' <param name="strPLZ">Übertragene Postleitzahl</param>
    ''' <param name="strOrt">Übertragener Ort</param>
    ''' <returns>True, wenn erfolgreich gelesen, sonst false</returns>
    ''' <exception cref="HisExc.HISException"/>
    '''<list type="Bullet">
    ''' <item><description>HisExc.GUT_KUNDE (String): Eine physische Exception beim Lesen des Kundennamens ist aufgetreten</description></item>
    ''' </list>
    <CLSCompliant(False)> _
    Public Shared Function getKundenDaten(ByVal strKundNr As String, ByRef slistDB_KUND As SortedList(Of String, DBDatei), ByRef strName As String, _
                                          ByVal strMandant As String, ByRef strAnrede As String, ByRef strTitel As String, ByRef strVorname As String, _
                                          ByRef strNachname As String, ByRef strZusatz As String, ByRef strFirma As String, ByRef strStrasse As String, _
                                          ByRef strLand As String, ByRef strPLZ As String, ByRef strOrt As String) As Boolean
        ' Fills all customer outputs from the main customer file or, if the customer is not found
        ' there, from the extended file that holds it.
        Dim iKundNr As Integer

        Dim strDBF As String
        Dim strNTX As String

        Try
            ' All outputs are cleared first, so any failure leaves every customer field empty.
            strName = String.Empty
            strAnrede = String.Empty
            strTitel = String.Empty
            strVorname = String.Empty
            strNachname = String.Empty
            strZusatz = String.Empty
            strFirma = String.Empty
            strStrasse = String.Empty
            strLand = String.Empty
            strPLZ = String.Empty
            strOrt = String.Empty

            If strKundNr.Trim = String.Empty Then
                Return False
            End If
            strDBF = "KUNDEN"
            strNTX = "KUNDMAND"
            ' The main file KUNDEN with index KUNDMAND is opened once per cache and reused on
            ' later calls.
            If Not getKundenDaten_oeffneDatei(strDBF, strNTX, slistDB_KUND) Then
                Return False
            End If

            iKundNr = Convert.ToInt32(strKundNr)
            ' The number is reformatted to the configured width, and the key is the mandant
            ' followed by it. "42" with length 6 and mandant "01" gives "01000042".
            strKundNr = String.Format(m_strFormatKundenNr, iKundNr)
            If slistDB_KUND(strDBF).HISSeek(strMandant & strKundNr) = DBCode.__r4success Then
                strVorname = slistDB_KUND(strDBF).GetTrim("NAME1")
                strNachname = slistDB_KUND(strDBF).GetTrim("NAME2")
                strName = String.Format("{0}, {1}", strNachname, strVorname)
                strAnrede = slistDB_KUND(strDBF).GetTrim("ANREDE")
                strTitel = slistDB_KUND(strDBF).GetTrim("TITEL")
                strZusatz = slistDB_KUND(strDBF).GetTrim("ZUSATZ")
                strFirma = slistDB_KUND(strDBF).GetTrim("FIRMA")
                strStrasse = slistDB_KUND(strDBF).GetTrim("STRASSE")
                strLand = slistDB_KUND(strDBF).GetTrim("LAND")
                strPLZ = slistDB_KUND(strDBF).GetTrim("PLZ")
                strOrt = slistDB_KUND(strDBF).GetTrim("ORT")
                Return True

            Else
                ' Nicht gefunden: Erweiterte Datei suchen (wenn Option mirgeladen)
                ' In welcher Datei befindet sich der entsprechende Kunde?
                If Kunden.AI_Kunde.IsExtendDatabase Then
                    ' Only used when extended customer files are enabled. AI_Kunde names the file
                    ' that holds this customer, and its index is "KUMANR" plus the file name's
                    ' last two characters, so a name ending in 03 selects KUMANR03. The handle is
                    ' cached under the file name and searched with the same key as the main file.
                    strDBF = Kunden.AI_Kunde.IsInThisExtendDatabase(strMandant, strKundNr)
                    If strDBF IsNot Nothing AndAlso strDBF.Length > 0 Then
                        strNTX = "KUMANR" + strDBF.Substring(strDBF.Length - 2)
                        If getKundenDaten_oeffneDatei(strDBF, strNTX, slistDB_KUND) Then
                            ' Sprung zum Kunden
                            If slistDB_KUND(strDBF).HISSeek(strMandant & strKundNr) = DBCode.__r4success Then
                                strVorname = slistDB_KUND(strDBF).GetTrim("NAME1")
                                strNachname = slistDB_KUND(strDBF).GetTrim("NAME2")
                                strName = String.Format("{0}, {1}", strNachname, strVorname)
                                strAnrede = slistDB_KUND(strDBF).GetTrim("ANREDE")
                                strTitel = slistDB_KUND(strDBF).GetTrim("TITEL")
                                strZusatz = slistDB_KUND(strDBF).GetTrim("ZUSATZ")
                                strFirma = slistDB_KUND(strDBF).GetTrim("FIRMA")
                                strStrasse = slistDB_KUND(strDBF).GetTrim("STRASSE")
                                strLand = slistDB_KUND(strDBF).GetTrim("LAND")
                                strPLZ = slistDB_KUND(strDBF).GetTrim("PLZ")
                                strOrt = slistDB_KUND(strDBF).GetTrim("ORT")
                                Return True
                            End If
                        End If
                        ' Vorsicht: Hier kein 'Else', da in der Methode des Wertbestimmens bereits ein Fehler geworfen wird.
                    End If
                End If

            End If

        Catch ex As HisExc.HISException
            ' Zugriffsfehler o.ä.
            ex.DoMessageBox()
        End Try

        ' Every not-found path and every HISException ends here with all outputs still empty.
        Return False

    End Function

    ''' <summary>
    ''' Cache with one DBDatei per file name. An entry is created on first request and kept even
    ''' when opening fails, so the next call tries to open it again. The index is selected only
    ''' together with a successful open, and the caller closes and disposes every entry.
    ''' </summary>
    Private Shared Function getKundenDaten_oeffneDatei(ByVal strDBF As String, ByVal strNTX As String, ByRef slistDB_KUND As SortedList(Of String, DBDatei)) As Boolean

        If Not slistDB_KUND.ContainsKey(strDBF) Then
            slistDB_KUND.Add(strDBF, New TaldeVik.DBDatei)
        End If

        If Not slistDB_KUND(strDBF).isValid Then

            ' Kunden-Datenbank öffnen
            If slistDB_KUND(strDBF).OpenDatei(strDBF) <> DBCode.__r4success Then
                Return False
            End If
            If slistDB_KUND(strDBF).select(strNTX) <> DBCode.__r4success Then
                Return False
            End If

        End If
        Return True
    End Function

#Region "HISTORIE"

    ''' <summary>Dateispezifische Methode: Erstellt eine neue Historienbuchung.</summary>
    ''' <param name="iNummer">Nummer des Gutscheins (siehe <see cref="GUTSCHN.CheckNummer"/>)</param>
    ''' <param name="strKasse">Kasse des Gutscheins</param>
    ''' <param name="iBewArt">Bewegungsart des Vorgangs (siehe Enum <see cref="AI_Gutschein.BEW_ART"/>)</param>
    ''' <param name="dBetrag">Betrag des Gutscheins</param>
    ''' <param name="strBewKasse">Bewegungkasse, an dem die Buchung stattgefunden hat.</param>
    ''' <param name="strFiliale">Filiale des Gutscheins</param>
    ''' <param name="strBelegNr">Belegnummer der Transaktion</param>
    ''' <param name="iPersNr">Personal-Nr des Gutschein-Besitzers (Optional, 0 bei keiner Nummer)</param>
    ''' <param name="iSatzNr">Rückgabe der Satznummer des neuen Gutschein-Vorgangs (Optional)</param>
    ''' <param name="strNummerExtern">(Optional) Die externe Nummer des Gutscheins</param>
    ''' <returns>True, wenn erfolgreich, sonst False</returns>
    ''' <seealso cref="AI_Gutschein.checkNummer" />
    ''' <seealso cref="AI_Gutschein.erstelleGutschein" />
    ''' <seealso cref="AI_Gutschein.loeschGutscheinHistorie" />
    Public Shared Function erstelleGutscheinHistorie(ByVal iNummer As Integer, ByVal strKasse As String, ByVal iBewArt As Integer, _
                                                     ByVal dBetrag As Double, ByVal strBewKasse As String, _
                                                     ByVal strFiliale As String, ByVal strBelegNr As String, ByVal iPersNr As Integer, _
                                                     ByRef iSatzNr As Integer, Optional ByVal strNummerExtern As String = "") As Boolean

        ' Passes AEND_ART 0 and empty old and new values, so no change data is written to the row.
        Return erstelleGutscheinHistorie(iNummer, strKasse, iBewArt, dBetrag, strBewKasse, strFiliale, strBelegNr, _
                                         iPersNr, 0, "", "", iSatzNr, strNummerExtern)

    End Function

    ''' <summary>Dateispezifische Methode: Erstellt eine neue Historienbuchung aufgrund einer gewünschten Änderung.</summary>
    ''' <param name="iNummer">Nummer des Gutscheins (siehe <see cref="GUTSCHN.CheckNummer"/>)</param>
    ''' <param name="strKasse">Kasse des Gutscheins</param>
    ''' <param name="iPersNr">Personal-Nr. der ändernden Person</param>
    ''' <param name="iAendArt">Art der Änderung (Siehe Enumeration <see cref="AENDERUNG_ART"/></param>
    ''' <param name="strWertAlt">Alter Wert (Vorher)</param>
    ''' <param name="strWertNeu">Neuer Wert (Nachher)</param>
    ''' <param name="iSatzNr">Rückgabe des neuen erstellten Gutschein-Vorgangs (Optional)</param>
    ''' <param name="strNummerExtern">(Optional) Die externe Nummer des Gutscheins</param>
    ''' <returns>True, wenn erfolgreich, sonst False</returns>
    ''' <remarks>Exception wird bei physischen Fehlern geworfen: Parameter = Message --> GUT_ERSTELL</remarks>
    ''' <exception cref="HisExc.HISException"/>
    '''<list type="Bullet">
    ''' <item><description>HisExc.GUT_HIST (String): Eine physische Exception beim Erstellungsvorgang ist aufgetreten</description></item>
    ''' </list>
    ''' <seealso cref="AI_Gutschein.checkNummer" />
    Public Shared Function erstelleGutscheinHistorie_Aenderung(ByVal iNummer As Integer, ByVal strKasse As String, ByVal iPersNr As Integer, ByVal iAendArt As Integer, _
                                                               ByVal strWertAlt As String, ByVal strWertNeu As String, ByRef iSatzNr As Integer, _
                                                               Optional ByVal strNummerExtern As String = "") As Boolean

        ' Fixed values for a change row: BEW_ART 9, which equals BEW_ART.AENDERUNG, amount 0,
        ' "000" as movement Kasse and branch, and an empty receipt number.
        Return erstelleGutscheinHistorie(iNummer, strKasse, 9, 0, "000", "000", "", iPersNr, iAendArt, _
                                         strWertAlt, strWertNeu, iSatzNr, strNummerExtern)

    End Function

    ''' <summary>Dateispezifische Methode: Erstellt eine neue Historienbuchung.</summary>
    ''' <param name="iNummer">Nummer des Gutscheins (siehe <see cref="GUTSCHN.CheckNummer"/>)</param>
    ''' <param name="strKasse">Kasse des Gutscheins</param>
    ''' <param name="iBewArt">Bewegungsart des Vorgangs (siehe Enum <see cref="AI_Gutschein.BEW_ART"/>)</param>
    ''' <param name="dBetrag">Betrag des Gutscheins</param>
    ''' <param name="strBewKasse">Bewegungkasse, an dem die Buchung stattgefunden hat.</param>
    ''' <param name="strFiliale">Filiale des Gutscheins</param>
    ''' <param name="strBelegNr">Belegnummer der Transaktion</param>
    ''' <param name="iPersNr">Personal-Nr. der ändernden Person</param>
    ''' <param name="iAendArt">Art der Änderung (Siehe Enumeration <see cref="AENDERUNG_ART"/></param>
    ''' <param name="strWertAlt">Alter Wert (Vorher)</param>
    ''' <param name="strWertNeu">Neuer Wert (Nachher)</param>
    ''' <param name="iSatzNr">Rückgabe der Satznummer der neuen erstellten Gutschein-Transaktion</param>
    ''' <param name="strNummerExtern">(Optional) Die externe Nummer des Gutscheins</param>
    ''' <returns>True, wenn erfolgreich, sonst False</returns>
    ''' <exception cref="HisExc.HISException"/>
    '''<list type="Bullet">
    ''' <item><description>HisExc.GUT_HIST (String): Eine physische Exception beim Erstellungsvorgang ist aufgetreten</description></item>
    ''' </list>
    ''' <seealso cref="AI_Gutschein.checkNummer" />
    Private Shared Function erstelleGutscheinHistorie(ByVal iNummer As Integer, ByVal strKasse As String, ByVal iBewArt As Integer, _
                                                     ByVal dBetrag As Double, ByVal strBewKasse As String, _
                                                     ByVal strFiliale As String, ByVal strBelegNr As String, ByVal iPersNr As Integer, ByVal iAendArt As Integer, _
                                                     ByVal strWertAlt As String, ByVal strWertNeu As String, ByRef iSatzNr As Integer, _
                                                     Optional ByVal strNummerExtern As String = "") As Boolean

        Dim db_GUTSCHNH As New DBDatei
        Dim insNr As String

        ' iSatzNr stays 0 unless the row is written, unlocked and its record number read.
        iSatzNr = 0

        Try
            ' Mandant initialisieren
            USR_HisMandant.Exemplar.Init()

            ' Gutschein-Historie-Datenbank öffnen
            If db_GUTSCHNH.OpenDatei("GUTSCHNH") <> DBCode.__r4success Then
                Return False ' Fehlerrückgabe
            End If

            ' Index auf GUTSCHNH setzen
            If db_GUTSCHNH.select("GUTSCHNH") <> DBCode.__r4success Then Return False

            ' Neuen Satz anfügen und sperren
            If db_GUTSCHNH.NeuAppend <> DBCode.__r4success Then Return False
            ' The new row is locked right after it is appended, so the following Puts go to it.
            db_GUTSCHNH.HISLock()

            insNr = String.Format("{0:D06}", iNummer)
            db_GUTSCHNH.Put("NUMMER", insNr) ' Gutschein-Nummer

            ' KASSE is stored exactly as passed, without reformatting. loeschGutscheinHistorie,
            ' getHistorieData and getFilterDataHistorie find rows by NUMMER followed by KASSE, so
            ' callers must pass the Kasse in the voucher's own form, as getAusKasse returns it.
            db_GUTSCHNH.Put("KASSE", strKasse) ' Ausgabe Kasse

            db_GUTSCHNH.Put("NUMMER_EXT", strNummerExtern)

            db_GUTSCHNH.Put("BEW_ART", iBewArt) ' Bewegungs-Art (1-sich erstellt/2-aufgeladen/3-eingelöst/4-gesperrt/5-entsperrt/9-geändert)
            db_GUTSCHNH.Put("Betrag", dBetrag) ' Gutscheinbetrag

            ' Bewegungs-Kasse (Kasse, in der die Bewegung stattfand)
            db_GUTSCHNH.Put("BEW_KASSE", String.Format("{0:D03}", Convert.ToInt32(strBewKasse)))

            ' Both the movement Kasse and the branch must be numeric text and are stored with
            ' three digits, so "7" becomes "007". Empty or non-numeric text raises
            ' FormatException, which the HISException handler does not catch.
            db_GUTSCHNH.Put("FILIALE", String.Format("{0:D03}", Convert.ToInt32(strFiliale)))

            db_GUTSCHNH.PutDatum("DATUM") ' Datum
            ' The time is stored as HHmmss text, so 14:05:09 becomes "140509".
            db_GUTSCHNH.Put("Zeit", String.Format("{0:HHmmss}", Date.Now)) ' Zeit

            db_GUTSCHNH.Put("BELEGNR", strBelegNr) ' Beleg-Nummer der Transaktion

            If iPersNr > 0 Then
                insNr = String.Format("{0:D06}", iPersNr)
                db_GUTSCHNH.Put("PERSNR", insNr) ' Personal-Nummer
            End If

            ' The change fields are written only when iAendArt is above 0, which happens only when
            ' the call comes from erstelleGutscheinHistorie_Aenderung.
            If iAendArt > 0 Then
                ' Eigene Historie-Parameter (nur für Historienbuchung 9):
                db_GUTSCHNH.PutZero("AEND_ART", iAendArt) ' Art der Änderung
                db_GUTSCHNH.Put("WERT_ALT", strWertAlt) ' Wert vorher
                db_GUTSCHNH.Put("WERT_NEU", strWertNeu) ' Wert nachher
            End If

            ' Datensatz schreiben
            db_GUTSCHNH.SchreibeAZ()

            ' Datei unlocken
            db_GUTSCHNH.unlock()

            ' Rückgabedaten setzen
            iSatzNr = db_GUTSCHNH.recNo

        Catch ex As HisExc.HISException
            ' The error is shown, False is returned, and Finally closes the handle.
            ex.DoMessageBox()
            Return False
        Finally
            db_GUTSCHNH.close()
            db_GUTSCHNH.Dispose()
        End Try

        Return True
    End Function

    ''' <summary>Dateispezifische Methode: löscht einen Satz der Historie</summary>
    ''' <param name="strNummer">Nummer</param>
    ''' <param name="strKasse">Kasse</param>
    ''' <returns>True, wenn erfolgreich, sonst False</returns>
    ''' <remarks>Exception wird bei physischen Fehlern geworfen: Parameter = Message --> GUT_HIST</remarks>
    ''' <exception cref="HisExc.HISException"/>
    '''<list type="Bullet">
    ''' <item><description>HisExc.GUT_HIST (String): Eine physische Exception beim Löschvorgang ist aufgetreten</description></item>
    ''' </list>
    Public Function loeschGutscheinHistorie(ByVal strNummer As String, ByVal strKasse As String) As Boolean
        ' Uses no instance state: it deletes every GUTSCHNH row whose trimmed NUMMER followed by
        ' KASSE equals the given pair.
        Dim db_GUTSCHNH As New DBDatei
        Dim strSuchbegriff As String
        Dim iSatzNrSeek As Integer

        Try
            ' Mandant initialisieren
            USR_HisMandant.Exemplar.Init()

            ' Gutschein-Historie-Datenbank öffnen
            If db_GUTSCHNH.OpenDatei("GUTSCHNH") <> DBCode.__r4success Then
                Return False ' Fehlerrückgabe
            End If
            If db_GUTSCHNH.select("GUTSCHNH") <> DBCode.__r4success Then Return False

            ' The pair must match the trimmed stored text exactly, for example "000042" & "000".
            strSuchbegriff = strNummer & strKasse
            db_GUTSCHNH.HISSeek(strSuchbegriff)
            If db_GUTSCHNH.HISSeek(strSuchbegriff) <> DBCode.__r4success Then
                Return False
            End If

            ' Keeps deleting as long as the current row still belongs to the same voucher and the
            ' file has not ended.
            Do While Not db_GUTSCHNH.eof AndAlso db_GUTSCHNH.GetTrim("NUMMER") & db_GUTSCHNH.GetTrim("KASSE") = strSuchbegriff
                ' Nächsten Satz schon festlegen
                db_GUTSCHNH.HISSkip(1)
                ' Before deleting, the loop steps forward to note the next row's record number and
                ' then steps back. After the delete it jumps there with go instead of relying on
                ' the index position around the removed row.
                iSatzNrSeek = db_GUTSCHNH.recNo

                db_GUTSCHNH.HISSkip(-1)
                db_GUTSCHNH.HISLock()
                db_GUTSCHNH.LoeschSatz()
                db_GUTSCHNH.unlock()

                ' A noted number above recCount ends the loop; this is the case when no further
                ' row followed.
                If iSatzNrSeek > db_GUTSCHNH.recCount() Then
                    Exit Do
                End If
                db_GUTSCHNH.go(iSatzNrSeek)

            Loop

        Catch ex As HisExc.HISException
            ex.DoMessageBox()
            Return False
        Finally
            db_GUTSCHNH.close()
            db_GUTSCHNH.Dispose()
        End Try

        ' True is returned once at least the first row was found, without counting how many rows
        ' were deleted.
        Return True

    End Function

    ''' <summary>Dateispezifische Methode: Ladet einen Gutschein auf.</summary>
    ''' <param name="iSatzNr">Satznummer des Gutscheins</param>
    ''' <param name="dBetrag">Aufladungsbetrag</param>
    ''' <param name="dtGueltigAb">Gültigkeitsdatum 'Gültig ab'</param>
    ''' <param name="dtGueltigBis">Gültigkeitsdatum 'Gültig bis'</param>
    ''' <returns>True, wenn erfolgreich, sonst False</returns>
    ''' <remarks>Exception wird bei physischen Fehlern geworfen: Parameter = Message --> GUT_AUFLAD</remarks>
    ''' <exception cref="HisExc.HISException"/>
    '''<list type="Bullet">
    ''' <item><description>HisExc.GUT_AUFLAD (Enum): Der Vorgang war aus einem bestimmten Grund nicht möglich (siehe Enum AufladeVorgang)</description></item>
    ''' <item><description>HisExc.GUT_AUFLAD (String): Eine physische Exception beim Aufladevorgang ist aufgetreten</description></item>
    ''' </list>
    Public Shared Function aufladenGutschein(ByVal iSatzNr As Integer, ByVal dBetrag As Double, ByVal dtGueltigAb As Date, ByVal dtGueltigBis As Date) As Boolean

        ' Adds a top-up to a voucher and optionally replaces its validity dates, all in one locked
        ' write.
        Dim db_GUTSCHN As New DBDatei

        Try

            ' Mandant initialisieren
            USR_HisMandant.Exemplar.Init()

            ' Strukturdatei öffnen
            If db_GUTSCHN.OpenDatei("GUTSCHN") <> DBCode.__r4success Then
                Return False
            End If
            ' Nummerindex aktivieren
            If db_GUTSCHN.select("GUTSCHN") <> DBCode.__r4success Then
                Return False
            End If

            ' Gutschein anspringen
            If db_GUTSCHN.go(iSatzNr) <> DBCode.__r4success Then
                ' An unreachable record number returns False, and Finally closes the handle.
                Return False
            End If

            ' The AUFLADBAR and SPERRE fields are not looked at here, and no history row is
            ' written by this method.
            db_GUTSCHN.HISLock()

            db_GUTSCHN.PutDatum("AUFLAD_DAT", Date.Today) ' Aufladeungsdatum
            ' Adds to the stored total, so 20 already stored plus a top-up of 30 gives 50.
            db_GUTSCHN.Put("AUFLBETRAG", db_GUTSCHN.GetDouble("AUFLBETRAG") + dBetrag) ' Aufladeungsbetrag
            db_GUTSCHN.PutZero("USER", USR_HisMandant.Exemplar.GetId()) ' Updateuser

            ' Gültigkeitsdaten
            If dtGueltigAb <> Date.MaxValue Then
                ' Date.MaxValue means no new date. If the stored date is set (year above 1),
                ' PutDatum is called with the field name only.
                db_GUTSCHN.PutDatum("GUELT_AB", dtGueltigAb.Day, dtGueltigAb.Month, dtGueltigAb.Year) ' Gültig ab
            Else
                If db_GUTSCHN.GetDatum("GUELT_AB").Year > 1 Then
                    db_GUTSCHN.PutDatum("GUELT_AB")
                End If
            End If
            If dtGueltigBis <> Date.MaxValue Then
                ' Same rule for the end date.
                db_GUTSCHN.PutDatum("GUELT_BIS", dtGueltigBis.Day, dtGueltigBis.Month, dtGueltigBis.Year) ' Gültig bis
            Else
                If db_GUTSCHN.GetDatum("GUELT_BIS").Year > 1 Then
                    db_GUTSCHN.PutDatum("GUELT_BIS")
                End If
            End If

            ' Datensatz schreiben
            db_GUTSCHN.SchreibeAZ()

            ' Unlocked only after SchreibeAZ, so the changes are written while the lock is still
            ' held.
            db_GUTSCHN.unlock()

        Catch ex As HisExc.HISException
            ex.DoMessageBox()
            Return False
        Finally
            db_GUTSCHN.close()
            db_GUTSCHN.Dispose()
        End Try

        Return True
    End Function

    ''' <summary>Abrufen der Liste der Filterdaten der Kopfsätze</summary>
    ''' <param name="strMandant">Kunden-Mandant</param>
    ''' <param name="filter">Die Gutschein_DataFilter-Struktur mit den Filterauswahlen</param>
    ''' <param name="Data">ArrayList mit den Gutschein_DataDB bzw. Gutschein_DataHistorie-Rückgaben (eine Rückgabe pro Satz)</param>
    ''' <param name="frmParent">Fenster-Formular, das den 'Wartebildschirm' während seiner Aktivität sperrt (Optional).</param>
    ''' <returns>Anzahl der aufgelädenen Daten (Sätze)</returns>
    ''' <remarks>Wird eine Exception geworfen, so enthält diese je nach Konstruktion die Fehlermeldungen
    ''' <list type="Bullet">
    ''' <item><description>Nummer: HISExc.GUT_DATEN</description></item>
    ''' <item><description>Parameter: (Message)</description></item>
    ''' </list>
    ''' </remarks>
    <CLSCompliant(False)> _
    Public Shared Function getFilterDataHistorie(ByRef strMandant As String, ByRef filter As Gutschein_DataFilter, ByRef Data As ArrayList, Optional ByRef frmParent As Windows.Forms.Form = Nothing) As Integer

        ' Produces one result row per history movement, each carrying its voucher's head data, for
        ' vouchers that pass the filter.
        Dim db_GU_Head As New DBDatei
        Dim db_GU_Hist As New DBDatei

        Dim gefunden As Boolean = False

        If db_GU_Head.OpenDatei("GUTSCHN") <> DBCode.__r4success Then
            Return 0
        End If
        ' If either open or either index selection fails, both handles are disposed and 0 is
        ' returned with Data untouched.
        If db_GU_Hist.OpenDatei("GUTSCHNH") <> DBCode.__r4success Then
            db_GU_Head.Dispose()
            db_GU_Hist.Dispose()
            Return 0
        End If
        If db_GU_Head.select("GUTARTM") <> DBCode.__r4success Then
            db_GU_Head.Dispose()
            db_GU_Hist.Dispose()
            Return 0
        End If
        If db_GU_Hist.select("GUTSCHNH") <> DBCode.__r4success Then
            db_GU_Head.Dispose()
            db_GU_Hist.Dispose()
            Return 0
        End If

        ' Progress is stepped once per head record, not once per history row.
        Dim aw As New HISForm.Tools.AI_WaitForm(frmParent, "Suche Gutscheine", db_GU_Head.recCount, 1)
        aw.NoEscape = False
        aw.NachfrageAbbrechen = True
        aw.Show()

        Dim iLen As Integer = Basisdaten.AI_Personal.getLenNummer()

        Dim strPersNr As String
        Dim db_PERS As New DBDatei
        Dim slistKunden As New SortedList(Of String, DBDatei)

        ' Liste der zu lesenden Gutscheinarten
        Dim slistArtToRead As New List(Of Integer)
        Dim iArt As Integer
        ' Same folding of 101 and 102 onto 1 and 2 as in getFilterData.
        For Each iArt In filter.listArt
            If iArt = 101 Then
                iArt = 1
            End If
            If iArt = 102 Then
                iArt = 2
            End If
            If Not slistArtToRead.Contains(iArt) Then
                slistArtToRead.Add(iArt)
            End If
        Next

        For Each iArt In slistArtToRead
            gefunden = False
            If iArt = 0 Then
                If db_GU_Head.HISSeek(String.Format("{0}", strMandant)) = DBCode.__r4success Then
                    gefunden = True
                End If
            Else
                If db_GU_Head.HISSeek(String.Format("{0}{1,2:G}", strMandant, iArt)) = DBCode.__r4success Then
                    gefunden = True
                End If
            End If

            If Not gefunden Then
                Continue For
            End If

            ' Same head scan as getFilterData: it stops on cancel, at the end of the file, on a
            ' different raw MANDANT or, for a specific art, a different ART.
            Do While Not aw.Cancelled AndAlso Not db_GU_Head.eof AndAlso strMandant = db_GU_Head.GetStr("MANDANT") AndAlso (iArt = 0 OrElse db_GU_Head.GetInt("ART") = iArt)
                aw.stepIt()
                ' The history key is the trimmed NUMMER followed by KASSE, the form
                ' erstelleGutscheinHistorie stores. A head without history advances here, because
                ' Continue Do skips the HISSkip at the bottom of the loop.
                If db_GU_Hist.HISSeek(db_GU_Head.GetTrim("NUMMER") & db_GU_Head.GetTrim("KASSE")) <> DBCode.__r4success Then
                    db_GU_Head.HISSkip()
                    Continue Do
                End If

                ' Walks every movement of this voucher. Cancel is only checked by the outer loop,
                ' so a voucher's movements are always read in full.
                Do While Not db_GU_Hist.eof AndAlso db_GU_Head.GetTrim("NUMMER") = db_GU_Hist.GetTrim("NUMMER") AndAlso db_GU_Head.GetTrim("KASSE") = db_GU_Hist.GetTrim("KASSE")
                    ' Gutscheindaten-Objekt mit Kopfdaten aufbauen und Funktion ausführen
                    Dim GU_Daten As Gutschein_DataDB = getGutscheinDataDB(db_GU_Head)

                    ' Historiedaten ergänzen
                    GU_Daten.iHBEW_ART = db_GU_Hist.GetInt("BEW_ART") ' INT
                    ' Each movement gets its own head snapshot from getGutscheinDataDB, so every
                    ' result row is an independent object.
                    GU_Daten.dHBetrag = db_GU_Hist.GetDouble("BETRAG") ' $
                    GU_Daten.strHBEW_Kasse = db_GU_Hist.GetTrim("BEW_KASSE") ' CHAR
                    GU_Daten.dtHDatum = db_GU_Hist.GetDatum("DATUM") ' DATUM
                    GU_Daten.strHZeit = db_GU_Hist.GetTrim("ZEIT") ' CHAR
                    GU_Daten.strHFiliale = db_GU_Hist.GetTrim("FILIALE") ' CHAR
                    GU_Daten.strHBeleg = db_GU_Hist.GetTrim("BELEGNR") ' CHAR
                    GU_Daten.strHPersNr = db_GU_Hist.GetTrim("PERSNR") ' CHAR
                    GU_Daten.strHPersName = String.Empty
                    GU_Daten.strHNummerExtern = db_GU_Hist.GetTrim("NUMMER_EXT")

                    ' Datensatzprüfung anhand des Filters
                    If IstSatzImFilterHistorie(filter, GU_Daten) Then

                        ' Kundendaten lesen
                        If GU_Daten.strKundNr.Trim <> String.Empty Then
                            ' IstSatzImFilterHistorie tests head fields only, so all movements of
                            ' a matching voucher are kept or dropped together.
                            getKundenDaten(GU_Daten.strKundNr.Trim, slistKunden, GU_Daten.strKundName, GU_Daten.strMandant, _
                                           GU_Daten.strKundAnrede, GU_Daten.strKundTitel, GU_Daten.strKundVorname, _
                                           GU_Daten.strKundNachname, GU_Daten.strKundZusatz, GU_Daten.strKundFirma, _
                                           GU_Daten.strKundStrasse, GU_Daten.strKundLand, GU_Daten.strKundPLZ, _
                                           GU_Daten.strKundOrt)
                        End If

                        ' Und den Namen des Personals abrufen....
                        strPersNr = GU_Daten.strPersNr.Trim
                        If strPersNr <> String.Empty Then
                            ' The voucher owner's personnel number is cut to iLen characters and
                            ' resolved, just as in getFilterData.
                            GU_Daten.strPersNr = strPersNr.Substring(strPersNr.Length - iLen, iLen)
                            getPersonalName(GU_Daten.strPersNr, db_PERS, GU_Daten.strPersNname, iLen)
                        End If

                        strPersNr = GU_Daten.strHPersNr.Trim
                        If strPersNr <> String.Empty Then
                            ' The movement's personnel number is cut the same way and resolved
                            ' through the same cached PERSONAL handle.
                            GU_Daten.strHPersNr = strPersNr.Substring(strPersNr.Length - iLen, iLen)
                            getPersonalName(GU_Daten.strHPersNr, db_PERS, GU_Daten.strHPersName, iLen)
                        End If

                        Data.Add(GU_Daten)
                    End If

                    db_GU_Hist.HISSkip()

                Loop

                ' The head advances only after all of its movements have been read.
                db_GU_Head.HISSkip()

            Loop

        Next

        db_PERS.Dispose()
        ' The history handle is disposed without an explicit close; the cached customer handles
        ' are closed first and then disposed.
        db_GU_Hist.Dispose()

        Dim entry As KeyValuePair(Of String, TaldeVik.DBDatei)
        For Each entry In slistKunden
            If entry.Value.isValid Then
                entry.Value.close()
            End If
            entry.Value.Dispose()
        Next

        db_GU_Head.Dispose()

        ' After a cancel, Data is cleared, including any entries it held before the call.
        If aw.Cancelled Then
            Data.Clear()
        End If
        aw.Close()
        aw.Dispose()

        Return Data.Count

    End Function

    ''' <summary>
    ''' Applies the same groups and the same final combination as IstSatzImFilter; only the status
    ''' group differs. It reads head fields only, so movement type and movement date play no part in
    ''' the selection.
    ''' </summary>
    Private Shared Function IstSatzImFilterHistorie(ByRef filter As Gutschein_DataFilter, ByRef data As Gutschein_DataDB) As Boolean
        Dim bArtOK As Boolean = False
        Dim bStatusOK As Boolean = False
        Dim bBetragOK As Boolean = False
        Dim bNummerExternOK As Boolean = False
        Dim bZRAusgOK As Boolean = False
        Dim bZREingOK As Boolean = False
        Dim bKasseAusgOK As Boolean = False
        Dim bKasseEingOK As Boolean = False
        Dim bGueltigAbOK As Boolean = False
        Dim bGueltigBisOK As Boolean = False
        Dim bKundenOK As Boolean = False
        Dim bParaOK1 As Boolean = True ' True, da auch, wenn Parametersuche nicht eingeschaltet ist
        Dim bParaOK2 As Boolean = True

        Dim strKundNr As String = ""

        ' Gutscheinart
        If filter.listArt.Contains(0) Then
            ' A 0 in listArt accepts every art, as in IstSatzImFilter.
            bArtOK = True
        Else
            If filter.listArt.Contains(data.iArt) OrElse filter.listArt.Contains(data.iArt + 100) Then
                ' ----------------------------------------------------------------------------------------
                ' Bei Gutscheinarten werden in der Filterliste nur 2 mögliche Codes verwaltet: mit und ohne MwSt.
                ' Für Ausselektion MwSt-Code: wird Gutschein ausselektiert, wenn entsprechender Mehrzweck/Einzweck-Code
                ' definiert und die Mwst. definiert ist. (und umgekehrt)
                ' Hier: 1=MehrZweck/2=EinZweck bleiben, 101=MehrZweck mit MwSt/102=EinZweck mit MwSt
                ' ----------------------------------------------------------------------------------------
                If data.iArt = 1 Then
                    ' Same tax split for art 1: 1 selects a percentage of 0, and 101 selects a
                    ' percentage above 0.
                    bArtOK = filter.listArt.Contains(1) AndAlso data.dMwStProz = 0 OrElse filter.listArt.Contains(101) AndAlso data.dMwStProz > 0
                ElseIf data.iArt = 2 Then
                    bArtOK = filter.listArt.Contains(2) AndAlso data.dMwStProz = 0 OrElse filter.listArt.Contains(102) AndAlso data.dMwStProz > 0
                Else
                    bArtOK = True
                End If
            End If
        End If

        ' Status des Gutscheins
        If filter.bStatusEing AndAlso (data.dBetrag + data.dAufladungBetrag <= data.dEingBetrag) Then
            ' Status here is judged on BETRAG plus top-ups against EINGBETRAG, as in IstSatzImFilter.
            ' A blocked voucher passes only as the last alternative, when none of the redemption
            ' states matched.
            bStatusOK = True
        ElseIf filter.bStatusTeilEing AndAlso (data.dEingBetrag > 0 AndAlso data.dEingBetrag < data.dBetrag + data.dAufladungBetrag) Then
            ' Partly redeemed: more than 0 but less than the issue amount plus top-ups.
            bStatusOK = True
        ElseIf filter.bStatusOffen AndAlso (data.dEingBetrag = 0) Then
            bStatusOK = True
        ElseIf filter.bStatusGesperrt AndAlso (data.iSperre > 0) Then
            ' Unlike IstSatzImFilter, a blocked voucher is kept even when bStatusGesperrt is off,
            ' as long as one of the redemption states above matched.
            bStatusOK = True
        End If

        ' Betragseingrenzung
        If filter.iAuswahlBetrag = 0 Then
            bBetragOK = True
        Else
            ' Inclusive range on BETRAG only.
            If data.dBetrag >= filter.dBetragVon AndAlso data.dBetrag <= filter.dBetragBis Then
                bBetragOK = True
            End If
        End If

        ' Eingrenzung der externen Nummer
        If filter.iAuswahlNummerExtern = 0 Then
            bNummerExternOK = True
        Else
            ' Same string comparison of the external number as in IstSatzImFilter, with empty
            ' bounds left open.
            If filter.strNummerExternVon = String.Empty OrElse (data.strNummerExtern >= filter.strNummerExternVon) Then
                If filter.strNummerExternBis = String.Empty OrElse (data.strNummerExtern <= filter.strNummerExternBis) Then
                    bNummerExternOK = True
                End If
            End If
        End If

        ' Eingrenzung des Zeitraums des Ausstellens
        If filter.iZRAusg = 0 Then
            bZRAusgOK = True
        ElseIf filter.iZRAusg = 1 Then
            ' Mode 1 is inclusive, mode 2 means "on or after", and other nonzero modes reject
            ' every record.
            If data.dtAusDatum >= filter.dtZRAusgVon AndAlso data.dtAusDatum <= filter.dtZRAusgBis Then
                bZRAusgOK = True
            End If
        ElseIf filter.iZRAusg = 2 Then
            If data.dtAusDatum >= filter.dtZRAusgSeit Then
                bZRAusgOK = True
            End If
        End If

        ' Eingrenzung des Zeitraums des Einlösens
        If filter.iZREing = 0 Then
            bZREingOK = True
        ElseIf filter.iZREing = 1 Then
            If data.dtEingDatum >= filter.dtZREingVon AndAlso data.dtEingDatum <= filter.dtZREingBis Then
                bZREingOK = True
            End If
        ElseIf filter.iZREing = 2 Then
            If data.dtEingDatum >= filter.dtZREingSeit Then
                bZREingOK = True
            End If
        End If

        ' Eingrenzung ausgebende Kasse nach Kassennummer
        If filter.iAusgKasse = 0 Then
            bKasseAusgOK = True
        ElseIf filter.strcAusgKassen.Contains(data.strFil) Then
            bKasseAusgOK = True
        End If

        ' Eingrenzung einlösende Kasse nach Kassennummer
        If filter.iEingKasse = 0 Then
            bKasseEingOK = True
        ElseIf filter.strcEingKassen.Contains(data.strEingFiliale) Then
            bKasseEingOK = True
        End If

        ' Eingrenzung des Zeitraums der Gültigkeit ab
        If filter.iGueltigAb = 0 Then
            bGueltigAbOK = True
        ElseIf filter.iGueltigAb = 1 Then
            ' Date.MinValue means no start date, and bGueltigAbNurMitDatum decides whether such
            ' records are kept.
            If data.dtGueltigAb = Date.MinValue Then
                If filter.bGueltigAbNurMitDatum Then
                    bGueltigAbOK = False
                Else
                    bGueltigAbOK = True
                End If
            Else
                If data.dtGueltigAb >= filter.dtGueltigAbVon AndAlso data.dtGueltigAb <= filter.dtGueltigAbBis Then
                    bGueltigAbOK = True
                End If
            End If
        ElseIf filter.iGueltigAb = 2 Then
            If data.dtGueltigAb = Date.MinValue Then
                If filter.bGueltigAbNurMitDatum Then
                    bGueltigAbOK = False
                Else
                    bGueltigAbOK = True
                End If
            Else
                If data.dtGueltigAb >= filter.dtGueltigAbSeit Then
                    bGueltigAbOK = True
                End If
            End If
        End If

        ' Eingrenzung des Zeitraums der Gültigkeit bis
        If filter.iGueltigBis = 0 Then
            bGueltigBisOK = True
        ElseIf filter.iGueltigBis = 1 Then
            If data.dtGueltigBis = Date.MinValue Then
                If filter.bGueltigBisNurMitDatum Then
                    bGueltigBisOK = False
                Else
                    bGueltigBisOK = True
                End If
            Else
                If data.dtGueltigBis >= filter.dtGueltigBisVon AndAlso data.dtGueltigBis <= filter.dtGueltigBisBis Then
                    bGueltigBisOK = True
                End If
            End If
        ElseIf filter.iGueltigBis = 2 Then
            If data.dtGueltigBis = Date.MinValue Then
                If filter.bGueltigBisNurMitDatum Then
                    bGueltigBisOK = False
                Else
                    bGueltigBisOK = True
                End If
            Else
                ' Mode 2 keeps end dates on or before dtGueltigBisSeit.
                If data.dtGueltigBis <= filter.dtGueltigBisSeit Then
                    bGueltigBisOK = True
                End If
            End If
        End If

        ' Textvariable strKundNr ist nur als Übergabe an filter gedacht...
        ' Kundeneingrenzung
        If filter.iKunden = 0 Then
            bKundenOK = True
        Else
            strKundNr = data.strKundNr
            ' An empty KUNDE becomes "0" before Convert.ToInt32, so listKundenNr containing 0
            ' selects vouchers without a customer.
            If strKundNr.Length = 0 Then
                strKundNr = "0"
            End If
            bKundenOK = filter.listKundenNr.Contains(Convert.ToInt32(strKundNr))
        End If

        ' Eigenschaften
        If filter.iParameter = 1 Then
            ' Barauszahlbar
            If (Not filter.bParaBarauszahlbar AndAlso data.iBarauszahlbar = 1) OrElse _
                (Not filter.bParaBarauszahlbarNein AndAlso data.iBarauszahlbar = 0) Then
                ' Same yes/no switch rule as in IstSatzImFilter.
                bParaOK1 = False
            End If
            ' Teileinlösung möglich
            If (Not filter.bParaTeileinloesung AndAlso data.iTeileinloesbar = 1) OrElse _
                (Not filter.bParaTeileinloesungNein AndAlso data.iTeileinloesbar = 0) Then
                bParaOK2 = False
            End If
            ' Wiederaufladbar möglich
            If (Not filter.bParaWiederaufladbar AndAlso data.iWiederaufladbar = 1) OrElse _
                (Not filter.bParaWiederaufladbarNein AndAlso data.iWiederaufladbar = 0) Then
                ' The rechargeable check also clears bParaOK2, sharing that flag with the
                ' partial-redemption check.
                bParaOK2 = False
            End If

        End If

        If bArtOK AndAlso bStatusOK AndAlso bBetragOK AndAlso bNummerExternOK AndAlso bZRAusgOK AndAlso _
            bZREingOK AndAlso bKasseAusgOK AndAlso bKasseEingOK AndAlso bGueltigAbOK AndAlso bGueltigBisOK AndAlso _
            bKundenOK AndAlso bParaOK1 AndAlso bParaOK2 AndAlso bParaOK2 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>Dateispezifische Methode: Ladet alle Bewegungen eines Gutscheins</summary>
    ''' <param name="strNummer">Nummer</param>
    ''' <param name="strKasse">Kasse</param>
    ''' <param name="Data">Arraylist, in das der Datensatz übergeben wird</param>
    ''' <returns>ArrayList mit Rückgabedaten vom Typ <see cref="Gutschein_DataDetail"/> 
    ''' <para>-Anzahl der geladenen Historien-Zeilen</para></returns>
    ''' <remarks>Wird eine Exception geworfen, so enthält diese je nach Konstruktion die Fehlermeldungen
    ''' <list type="Bullet">
    ''' <item><description>Nummer: HISExc.GUT_HIST</description></item>
    ''' <item><description>Parameter: (Message)</description></item>
    ''' </list>
    ''' </remarks>
    <CLSCompliant(False)> _
    Public Shared Function getHistorieData(ByVal strNummer As String, ByVal strKasse As String, ByRef Data As ArrayList) As Integer

        ' Returns every movement row of one voucher as a Gutschein_DataDetail, in index order.
        Dim db_GU_Hist As New DBDatei

        Dim gefunden As Boolean = False

        If db_GU_Hist.OpenDatei("GUTSCHNH") <> DBCode.__r4success Then
            Return 0
        End If

        If db_GU_Hist.select("GUTSCHNH") <> DBCode.__r4success Then
            ' A failed index selection returns 0.
            Return 0
        End If

        ' The key is the plain concatenation of the two parts, so both must already be in their
        ' stored form.
        If db_GU_Hist.HISSeek(strNummer & strKasse) = DBCode.__r4success Then
            gefunden = True
        End If

        If Not gefunden Then
            ' If the voucher has no movements, the handle is closed, 0 is returned and Data is
            ' left unchanged.
            db_GU_Hist.close()
            Return 0
        End If

        Dim iLen As Integer = Basisdaten.AI_Personal.getLenNummer()

        Dim strPersNr As String
        Dim db_PERS As New DBDatei

        ' The loop compares trimmed fields, so strNummer and strKasse must be given trimmed, for
        ' example "000042" and "000".
        Do While (Not db_GU_Hist.eof AndAlso db_GU_Hist.GetTrim("NUMMER") = strNummer AndAlso db_GU_Hist.GetTrim("KASSE") = strKasse)

            ' Each row gets a new object, so the entries in Data are independent.
            Dim GU_Hist As New Gutschein_DataDetail

            GU_Hist.strNummer = db_GU_Hist.GetTrim("NUMMER")
            GU_Hist.strNummerExtern = db_GU_Hist.GetTrim("NUMMER_EXT")
            GU_Hist.strKasse = db_GU_Hist.GetTrim("KASSE")
            GU_Hist.iBEW_ART = db_GU_Hist.GetInt("BEW_ART")
            GU_Hist.dBetrag = db_GU_Hist.GetDouble("BETRAG")
            GU_Hist.strBEW_Kasse = db_GU_Hist.GetTrim("BEW_KASSE")
            GU_Hist.dtDatum = db_GU_Hist.GetDatum("DATUM")
            GU_Hist.strZeit = db_GU_Hist.GetTrim("ZEIT")
            GU_Hist.strFiliale = db_GU_Hist.GetTrim("FILIALE")
            GU_Hist.strBeleg = db_GU_Hist.GetTrim("BELEGNR")
            GU_Hist.strPersNr = db_GU_Hist.GetTrim("PERSNR")
            GU_Hist.strPersName = String.Empty

            strPersNr = GU_Hist.strPersNr.Trim
            If strPersNr <> String.Empty Then
                ' Cut to the last iLen characters before the name lookup; a shorter number makes
                ' Substring throw.
                GU_Hist.strPersNr = strPersNr.Substring(strPersNr.Length - iLen, iLen)
                getPersonalName(GU_Hist.strPersNr, db_PERS, GU_Hist.strPersName, iLen)
            End If

            GU_Hist.iAEND_ART = db_GU_Hist.GetInt("AEND_ART")
            ' Old and new values are read only for change rows, which are the rows with AEND_ART
            ' above 0.
            If GU_Hist.iAEND_ART > 0 Then
                ' Eigene Historie-Parameter (nur für Historienbuchung 9):
                GU_Hist.strWertAlt = db_GU_Hist.GetTrim("WERT_ALT")
                GU_Hist.strWertNeu = db_GU_Hist.GetTrim("WERT_NEU")
            End If

            Data.Add(GU_Hist)
            db_GU_Hist.HISSkip()
        Loop

        db_PERS.Dispose()
        db_GU_Hist.Dispose()

        ' The count includes any entries Data held before the call.
        Return Data.Count

    End Function

#End Region

#Region "Stapel"

    ''' <summary>Dateispezifische Methode: Ändert einen Gutschein (Stapelfunktion)</summary>
    ''' <param name="strMandant">Mandant des Gutscheins</param>
    ''' <param name="iSatzNr">Satznummer des Gutscheins</param>
    ''' <param name="oStapelSettings">'Gutschein_StapelSettings'-Objekt, das die Eigenschaften der durchzuführenden Stapeländerungen enthält</param>
    ''' <returns>True, wenn erfolgreich, sonst False</returns>
    ''' <remarks>Exception wird bei physischen Fehlern geworfen: Parameter = Message --> GUT_STAPEL</remarks>
    ''' <exception cref="HisExc.HISException"/>
    '''<list type="Bullet">
    ''' <item><description>HisExc.GUT_STAPEL (String): Eine physische Exception beim Änderungsvorgang ist aufgetreten</description></item>
    ''' </list>
    ''' <seealso cref="AI_Gutschein.getNummer" />
    ''' <seealso cref="AI_Gutschein.getAusKasse" />
    Public Function aendereGutschein(ByVal strMandant As String, ByVal iSatzNr As Integer, ByRef oStapelSettings As Gutschein_StapelSettings) As Boolean

        ' Applies the changes selected in oStapelSettings to the loaded voucher under one lock and
        ' one write, and appends a change row for each value that actually differs.
        Dim bRetVal As Boolean = False
        Dim iLaufNrHistorie As Integer = 0
        Dim strValueBefore As String
        Dim strValueAfter As String
        Dim bAZChanged As Boolean = False
        Dim bAlleOK As Boolean = False
        Dim bGesperrt As Boolean = False
        Dim bAutoAZAus As Boolean = False

        Dim iMitarbeiterNummer As Integer = 0

        Try

            With Me

                ' Precondition: this instance has been loaded with the same record number.
                ' Otherwise the method returns False without locking anything.
                If Not (.m_bIstGueltig AndAlso .m_iSatzNr = iSatzNr) Then
                    Return bRetVal
                End If

            End With

            With m_GUTSCHN

                ' Automatic writing is switched off so that all changes are written once by
                ' SchreibeAZ at the end. bAutoAZAus lets Finally switch it back on if an exception
                ' escapes.
                .SetAutoAZ(False)
                bAutoAZAus = True

                ' Here the HISLock result is used. If the lock fails, no field is touched and
                ' bAlleOK stays False.
                If .HISLock() Then
                    bGesperrt = True
                    bAlleOK = True

                    ' Art ändern
                    If oStapelSettings.ArtSetzen Then

                        ' Every block follows the same pattern: read the value, Put the new one,
                        ' read it again. A change row is written only when Put succeeded and the
                        ' text differs. A failed Put clears bAlleOK, but the later blocks still
                        ' run.
                        strValueBefore = m_GUTSCHN.GetInt("ART").ToString
                        bRetVal = (.Put("ART", oStapelSettings.Art) = DBCode.__r4success)
                        bAlleOK = bAlleOK AndAlso bRetVal
                        If bRetVal Then
                            strValueAfter = .GetInt("ART").ToString
                            If strValueBefore <> strValueAfter Then
                                bAZChanged = True
                                ' The change row is appended at once, before the voucher itself is
                                ' written at the end. iMitarbeiterNummer is 0, so these rows carry
                                ' no PERSNR. getNummer's "000042" becomes 42 and is padded to six
                                ' digits again in the row.
                                erstelleGutscheinHistorie_Aenderung(Convert.ToInt32(getNummer()), getAusKasse(), iMitarbeiterNummer, _
                                                                    AENDERUNG_ART.AENDERUNG_ART, strValueBefore, strValueAfter, _
                                                                    iLaufNrHistorie)
                            End If
                        End If

                        ' MwSt-Code ändern => bei Einzweck-Gutschein ohne MwSt. (defaultmäßig)
                        Dim iTemp As Integer = If(oStapelSettings.Art = 1 OrElse oStapelSettings.Art = 2, oStapelSettings.MehrzweckEinzweck, 0)

                        ' MWSTCODE becomes MehrzweckEinzweck when the new art is 1 or 2, and 0
                        ' otherwise, so art 3 gives code 0. This block runs whenever ArtSetzen is
                        ' set, even if ART itself did not change.
                        strValueBefore = m_GUTSCHN.GetInt("MWSTCODE").ToString
                        bRetVal = (.Put("MWSTCODE", iTemp) = DBCode.__r4success)
                        bAlleOK = bAlleOK AndAlso bRetVal
                        If bRetVal Then
                            strValueAfter = .GetInt("MWSTCODE").ToString
                            If strValueBefore <> strValueAfter Then
                                bAZChanged = True
                                erstelleGutscheinHistorie_Aenderung(Convert.ToInt32(getNummer()), getAusKasse(), iMitarbeiterNummer, _
                                                                    AENDERUNG_ART.AENDERUNG_MEHRZWECK_EINZWECK, strValueBefore, strValueAfter, _
                                                                    iLaufNrHistorie)

                                ' MwSt-% neu aufsetzen
                                Dim dProz As Double
                                ' MWST is rewritten only when MWSTCODE changed. A nonzero code
                                ' takes the first entry of the mandant's getMwSt() array, and code
                                ' 0 gives 0. The result of that Put is not checked, and MWST gets
                                ' no change row of its own.
                                If iTemp > 0 Then
                                    Using oMwSt As Basisdaten.AI_Mandant = Basisdaten.AI_Mandant.getObject(strMandant)
                                        dProz = oMwSt.getMwSt()(0)
                                    End Using
                                Else
                                    dProz = 0
                                End If
                                .Put("MWST", dProz)

                            End If
                        End If

                    End If

                    ' Kunden neu bestimmen
                    If oStapelSettings.KundeSetzen Then

                        strValueBefore = m_GUTSCHN.GetTrim("KUNDE")
                        ' A customer number above 0 is stored with the configured width; 0 or less
                        ' clears KUNDE.
                        If oStapelSettings.KundNr > 0 Then
                            bRetVal = (.Put("KUNDE", String.Format(m_strFormatKundenNr, oStapelSettings.KundNr)) = DBCode.__r4success)
                        Else
                            bRetVal = (.Put("KUNDE", "") = DBCode.__r4success)
                        End If
                        bAlleOK = bAlleOK AndAlso bRetVal
                        If bRetVal Then
                            strValueAfter = .GetTrim("KUNDE")
                            If strValueBefore <> strValueAfter Then
                                bAZChanged = True
                                erstelleGutscheinHistorie_Aenderung(Convert.ToInt32(getNummer()), getAusKasse(), iMitarbeiterNummer, _
                                                                    AENDERUNG_ART.AENDERUNG_KUNDE, strValueBefore, strValueAfter, _
                                                                    iLaufNrHistorie)
                            End If
                        End If

                    End If

                    ' Personal neu bestimmen
                    If oStapelSettings.PersonalSetzen Then
                        strValueBefore = m_GUTSCHN.GetTrim("PERSNR")
                        ' A personnel number above 0 is stored with six digits; 0 or less clears
                        ' PERSNR.
                        If oStapelSettings.PersNr > 0 Then
                            bRetVal = (.Put("PERSNR", String.Format("{0:D06}", oStapelSettings.PersNr)) = DBCode.__r4success)
                        Else
                            bRetVal = (.Put("PERSNR", "") = DBCode.__r4success)
                        End If
                        bAlleOK = bAlleOK AndAlso bRetVal
                        If bRetVal Then
                            strValueAfter = .GetTrim("PERSNR")
                            If strValueBefore <> strValueAfter Then
                                bAZChanged = True
                                erstelleGutscheinHistorie_Aenderung(Convert.ToInt32(getNummer()), getAusKasse(), iMitarbeiterNummer, _
                                                                    AENDERUNG_ART.AENDERUNG_PERSONAL, strValueBefore, strValueAfter, _
                                                                    iLaufNrHistorie)
                            End If
                        End If
                    End If

                    ' Gültig ab neu bestimmen
                    If oStapelSettings.GueltigAbSetzen Then

                        ' Dates are compared as yyyyMMdd text, or "" when unset (year 1). The
                        ' change row therefore holds readable values, and clearing a date shows up
                        ' as a change to "".
                        If m_GUTSCHN.GetDatum("GUELT_AB").Year > 1 Then
                            strValueBefore = m_GUTSCHN.GetDatum("GUELT_AB").ToString("yyyyMMdd")
                        Else : strValueBefore = ""
                        End If
                        ' For the start date, Date.MinValue selects the PutDatum(field, True)
                        ' form. The end-date block uses Date.MaxValue for the same purpose.
                        If oStapelSettings.GueltigAb = Date.MinValue Then
                            bRetVal = (.PutDatum("GUELT_AB", True) = DBCode.__r4success)
                        Else
                            bRetVal = (.PutDatum("GUELT_AB", oStapelSettings.GueltigAb.Day, oStapelSettings.GueltigAb.Month, oStapelSettings.GueltigAb.Year) = DBCode.__r4success)
                        End If
                        bAlleOK = bAlleOK AndAlso bRetVal
                        If bRetVal Then
                            If m_GUTSCHN.GetDatum("GUELT_AB").Year > 1 Then
                                strValueAfter = m_GUTSCHN.GetDatum("GUELT_AB").ToString("yyyyMMdd")
                            Else : strValueAfter = ""
                            End If
                            If strValueBefore <> strValueAfter Then
                                bAZChanged = True
                                erstelleGutscheinHistorie_Aenderung(Convert.ToInt32(getNummer()), getAusKasse(), iMitarbeiterNummer, _
                                                                    AENDERUNG_ART.AENDERUNG_GUELTIGAB, strValueBefore, strValueAfter, _
                                                                    iLaufNrHistorie)
                            End If
                        End If

                    End If

                    ' Gültig bis neu bestimmen
                    If oStapelSettings.GueltigBisSetzen Then

                        If m_GUTSCHN.GetDatum("GUELT_BIS").Year > 1 Then
                            strValueBefore = m_GUTSCHN.GetDatum("GUELT_BIS").ToString("yyyyMMdd")
                        Else : strValueBefore = ""
                        End If
                        ' For the end date, Date.MaxValue selects the PutDatum(field, True) form.
                        If oStapelSettings.GueltigBis = Date.MaxValue Then
                            bRetVal = (.PutDatum("GUELT_BIS", True) = DBCode.__r4success)
                        Else
                            bRetVal = (.PutDatum("GUELT_BIS", oStapelSettings.GueltigBis.Day, oStapelSettings.GueltigBis.Month, oStapelSettings.GueltigBis.Year) = DBCode.__r4success)
                        End If
                        bAlleOK = bAlleOK AndAlso bRetVal
                        If bRetVal Then
                            If m_GUTSCHN.GetDatum("GUELT_BIS").Year > 1 Then
                                strValueAfter = m_GUTSCHN.GetDatum("GUELT_BIS").ToString("yyyyMMdd")
                            Else : strValueAfter = ""
                            End If
                            If strValueBefore <> strValueAfter Then
                                bAZChanged = True
                                erstelleGutscheinHistorie_Aenderung(Convert.ToInt32(getNummer()), getAusKasse(), iMitarbeiterNummer, _
                                                                    AENDERUNG_ART.AENDERUNG_GUELTIGBIS, strValueBefore, strValueAfter, _
                                                                    iLaufNrHistorie)
                            End If
                        End If

                    End If

                    ' Teileinlösbar neu bestimmen
                    If oStapelSettings.TeileinloesbarSetzen Then

                        ' Flags are compared as raw GetStr text; any setting above 0 stores "1",
                        ' and everything else stores "0".
                        strValueBefore = m_GUTSCHN.GetStr("TEILEINLOE")
                        bRetVal = (.Put("TEILEINLOE", If(oStapelSettings.Teileinloesbar > 0, "1", "0")) = DBCode.__r4success)
                        bAlleOK = bAlleOK AndAlso bRetVal
                        If bRetVal Then
                            strValueAfter = .GetStr("TEILEINLOE")
                            If strValueBefore <> strValueAfter Then
                                bAZChanged = True
                                erstelleGutscheinHistorie_Aenderung(Convert.ToInt32(getNummer()), getAusKasse(), iMitarbeiterNummer, _
                                                                    AENDERUNG_ART.AENDERUNG_TEILEINLOESBAR, strValueBefore, strValueAfter, _
                                                                    iLaufNrHistorie)
                            End If
                        End If

                    End If

                    ' Wiederaufladbar neu bestimmen
                    If oStapelSettings.WiederaufladbarSetzen Then

                        strValueBefore = m_GUTSCHN.GetStr("AUFLADBAR")
                        bRetVal = (.Put("AUFLADBAR", If(oStapelSettings.Wiederaufladbar > 0, "1", "0")) = DBCode.__r4success)
                        bAlleOK = bAlleOK AndAlso bRetVal
                        If bRetVal Then
                            strValueAfter = .GetStr("AUFLADBAR")
                            If strValueBefore <> strValueAfter Then
                                bAZChanged = True
                                erstelleGutscheinHistorie_Aenderung(Convert.ToInt32(getNummer()), getAusKasse(), iMitarbeiterNummer, _
                                                                    AENDERUNG_ART.AENDERUNG_WIEDERAUFLADBAR, strValueBefore, strValueAfter, _
                                                                    iLaufNrHistorie)
                            End If
                        End If

                    End If

                    ' Barauszahlbar neu bestimmen
                    If oStapelSettings.BarauszahlbarSetzen Then

                        strValueBefore = m_GUTSCHN.GetStr("BARAUS")
                        bRetVal = (.Put("BARAUS", If(oStapelSettings.Barauszahlbar > 0, "1", "0")) = DBCode.__r4success)
                        bAlleOK = bAlleOK AndAlso bRetVal
                        If bRetVal Then
                            strValueAfter = .GetStr("BARAUS")
                            If strValueBefore <> strValueAfter Then
                                bAZChanged = True
                                erstelleGutscheinHistorie_Aenderung(Convert.ToInt32(getNummer()), getAusKasse(), iMitarbeiterNummer, _
                                                                    AENDERUNG_ART.AENDERUNG_BARAUSZAHLBAR, strValueBefore, strValueAfter, _
                                                                    iLaufNrHistorie)
                            End If
                        End If

                    End If

                    ' The record is written only if at least one value changed. Successful Puts
                    ' that leave every value as it was do not cause a write.
                    If bAZChanged Then
                        .SchreibeAZ()
                    End If

                    ' bGesperrt is cleared after the unlock so that Finally does not unlock a
                    ' second time.
                    .unlock()
                    bGesperrt = False

                End If

                ' Returns True only when the lock was taken and every checked Put succeeded.
                .SetAutoAZ(True)
                bAutoAZAus = False
                bRetVal = bAlleOK

            End With

        Catch ex As HisExc.HISException
            ' A HISException is shown as a message. Finally then releases the lock if it is still
            ' held and switches automatic writing back on.
            ex.DoMessageBox()
        Finally
            If bGesperrt Then m_GUTSCHN.unlock()
            If bAutoAZAus Then m_GUTSCHN.SetAutoAZ(True)
        End Try

        Return bRetVal
    End Function

#End Region
End Class
