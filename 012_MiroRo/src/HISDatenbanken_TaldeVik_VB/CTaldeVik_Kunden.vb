

' Gives typed access to customer rows of the kunden table and finds them by number, e-mail or
' reference number, each with or without a client prefix. The plain searches treat an empty client
' as no client; otherwise they delegate to the Mandant variant, which uses its own index whose key
' starts with the client value. Each search returns False for a non-positive number or blank text
' before calling setzeIndex, so the previously selected index and cursor stay as they were.
' NeuenKundenAnlegen appends a row with number, client and creation stamp. The two Shared
' converters turn stored flag letters into enum states.
Namespace HISDatenbanken_TaldeVik_VB
Public Class CTaldeVik_Kunden
    Inherits CTaldeVik_Datenbank

    Public Sub New()
        MyBase.New("kunden", "kunden")
    End Sub

    ''' <summary>
    ''' A client of Nothing also counts as empty, because VB string equality treats Nothing as "".
    ''' </summary>
    Public Function SucheKundenNr(iKundenNr As Integer, Optional ByVal strMandant As String = "") As Boolean

        If iKundenNr > 0 Then
            If (strMandant = String.Empty) Then
                setzeIndex("kundnr")
                ' The width comes from the current row's nummer value, the same width
                ' NeuenKundenAnlegen uses when it writes a new number.
                Return (HISSeek(StrZero(iKundenNr, FeldNummer.Length)) = TaldeVik.DBCode.__r4success)
            Else
                Return SucheMandantKundenNr(strMandant, iKundenNr)
            End If
        Else
            Return (False)
        End If

    End Function

    Public Function SucheMandantKundenNr(strMandant As String, iKundenNr As Integer) As Boolean

        If iKundenNr > 0 Then
            setzeIndex("kundmand")
            ' The client is prepended as given, without padding, so it must be passed at its
            ' stored width for the number part to line up.
            Return (HISSeek(strMandant + StrZero(iKundenNr, FeldNummer.Length)) = TaldeVik.DBCode.__r4success)
        Else
            Return (False)
        End If

    End Function

    Public Function SucheEMail(strEMail As String, Optional ByVal strMandant As String = "") As Boolean

        ' A Nothing e-mail makes Trim throw rather than the method returning False.
        If (strEMail.Trim.Length > 0) Then
            If (strMandant = String.Empty) Then
                setzeIndex("kund_ema")
                ' The key is the upper-cased, trimmed address, so " abc" and "ABC" seek the same
                ' key.
                Return (HISSeek(strEMail.ToUpper.Trim) = TaldeVik.DBCode.__r4success)
            Else
                Return SucheMandantEMail(strMandant, strEMail)
            End If
        Else
            Return (False)
        End If

    End Function

    Public Function SucheMandantEMail(strMandant As String, strEMail As String) As Boolean

        If (strEMail.Trim.Length > 0) Then
            setzeIndex("kundma_e")
            ' Applies the same upper-casing and trimming, placed after the unpadded client value.
            Return (HISSeek(strMandant + strEMail.ToUpper.Trim) = TaldeVik.DBCode.__r4success)
        Else
            Return (False)
        End If

    End Function

    Public Function SucheRefNummer(strRefNummer As String, Optional ByVal strMandant As String = "") As Boolean

        ' Only the emptiness test trims; the seek uses the reference number exactly as passed,
        ' including any spaces.
        If (strRefNummer.Trim.Length > 0) Then
            If (strMandant = String.Empty) Then
                setzeIndex("kund_ref")
                Return (HISSeek(strRefNummer) = TaldeVik.DBCode.__r4success)
            Else
                Return SucheMandantRefNummer(strMandant, strRefNummer)
            End If
        Else
            Return (False)
        End If

    End Function

    Public Function SucheMandantRefNummer(strMandant As String, strRefNummer As String) As Boolean

        If (strRefNummer.Trim.Length > 0) Then
            setzeIndex("kundma_r")
            ' Client and reference number are joined exactly as given.
            Return (HISSeek(strMandant + strRefNummer) = TaldeVik.DBCode.__r4success)
        Else
            Return (False)
        End If

    End Function

    Public Sub NeuenKundenAnlegen(iKundenNr As Integer, strMandant As String)
        Dim strKundenNr As String

        ' The width is taken from the current row's nummer before AppendBlank creates the new row.
        strKundenNr = globale_Funktionen.StrZero(iKundenNr, FeldNummer.Length)
        ' Only number, client and creation date and time are set here; every other field keeps the
        ' value AppendBlank gave it.
        Me.AppendBlank()
        SetStringFeld("nummer", strKundenNr)
        SetStringFeld("mandant", strMandant)
        ' Date and time are stored as text, eight digits yyyyMMdd and six digits HHmmss, taken
        ' from two separate reads of Now.
        SetStringFeld("erfdat", Now.ToString("yyyyMMdd"))
        SetStringFeld("erfzeit", Now.ToString("HHmmss"))

    End Sub

    ''' <summary>
    ''' The stored numeric values are Nein 0, Ja 1 and Unbekannt 9.
    ''' </summary>
    Public Enum StatusEinwillung
        Nein = 0
        Ja = 1
        Unbekannt = 9
    End Enum

    Public Enum StatusVergessen
        Nein = 0
        Ja = 1
    End Enum

    ''' <summary>
    ''' "1", "J", "T" and "Y" map to Ja, and "0", "F" and "N" map to Nein. Every other value,
    ''' including an empty string, maps to Unbekannt, so an unset flag stays distinct from a
    ''' refusal. Values are matched as given, without trimming.
    ''' </summary>
    Public Shared Function Einwilligung2StatusEinwilligung(strEinwilligung As String) As CTaldeVik_Kunden.StatusEinwillung
        Select Case strEinwilligung
            Case "1", "J", "T", "Y"
                Return CTaldeVik_Kunden.StatusEinwillung.Ja

            Case "0", "F", "N"
                Return CTaldeVik_Kunden.StatusEinwillung.Nein

            Case Else
                Return CTaldeVik_Kunden.StatusEinwillung.Unbekannt

        End Select
    End Function

    ''' <summary>
    ''' Unlike the consent converter, this one has no unknown state. Only "J", "Y", "T" or "1" gives
    ''' Ja; everything else, including "N" and empty text, gives Nein.
    ''' </summary>
    Public Shared Function Vergessen2StatusVergessen(strVergessen As String) As CTaldeVik_Kunden.StatusVergessen
        Select Case strVergessen
            Case "J", "Y", "T", "1"
                Return CTaldeVik_Kunden.StatusVergessen.Ja

            Case Else
                Return CTaldeVik_Kunden.StatusVergessen.Nein
        End Select
    End Function

    ''' <summary>
    ''' Shares the name1 field with FeldName1, so both properties read and write the same value.
    ''' </summary>
    Public Property FeldVorname() As String
        Get
            Return (GetStringFeld("name1"))
        End Get
        Set
            SetStringFeld("name1", Value)
        End Set
    End Property

    ''' <summary>
    ''' Each Liefer property uses its counterpart's field name with "l" appended, here name1l for
    ''' name1.
    ''' </summary>
    Public Property FeldLieferVorname() As String
        Get
            Return (GetStringFeld("name1l"))
        End Get
        Set
            SetStringFeld("name1l", Value)
        End Set
    End Property

    ''' <summary>
    ''' Shares the name2 field with FeldName2.
    ''' </summary>
    Public Property FeldNachname() As String
        Get
            Return (GetStringFeld("name2"))
        End Get
        Set
            SetStringFeld("name2", Value)
        End Set
    End Property

    Public Property FeldLieferNachname() As String
        Get
            Return (GetStringFeld("name2l"))
        End Get
        Set
            SetStringFeld("name2l", Value)
        End Set
    End Property


    ''' <summary>
    ''' Its current length sets the width of every customer-number key built in this class.
    ''' </summary>
    Public Property FeldNummer As String
        Get
            Return (GetStringFeld("nummer"))
        End Get
        Set
            SetStringFeld("nummer", Value)
        End Set
    End Property

    ''' <summary>
    ''' Written by NeuenKundenAnlegen; the Mandant searches put this value at the front of their
    ''' keys.
    ''' </summary>
    Public Property FeldMandant() As String
        Get
            Return (GetStringFeld("mandant"))
        End Get
        Set
            SetStringFeld("mandant", Value)
        End Set
    End Property

    Public Property FeldFirma() As String
        Get
            Return (GetStringFeld("firma"))
        End Get
        Set
            SetStringFeld("firma", Value)
        End Set
    End Property

    Public Property FeldLieferFirma() As String
        Get
            Return (GetStringFeld("firmal"))
        End Get
        Set
            SetStringFeld("firmal", Value)
        End Set
    End Property

    ''' <summary>
    ''' bemerk1 to bemerk5 are five separate string fields, all handled the same way.
    ''' </summary>
    Public Property FeldBemerk1() As String
        Get
            Return (GetStringFeld("bemerk1"))
        End Get
        Set
            SetStringFeld("bemerk1", Value)
        End Set
    End Property

    Public Property FeldBemerk2() As String
        Get
            Return (GetStringFeld("bemerk2"))
        End Get
        Set
            SetStringFeld("bemerk2", Value)
        End Set
    End Property

    Public Property FeldBemerk3() As String
        Get
            Return (GetStringFeld("bemerk3"))
        End Get
        Set
            SetStringFeld("bemerk3", Value)
        End Set
    End Property

    Public Property FeldBemerk4() As String
        Get
            Return (GetStringFeld("bemerk4"))
        End Get
        Set
            SetStringFeld("bemerk4", Value)
        End Set
    End Property

    Public Property FeldBemerk5() As String
        Get
            Return (GetStringFeld("bemerk5"))
        End Get
        Set
            SetStringFeld("bemerk5", Value)
        End Set
    End Property

    ''' <summary>
    ''' NeuenKundenAnlegen fills this with six digits HHmmss, while the setter stores any text
    ''' unchanged.
    ''' </summary>
    Public Property FeldErfZeit As String
        Get
            Return (GetStringFeld("erfzeit"))
        End Get
        Set
            SetStringFeld("erfzeit", Value)
        End Set
    End Property

    ''' <summary>
    ''' NeuenKundenAnlegen fills this as yyyyMMdd text, not through a date accessor as FeldGebDatum
    ''' uses.
    ''' </summary>
    Public Property FeldErfDat As String
        Get
            Return (GetStringFeld("erfdat"))
        End Get
        Set
            SetStringFeld("erfdat", Value)
        End Set
    End Property

    Public Property FeldErfKasse As String
        Get
            Return (GetStringFeld("erf_kasse"))
        End Get
        Set
            SetStringFeld("erf_kasse", Value)
        End Set
    End Property

    Public Property FeldErfPersNr As String
        Get
            Return (GetStringFeld("erf_pers"))
        End Get
        Set
            SetStringFeld("erf_pers", Value)
        End Set
    End Property

    Public Property FeldErfBenutzer As String
        Get
            Return (GetStringFeld("erfbenutz"))
        End Get
        Set
            SetStringFeld("erfbenutz", Value)
        End Set
    End Property

    ''' <summary>
    ''' The change stamps are plain text, and nothing in this class sets them.
    ''' </summary>
    Public Property FeldAendDat As String
        Get
            Return (GetStringFeld("aenddat"))
        End Get
        Set
            SetStringFeld("aenddat", Value)
        End Set
    End Property

    Public Property FeldAendZeit As String
        Get
            Return (GetStringFeld("aendzeit"))
        End Get
        Set
            SetStringFeld("aendzeit", Value)
        End Set
    End Property

    Public Property FeldAendKasse As String
        Get
            Return (GetStringFeld("aend_kasse"))
        End Get
        Set
            SetStringFeld("aend_kasse", Value)
        End Set
    End Property

    Public Property FeldAendPersNr As String
        Get
            Return (GetStringFeld("aend_pers"))
        End Get
        Set
            SetStringFeld("aend_pers", Value)
        End Set
    End Property

    Public Property FeldAendBenutzer As String
        Get
            Return (GetStringFeld("aendbenutz"))
        End Get
        Set
            SetStringFeld("aendbenutz", Value)
        End Set
    End Property

    Public Property FeldAnrede As String
        Get
            Return GetStringFeld("anrede")
        End Get
        Set(value As String)
            SetStringFeld("anrede", value)
        End Set
    End Property

    Public Property FeldLieferAnrede As String
        Get
            Return GetStringFeld("anredel")
        End Get
        Set(value As String)
            SetStringFeld("anredel", value)
        End Set
    End Property

    ''' <summary>
    ''' Alias of FeldVorname on the same name1 field.
    ''' </summary>
    Public Property FeldName1 As String
        Get
            Return GetStringFeld("name1")
        End Get
        Set(value As String)
            SetStringFeld("name1", value)
        End Set
    End Property

    ''' <summary>
    ''' Alias of FeldNachname on the same name2 field.
    ''' </summary>
    Public Property FeldName2 As String
        Get
            Return GetStringFeld("name2")
        End Get
        Set(value As String)
            SetStringFeld("name2", value)
        End Set
    End Property

    Public Property FeldZusatz As String
        Get
            Return GetStringFeld("zusatz")
        End Get
        Set(value As String)
            SetStringFeld("zusatz", value)
        End Set
    End Property

    Public Property FeldLieferZusatz As String
        Get
            Return GetStringFeld("zusatzl")
        End Get
        Set(value As String)
            SetStringFeld("zusatzl", value)
        End Set
    End Property

    Public Property FeldStrasse As String
        Get
            Return GetStringFeld("strasse")
        End Get
        Set(value As String)
            SetStringFeld("strasse", value)
        End Set
    End Property

    Public Property FeldLieferStrasse As String
        Get
            Return GetStringFeld("strassel")
        End Get
        Set(value As String)
            SetStringFeld("strassel", value)
        End Set
    End Property

    Public Property FeldLand As String
        Get
            Return GetStringFeld("land")
        End Get
        Set(value As String)
            SetStringFeld("land", value)
        End Set
    End Property

    Public Property FeldLieferLand As String
        Get
            Return GetStringFeld("landl")
        End Get
        Set(value As String)
            SetStringFeld("landl", value)
        End Set
    End Property

    Public Property FeldPLZ As String
        Get
            Return GetStringFeld("plz")
        End Get
        Set(value As String)
            SetStringFeld("plz", value)
        End Set
    End Property

    Public Property FeldLieferPLZ As String
        Get
            Return GetStringFeld("plzl")
        End Get
        Set(value As String)
            SetStringFeld("plzl", value)
        End Set
    End Property

    Public Property FeldOrt As String
        Get
            Return GetStringFeld("ort")
        End Get
        Set(value As String)
            SetStringFeld("ort", value)
        End Set
    End Property

    Public Property FeldLieferOrt As String
        Get
            Return GetStringFeld("ortl")
        End Get
        Set(value As String)
            SetStringFeld("ortl", value)
        End Set
    End Property

    Public Property FeldTelefon1 As String
        Get
            Return GetStringFeld("telefon1")
        End Get
        Set(value As String)
            SetStringFeld("telefon1", value)
        End Set
    End Property

    Public Property FeldLieferTelefon1 As String
        Get
            Return GetStringFeld("telefon1l")
        End Get
        Set(value As String)
            SetStringFeld("telefon1l", value)
        End Set
    End Property

    Public Property FeldTelefax As String
        Get
            Return GetStringFeld("telefax")
        End Get
        Set(value As String)
            SetStringFeld("telefax", value)
        End Set
    End Property

    Public Property FeldLieferTelefax As String
        Get
            Return GetStringFeld("telefaxl")
        End Get
        Set(value As String)
            SetStringFeld("telefaxl", value)
        End Set
    End Property

    Public Property FeldMobiltel As String
        Get
            Return GetStringFeld("mobiltel")
        End Get
        Set(value As String)
            SetStringFeld("mobiltel", value)
        End Set
    End Property

    Public Property FeldLieferMobiltel As String
        Get
            Return GetStringFeld("mobiltell")
        End Get
        Set(value As String)
            SetStringFeld("mobiltell", value)
        End Set
    End Property

    ''' <summary>
    ''' The getter trims but the setter stores the value as given, so a read value can be shorter
    ''' than what was written. SucheEMail also upper-cases for its key.
    ''' </summary>
    Public Property FeldEMail As String
        Get
            Return GetStringFeld("email").Trim
        End Get
        Set(value As String)
            SetStringFeld("email", value)
        End Set
    End Property

    ''' <summary>
    ''' The getter trims the emaill field in the same way.
    ''' </summary>
    Public Property FeldLieferEMail As String
        Get
            Return GetStringFeld("emaill").Trim
        End Get
        Set(value As String)
            SetStringFeld("emaill", value)
        End Set
    End Property

    ''' <summary>
    ''' Reads the same field as the default property FeldMerkmal with index 1.
    ''' </summary>
    Public Property FeldMerkmal1 As Integer
        Get
            Return GetIntFeld("merkmal1")
        End Get
        Set(value As Integer)
            SetIntFeld("merkmal1", value)
        End Set
    End Property

    Public Property FeldGebDatum As Date
        Get
            Return GetDateFeld("gebdatum")
        End Get
        Set(value As Date)
            SetDateFeld("gebdatum", value)
        End Set
    End Property

    Public Property FeldKundenkarteDatum As Date
        Get
            Return (GetDateFeld("datumkarte"))
        End Get
        Set
            SetDateFeld("datumkarte", Value)
        End Set
    End Property

    Public Property FeldLetzterScan As Date
        Get
            Return (GetDateFeld("letztscan"))
        End Get
        Set
            SetDateFeld("letztscan", Value)
        End Set
    End Property

    Public Property FeldArt As String
        Get
            Return GetStringFeld("art")
        End Get
        Set(value As String)
            SetStringFeld("art", value)
        End Set
    End Property

    Public Property FeldFamiliennummer As String
        Get
            Return GetStringFeld("famnummer")
        End Get
        Set(value As String)
            SetStringFeld("famnummer", value)
        End Set
    End Property

    Public Property FeldRabattArt As String
        Get
            Return GetStringFeld("rabatt_art")
        End Get
        Set(value As String)
            SetStringFeld("rabatt_art", value)
        End Set
    End Property

    Public Property FeldKundenkarte As String
        Get
            Return (GetStringFeld("kundenkart"))
        End Get
        Set
            SetStringFeld("kundenkart", Value)
        End Set
    End Property

    Public Property FeldUStID As String
        Get
            Return (GetStringFeld("ustid"))
        End Get
        Set
            SetStringFeld("ustid", Value)
        End Set
    End Property

    Public Property FeldReferenzNummer As String
        Get
            Return GetStringFeld("refnummer")
        End Get
        Set(value As String)
            SetStringFeld("refnummer", value)
        End Set
    End Property

    Public Property FeldTitel As String
        Get
            Return GetStringFeld("titel")
        End Get
        Set(value As String)
            SetStringFeld("titel", value)
        End Set
    End Property

    Public Property FeldLieferTitel As String
        Get
            Return GetStringFeld("titell")
        End Get
        Set(value As String)
            SetStringFeld("titell", value)
        End Set
    End Property

    Public Property FeldGroesse As String
        Get
            Return (GetStringFeld("groesse"))
        End Get
        Set
            SetStringFeld("groesse", Value)
        End Set
    End Property

    Public Property FeldKontoinhaber As String
        Get
            Return (GetStringFeld("kontoinh"))
        End Get
        Set
            SetStringFeld("kontoinh", Value)
        End Set
    End Property

    Public Property FeldKreditinstitut As String
        Get
            Return (GetStringFeld("kred_inst"))
        End Get
        Set
            SetStringFeld("kred_inst", Value)
        End Set
    End Property

    ''' <summary>
    ''' The field name is "merkmal" followed by the index, so kunden(3) reaches merkmal3 and
    ''' kunden(1) reaches the same field as FeldMerkmal1. The index is passed on to GetIntFeld
    ''' without a range check.
    ''' </summary>
    Default Public Property FeldMerkmal(iIndex As Short) As Integer
        Get
            Return (GetIntFeld("merkmal" & iIndex))
        End Get
        Set
            SetIntFeld("merkmal" & iIndex, Value)
        End Set
    End Property

    ''' <summary>
    ''' An integer field, unlike the string bank codes in CTaldeVik_Konten and CTaldeVik_ECKarten.
    ''' </summary>
    Public Property FeldBLZ As Integer
        Get
            Return (GetIntFeld("blz"))
        End Get
        Set
            SetIntFeld("blz", Value)
        End Set
    End Property

    ''' <summary>
    ''' An integer field, whereas CTaldeVik_Lastschriften keeps its account as text and reads it
    ''' through Val.
    ''' </summary>
    Public Property FeldKontoNr As Integer
        Get
            Return (GetIntFeld("konto"))
        End Get
        Set
            SetIntFeld("konto", Value)
        End Set
    End Property

    ''' <summary>
    ''' A double field named rabatt, kept apart from the rabatt_art text.
    ''' </summary>
    Public Property FeldNachlass As Double
        Get
            Return (GetDoubleFeld("rabatt"))
        End Get
        Set
            SetDoubleFeld("rabatt", Value)
        End Set
    End Property

    Public Property FeldGesperrt As Boolean
        Get
            ' Only an exact "J" reads as True, so a blank field or any other letter counts as not
            ' blocked.
            If GetStringFeld("gesperrt") = "J" Then
                Return (True)
            Else
                Return (False)
            End If
        End Get
        Set
            ' The setter writes either "J" or "N", never blank.
            If Value = True Then
                SetStringFeld("gesperrt", "J")
            Else
                SetStringFeld("gesperrt", "N")
            End If
        End Set
    End Property

    Public Property FeldGeschlecht As String
        Get
            Return (GetStringFeld("geschlecht"))
        End Get
        Set
            SetStringFeld("geschlecht", Value)
        End Set
    End Property

    ''' <summary>
    ''' Uses the memo accessors rather than the string ones.
    ''' </summary>
    Public Property FeldFreitext As String
        Get
            Return (GetMemoFeld("freitext"))
        End Get
        Set
            SetMemoFeld("freitext", Value)
        End Set
    End Property

    ''' <summary>
    ''' Holds raw flag text, which Einwilligung2StatusEinwilligung turns into a StatusEinwillung.
    ''' </summary>
    Public Property FeldEinwilligungDatenverarbeitung As String
        Get
            Return (GetStringFeld("ZUELDATVER"))
        End Get
        Set(value As String)
            SetStringFeld("ZUELDATVER", value)
        End Set
    End Property

    ''' <summary>
    ''' Holds raw flag text, which Vergessen2StatusVergessen turns into a StatusVergessen.
    ''' </summary>
    Public Property FeldVergessen As String
        Get
            Return (GetStringFeld("VERGESSEN"))
        End Get
        Set(value As String)
            SetStringFeld("VERGESSEN", value)
        End Set
    End Property

    ''' <summary>
    ''' The dup_ fields are separate from name1, name2, strasse and ort, and no code in this class
    ''' sets them.
    ''' </summary>
    Public Property FeldDupName1 As String
        Get
            Return GetStringFeld("dup_name1")
        End Get
        Set(value As String)
            SetStringFeld("dup_name1", value)
        End Set
    End Property

    Public Property FeldDupName2 As String
        Get
            Return GetStringFeld("dup_name2")
        End Get
        Set(value As String)
            SetStringFeld("dup_name2", value)
        End Set
    End Property

    ''' <summary>
    ''' The field name is dup_strass, shorter than strasse.
    ''' </summary>
    Public Property FeldDupStrasse As String
        Get
            Return GetStringFeld("dup_strass")
        End Get
        Set(value As String)
            SetStringFeld("dup_strass", value)
        End Set
    End Property

    Public Property FeldDupOrt As String
        Get
            Return GetStringFeld("dup_ort")
        End Get
        Set(value As String)
            SetStringFeld("dup_ort", value)
        End Set
    End Property

End Class
End Namespace
