' Records voucher movements as rows of the gutschnh table and finds them again. The lookup key is
' the voucher number, formatted by StrZero to the nummer width, followed by the register value.
' NeuerEintrag appends a row, normalizes the time and the optional numbers, and then calls
' SchreibeAZ. SucheEintrag seeks the first row for a voucher and register, then walks forward with
' Skip until a row's movement type, movement register and receipt number all match. The Feld
' properties read and write the current row.
Namespace HISDatenbanken_TaldeVik_VB
Public Class CTaldeVik_GutscheinHistorie
    Inherits CTaldeVik_Datenbank

    Public Sub New()
        MyBase.New("gutschnh", "gutschnh")
    End Sub

    Public Function SucheGutschein(strKasseNr As String, strGutscheinNr As String) As Boolean

        setzeIndex("gutschnh")
        ' The parameters come as register then number, but the key puts the number first. The
        ' number goes through HisValLong and StrZero, so the caller's spelling of it is not used
        ' as given.
        Return (HISSeek(globale_Funktionen.StrZero(HisValLong(strGutscheinNr), FeldNummer.Length) + strKasseNr) = TaldeVik.DBCode.__r4success)

    End Function

    Public Sub NeuerEintrag(strNummer As String, strKasse As String, strNummerExtern As String,
        strBewegungArt As String, dBewegungBetrag As Double, strBewegungKasse As String,
        dtBewegungDatum As Date, strBewegungZeit As String, strBewegungFiliale As String, iBewegungBelegNr As Integer,
        iBewegungPersonalNr As Integer)
        ' AppendBlank comes first so that every following Feld setter writes into the new row;
        ' SchreibeAZ is called only after all fields are set.
        AppendBlank()
        FeldNummer = strNummer
        FeldKasse = strKasse
        FeldNummerExtern = strNummerExtern
        FeldBewegungArt = strBewegungArt
        FeldBewegungBetrag = dBewegungBetrag
        FeldBewegungKasse = strBewegungKasse
        FeldBewegungDatum = dtBewegungDatum
        ' An empty time, or one already at the field width, is stored unchanged. Any other form
        ' loses its colons and is filled with "0" on the right, so "12:30" at a width of 6 becomes
        ' "1230" and then "123000". A value still longer than the width after removing colons is
        ' not shortened by PadRight.
        If (strBewegungZeit.Length = 0) OrElse (strBewegungZeit.Length = FeldBewegungZeit.Length) Then
            FeldBewegungZeit = strBewegungZeit
        Else
            FeldBewegungZeit = strBewegungZeit.Replace(":", "").PadRight(FeldBewegungZeit.Length, "0"c)
        End If
        FeldBewegungFiliale = strBewegungFiliale
        ' Receipt and staff numbers of zero or less leave those fields as AppendBlank created
        ' them. SucheEintrag relies on this when it compares a non-positive receipt number against
        ' an empty string after Trim.
        If (iBewegungBelegNr > 0) Then
            FeldBewegungBelegNr = StrZero(iBewegungBelegNr, FeldBewegungBelegNr.Length)
        End If
        If (iBewegungPersonalNr > 0) Then
            FeldBewegungPersonalNr = StrZero(iBewegungPersonalNr, FeldBewegungPersonalNr.Length)
        End If
        SchreibeAZ()
    End Sub

    Public Function SucheEintrag(strNummer As String, strKasse As String, strBewegungArt As String, strBewegungKasse As String, iBewegungBelegNr As Integer) As Boolean
        SucheEintrag = False
        If SucheGutschein(strKasse, strNummer) Then
            ' Takes the stored form of the number found by the seek, so the loop compares padded
            ' field content rather than the caller's text. The register is still compared with
            ' strKasse as the caller passed it.
            strNummer = FeldNummer
            ' The loop stops at the first row of another voucher or register, or at end of file.
            ' On False the cursor stays where the loop stopped; on True it stays on the matching
            ' row.
            While (FeldNummer = strNummer) AndAlso (FeldKasse = strKasse) AndAlso (Not EOF())
                ' The receipt number is compared in the same form that NeuerEintrag writes:
                ' zero-padded when greater than zero, otherwise blank.
                If (FeldBewegungArt = strBewegungArt) AndAlso (FeldBewegungKasse = strBewegungKasse) AndAlso (FeldBewegungBelegNr.Trim() = If(iBewegungBelegNr > 0, StrZero(iBewegungBelegNr, FeldBewegungBelegNr.Length), "")) Then
                    SucheEintrag = True
                    Exit While
                End If
                Skip(1)
            End While
        End If
    End Function

    Public Property FeldNummer As String
        Get
            Return (GetStringFeld("nummer"))
        End Get
        Set
            SetStringFeld("nummer", Value)
        End Set
    End Property


    Public Property FeldKasse As String
        Get
            Return (GetStringFeld("kasse"))
        End Get
        Set
            SetStringFeld("kasse", Value)
        End Set
    End Property

    Public Property FeldBewegungArt As String
        Get
            Return (GetStringFeld("bew_art"))
        End Get
        Set
            SetStringFeld("bew_art", Value)
        End Set
    End Property

    Public Property FeldBewegungBetrag As Double
        Get
            Return (GetDoubleFeld("betrag"))
        End Get
        Set
            SetDoubleFeld("betrag", Value)
        End Set
    End Property

    Public Property FeldBewegungKasse As String
        Get
            Return (GetStringFeld("bew_kasse"))
        End Get
        Set
            SetStringFeld("bew_kasse", Value)
        End Set
    End Property

    Public Property FeldBewegungDatum As Date
        Get
            Return (GetDateFeld("datum"))
        End Get
        Set
            SetDateFeld("datum", Value)
        End Set
    End Property

    Public Property FeldBewegungZeit As String
        Get
            Return (GetStringFeld("zeit"))
        End Get
        Set
            SetStringFeld("zeit", Value)
        End Set
    End Property

    Public Property FeldBewegungFiliale As String
        Get
            Return (GetStringFeld("filiale"))
        End Get
        Set
            SetStringFeld("filiale", Value)
        End Set
    End Property

    Public Property FeldBewegungBelegNr As String
        Get
            Return (GetStringFeld("belegnr"))
        End Get
        Set
            SetStringFeld("belegnr", Value)
        End Set
    End Property

    Public Property FeldBewegungPersonalNr As String
        Get
            Return (GetStringFeld("persnr"))
        End Get
        Set
            SetStringFeld("persnr", Value)
        End Set
    End Property

    ''' <summary>
    ''' HISValInt turns the stored staff number text, which NeuerEintrag writes through StrZero,
    ''' back into an integer.
    ''' </summary>
    Public ReadOnly Property FeldBewegungPersonalNrInt As Integer
        Get
            Return (HISValInt(GetStringFeld("persnr")))
        End Get
    End Property

    ''' <summary>
    ''' NeuerEintrag sets neither this field nor the three change fields below it.
    ''' </summary>
    Public Property FeldErfBenutzer As String
        Get
            Return (GetStringFeld("ERFBENUTZ"))
        End Get
        Set(value As String)
            SetStringFeld("ERFBENUTZ", value)
        End Set
    End Property

    Public Property FeldAenderungArt As String
        Get
            Return (GetStringFeld("AEND_ART"))
        End Get
        Set(value As String)
            SetStringFeld("AEND_ART", value)
        End Set
    End Property

    Public Property FeldAenderungWertAlt As String
        Get
            Return (GetStringFeld("WERT_ALT"))
        End Get
        Set(value As String)
            SetStringFeld("WERT_ALT", value)
        End Set
    End Property

    Public Property FeldAenderungWertNeu As String
        Get
            Return (GetStringFeld("WERT_NEU"))
        End Get
        Set(value As String)
            SetStringFeld("WERT_NEU", value)
        End Set
    End Property

    ''' <summary>
    ''' Set by NeuerEintrag from strNummerExtern, but not part of any search key here.
    ''' </summary>
    Public Property FeldNummerExtern As String
        Get
            Return (GetStringFeld("nummer_ext"))
        End Get
        Set
            SetStringFeld("nummer_ext", Value)
        End Set
    End Property


End Class
End Namespace
