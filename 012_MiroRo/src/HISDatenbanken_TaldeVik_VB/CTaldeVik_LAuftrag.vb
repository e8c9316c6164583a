
' Maps the lauftrag table to typed properties and a seek by number. SucheAuftrag sets the lauftrag
' index before every seek. FeldStatus is the one setter with side effects: it stamps the change
' date and time through AendFelderSetzen and then calls SchreibeAZ, while every other setter
' changes only its own column. The FeldKundNr setter reformats the number to the width of the
' value currently held before writing.
Namespace HISDatenbanken_TaldeVik_VB
    Public Class CTaldeVik_LAuftrag
        Inherits CTaldeVik_Datenbank

        '//#################################################################################
        '// Konstruktor
        '//#################################################################################

        Public Sub New()
            MyBase.New("lauftrag", "lauftrag")
        End Sub

        '//----------------------------------------------------------------------------------
        '// Versieht die (Aender)-Felder mit aktuellem Datum und Uhrzeit
        '//----------------------------------------------------------------------------------
        Public Sub AendFelderSetzen()
            ' Stamps aenddat as an eight-digit year-month-day string and aendzeit as a six-digit
            ' 24-hour time, both from the local clock.
            SetStringFeld("aenddat", Date.Now.ToString("yyyyMMdd"))
            SetStringFeld("aendzeit", Date.Now.ToString("HHmmss"))
        End Sub

        '//#################################################################################
        '// Methoden
        '//#################################################################################

        '//----------------------------------------------------------------------------------
        '// sucht die angegebene Lieferauftrags-Nr
        '//----------------------------------------------------------------------------------
        Public Function SucheAuftrag(strAuswahlNr As String) As Boolean

            Dim blnReturn As Boolean

            ' An empty number returns False without touching the index or seeking; in Visual Basic
            ' a Nothing string also compares equal to "", so it takes the same path.
            If strAuswahlNr <> "" Then
                ' The index is set on every call, so the seek works even after other code switched
                ' this object to a different index.
                SetzeIndex("lauftrag")
                ' Only __r4success counts as found; every other code returns False.
                blnReturn = ((HISSeek(strAuswahlNr) = TaldeVik.DBCode.__r4success))
            Else
                blnReturn = False
            End If

            Return blnReturn

        End Function

        '//#################################################################################
        '// Properties
        '//#################################################################################

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Nummer
        '//----------------------------------------------------------------------------------
        Public Property FeldNummer() As String
            Get
                ' Trimmed on read, unlike FeldNummer in CTaldeVik_LAuftragDetail, so compare it only
                ' with trimmed numbers.
                Return GetStringFeldTrim("nummer")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("nummer", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Datum
        '//----------------------------------------------------------------------------------
        Public Property FeldDatum() As DateTime
            Get
                Return GetDateFeld("datum")
            End Get
            Set(ByVal Value As DateTime)
                SetDateFeld("datum", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Kundennummer
        '//----------------------------------------------------------------------------------
        Public Property FeldKundNr() As String
            Get
                Return GetStringFeld("kund_nr")
            End Get
            Set(ByVal Value As String)
                ' The width comes from the length of the kund_nr value held right now, read
                ' through the getter, so it depends on what GetStringFeld returns at that moment;
                ' with a held value of length 6 and Value "45", StrZero(45, 6) is written. CInt
                ' throws for non-numeric text such as "A1".
                Dim FeldLen As Short = CShort(FeldKundNr.Length)
                Dim strKundNr As String = StrZero(CInt(Value), FeldLen)
                SetStringFeld("kund_nr", strKundNr)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Liefer-, Abhol-, Versand- oder KW-Filiale
        '//----------------------------------------------------------------------------------
        Public Property FeldFiliale() As String
            Get
                Return GetStringFeld("filiale")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("filiale", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Status
        '//  0 = erfaßt
        '//  1 = durchgeführt
        '// 99 = gelöscht
        '//----------------------------------------------------------------------------------
        Public Property FeldStatus() As Integer
            Get
                ' GetIntFeld's result is passed through CInt; the codes in the heading are not
                ' enforced, so any Integer can be read or written.
                Return CInt(GetIntFeld("status"))
            End Get
            Set(ByVal Value As Integer)
                ' Status first, then the change stamps, then SchreibeAZ, so every status change
                ' carries fresh aenddat and aendzeit values; assigning the same status again still
                ' restamps and calls SchreibeAZ.
                SetIntFeld("status", Value)

                AendFelderSetzen()
                SchreibeAZ()

            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Redressegrund
        '//  10 = fehlerhafter Erfassung
        '//  1? = Lieferauftrag-Leiche (?: Anzahl ausgelaufener Tage)
        '//----------------------------------------------------------------------------------
        Public Property FeldRedGrund() As Integer
            Get
                ' Read and written without side effects, unlike FeldStatus; setting a reason does
                ' not stamp the change columns.
                Return CInt(GetIntFeld("redgrund"))
            End Get
            Set(ByVal Value As Integer)
                SetIntFeld("redgrund", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Nachlass Prozent
        '//----------------------------------------------------------------------------------
        Public Property FeldNachlassProzent() As Double
            Get
                ' Percentage and amount discounts are separate columns, and nothing here keeps
                ' them consistent or applies one to the other.
                Return GetDoubleFeld("nachlass")
            End Get
            Set(ByVal Value As Double)
                SetDoubleFeld("nachlass", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Nachlass Betrag 
        '//----------------------------------------------------------------------------------
        Public Property FeldNachlassBetrag() As Double
            Get
                Return GetDoubleFeld("nachbetrag")
            End Get
            Set(ByVal Value As Double)
                SetDoubleFeld("nachbetrag", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Lieferauftrags-Art 
        '// 1 = Standardauswahl
        '// 2 = Kommissionsauswahl
        '//----------------------------------------------------------------------------------
        Public Property FeldArt() As Integer
            Get
                Return CInt(GetIntFeld("art"))
            End Get
            Set(ByVal Value As Integer)
                ' Any Integer is stored; the heading lists only 1 and 2, but no check limits
                ' FeldArt to them.
                SetIntFeld("art", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaften: erfasst
        '//----------------------------------------------------------------------------------

        Public Property FeldErfDat() As String
            Get
                Return GetStringFeld("erfdat")
            End Get
            Set(ByVal Value As String)
                ' The erf columns are never filled by this class, unlike the aend columns that
                ' AendFelderSetzen stamps; code creating a row must set them itself if they are
                ' needed.
                SetStringFeld("erfdat", Value)
            End Set
        End Property

        Public Property FeldErfZeit() As String
            Get
                Return GetStringFeld("erfzeit")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("erfzeit", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaften: geaendert
        '//----------------------------------------------------------------------------------
        Public Property FeldAendDat() As String
            Get
                Return GetStringFeld("aenddat")
            End Get

            Set(ByVal Value As String)
                ' Writing aenddat directly bypasses AendFelderSetzen, so any text can be stored,
                ' including one not in the eight-digit form.
                SetStringFeld("aenddat", Value)
            End Set
        End Property

        Public Property FeldAendZeit() As String
            Get
                Return GetStringFeld("aendzeit")
            End Get

            Set(ByVal Value As String)
                SetStringFeld("aendzeit", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Bestellnummer (Versandauftrag)
        '//----------------------------------------------------------------------------------

        Public ReadOnly Property FeldBestellNrVersand() As String
            Get
                ' bestnr is read-only here; this class offers no way to set it.
                Return GetStringFeld("bestnr")
            End Get
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Mandant
        '//----------------------------------------------------------------------------------
        Public Property FeldMandant() As String
            Get
                Return GetStringFeld("mandant")
            End Get

            Set(ByVal Value As String)
                ' mandant is written as given, with no check against the FeldMandant of
                ' CTaldeVik_LAuftragDetail rows.
                SetStringFeld("mandant", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Reservierung
        '//----------------------------------------------------------------------------------
        Public Property FeldReservierung() As String
            Get
                Return GetStringFeld("reservier")
            End Get

            Set(ByVal Value As String)
                SetStringFeld("reservier", Value)
            End Set
        End Property


    End Class
End Namespace
