

' Maps laufdet rows, each a position under a number held in the nummer column, with lookups and
' status changes over them. SucheAuswahlPosition seeks one position by a key built from number and
' position, SucheOffeneAuswahlPosition walks forward from a number to the first row with status 0,
' and the SetzeStatus overloads change the status of every row of a number or of one position.
' Each status write goes through FeldStatus, whose setter stamps aenddat and aendzeit and calls
' SchreibeAZ. Every method that seeks first passes laufdet to SetzeIndex.
Namespace HISDatenbanken_TaldeVik_VB
    Public Class CTaldeVik_LAuftragDetail
        Inherits CTaldeVik_Datenbank

        '//#################################################################################
        '// Konstruktor
        '//#################################################################################

        Public Sub New()
            ' The same name goes to both constructor arguments; the methods below also pass it to
            ' SetzeIndex.
            MyBase.New("laufdet", "laufdet")
        End Sub

        '//#################################################################################
        '// Methoden
        '//#################################################################################

        '//----------------------------------------------------------------------------------
        '// sucht die angegebene Auswahl Position
        '//----------------------------------------------------------------------------------
        Public Function SucheAuswahlPosition(iAuswahlNr As Integer, iAuswahlPos As Short) As Boolean

            Dim blnReturn As Boolean

            ' Both numbers must be positive; 0 or a negative value for either returns False
            ' without setting the index or seeking.
            If iAuswahlNr > 0 AndAlso iAuswahlPos > 0 Then
                SetzeIndex("laufdet")
                ' The key is StrZero(iAuswahlNr, 9) followed by StrZero(iAuswahlPos, 3), so number
                ' 123 with position 4 seeks StrZero(123, 9) & StrZero(4, 3). The other lookups
                ' here take the number as a string instead, so their callers must pass it in the
                ' same stored form.
                blnReturn = HISSeek(StrZero(iAuswahlNr, 9) & StrZero(iAuswahlPos, 3)) = TaldeVik.DBCode.__r4success
            Else
                blnReturn = False
            End If

            Return blnReturn

        End Function

        '//----------------------------------------------------------------------------------
        '// sucht die erste offene Position der angegebenen Nummer
        '//----------------------------------------------------------------------------------
        Public Function SucheOffeneAuswahlPosition(strAuswahlNr As String) As Boolean
            Dim blnReturn As Boolean

            ' Starts False so that an empty number, a number with no rows, or rows with no status
            ' 0 all return False.
            blnReturn = False

            If strAuswahlNr <> "" Then
                SetzeIndex("laufdet")
                ' The seek result is not checked; the loop below confirms each row by comparing
                ' FeldNummer with the given string, so a seek that lands on another number ends
                ' the loop at once.
                HISSeek(strAuswahlNr)
                ' Only rows directly following the seek position are examined, so rows of the
                ' number are covered only as far as they lie together in laufdet order; the walk
                ' stops at EOF, at the first row of another number, or at the first open row.
                While Not blnReturn AndAlso Not EOF() AndAlso FeldNummer = strAuswahlNr
                    ' Only status 0 counts as open; on a match the loop exits before Skip, so the
                    ' row last read by FeldStatus is the open one.
                    If FeldStatus = 0 Then
                        blnReturn = True
                        Exit While
                    End If
                    Skip(1)
                End While
            End If

            Return blnReturn

        End Function

        '//----------------------------------------------------------------------------------
        '// Überarbeitet u. a. LieferauftragsStatus bei Vollbestellung
        '//----------------------------------------------------------------------------------
        Public Sub SetzeStatus(strAuswahlNr As String, iStatus As Short)
            ' Unlike the function overload, this one changes every row of the number, not one
            ' position, and has no guard for an empty number.
            SetzeIndex("laufdet")
            HISSeek(strAuswahlNr)
            While Not EOF() AndAlso FeldNummer = strAuswahlNr
                ' Each assignment runs the FeldStatus setter, so every row gets its own change
                ' stamps and its own SchreibeAZ call; a number with 5 rows means 5 stamps and 5
                ' SchreibeAZ calls.
                FeldStatus = iStatus
                Skip(1)
            End While
        End Sub

        '//----------------------------------------------------------------------------------
        '// Überarbeitet LieferauftragsDetail bei Bestellpositionsstornierung
        '//----------------------------------------------------------------------------------
        Public Function SetzeStatus(strAuswahlNr As String, iStatus As Short, strAuswahlPos As String) As Boolean

            SetzeIndex("laufdet")

            ' Number and position are joined as passed, with no StrZero formatting, so to reach
            ' the row SucheAuswahlPosition would find, the caller must pass the strings that
            ' StrZero(number, 9) and StrZero(position, 3) produce.
            If HISSeek(strAuswahlNr & strAuswahlPos) = TaldeVik.DBCode.__r4success Then
                ' Only the one found row is changed, and FeldStatus stamps and writes it; False
                ' means nothing was written.
                FeldStatus = iStatus
                Return True
            End If

            Return False
        End Function

        '//----------------------------------------------------------------------------------
        '// Versieht die (Aender)-Felder mit aktuellem Datum und Uhrzeit
        '//----------------------------------------------------------------------------------
        Public Sub AendFelderSetzen()
            ' Uses the same stamp format as CTaldeVik_LAuftrag: yyyyMMdd for the date and HHmmss
            ' (24-hour) for the time, both as text.
            SetStringFeld("aenddat", Date.Now.ToString("yyyyMMdd"))
            SetStringFeld("aendzeit", Date.Now.ToString("HHmmss"))
        End Sub

        '//#################################################################################
        '// Properties
        '//#################################################################################

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Liefer-, Abhol-, Versand- oder KW-Filiale
        '//----------------------------------------------------------------------------------
        Public Property FeldFiliale() As String
            Get
                Return GetStringFeld("filiale")
            End Get
            Set(ByVal Value As String)
                ' filiale is stored as text and is not checked against
                ' CTaldeVik_LAuftrag.FeldFiliale.
                SetStringFeld("filiale", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Größe
        '//----------------------------------------------------------------------------------
        Public Property FeldGroesse() As String
            Get
                ' groesse is text and untrimmed here, and no code in this class ties it to
                ' CTaldeVik_Groessen.
                Return GetStringFeld("groesse")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("groesse", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Artikelnummer
        '//----------------------------------------------------------------------------------
        Public Property FeldIartNr() As String
            Get
                Return GetStringFeld("iartnr")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("iartnr", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Anzahl
        '//----------------------------------------------------------------------------------
        Public Property FeldMenge() As Integer
            Get
                ' Any Integer is stored, including 0 and negatives.
                Return CInt(GetIntFeld("menge"))
            End Get
            Set(ByVal Value As Integer)
                SetIntFeld("menge", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Auswahl-Nr
        '//----------------------------------------------------------------------------------
        Public Property FeldNummer() As String
            Get
                ' Not trimmed, unlike CTaldeVik_LAuftrag.FeldNummer. The lookups in this class
                ' compare it directly with the caller's string.
                Return GetStringFeld("nummer")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("nummer", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Preis_Ist
        '//----------------------------------------------------------------------------------
        Public Property FeldPreisIst() As Double
            Get
                ' preis_ist, preis_soll and vk_aktiv are independent Double columns; none is
                ' derived here from another or from the discount columns.
                Return GetDoubleFeld("preis_ist")
            End Get
            Set(ByVal Value As Double)
                SetDoubleFeld("preis_ist", Value)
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
                ' Read back as an Integer; the values in the heading are not enforced, and
                ' SucheOffeneAuswahlPosition treats only exactly 0 as open.
                Return CInt(GetIntFeld("status"))
            End Get
            Set(ByVal Value As Integer)
                ' The write order lets SchreibeAZ see both the new status and the fresh stamps
                ' from AendFelderSetzen; every assignment, even one that repeats the current
                ' value, costs a SchreibeAZ call.
                SetIntFeld("status", Value)

                AendFelderSetzen()
                SchreibeAZ()

            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Nachlassprozent gegeben, wenn 1-127 ungleich 0 (auch negative Werte)
        '//----------------------------------------------------------------------------------
        Public Property FeldNachlassProzent() As Double
            Get
                Return GetDoubleFeld("nachlass")
            End Get
            Set(ByVal Value As Double)
                ' Written as given; negative values are accepted, and nothing here applies the
                ' percentage to a price.
                SetDoubleFeld("nachlass", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Nachlassbetrag gegeben, wenn 1-127 ungleich 0 (auch negative Werte)
        '//----------------------------------------------------------------------------------
        Public Property FeldNachBetrag() As Double
            Get
                Return GetDoubleFeld("nachbetrag")
            End Get
            Set(ByVal Value As Double)
                ' Independent of FeldNachlassProzent; setting one does not clear or recompute the
                ' other.
                SetDoubleFeld("nachbetrag", Value)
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
                ' erfdat and erfzeit are never stamped by this class, so a new position keeps
                ' whatever the caller writes.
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
                ' A value written here stays only until the next FeldStatus assignment or
                ' AendFelderSetzen call, which replaces it with the current date.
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
        '// Eigenschaft: Preis_Soll
        '//----------------------------------------------------------------------------------
        Public Property FeldPreisSoll() As Double
            Get
                Return GetDoubleFeld("preis_soll")
            End Get
            Set(ByVal Value As Double)
                SetDoubleFeld("preis_soll", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Preis_Aktiv
        '//----------------------------------------------------------------------------------
        Public Property FeldPreisAktiv() As Double
            Get
                Return GetDoubleFeld("vk_aktiv")
            End Get
            Set(ByVal Value As Double)
                SetDoubleFeld("vk_aktiv", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Redressegrund
        '//  10 = fehlerhafter Erfassung
        '//  1? = Lieferauftrag-Leiche (?: Anzahl ausgelaufener Tage)
        '//  20 = storniert
        '//----------------------------------------------------------------------------------
        Public Property FeldRedGrund() As Integer
            Get
                Return CInt(GetIntFeld("redgrund"))
            End Get
            Set(ByVal Value As Integer)
                ' Setting a reason, including 20, changes neither FeldStatus nor the change
                ' columns; callers that need both set them separately.
                SetIntFeld("redgrund", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Personalnummer
        '//----------------------------------------------------------------------------------
        Public Property FeldPersNr() As String
            Get
                ' pers_nr is text written as given; it is not filled automatically like the aend
                ' columns.
                Return GetStringFeld("pers_nr")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("pers_nr", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Position
        '//----------------------------------------------------------------------------------
        Public Property FeldPos() As String
            Get
                ' pos is text, so the position passed to the SetzeStatus overload must be in the
                ' same stored form this column returns.
                Return GetStringFeld("pos")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("pos", Value)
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
                ' Any Integer is stored; no check limits it to the two listed values or ties it to
                ' FeldArt of CTaldeVik_LAuftrag.
                SetIntFeld("art", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: zugehörige Bestellnummer (VersandBestellung)
        '//----------------------------------------------------------------------------------
        Public ReadOnly Property FeldBestellNrVersand() As String
            Get
                ' bestnr and bestpos have getters only; this class cannot set them.
                Return GetStringFeld("bestnr")
            End Get
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: zugehörige Bestellposition (VersandBestellung)
        '//----------------------------------------------------------------------------------
        Public ReadOnly Property FeldBestellPosVersand() As String
            Get
                Return GetStringFeld("bestpos")
            End Get
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Datum Erledigt (abgeholt)
        '//----------------------------------------------------------------------------------
        Public Property FeldErledigtDatum() As DateTime
            Get
                ' erl_datum, erl_kasse and erl_beleg are independent columns; writing the date
                ' does not change FeldStatus or fill the other two.
                Return GetDateFeld("erl_datum")
            End Get
            Set(ByVal Value As DateTime)
                SetDateFeld("erl_datum", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Erledigt Kasse (abgeholt)
        '//----------------------------------------------------------------------------------
        Public Property FeldErledigtKasse() As String
            Get
                Return GetStringFeld("erl_kasse")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("erl_kasse", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Erledigt BelegNr (abgeholt)
        '//----------------------------------------------------------------------------------
        Public Property FeldErledigtBelegNr() As String
            Get
                Return GetStringFeld("erl_beleg")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("erl_beleg", Value)
            End Set
        End Property


        '//----------------------------------------------------------------------------------
        '// Eigenschaften: Mandant
        '//----------------------------------------------------------------------------------
        Public Property FeldMandant() As String
            Get
                Return GetStringFeld("mandant")
            End Get

            Set(ByVal Value As String)
                SetStringFeld("mandant", Value)
            End Set
        End Property

        Public Property FeldWaehrungMandant() As String
            Get
                ' mwaehrung is separate from mandant and is written as given, with no check
                ' against it.
                Return GetStringFeld("mwaehrung")
            End Get

            Set(ByVal Value As String)
                SetStringFeld("mwaehrung", Value)
            End Set
        End Property

    End Class
End Namespace
