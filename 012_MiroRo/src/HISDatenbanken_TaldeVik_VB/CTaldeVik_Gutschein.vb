' Wraps voucher records of "gutschn" on top of CTaldeVik_Datenbank. Each Feld property reads or
' writes one named field of the current record through the base class's typed Get and Set helpers.
' The two search methods switch the index and seek a key, after which the properties show the
' found record. Einloesen and Aufladen add amounts to that record and then call SchreibeAZ.
' Eingeloest, Restbetrag and the validity checks derive status from the same fields, and blank
' option flags are read with defaults that depend on the voucher art.
Imports TaldeVik


Namespace HISDatenbanken_TaldeVik_VB

Public Class CTaldeVik_Gutschein
    Inherits CTaldeVik_Datenbank

    Public Sub New()

        MyBase.New("gutschn", "gutschn")

    End Sub

    ''' <summary>
    ''' Holds a GutscheinArt number as a plain Integer; the option-flag getters compare it against
    ''' that enum.
    ''' </summary>
    Public Property FeldArt() As Integer
        Get
            Return CInt(GetIntFeld("art"))
        End Get
        Set(iValue As Integer)
            SetIntFeld("art", iValue)
        End Set
    End Property

    Public Property FeldAusstellungsDatum() As Date
        Get
            Return GetDateFeld("datum")
        End Get
        Set(dtValue As Date)
            SetDateFeld("datum", dtValue)
        End Set
    End Property

    Public Property FeldAusgestelltBetrag() As Double
        Get
            Return GetDoubleFeld("betrag")
        End Get
        Set(dValue As Double)
            SetDoubleFeld("betrag", dValue)
        End Set
    End Property


    Public Property FeldAusgestelltFiliale() As String
        Get
            Return GetStringFeld("filiale")
        End Get
        Set(strValue As String)
            SetStringFeld("filiale", strValue)
        End Set
    End Property

    Public Property FeldEingeloestDatum() As Date
        Get
            Return GetDateFeld("eingam")
        End Get
        Set(dtValue As Date)
            SetDateFeld("eingam", dtValue)
        End Set
    End Property

    Public Property FeldEingeloestBetrag() As Double
        Get
            Return GetDoubleFeld("eingbetrag")
        End Get
        Set(dValue As Double)
            SetDoubleFeld("eingbetrag", dValue)
        End Set
    End Property


    Public Property FeldEingeloestFiliale() As String
        Get
            Return GetStringFeld("eingfil")
        End Get
        Set(strValue As String)
            SetStringFeld("eingfil", strValue)
        End Set
    End Property

    Public Property FeldFremdwaehrung() As String
        Get
            Return GetStringFeld("fremdwaehr")
        End Get
        Set(strValue As String)
            SetStringFeld("fremdwaehr", strValue)
        End Set
    End Property

    Public Property FeldKasse() As String
        Get
            Return GetStringFeld("kasse")
        End Get
        Set(strValue As String)
            SetStringFeld("kasse", strValue)
        End Set
    End Property

    Public Property FeldKunde() As String
        Get
            Return GetStringFeld("kunde")
        End Get
        Set(strValue As String)
            SetStringFeld("kunde", strValue)
        End Set
    End Property

    Public Property FeldNummer() As String
        Get
            Return GetStringFeld("nummer")
        End Get
        Set(strValue As String)
            SetStringFeld("nummer", strValue)
        End Set
    End Property

    Public Property FeldPersonalNummer() As String
        Get
            Return GetStringFeld("persnr")
        End Get
        Set(strValue As String)
            SetStringFeld("persnr", strValue)
        End Set
    End Property

    Public Property FeldSperrtext() As String
        Get
            Return GetStringFeld("sperr_txt")
        End Get
        Set(strValue As String)
            SetStringFeld("sperr_txt", strValue)
        End Set
    End Property


    Public Function SucheGutschein(ByVal strKasseNr As String, ByVal strGutscheinNr As String) As Boolean

        ' The index is chosen before the seek because the key layout below fits the "gutschnr"
        ' index only.
        SetzeIndex("gutschnr")

        ' The key is the register number followed by the voucher number passed through HISValLong
        ' and StrZero. The width for StrZero is the length of the current record's nummer value.
        ' The method is True only when the seek returns __r4success.
        Return HISSeek(strKasseNr & StrZero(HISValLong(strGutscheinNr), FeldNummer.Length)) = DBCode.__r4success


    End Function


    Public Function SucheNummerExtern(ByVal strNummerExtern As String) As Boolean

        SetzeIndex("gutsnrex")

        ' The key is the external number passed through padr, with the length of the current
        ' nummer_ext value, sought on the "gutsnrex" index.
        Return HISSeek(padr(strNummerExtern, FeldNummerExtern.Length)) = DBCode.__r4success

    End Function

    ''' <summary>
    ''' Records date, branch and the staff number, formatted by StrZero to six characters, on the
    ''' current record, then calls SchreibeAZ after every field is set.
    ''' </summary>
    Public Sub Einloesen(ByVal dtEingeloestDatum As Date, ByVal strEingeloestFiliale As String, ByVal iVerkauferNr As Integer, ByVal dBetrag As Double)

        FeldEingeloestDatum = dtEingeloestDatum
        FeldEingeloestFiliale = strEingeloestFiliale
        FeldPersonalNummer = StrZero(iVerkauferNr, 6)

        ' The redeemed amount accumulates: two calls with 20 and 15 on a fresh voucher leave
        ' eingbetrag at 35.
        FeldEingeloestBetrag += dBetrag

        SchreibeAZ()

    End Sub

    ''' <summary>
    ''' Sets the top-up date and adds to the cumulative top-up amount, which Eingeloest and
    ''' Restbetrag include in the voucher's total value.
    ''' </summary>
    Public Sub Aufladen(ByVal dtAufladungDatum As Date, ByVal dBetrag As Double)

        FeldAufladungDatum = dtAufladungDatum

        FeldAufladungBetrag += dBetrag

        SchreibeAZ()

    End Sub

    ''' <summary>
    ''' For example, with 50 issued, 20 topped up and 30 redeemed, the amount is below 70, so the
    ''' result depends on the partial-redemption flag. It is False when the flag is "1" and True
    ''' when it is "0".
    ''' </summary>
    Public Function Eingeloest() As Boolean

        Eingeloest = False

        Select Case FeldEingeloestBetrag

            ' With nothing redeemed, the voucher still counts as redeemed if a redeeming branch is
            ' recorded.
            Case 0

                Eingeloest = (FeldEingeloestFiliale.Trim <> String.Empty)

            ' The issued amount plus top-ups is the threshold here.
            Case Is >= FeldAusgestelltBetrag + FeldAufladungBetrag

                Eingeloest = True

            Case Else

                ' A blank flag reads as "0" except for TGutschein and HDGutschein, so a partly
                ' used Geschenkgutschein with a blank flag counts as fully redeemed.
                If FeldTeileinloesungErlaubt = "0" Then

                    Eingeloest = True

                End If

        End Select

    End Function

    ''' <summary>
    ''' With 50 issued, 20 topped up and 30 redeemed, the result is 40; with 60 redeemed it is
    ''' max(0, -10), so 0.
    ''' </summary>
    Public Function Restbetrag() As Double

        If FeldEingeloestBetrag > 0 Then

            Restbetrag = max(0, FeldAusgestelltBetrag + FeldAufladungBetrag - FeldEingeloestBetrag)

        Else

            ' Year 1 is the year of Date's default value, so this branch treats a set redemption
            ' date with no redeemed amount as used up.
            If FeldEingeloestDatum.Year > 1 Then

                Restbetrag = 0

            Else

                Restbetrag = max(0, FeldAusgestelltBetrag + FeldAufladungBetrag)

            End If

        End If

    End Function

    Public Function Gesperrt() As Boolean

        ' Only the integer 1 in "sperre" blocks the voucher; any other value reads as not blocked.
        If GetIntFeld("sperre") = 1 Then

            Gesperrt = True

        Else

            Gesperrt = False

        End If


    End Function


    ''' <summary>
    ''' Compares dates without time, so the voucher is valid on its guelt_ab day itself; a date left
    ''' at year 1 means there is no start restriction.
    ''' </summary>
    Public Function NochNichtGueltig() As Boolean

        If FeldGueltigAbDatum.Year > 1 Then

            Return Date.Now.Date < FeldGueltigAbDatum.Date

        End If

        Return False

    End Function

    ''' <summary>
    ''' The guelt_bis day itself still counts as valid; a date left at year 1 means there is no
    ''' expiry.
    ''' </summary>
    Public Function NichtMehrGueltig() As Boolean

        If FeldGueltigBisDatum.Year > 1 Then

            Return Date.Now.Date > FeldGueltigBisDatum.Date

        End If

        Return False

    End Function

    ''' <summary>
    ''' The numbers match the values stored in FeldArt; TGutschein (3) and HDGutschein (6) drive the
    ''' flag defaults below.
    ''' </summary>
    Public Enum GutscheinArt
        KeinOderAlterGutschein = 0
        Geschenkgutschein = 1
        Warengutschrift = 2
        TGutschein = 3
        Werbegutschein = 4
        Rabattgutschein = 5
        HDGutschein = 6
    End Enum

    Public Property FeldGeckocode() As String
        Get
            Return GetStringFeld("geckocode")
        End Get
        Set(strValue As String)
            SetStringFeld("geckocode", strValue)
        End Set
    End Property

    Public Property FeldBarauszahlungErlaubt() As String
        Get
            ' A blank field reads as "0" for TGutschein and HDGutschein and "1" for every other
            ' art; only a non-blank stored value overrides this.
            FeldBarauszahlungErlaubt = GetStringFeld("baraus")
            If FeldBarauszahlungErlaubt.Trim = String.Empty Then
                ' if empty
                If FeldArt = GutscheinArt.TGutschein OrElse FeldArt = GutscheinArt.HDGutschein Then
                    FeldBarauszahlungErlaubt = "0"
                Else
                    FeldBarauszahlungErlaubt = "1"
                End If
            End If
        End Get
        Set(strValue As String)
            SetStringFeld("baraus", strValue)
        End Set
    End Property

    Public Property FeldTeileinloesungErlaubt() As String
        Get
            ' The defaults are the reverse of FeldBarauszahlungErlaubt: blank reads as "1" for
            ' TGutschein and HDGutschein and "0" otherwise, which decides Eingeloest's partial
            ' case.
            FeldTeileinloesungErlaubt = GetStringFeld("teileinloe")
            If FeldTeileinloesungErlaubt.Trim = String.Empty Then
                ' if empty
                If FeldArt = GutscheinArt.TGutschein OrElse FeldArt = GutscheinArt.HDGutschein Then
                    FeldTeileinloesungErlaubt = "1"
                Else
                    FeldTeileinloesungErlaubt = "0"
                End If
            End If
        End Get
        Set(strValue As String)
            SetStringFeld("teileinloe", strValue)
        End Set
    End Property


    Public Property FeldAufladungErlaubt() As String
        Get
            ' A blank field reads as "0" whatever the art.
            FeldAufladungErlaubt = GetStringFeld("aufladbar")
            If FeldAufladungErlaubt.Trim = String.Empty Then
                ' if empty
                FeldAufladungErlaubt = "0"
            End If
        End Get
        Set(strValue As String)
            SetStringFeld("aufladbar", strValue)
        End Set
    End Property

    Public Property FeldAufladungDatum() As Date
        Get
            Return GetDateFeld("auflad_dat")
        End Get
        Set(dtValue As Date)
            SetDateFeld("auflad_dat", dtValue)
        End Set
    End Property

    ''' <summary>
    ''' Aufladen adds to this total, and Eingeloest and Restbetrag add it to the issued amount.
    ''' </summary>
    Public Property FeldAufladungBetrag() As Double
        Get
            Return GetDoubleFeld("auflbetrag")
        End Get
        Set(dValue As Double)
            SetDoubleFeld("auflbetrag", dValue)
        End Set
    End Property

    Public Property FeldGueltigAbDatum() As Date
        Get
            Return GetDateFeld("guelt_ab")
        End Get
        Set(dtValue As Date)
            SetDateFeld("guelt_ab", dtValue)
        End Set
    End Property

    Public Property FeldGueltigBisDatum() As Date
        Get
            Return GetDateFeld("guelt_bis")
        End Get
        Set(dtValue As Date)
            SetDateFeld("guelt_bis", dtValue)
        End Set
    End Property

    Public Property FeldMandant() As String
        Get
            Return GetStringFeld("mandant")
        End Get
        Set(strValue As String)
            SetStringFeld("mandant", strValue)
        End Set
    End Property

    Public Property FeldMwStCode() As Short
        Get
            Return GetIntFeld("mwstcode")
        End Get
        Set(iValue As Short)
            SetIntFeld("mwstcode", iValue)
        End Set
    End Property

    Public Property FeldMwSt() As Double
        Get
            Return GetDoubleFeld("mwst")
        End Get
        Set(dValue As Double)
            SetDoubleFeld("mwst", dValue)
        End Set
    End Property

    Public Property FeldNummerExtern() As String
        Get
            Return GetStringFeld("nummer_ext")
        End Get
        Set(strValue As String)
            SetStringFeld("nummer_ext", strValue)
        End Set
    End Property

End Class


End Namespace
