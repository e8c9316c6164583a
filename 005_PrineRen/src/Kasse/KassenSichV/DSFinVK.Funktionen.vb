' Holds the shared helpers for the DSFinV-K export of a cash register. The first part is a set of
' enumerations for the coded export fields, each with a function that turns a value into its
' export text. It also has tax-rate and tax-description lookups, a rule set that picks a tax key
' from the register's own tax code, the line's rate and two dates, and builders for bon IDs, ISO
' 8601 time stamps and article texts. The second part works on the per-register DBF tables through
' the CodeBase handle pair cb/cbinit. initCodeBase sets that handle up and deinitCodeBase releases
' it, and ReindexKassenDB_DSFinVK passes cb to CodeBase, so it relies on initCodeBase having run.
' Each lookup function opens the tables it needs, reads them and closes them again before
' returning, so the only state kept between calls is the country-code cache and that handle pair.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Math

Imports PrineRen.globale_Funktionen


Namespace Kasse.KassenSichV
Public Module DSFinVK
    ''' <summary>
    ''' Cache of country lookups keyed by the upper-cased input. A value of "" records that the
    ''' lookup found nothing, so each distinct input reaches the CHISLaender table at most once per
    ''' process. Nothing in this module removes entries, so later changes to that table are not seen
    ''' for keys already cached.
    ''' </summary>
    Private m_slistLaender_ISO3166_ALPHA3 As SortedList(Of String, String) = New SortedList(Of String, String)
    ''' <summary>
    ''' Spellings that getLand_ISO3166_ALPHA3 maps to "DEU" when the table lookup gives no code and
    ''' bFallbackListeDEU is set. They are compared against the upper-cased input, so every entry
    ''' here is upper case.
    ''' </summary>
    Private m_listLaenderDEU As List(Of String) = New List(Of String)(New String() {"D", "DE", "DEU", "BRD"})


    ''' <summary>
    ''' Tax keys: 1 to 7 are the current keys, while 11/12 and 21/22 are historic variants of the
    ''' general and reduced rate for the two cut-offs named in their members. getUmsatzsteuerProzent
    ''' and getUmsatzsteuerBeschreibung give each value its rate and text, and getUStSchluessel
    ''' chooses among them. UNBEKANNT (0) is what getUStSchluessel returns when no rule matches.
    ''' </summary>
    Enum EDSFinVK_UStSchluessel
        UStSchluessel_UNBEKANNT = 0

        ' G&V-Typen 01 ... 07
        UStSchluessel_Allgemein = 1
        UStSchluessel_Ermaessigt = 2
        UStSchluessel_Durchschnitt1 = 3
        UStSchluessel_Durchschnitt2 = 4
        UStSchluessel_NichtSteuerbar = 5
        UStSchluessel_Umsatzsteuerfrei = 6
        UStSchluessel_UmsatzsteuerNichtErmittelbar = 7

        ' G&V-Typen 11 ... 12
        UStSchluessel_Allgemein_HistorischBis20200630 = 11
        UStSchluessel_Ermaessigt_HistorischBis20200630 = 12

        ' G&V-Typen 21 ... 22
        UStSchluessel_Allgemein_HistorischBis20201231 = 21
        UStSchluessel_Ermaessigt_HistorischBis20201231 = 22
    End Enum

    ''' <summary>
    ''' Bon header transaction types. DSFinVK_Bonkopf_Vorgangstyp2Text turns each into the member
    ''' name without its prefix, e.g. Vorgangstyp_AVBelegstorno (4) gives "AVBelegstorno".
    ''' </summary>
    Public Enum EDSFinVK_Bonkopf_Vorgangstyp As Byte
        Vorgangstyp_Beleg = 0
        Vorgangstyp_AVTransfer = 1
        Vorgangstyp_AVBestellung = 2
        Vorgangstyp_AVTraining = 3
        Vorgangstyp_AVBelegstorno = 4
        Vorgangstyp_AVBelegabbruch = 5
        Vorgangstyp_AVSachbezug = 6
        Vorgangstyp_AVSonstige = 7
        Vorgangstyp_AVRechnung = 8
    End Enum

    ''' <summary>
    ''' Payment types. Besides DSFinVK_Bonkopf_Zahlungsart2Text, their text is also built into the
    ''' article text of a target/actual difference line by
    ''' makeDSFinVK_Bonpos_ARTIKELTEXT_DifferenzSollIst.
    ''' </summary>
    Public Enum EDSFinVK_Bonkopf_Zahlungsart As Byte
        Zahlungsart_Keine = 0
        Zahlungsart_Bar = 1
        Zahlungsart_Unbar = 2
        Zahlungsart_ECKarte = 3
        Zahlungsart_Kreditkarte = 4
        Zahlungsart_ElZahlungsdienstleister = 5
        Zahlungsart_Guthabenkarte = 6
    End Enum

    ''' <summary>
    ''' Discount types per bon line. Values 3 to 6 and 43 to 46 keep the numbers of the matching
    ''' G&amp;V types, as the comments below say. 900 and 901 are extra values, set apart from those
    ''' ranges, for whole-bon discounts given as a percentage and as an amount.
    ''' </summary>
    Public Enum EDSFinVK_Bonpos_NachlassTyp As Short
        UNBEKANNT = 0

        ' - 3 - 6 aus G&V-Typen übernommen
        Gutschein_TGutschein = 3
        Gutschein_WerbeGutschein = 4
        Gutschein_RabattGutschein = 5
        Gutschein_HDGutschein = 6

        ' - 43 - 46 aus G&V-Typen übernommen
        Gutschein_EGS04_TGutschein = 43
        Gutschein_EGS04_WerbeGutschein = 44
        Gutschein_EGS04_RabattGutschein = 45
        Gutschein_EGS04_HDGutschein = 46

        ' - 900 ff. an die G&V-Typen angelehnte spezielle Werte
        Nachlass_BelegProzent = 900
        Nachlass_BelegBetrag = 901
    End Enum

    ''' <summary>
    ''' Voucher issue types, numbered like the G&amp;V types. Unlike the redemption enum below, it
    ''' has no advertising or discount voucher members (4, 5, 44, 45), and the EGS05 to EGS07 groups
    ''' carry only the gift voucher value.
    ''' </summary>
    Public Enum EDSFinVK_Bonpos_GutscheinAusstellungTyp As Short
        UNBEKANNT = 0

        ' - 1 - 7 aus G&V-Typen übernommen
        GeschenkGutschein = 1
        WarenGutschrift = 2
        TGutschein = 3
        HDGutschein = 6

        ' - 41 - 47 aus G&V-Typen übernommen
        EGS04_GeschenkGutschein = 41
        EGS04_WarenGutschrift = 42
        EGS04_TGutschein = 43
        EGS04_HDGutschein = 46

        ' - 51 - 57 aus G&V-Typen übernommen
        EGS05_GeschenkGutschein = 51

        ' - 61 - 67 aus G&V-Typen übernommen
        EGS06_GeschenkGutschein = 61

        ' - 71 - 77 aus G&V-Typen übernommen
        EGS07_GeschenkGutschein = 71
    End Enum

    ''' <summary>
    ''' Voucher redemption types, with the same numbering as the issue enum above. The advertising
    ''' (4, 44) and discount (5, 45) vouchers appear only on this redemption side.
    ''' </summary>
    Public Enum EDSFinVK_Bonpos_GutscheinEinloesungTyp As Short
        UNBEKANNT = 0

        ' - 1 - 7 aus G&V-Typen übernommen
        GeschenkGutschein = 1
        WarenGutschrift = 2
        TGutschein = 3
        WerbeGutschein = 4
        RabattGutschein = 5
        HDGutschein = 6

        ' - 41 - 47 aus G&V-Typen übernommen
        EGS04_GeschenkGutschein = 41
        EGS04_WarenGutschrift = 42
        EGS04_TGutschein = 43
        EGS04_WerbeGutschein = 44
        EGS04_RabattGutschein = 45
        EGS04_HDGutschein = 46

        ' - 51 - 57 aus G&V-Typen übernommen
        EGS05_GeschenkGutschein = 51

        ' - 61 - 67 aus G&V-Typen übernommen
        EGS06_GeschenkGutschein = 61

        ' - 71 - 77 aus G&V-Typen übernommen
        EGS07_GeschenkGutschein = 71
    End Enum

    ''' <summary>
    ''' Business-transaction types of a bon line, numbered 0 to 24 without gaps.
    ''' DSFinVK_Bonpos_GeschaeftsvorfallTyp2Text maps each to its name without the prefix.
    ''' </summary>
    Public Enum EDSFinVK_Bonpos_GeschaeftsvorfallTyp As Byte
        GeschaeftsvorfallTyp_Umsatz = 0
        GeschaeftsvorfallTyp_Pfand = 1
        GeschaeftsvorfallTyp_PfandRueckzahlung = 2
        GeschaeftsvorfallTyp_Rabatt = 3
        GeschaeftsvorfallTyp_Aufschlag = 4
        GeschaeftsvorfallTyp_ZuschussEcht = 5
        GeschaeftsvorfallTyp_ZuschussUnecht = 6
        GeschaeftsvorfallTyp_TrinkgeldAG = 7
        GeschaeftsvorfallTyp_TrinkgeldAN = 8
        GeschaeftsvorfallTyp_EinzweckgutscheinKauf = 9
        GeschaeftsvorfallTyp_EinzweckgutscheinEinloesung = 10
        GeschaeftsvorfallTyp_MehrzweckgutscheinKauf = 11
        GeschaeftsvorfallTyp_MehrzweckgutscheinEinloesung = 12
        GeschaeftsvorfallTyp_Forderungsentstehung = 13
        GeschaeftsvorfallTyp_Forderungsaufloesung = 14
        GeschaeftsvorfallTyp_Anzahlungseinstellung = 15
        GeschaeftsvorfallTyp_Anzahlungsaufloesung = 16
        GeschaeftsvorfallTyp_Anfangsbestand = 17
        GeschaeftsvorfallTyp_Privatentnahme = 18
        GeschaeftsvorfallTyp_Privateinlage = 19
        GeschaeftsvorfallTyp_Geldtransit = 20
        GeschaeftsvorfallTyp_Lohnzahlung = 21
        GeschaeftsvorfallTyp_Einzahlung = 22
        GeschaeftsvorfallTyp_Auszahlung = 23
        GeschaeftsvorfallTyp_DifferenzSollIst = 24
    End Enum

    ''' <summary>
    ''' Price determination types. Unlike the other enums here, their export texts are the English
    ''' tokens returned by DSFinVK_Bonpos_PreisfindungTyp2Text.
    ''' </summary>
    Public Enum EDSFinVK_Bonpos_PreisfindungTyp As Byte
        PreisfindungTyp_Basispreis = 0
        PreisfindungTyp_Rabatt = 1
        PreisfindungTyp_Zuschlag = 2
    End Enum

    ''' <summary>
    ''' Cash transit kinds. AenderungWechselgeld is exported as "Wechselgeld-Aenderung", not as its
    ''' member name.
    ''' </summary>
    Public Enum EDSFinVK_Bonpos_GeldtransitTyp As Byte
        Bargeldabschoepfung = 0
        Bankeinzahlung = 1
        AenderungWechselgeld = 2
    End Enum

    ''' <summary>
    ''' Reference kinds of a bon. KEINE yields an empty text in DSFinVK_Bon_ReferenzTyp2Text.
    ''' </summary>
    Public Enum EDSFinVK_Bon_ReferenzTyp As Byte
        KEINE = 0
        Transaktion = 1
        ExterneRechnung = 2
        ExternerLieferschein = 3
        ExterneSonstige = 4
    End Enum

    ''' <summary>
    ''' Signature status of a receipt. DSFinVK_Beleg_Signaturstatus2Text takes a plain Byte and has
    ''' a Case Else, so stored values outside 0 to 5 still produce a text.
    ''' </summary>
    Public Enum EDSFinVK_Beleg_Signaturstatus As Byte
        OHNE = 0
        OK = 1
        TSE_MODUL_NICHT_AKTIV = 2
        TSE_NICHT_SIGNIERBEREIT = 3
        TSE_FEHLER_TRANSACTIONSTART = 4
        TSE_FEHLER_BEI_TRANSACTIONFINISH = 5
    End Enum


    ''' <summary>
    ''' Enum overload: it converts to Integer and delegates, so both overloads share one table of
    ''' rates.
    ''' </summary>
    Public Function getUmsatzsteuerProzent(ByVal iUStSchluessel As EDSFinVK_UStSchluessel) As Double
        Return getUmsatzsteuerProzent(CInt(iUStSchluessel))
    End Function

    ''' <summary>
    ''' Returns the rate in percent for a tax key, e.g. 1 gives 19.0, 4 gives 5.5 and 21 gives 16.0.
    ''' Keys 5, 6 and 7, UNBEKANNT and any integer not listed (such as 8 or -1) all give 0.0, so a
    ''' 0.0 result alone does not tell a tax-free key from an unknown one. getUStSchluessel compares
    ''' its input rate against these results, so changing a rate here changes which key it picks.
    ''' </summary>
    Public Function getUmsatzsteuerProzent(ByVal iUStSchluessel As Integer) As Double
        Dim dProzent As Double = 0

        Select Case iUStSchluessel
            Case EDSFinVK_UStSchluessel.UStSchluessel_Allgemein
                dProzent = 19.0
            Case EDSFinVK_UStSchluessel.UStSchluessel_Ermaessigt
                dProzent = 7.0
            Case EDSFinVK_UStSchluessel.UStSchluessel_Durchschnitt1
                dProzent = 10.7
            Case EDSFinVK_UStSchluessel.UStSchluessel_Durchschnitt2
                dProzent = 5.5
            Case EDSFinVK_UStSchluessel.UStSchluessel_NichtSteuerbar
                dProzent = 0.0
            Case EDSFinVK_UStSchluessel.UStSchluessel_Umsatzsteuerfrei
                dProzent = 0.0
            Case EDSFinVK_UStSchluessel.UStSchluessel_UmsatzsteuerNichtErmittelbar
                dProzent = 0.0

            Case EDSFinVK_UStSchluessel.UStSchluessel_Allgemein_HistorischBis20200630
                dProzent = 19.0
            Case EDSFinVK_UStSchluessel.UStSchluessel_Ermaessigt_HistorischBis20200630
                dProzent = 7.0
            Case EDSFinVK_UStSchluessel.UStSchluessel_Allgemein_HistorischBis20201231
                dProzent = 16.0
            Case EDSFinVK_UStSchluessel.UStSchluessel_Ermaessigt_HistorischBis20201231
                dProzent = 5.0

            ' UNBEKANNT is listed explicitly and left at 0.0. Integers outside the enum match no
            ' Case and return the same 0.0.
            Case EDSFinVK_UStSchluessel.UStSchluessel_UNBEKANNT ' kein Default in dieser Select-Anweisung
        End Select

        Return dProzent
    End Function

    ''' <summary>
    ''' Enum overload of the description lookup; it delegates through CInt to the Integer version.
    ''' </summary>
    Public Function getUmsatzsteuerBeschreibung(ByVal iUStSchluessel As EDSFinVK_UStSchluessel) As String
        Return getUmsatzsteuerBeschreibung(CInt(iUStSchluessel))
    End Function

    ''' <summary>
    ''' Returns the legal description of a tax key. UNBEKANNT and unlisted integers give an empty
    ''' string.
    ''' </summary>
    Public Function getUmsatzsteuerBeschreibung(ByVal iUStSchluessel As Integer) As String
        Dim strBeschreibung As String = ""

        Select Case iUStSchluessel
            Case EDSFinVK_UStSchluessel.UStSchluessel_Allgemein
                strBeschreibung = "Geltender allgemeiner Steuersatz (§ 12 Abs. 1 UStG)"
            Case EDSFinVK_UStSchluessel.UStSchluessel_Ermaessigt
                strBeschreibung = "Geltender ermäßigter Steuersatz (§ 12 Abs. 2 UStG)"
            Case EDSFinVK_UStSchluessel.UStSchluessel_Durchschnitt1
                strBeschreibung = "Durchschnittsatz (§ 24 Abs. 1 Nr. 3 UStG) übrige Fälle"
            Case EDSFinVK_UStSchluessel.UStSchluessel_Durchschnitt2
                strBeschreibung = "Durchschnittsatz (§ 24 Abs. 1 Nr. 1 UStG)"
            Case EDSFinVK_UStSchluessel.UStSchluessel_NichtSteuerbar
                strBeschreibung = "Nicht Steuerbar"
            Case EDSFinVK_UStSchluessel.UStSchluessel_Umsatzsteuerfrei
                strBeschreibung = "Umsatzsteuerfrei"
            Case EDSFinVK_UStSchluessel.UStSchluessel_UmsatzsteuerNichtErmittelbar
                strBeschreibung = "UmsatzsteuerNichtErmittelbar"

            ' Both historic general keys (11 and 21) share one description, so the text alone
            ' cannot tell them apart; getUmsatzsteuerProzent can (19.0 versus 16.0).
            Case EDSFinVK_UStSchluessel.UStSchluessel_Allgemein_HistorischBis20200630, EDSFinVK_UStSchluessel.UStSchluessel_Allgemein_HistorischBis20201231
                strBeschreibung = "Historischer allgemeiner Steuersatz (§ 12 Abs. 1 UStG)"
            ' The historic reduced keys 12 and 22 share one description in the same way; their
            ' rates differ as 7.0 versus 5.0.
            Case EDSFinVK_UStSchluessel.UStSchluessel_Ermaessigt_HistorischBis20200630, EDSFinVK_UStSchluessel.UStSchluessel_Ermaessigt_HistorischBis20201231
                strBeschreibung = "Historischer ermäßigter Steuersatz (§ 12 Abs. 2 UStG)"

            Case EDSFinVK_UStSchluessel.UStSchluessel_UNBEKANNT ' kein Default in dieser Select-Anweisung
        End Select

        Return strBeschreibung
    End Function

    ''' <summary>
    ''' Chooses a tax key from the register's own tax code (iHISMwStKZ; below, 1 is tested against
    ''' general rates, 2 against reduced ones, 3 against tax-free), the rate stored on the line, the
    ''' booking date and the transaction date. The booking date picks the outer branch, and after
    ''' the first cut-off the transaction date picks the inner one. Within a branch, code and rate
    ''' must both match, with the rate compared exactly as a Double against getUmsatzsteuerProzent.
    ''' </summary>
    Public Function getUStSchluessel(ByVal dtBuchungsdatum As DateTime, ByVal dtVorgangsdatum As DateTime, ByVal iHISMwStKZ As Integer, ByVal dUmsatzsteuerProzent As Double) As EDSFinVK_UStSchluessel
        Dim eUStSchluessel As EDSFinVK_UStSchluessel = EDSFinVK_UStSchluessel.UStSchluessel_UNBEKANNT

        ' Abs makes a negative code behave like its positive counterpart, so -2 is treated as the
        ' reduced code 2.
        iHISMwStKZ = Abs(iHISMwStKZ)

        ' der Umsatzsteuerschlüssel 6 ist nur im Zusammenhang der historischen Steuersätze unterscheidbar, da ab dem 01.07.2020 auch 0% als Umsatzsteuerfrei bezeichnet wird; wir untersuchen hier auf einen HIS-Umsatzsteuerschlüssel 3: ein fehlender Umsatzsteuerschlüssel sollte nur für nicht-steuerbare Artikel auftreten
        If iHISMwStKZ = 3 AndAlso dUmsatzsteuerProzent = DSFinVK.getUmsatzsteuerProzent(EDSFinVK_UStSchluessel.UStSchluessel_Umsatzsteuerfrei) Then
            ' Code 3 with a rate of 0.0 is tax-free whatever the dates, because this test runs
            ' before any date branch. Code 3 with any other rate falls through to the date
            ' branches, where no rule accepts code 3, so it ends as UNBEKANNT.
            eUStSchluessel = EDSFinVK_UStSchluessel.UStSchluessel_Umsatzsteuerfrei

        ElseIf dtBuchungsdatum <= #6/30/2020# Then
            ' Booking on or before the first cut-off: only 19.0 and 7.0 are accepted, and they map
            ' to the current keys 1 and 2; e.g. code 1 with 16.0 gives UNBEKANNT here. Date
            ' literals mean midnight, so a booking later on the cut-off day itself compares
            ' greater and is handled by the next branch.
            If iHISMwStKZ = 1 AndAlso dUmsatzsteuerProzent = DSFinVK.getUmsatzsteuerProzent(EDSFinVK_UStSchluessel.UStSchluessel_Allgemein_HistorischBis20200630) Then
                eUStSchluessel = EDSFinVK_UStSchluessel.UStSchluessel_Allgemein

            ElseIf iHISMwStKZ = 2 AndAlso dUmsatzsteuerProzent = DSFinVK.getUmsatzsteuerProzent(EDSFinVK_UStSchluessel.UStSchluessel_Ermaessigt_HistorischBis20200630) Then
                eUStSchluessel = EDSFinVK_UStSchluessel.UStSchluessel_Ermaessigt
            End If

        ElseIf dtBuchungsdatum <= #12/31/2020# Then
            ' Auch am Stichtag ist die korrekte Zuordnung entweder über das Datum der Kassenbuchung oder die Stellung der Rechnung zu ermitteln
            If dtVorgangsdatum <= #6/30/2020# Then
                ' Umsatz am 30. Juni 2020 oder vorher getätigt.
                If iHISMwStKZ = 1 AndAlso dUmsatzsteuerProzent = DSFinVK.getUmsatzsteuerProzent(EDSFinVK_UStSchluessel.UStSchluessel_Allgemein_HistorischBis20200630) Then
                    ' Booking between the cut-offs with the transaction on or before the first
                    ' cut-off: 19.0 and 7.0 become the historic keys 11 and 12 rather than 1 and
                    ' 2, and the lowered rates 16.0 and 5.0 are not accepted here.
                    eUStSchluessel = EDSFinVK_UStSchluessel.UStSchluessel_Allgemein_HistorischBis20200630

                ElseIf iHISMwStKZ = 2 AndAlso dUmsatzsteuerProzent = DSFinVK.getUmsatzsteuerProzent(EDSFinVK_UStSchluessel.UStSchluessel_Ermaessigt_HistorischBis20200630) Then
                    eUStSchluessel = EDSFinVK_UStSchluessel.UStSchluessel_Ermaessigt_HistorischBis20200630
                End If

            Else
                ' Booking and transaction both after the first cut-off: the lowered rates 16.0 and
                ' 5.0 map to the current keys 1 and 2 and are checked first; e.g. code 1 with 16.0
                ' gives Allgemein.
                If iHISMwStKZ = 1 AndAlso dUmsatzsteuerProzent = DSFinVK.getUmsatzsteuerProzent(EDSFinVK_UStSchluessel.UStSchluessel_Allgemein_HistorischBis20201231) Then
                    eUStSchluessel = EDSFinVK_UStSchluessel.UStSchluessel_Allgemein

                ElseIf iHISMwStKZ = 2 AndAlso dUmsatzsteuerProzent = DSFinVK.getUmsatzsteuerProzent(EDSFinVK_UStSchluessel.UStSchluessel_Ermaessigt_HistorischBis20201231) Then
                    eUStSchluessel = EDSFinVK_UStSchluessel.UStSchluessel_Ermaessigt

                ElseIf iHISMwStKZ = 1 AndAlso dUmsatzsteuerProzent = DSFinVK.getUmsatzsteuerProzent(EDSFinVK_UStSchluessel.UStSchluessel_Allgemein_HistorischBis20200630) Then
                    ' 19.0 or 7.0 on a transaction inside this window still gives the historic
                    ' keys 11 and 12, e.g. code 1 with 19.0 gives value 11.
                    eUStSchluessel = EDSFinVK_UStSchluessel.UStSchluessel_Allgemein_HistorischBis20200630

                ElseIf iHISMwStKZ = 2 AndAlso dUmsatzsteuerProzent = DSFinVK.getUmsatzsteuerProzent(EDSFinVK_UStSchluessel.UStSchluessel_Ermaessigt_HistorischBis20200630) Then
                    eUStSchluessel = EDSFinVK_UStSchluessel.UStSchluessel_Ermaessigt_HistorischBis20200630
                End If
            End If

        Else
            ' nach dem 31.12.2020 sollte es keine historischen gesonderten Umsatzsteuer-Schlüssel mehr geben
            If dtVorgangsdatum <= #6/30/2020# Then
                ' Umsatz am 30. Juni 2020 oder vorher getätigt.
                If iHISMwStKZ = 1 AndAlso dUmsatzsteuerProzent = DSFinVK.getUmsatzsteuerProzent(EDSFinVK_UStSchluessel.UStSchluessel_Allgemein_HistorischBis20200630) Then
                    ' Booking after the second cut-off with the transaction on or before the first
                    ' one: same mapping as in the middle booking branch, only 19.0 and 7.0 are
                    ' accepted, as keys 11 and 12.
                    eUStSchluessel = EDSFinVK_UStSchluessel.UStSchluessel_Allgemein_HistorischBis20200630

                ElseIf iHISMwStKZ = 2 AndAlso dUmsatzsteuerProzent = DSFinVK.getUmsatzsteuerProzent(EDSFinVK_UStSchluessel.UStSchluessel_Ermaessigt_HistorischBis20200630) Then
                    eUStSchluessel = EDSFinVK_UStSchluessel.UStSchluessel_Ermaessigt_HistorischBis20200630
                End If

            ElseIf dtVorgangsdatum <= #12/31/2020# Then
                ' Umsatz am 31. Dezember 2020 oder vorher getätigt.
                If iHISMwStKZ = 1 AndAlso dUmsatzsteuerProzent = DSFinVK.getUmsatzsteuerProzent(EDSFinVK_UStSchluessel.UStSchluessel_Allgemein_HistorischBis20201231) Then
                    ' Transaction between the cut-offs but booked later: 16.0 and 5.0 become the
                    ' historic keys 21 and 22, not the current keys that the middle branch gives
                    ' the same rates. For example, code 2 with 5.0 gives value 22.
                    eUStSchluessel = EDSFinVK_UStSchluessel.UStSchluessel_Allgemein_HistorischBis20201231

                ElseIf iHISMwStKZ = 2 AndAlso dUmsatzsteuerProzent = DSFinVK.getUmsatzsteuerProzent(EDSFinVK_UStSchluessel.UStSchluessel_Ermaessigt_HistorischBis20201231) Then
                    eUStSchluessel = EDSFinVK_UStSchluessel.UStSchluessel_Ermaessigt_HistorischBis20201231

                ElseIf iHISMwStKZ = 1 AndAlso dUmsatzsteuerProzent = DSFinVK.getUmsatzsteuerProzent(EDSFinVK_UStSchluessel.UStSchluessel_Allgemein_HistorischBis20200630) Then
                    ' 19.0 and 7.0 on such a transaction are still accepted, as keys 11 and 12.
                    eUStSchluessel = EDSFinVK_UStSchluessel.UStSchluessel_Allgemein_HistorischBis20200630

                ElseIf iHISMwStKZ = 2 AndAlso dUmsatzsteuerProzent = DSFinVK.getUmsatzsteuerProzent(EDSFinVK_UStSchluessel.UStSchluessel_Ermaessigt_HistorischBis20200630) Then
                    eUStSchluessel = EDSFinVK_UStSchluessel.UStSchluessel_Ermaessigt_HistorischBis20200630
                End If

            Else
                ' Für die ab dem 01. Januar 2021 angemeldeten und gebuchten Umsätze soll nunmehr nur der allgemeine Steuersatz von 19.00 % oder 
                ' der ermäßigte Steuersatz von 7.00 % genannt werden. Die historischen Sätze sollen nicht mehr verwendet werden.
                If iHISMwStKZ = 1 AndAlso dUmsatzsteuerProzent = DSFinVK.getUmsatzsteuerProzent(EDSFinVK_UStSchluessel.UStSchluessel_Allgemein) Then
                    ' Transaction after the second cut-off: 19.0 and 7.0 map to the current keys 1
                    ' and 2, checked before the historic rates below.
                    eUStSchluessel = EDSFinVK_UStSchluessel.UStSchluessel_Allgemein

                ElseIf iHISMwStKZ = 2 AndAlso dUmsatzsteuerProzent = DSFinVK.getUmsatzsteuerProzent(EDSFinVK_UStSchluessel.UStSchluessel_Ermaessigt) Then
                    eUStSchluessel = EDSFinVK_UStSchluessel.UStSchluessel_Ermaessigt

                    ' auch alte Buchungen könnten aufgrund von alten Bonmarkierungen in der Buchhaltung noch vorkommen
                ElseIf iHISMwStKZ = 1 AndAlso dUmsatzsteuerProzent = DSFinVK.getUmsatzsteuerProzent(EDSFinVK_UStSchluessel.UStSchluessel_Allgemein_HistorischBis20201231) Then
                    ' Lowered rates carried on older bon markings are accepted here: 16.0 and 5.0
                    ' give keys 21 and 22.
                    eUStSchluessel = EDSFinVK_UStSchluessel.UStSchluessel_Allgemein_HistorischBis20201231

                ElseIf iHISMwStKZ = 2 AndAlso dUmsatzsteuerProzent = DSFinVK.getUmsatzsteuerProzent(EDSFinVK_UStSchluessel.UStSchluessel_Ermaessigt_HistorischBis20201231) Then
                    eUStSchluessel = EDSFinVK_UStSchluessel.UStSchluessel_Ermaessigt_HistorischBis20201231

                ElseIf iHISMwStKZ = 1 AndAlso dUmsatzsteuerProzent = DSFinVK.getUmsatzsteuerProzent(EDSFinVK_UStSchluessel.UStSchluessel_Allgemein_HistorischBis20200630) Then
                    eUStSchluessel = EDSFinVK_UStSchluessel.UStSchluessel_Allgemein_HistorischBis20200630

                ElseIf iHISMwStKZ = 2 AndAlso dUmsatzsteuerProzent = DSFinVK.getUmsatzsteuerProzent(EDSFinVK_UStSchluessel.UStSchluessel_Ermaessigt_HistorischBis20200630) Then
                    eUStSchluessel = EDSFinVK_UStSchluessel.UStSchluessel_Ermaessigt_HistorischBis20200630
                End If
            End If
        End If

        ' UNBEKANNT remains when no branch assigned a key, e.g. code 1 with 10.7 on any dates,
        ' since no branch compares against that rate.
        Return eUStSchluessel
    End Function

    ''' <summary>
    ''' Maps a transaction type to its export text. Values outside 0 to 8 give an empty string,
    ''' since the Select has no Case Else.
    ''' </summary>
    Public Function DSFinVK_Bonkopf_Vorgangstyp2Text(ByVal iVorgangstyp As EDSFinVK_Bonkopf_Vorgangstyp) As String
        Dim strText As String = ""

        Select Case iVorgangstyp
            Case EDSFinVK_Bonkopf_Vorgangstyp.Vorgangstyp_Beleg
                strText = "Beleg"
            Case EDSFinVK_Bonkopf_Vorgangstyp.Vorgangstyp_AVTransfer
                strText = "AVTransfer"
            Case EDSFinVK_Bonkopf_Vorgangstyp.Vorgangstyp_AVBestellung
                strText = "AVBestellung"
            Case EDSFinVK_Bonkopf_Vorgangstyp.Vorgangstyp_AVTraining
                strText = "AVTraining"
            Case EDSFinVK_Bonkopf_Vorgangstyp.Vorgangstyp_AVBelegstorno
                strText = "AVBelegstorno"
            Case EDSFinVK_Bonkopf_Vorgangstyp.Vorgangstyp_AVBelegabbruch
                strText = "AVBelegabbruch"
            Case EDSFinVK_Bonkopf_Vorgangstyp.Vorgangstyp_AVSachbezug
                strText = "AVSachbezug"
            Case EDSFinVK_Bonkopf_Vorgangstyp.Vorgangstyp_AVSonstige
                strText = "AVSonstige"
            Case EDSFinVK_Bonkopf_Vorgangstyp.Vorgangstyp_AVRechnung
                strText = "AVRechnung"
        End Select

        Return strText
    End Function

    ''' <summary>
    ''' Payment type text. Keine (0) gives "Keine", not an empty string, while values outside 0 to 6
    ''' give an empty string.
    ''' </summary>
    Public Function DSFinVK_Bonkopf_Zahlungsart2Text(ByVal iZahlungsart As EDSFinVK_Bonkopf_Zahlungsart) As String
        Dim strText As String = ""

        Select Case iZahlungsart
            Case EDSFinVK_Bonkopf_Zahlungsart.Zahlungsart_Keine
                strText = "Keine"
            Case EDSFinVK_Bonkopf_Zahlungsart.Zahlungsart_Bar
                strText = "Bar"
            Case EDSFinVK_Bonkopf_Zahlungsart.Zahlungsart_Unbar
                strText = "Unbar"
            Case EDSFinVK_Bonkopf_Zahlungsart.Zahlungsart_ECKarte
                strText = "ECKarte"
            Case EDSFinVK_Bonkopf_Zahlungsart.Zahlungsart_Kreditkarte
                strText = "Kreditkarte"
            Case EDSFinVK_Bonkopf_Zahlungsart.Zahlungsart_ElZahlungsdienstleister
                strText = "ElZahlungsdienstleister"
            Case EDSFinVK_Bonkopf_Zahlungsart.Zahlungsart_Guthabenkarte
                strText = "Guthabenkarte"
        End Select

        Return strText
    End Function

    ''' <summary>
    ''' Business-transaction text: the member name minus its prefix. Unlisted values give an empty
    ''' string.
    ''' </summary>
    Public Function DSFinVK_Bonpos_GeschaeftsvorfallTyp2Text(ByVal iGeschaeftsvorfallTyp As EDSFinVK_Bonpos_GeschaeftsvorfallTyp) As String
        Dim strText As String = ""

        Select Case iGeschaeftsvorfallTyp
            Case EDSFinVK_Bonpos_GeschaeftsvorfallTyp.GeschaeftsvorfallTyp_Umsatz
                strText = "Umsatz"
            Case EDSFinVK_Bonpos_GeschaeftsvorfallTyp.GeschaeftsvorfallTyp_Pfand
                strText = "Pfand"
            Case EDSFinVK_Bonpos_GeschaeftsvorfallTyp.GeschaeftsvorfallTyp_PfandRueckzahlung
                strText = "PfandRueckzahlung"
            Case EDSFinVK_Bonpos_GeschaeftsvorfallTyp.GeschaeftsvorfallTyp_Rabatt
                strText = "Rabatt"
            Case EDSFinVK_Bonpos_GeschaeftsvorfallTyp.GeschaeftsvorfallTyp_Aufschlag
                strText = "Aufschlag"
            Case EDSFinVK_Bonpos_GeschaeftsvorfallTyp.GeschaeftsvorfallTyp_ZuschussEcht
                strText = "ZuschussEcht"
            Case EDSFinVK_Bonpos_GeschaeftsvorfallTyp.GeschaeftsvorfallTyp_ZuschussUnecht
                strText = "ZuschussUnecht"
            Case EDSFinVK_Bonpos_GeschaeftsvorfallTyp.GeschaeftsvorfallTyp_TrinkgeldAG
                strText = "TrinkgeldAG"
            Case EDSFinVK_Bonpos_GeschaeftsvorfallTyp.GeschaeftsvorfallTyp_TrinkgeldAN
                strText = "TrinkgeldAN"
            Case EDSFinVK_Bonpos_GeschaeftsvorfallTyp.GeschaeftsvorfallTyp_EinzweckgutscheinKauf
                strText = "EinzweckgutscheinKauf"
            Case EDSFinVK_Bonpos_GeschaeftsvorfallTyp.GeschaeftsvorfallTyp_EinzweckgutscheinEinloesung
                strText = "EinzweckgutscheinEinloesung"
            Case EDSFinVK_Bonpos_GeschaeftsvorfallTyp.GeschaeftsvorfallTyp_MehrzweckgutscheinKauf
                strText = "MehrzweckgutscheinKauf"
            Case EDSFinVK_Bonpos_GeschaeftsvorfallTyp.GeschaeftsvorfallTyp_MehrzweckgutscheinEinloesung
                strText = "MehrzweckgutscheinEinloesung"
            Case EDSFinVK_Bonpos_GeschaeftsvorfallTyp.GeschaeftsvorfallTyp_Forderungsentstehung
                strText = "Forderungsentstehung"
            Case EDSFinVK_Bonpos_GeschaeftsvorfallTyp.GeschaeftsvorfallTyp_Forderungsaufloesung
                strText = "Forderungsaufloesung"
            Case EDSFinVK_Bonpos_GeschaeftsvorfallTyp.GeschaeftsvorfallTyp_Anzahlungseinstellung
                strText = "Anzahlungseinstellung"
            Case EDSFinVK_Bonpos_GeschaeftsvorfallTyp.GeschaeftsvorfallTyp_Anzahlungsaufloesung
                strText = "Anzahlungsaufloesung"
            Case EDSFinVK_Bonpos_GeschaeftsvorfallTyp.GeschaeftsvorfallTyp_Anfangsbestand
                strText = "Anfangsbestand"
            Case EDSFinVK_Bonpos_GeschaeftsvorfallTyp.GeschaeftsvorfallTyp_Privatentnahme
                strText = "Privatentnahme"
            Case EDSFinVK_Bonpos_GeschaeftsvorfallTyp.GeschaeftsvorfallTyp_Privateinlage
                strText = "Privateinlage"
            Case EDSFinVK_Bonpos_GeschaeftsvorfallTyp.GeschaeftsvorfallTyp_Geldtransit
                strText = "Geldtransit"
            Case EDSFinVK_Bonpos_GeschaeftsvorfallTyp.GeschaeftsvorfallTyp_Lohnzahlung
                strText = "Lohnzahlung"
            Case EDSFinVK_Bonpos_GeschaeftsvorfallTyp.GeschaeftsvorfallTyp_Einzahlung
                strText = "Einzahlung"
            Case EDSFinVK_Bonpos_GeschaeftsvorfallTyp.GeschaeftsvorfallTyp_Auszahlung
                strText = "Auszahlung"
            Case EDSFinVK_Bonpos_GeschaeftsvorfallTyp.GeschaeftsvorfallTyp_DifferenzSollIst
                strText = "DifferenzSollIst"
        End Select

        Return strText
    End Function

    ''' <summary>
    ''' Returns English field tokens rather than German names. Values outside 0 to 2 give an empty
    ''' string.
    ''' </summary>
    Public Function DSFinVK_Bonpos_PreisfindungTyp2Text(ByVal iPreisfindungTyp As EDSFinVK_Bonpos_PreisfindungTyp) As String
        Dim strText As String = ""

        Select Case iPreisfindungTyp
            Case EDSFinVK_Bonpos_PreisfindungTyp.PreisfindungTyp_Basispreis
                strText = "base_amount"
            Case EDSFinVK_Bonpos_PreisfindungTyp.PreisfindungTyp_Rabatt
                strText = "discount"
            Case EDSFinVK_Bonpos_PreisfindungTyp.PreisfindungTyp_Zuschlag
                strText = "extra_amount"
        End Select

        Return strText
    End Function

    ''' <summary>
    ''' Cash transit text; values outside 0 to 2 give an empty string.
    ''' </summary>
    Public Function DSFinVK_Bonpos_GeldtransitTyp2Text(ByVal iGeldtransitTyp As EDSFinVK_Bonpos_GeldtransitTyp) As String
        Dim strText As String = ""

        Select Case iGeldtransitTyp
            Case EDSFinVK_Bonpos_GeldtransitTyp.Bargeldabschoepfung
                strText = "Bargeldabschoepfung"
            Case EDSFinVK_Bonpos_GeldtransitTyp.Bankeinzahlung
                strText = "Bankeinzahlung"
            Case EDSFinVK_Bonpos_GeldtransitTyp.AenderungWechselgeld
                strText = "Wechselgeld-Aenderung"
        End Select

        Return strText
    End Function

    ''' <summary>
    ''' Reference kind text. Both KEINE and any unlisted value give an empty string, so the result
    ''' cannot tell them apart.
    ''' </summary>
    Public Function DSFinVK_Bon_ReferenzTyp2Text(ByVal iReferenzTyp As EDSFinVK_Bon_ReferenzTyp) As String
        Dim strText As String = ""

        Select Case iReferenzTyp
            Case EDSFinVK_Bon_ReferenzTyp.KEINE
                strText = ""
            Case EDSFinVK_Bon_ReferenzTyp.Transaktion
                strText = "Transaktion"
            Case EDSFinVK_Bon_ReferenzTyp.ExterneRechnung
                strText = "ExterneRechnung"
            Case EDSFinVK_Bon_ReferenzTyp.ExternerLieferschein
                strText = "ExternerLieferschein"
            Case EDSFinVK_Bon_ReferenzTyp.ExterneSonstige
                strText = "ExterneSonstige"
        End Select

        Return strText
    End Function

    ''' <summary>
    ''' OHNE and OK both give an empty string, so only failure states produce a text. The TSE states
    ''' name the failed step, and any other byte is reported with its number, e.g. 9 gives
    ''' "UNBEKANNTER STATUS 9".
    ''' </summary>
    Public Function DSFinVK_Beleg_Signaturstatus2Text(ByVal iSignaturstatus As Byte) As String
        Dim strText As String = ""

        Select Case iSignaturstatus
            Case EDSFinVK_Beleg_Signaturstatus.OHNE, EDSFinVK_Beleg_Signaturstatus.OK
                strText = ""
            Case EDSFinVK_Beleg_Signaturstatus.TSE_MODUL_NICHT_AKTIV
                strText = "TSE-Modul nicht aktiv"
            Case EDSFinVK_Beleg_Signaturstatus.TSE_NICHT_SIGNIERBEREIT
                strText = "TSE nicht signierbereit"
            Case EDSFinVK_Beleg_Signaturstatus.TSE_FEHLER_TRANSACTIONSTART
                strText = "Fehler bei startTransaction"
            Case EDSFinVK_Beleg_Signaturstatus.TSE_FEHLER_BEI_TRANSACTIONFINISH
                strText = "Fehler bei finishTransaction"
            Case Else
                strText = String.Format("UNBEKANNTER STATUS {0}", iSignaturstatus)
        End Select

        Return strText
    End Function

    ''' <summary>
    ''' Bon ID: register name, a slash, then iBonNr as formatted by StrZero with length 6.
    ''' getBonInfo4Referenz_DSFinVK and getTransactionInfo4QRCode compare such IDs as strings
    ''' against closure ranges, so within one register the text order of IDs has to follow bon
    ''' order.
    ''' </summary>
    Public Function makeDSFinVK_BonID(ByVal strKasse As String, ByVal iBonNr As Integer) As String
        Return strKasse & "/" & StrZero(iBonNr, 6)
    End Function

    ''' <summary>
    ''' Date and time with milliseconds, then the K specifier. A UTC DateTime gets "Z", a local one
    ''' its offset, and one of unspecified kind no suffix. The separators are quoted so culture
    ''' settings cannot replace the time separator.
    ''' </summary>
    Public Function makeDSFinVK_DatumZeitString_ISO8601(ByVal dtDatumZeit As DateTime) As String
        Return dtDatumZeit.ToString("yyyy'-'MM'-'dd'T'HH':'mm':'ss'.'fffK")
    End Function

    ''' <summary>
    ''' Date only, in the same year-month-day form as the time stamp above, with no time and no
    ''' offset.
    ''' </summary>
    Public Function makeDSFinVK_DatumString_ISO8601(ByVal dtDatum As DateTime) As String
        Return dtDatum.ToString("yyyy'-'MM'-'dd")
    End Function

    ''' <summary>
    ''' Article text for an article-type line. The D02 format pads the type number to two digits,
    ''' e.g. 5 with G&amp;V name "Bar" gives "Artikelart 05: Bar", and with an empty name just
    ''' "Artikelart 05".
    ''' </summary>
    Public Function makeDSFinVK_Bonpos_ARTIKELTEXT_ArtikelArt(ByVal iArt As Integer, ByVal strGV_Name As String) As String
        Return makeDSFinVK_Bonpos_ARTIKELTEXT_GV_NAME(String.Format("Artikelart {0:D02}", iArt), strGV_Name)
    End Function

    ''' <summary>
    ''' Payout line text, built the same way, e.g. 12 gives "Auszahlung 12". Numbers over 99 are not
    ''' cut, so 123 gives "Auszahlung 123".
    ''' </summary>
    Public Function makeDSFinVK_Bonpos_ARTIKELTEXT_Auszahlung(ByVal iArt As Integer, ByVal strGV_Name As String) As String
        Return makeDSFinVK_Bonpos_ARTIKELTEXT_GV_NAME(String.Format("Auszahlung {0:D02}", iArt), strGV_Name)
    End Function

    ''' <summary>
    ''' Deposit line text in the same form as the payout text above.
    ''' </summary>
    Public Function makeDSFinVK_Bonpos_ARTIKELTEXT_Einzahlung(ByVal iArt As Integer, ByVal strGV_Name As String) As String
        Return makeDSFinVK_Bonpos_ARTIKELTEXT_GV_NAME(String.Format("Einzahlung {0:D02}", iArt), strGV_Name)
    End Function

    ''' <summary>
    ''' Cash transit line text: "Geldtransit", plus a colon and the G&amp;V name when one is given.
    ''' </summary>
    Public Function makeDSFinVK_Bonpos_ARTIKELTEXT_Geldtransit(ByVal strGV_Name As String) As String
        Return makeDSFinVK_Bonpos_ARTIKELTEXT_GV_NAME("Geldtransit", strGV_Name)
    End Function

    ''' <summary>
    ''' Text for a tax refund line. The rate is formatted with the current culture and no fixed
    ''' decimals, so 7.0 gives "Umsatz 7%" and, under a German culture, 5.5 gives "Umsatz 5,5%".
    ''' This text gets no G&amp;V-name suffix and no colon.
    ''' </summary>
    Public Function makeDSFinVK_Bonpos_ARTIKELTEXT_MwStRueckerstattung(ByVal dUmsatzsteuerProzent As Double) As String
        Return String.Format("Umsatz {0}%", dUmsatzsteuerProzent)
    End Function

    ''' <summary>
    ''' Opening balance line text: "Anfangsbestand" plus an optional G&amp;V name.
    ''' </summary>
    Public Function makeDSFinVK_Bonpos_ARTIKELTEXT_Anfangsbestand(ByVal strGV_Name As String) As String
        Return makeDSFinVK_Bonpos_ARTIKELTEXT_GV_NAME("Anfangsbestand", strGV_Name)
    End Function

    ''' <summary>
    ''' Target/actual difference text combining the payment type text and the currency, e.g. Bar,
    ''' "EUR" and name "Kasse" give "DifferenzSollIst Bar EUR: Kasse".
    ''' </summary>
    Public Function makeDSFinVK_Bonpos_ARTIKELTEXT_DifferenzSollIst(ByVal iZahlungsart As EDSFinVK_Bonkopf_Zahlungsart, ByVal strGV_Name As String, ByVal strWaehrung As String) As String
        Return makeDSFinVK_Bonpos_ARTIKELTEXT_GV_NAME(String.Format("DifferenzSollIst {0} {1}", DSFinVK_Bonkopf_Zahlungsart2Text(iZahlungsart), strWaehrung), strGV_Name)
    End Function

    ''' <summary>
    ''' Appends ": " and the G&amp;V name only when the name is not empty. In VB a Nothing string
    ''' also compares equal to String.Empty, so Nothing is treated like an empty name.
    ''' DSFinVK_Bonpos_ARTIKELTEXT2ART_NR relies on the colon added here to split the text again.
    ''' </summary>
    Private Function makeDSFinVK_Bonpos_ARTIKELTEXT_GV_NAME(ByVal strARTIKELTEXT As String, ByVal strGV_NAME As String) As String

        If strGV_NAME <> String.Empty Then
            strARTIKELTEXT = String.Format("{0}: {1}", strARTIKELTEXT, strGV_NAME)
        End If

        Return strARTIKELTEXT
    End Function

    ''' <summary>
    ''' Reverses the builders above by keeping everything before the first colon, e.g. "Artikelart
    ''' 05: Bar" gives "Artikelart 05". A text without a colon, such as a tax refund text, is
    ''' returned whole. A colon inside the G&amp;V name changes nothing, because only the first
    ''' colon counts.
    ''' </summary>
    Public Function DSFinVK_Bonpos_ARTIKELTEXT2ART_NR(ByVal strARTIKELTEXT As String) As String
        Dim strZeichenkette As String

        If strARTIKELTEXT.Contains(":") Then
            strZeichenkette = strARTIKELTEXT.Substring(0, strARTIKELTEXT.IndexOf(":"))
        Else
            strZeichenkette = strARTIKELTEXT
        End If

        Return strZeichenkette
    End Function

    ''' <summary>
    ''' Sets up the shared CodeBase handle cb once; later calls do nothing while cb is non-zero. A
    ''' positive iCodebase is adopted as cb without being recorded in cbinit, while a handle created
    ''' here by code4init is recorded in cbinit. deinitCodeBase relies on that difference.
    ''' </summary>
    Public Sub initCodeBase(ByVal strDateiPfad As String, Optional ByVal iCodebase As Integer = 0)
        If cb = 0 Then
            If iCodebase > 0 Then
                cb = iCodebase
            Else
                ' Only a handle created here gets the auto-open and error-open settings below; an
                ' adopted handle keeps its settings unchanged.
                cb = CodeBase.code4init()
                cbinit = cb
                CodeBase.code4autoOpen(cb, 0)
                CodeBase.code4errOpen(cb, 0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Releases cb only when it equals cbinit, i.e. when initCodeBase created it; an adopted handle
    ''' is left alone. Both fields are reset to 0 afterwards, so a later initCodeBase creates a
    ''' fresh handle.
    ''' </summary>
    Public Sub deinitCodeBase()
        If cb = cbinit Then
            CodeBase.code4initUndo(cb)
            cb = 0
            cbinit = cb
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the indexes of each DSFinV-K table of one register whose DBF file exists in
    ''' strDateiPfad, passing bIndexPruefen through to IndexErzeugen. Tables whose file is missing
    ''' are skipped without error. Each block builds a table object only to read its file name,
    ''' index names and index expressions; this method does not open the table itself.
    ''' </summary>
    Public Sub ReindexKassenDB_DSFinVK(ByVal strKasse As String, ByVal strDateiPfad As String, ByVal bIndexPruefen As Boolean)
        ' IndexErzeugen receives the folder string unchanged, so a trailing backslash is added
        ' here if missing. Path.Combine in the existence checks works either way.
        If Not strDateiPfad.EndsWith("\") Then strDateiPfad &= "\"
        ' Access mode 1 is set on the shared handle for the whole reindex and set back to 0 after
        ' the last table, so every IndexErzeugen call below runs under it.
        CodeBase.code4accessMode(cb, 1)

        Dim DBF As CHISDatenbank

        ' Only index 0 of this table is rebuilt, as for every table here except the transaction
        ' table further down.
        DBF = New CHISDSFinVK_AbschlussXXX(strKasse)
        If GibtEsDatei(Path.Combine(strDateiPfad, DBF.cDatenbankName & ".DBF")) Then
            IndexErzeugen(strDateiPfad, DBF.cDatenbankName, DBF.cIndexName(0), DBF.cIndexAusdruck(0), True, bIndexPruefen, True, False, 10000, "", bIndexPruefen)
        End If

        DBF = New CHISDSFinVK_Historie_FirmenXXX(strKasse)
        If GibtEsDatei(Path.Combine(strDateiPfad, DBF.cDatenbankName & ".DBF")) Then
            IndexErzeugen(strDateiPfad, DBF.cDatenbankName, DBF.cIndexName(0), DBF.cIndexAusdruck(0), True, bIndexPruefen, True, False, 10000, "", bIndexPruefen)
        End If

        DBF = New CHISDSFinVK_Historie_FilialenXXX(strKasse)
        If GibtEsDatei(Path.Combine(strDateiPfad, DBF.cDatenbankName & ".DBF")) Then
            IndexErzeugen(strDateiPfad, DBF.cDatenbankName, DBF.cIndexName(0), DBF.cIndexAusdruck(0), True, bIndexPruefen, True, False, 10000, "", bIndexPruefen)
        End If

        DBF = New CHISDSFinVK_Historie_KassenXXX(strKasse)
        If GibtEsDatei(Path.Combine(strDateiPfad, DBF.cDatenbankName & ".DBF")) Then
            IndexErzeugen(strDateiPfad, DBF.cDatenbankName, DBF.cIndexName(0), DBF.cIndexAusdruck(0), True, bIndexPruefen, True, False, 10000, "", bIndexPruefen)
        End If

        DBF = New CHISDSFinVK_Historie_UmsatzsteuerXXX(strKasse)
        If GibtEsDatei(Path.Combine(strDateiPfad, DBF.cDatenbankName & ".DBF")) Then
            IndexErzeugen(strDateiPfad, DBF.cDatenbankName, DBF.cIndexName(0), DBF.cIndexAusdruck(0), True, bIndexPruefen, True, False, 10000, "", bIndexPruefen)
        End If

        DBF = New CHISDSFinVK_Historie_TSEXXX(strKasse)
        If GibtEsDatei(Path.Combine(strDateiPfad, DBF.cDatenbankName & ".DBF")) Then
            IndexErzeugen(strDateiPfad, DBF.cDatenbankName, DBF.cIndexName(0), DBF.cIndexAusdruck(0), True, bIndexPruefen, True, False, 10000, "", bIndexPruefen)
        End If

        DBF = New CHISDSFinVK_Abschluss_GVTypen_UmsatzsteuerXXX(strKasse)
        If GibtEsDatei(Path.Combine(strDateiPfad, DBF.cDatenbankName & ".DBF")) Then
            IndexErzeugen(strDateiPfad, DBF.cDatenbankName, DBF.cIndexName(0), DBF.cIndexAusdruck(0), True, bIndexPruefen, True, False, 10000, "", bIndexPruefen)
        End If

        DBF = New CHISDSFinVK_Abschluss_ZahlartenXXX(strKasse)
        If GibtEsDatei(Path.Combine(strDateiPfad, DBF.cDatenbankName & ".DBF")) Then
            IndexErzeugen(strDateiPfad, DBF.cDatenbankName, DBF.cIndexName(0), DBF.cIndexAusdruck(0), True, bIndexPruefen, True, False, 10000, "", bIndexPruefen)
        End If

        DBF = New CHISDSFinVK_Abschluss_WaehrungenXXX(strKasse)
        If GibtEsDatei(Path.Combine(strDateiPfad, DBF.cDatenbankName & ".DBF")) Then
            IndexErzeugen(strDateiPfad, DBF.cDatenbankName, DBF.cIndexName(0), DBF.cIndexAusdruck(0), True, bIndexPruefen, True, False, 10000, "", bIndexPruefen)
        End If

        DBF = New CHISDSFinVK_BonkopfXXX(strKasse)
        If GibtEsDatei(Path.Combine(strDateiPfad, DBF.cDatenbankName & ".DBF")) Then
            IndexErzeugen(strDateiPfad, DBF.cDatenbankName, DBF.cIndexName(0), DBF.cIndexAusdruck(0), True, bIndexPruefen, True, False, 10000, "", bIndexPruefen)
        End If

        DBF = New CHISDSFinVK_Historie_PersonalXXX(strKasse)
        If GibtEsDatei(Path.Combine(strDateiPfad, DBF.cDatenbankName & ".DBF")) Then
            IndexErzeugen(strDateiPfad, DBF.cDatenbankName, DBF.cIndexName(0), DBF.cIndexAusdruck(0), True, bIndexPruefen, True, False, 10000, "", bIndexPruefen)
        End If

        DBF = New CHISDSFinVK_Historie_KundenXXX(strKasse)
        If GibtEsDatei(Path.Combine(strDateiPfad, DBF.cDatenbankName & ".DBF")) Then
            IndexErzeugen(strDateiPfad, DBF.cDatenbankName, DBF.cIndexName(0), DBF.cIndexAusdruck(0), True, bIndexPruefen, True, False, 10000, "", bIndexPruefen)
        End If

        DBF = New CHISDSFinVK_Bonkopf_BonNotizXXX(strKasse)
        If GibtEsDatei(Path.Combine(strDateiPfad, DBF.cDatenbankName & ".DBF")) Then
            IndexErzeugen(strDateiPfad, DBF.cDatenbankName, DBF.cIndexName(0), DBF.cIndexAusdruck(0), True, bIndexPruefen, True, False, 10000, "", bIndexPruefen)
        End If

        DBF = New CHISDSFinVK_Bonkopf_UmsatzsteuerXXX(strKasse)
        If GibtEsDatei(Path.Combine(strDateiPfad, DBF.cDatenbankName & ".DBF")) Then
            IndexErzeugen(strDateiPfad, DBF.cDatenbankName, DBF.cIndexName(0), DBF.cIndexAusdruck(0), True, bIndexPruefen, True, False, 10000, "", bIndexPruefen)
        End If

        DBF = New CHISDSFinVK_Bonkopf_ZahlartenXXX(strKasse)
        If GibtEsDatei(Path.Combine(strDateiPfad, DBF.cDatenbankName & ".DBF")) Then
            IndexErzeugen(strDateiPfad, DBF.cDatenbankName, DBF.cIndexName(0), DBF.cIndexAusdruck(0), True, bIndexPruefen, True, False, 10000, "", bIndexPruefen)
        End If

        DBF = New CHISDSFinVK_BonposXXX(strKasse)
        If GibtEsDatei(Path.Combine(strDateiPfad, DBF.cDatenbankName & ".DBF")) Then
            IndexErzeugen(strDateiPfad, DBF.cDatenbankName, DBF.cIndexName(0), DBF.cIndexAusdruck(0), True, bIndexPruefen, True, False, 10000, "", bIndexPruefen)
        End If

        DBF = New CHISDSFinVK_Historie_ArtikelXXX(strKasse)
        If GibtEsDatei(Path.Combine(strDateiPfad, DBF.cDatenbankName & ".DBF")) Then
            IndexErzeugen(strDateiPfad, DBF.cDatenbankName, DBF.cIndexName(0), DBF.cIndexAusdruck(0), True, bIndexPruefen, True, False, 10000, "", bIndexPruefen)
        End If

        DBF = New CHISDSFinVK_Bonpos_UmsatzsteuerXXX(strKasse)
        If GibtEsDatei(Path.Combine(strDateiPfad, DBF.cDatenbankName & ".DBF")) Then
            IndexErzeugen(strDateiPfad, DBF.cDatenbankName, DBF.cIndexName(0), DBF.cIndexAusdruck(0), True, bIndexPruefen, True, False, 10000, "", bIndexPruefen)
        End If

        DBF = New CHISDSFinVK_Bonpos_PreisfindungXXX(strKasse)
        If GibtEsDatei(Path.Combine(strDateiPfad, DBF.cDatenbankName & ".DBF")) Then
            IndexErzeugen(strDateiPfad, DBF.cDatenbankName, DBF.cIndexName(0), DBF.cIndexAusdruck(0), True, bIndexPruefen, True, False, 10000, "", bIndexPruefen)
        End If

        DBF = New CHISDSFinVK_Bon_ReferenzenXXX(strKasse)
        If GibtEsDatei(Path.Combine(strDateiPfad, DBF.cDatenbankName & ".DBF")) Then
            IndexErzeugen(strDateiPfad, DBF.cDatenbankName, DBF.cIndexName(0), DBF.cIndexAusdruck(0), True, bIndexPruefen, True, False, 10000, "", bIndexPruefen)
        End If

        ' The transaction table is the one table here with two indexes, and both are rebuilt. It
        ' is searched by TSE and transaction number in getTransactionInfo and by bon ID in
        ' getTransactionInfo4QRCode.
        DBF = New CHISDSFinVK_Bonkopf_TransaktionXXX(strKasse)
        If GibtEsDatei(Path.Combine(strDateiPfad, DBF.cDatenbankName & ".DBF")) Then
            IndexErzeugen(strDateiPfad, DBF.cDatenbankName, DBF.cIndexName(0), DBF.cIndexAusdruck(0), True, bIndexPruefen, True, False, 10000, "", bIndexPruefen)
            IndexErzeugen(strDateiPfad, DBF.cDatenbankName, DBF.cIndexName(1), DBF.cIndexAusdruck(1), True, bIndexPruefen, True, False, 10000, "", bIndexPruefen)
        End If

        DBF = New CHISDSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX(strKasse)
        If GibtEsDatei(Path.Combine(strDateiPfad, DBF.cDatenbankName & ".DBF")) Then
            IndexErzeugen(strDateiPfad, DBF.cDatenbankName, DBF.cIndexName(0), DBF.cIndexAusdruck(0), True, bIndexPruefen, True, False, 10000, "", bIndexPruefen)
        End If

        DBF = New CHISDSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX(strKasse)
        If GibtEsDatei(Path.Combine(strDateiPfad, DBF.cDatenbankName & ".DBF")) Then
            IndexErzeugen(strDateiPfad, DBF.cDatenbankName, DBF.cIndexName(0), DBF.cIndexAusdruck(0), True, bIndexPruefen, True, False, 10000, "", bIndexPruefen)
        End If

        ' Restores access mode 0 once all tables are done.
        CodeBase.code4accessMode(cb, 0)
    End Sub

    ''' <summary>
    ''' Returns the distinct closure register IDs recorded for strKasse in the closure table, in
    ''' table order, or an empty list if the file does not exist. Fields are compared after TrimEnd
    ''' because DBF character fields come back padded with trailing blanks.
    ''' </summary>
    Public Function getListeDSFinVK_ZKasseID(ByVal strKasse As String, ByVal strDateiPfad As String) As List(Of String)
        Dim lstID As New List(Of String)
        Dim DBF As New CHISDSFinVK_AbschlussXXX(strKasse)

        If IO.File.Exists(IO.Path.Combine(strDateiPfad, DBF.cDatenbankName & ".DBF")) Then
            DBF.OeffneDatei(True, strDateiPfad, False, "", False)
            DBF.GoTop()
            While Not DBF.EOF
                ' Rows of other registers are skipped, and the Contains check keeps each ID once;
                ' e.g. three closures with the same ID add one entry.
                If (DBF.FeldKasseNr.TrimEnd = strKasse AndAlso (Not lstID.Contains(DBF.FeldZKasseID.TrimEnd))) Then
                    lstID.Add(DBF.FeldZKasseID.TrimEnd)
                End If

                DBF.Skip(1)
            End While
            DBF.SchliesseDatei(True)
        End If

        Return lstID
    End Function

    ''' <summary>
    ''' Returns each distinct TSE number from the TSE history table in table order, or an empty list
    ''' if the file is missing. Unlike the closure list above, rows are not filtered by register
    ''' number.
    ''' </summary>
    Public Function getListeDSFinVK_TSEID(ByVal strKasse As String, ByVal strDateiPfad As String) As List(Of UInt16)
        Dim lstTSEID As New List(Of UInt16)
        Dim DBF As New CHISDSFinVK_Historie_TSEXXX(strKasse)

        If IO.File.Exists(IO.Path.Combine(strDateiPfad, DBF.cDatenbankName & ".DBF")) Then
            DBF.OeffneDatei(True, strDateiPfad, False, "", False)
            DBF.GoTop()
            While Not DBF.EOF
                If Not lstTSEID.Contains(DBF.FeldTSEIDInt) Then
                    lstTSEID.Add(DBF.FeldTSEIDInt)
                End If

                DBF.Skip(1)
            End While
            DBF.SchliesseDatei(True)
        End If

        Return lstTSEID
    End Function

    ''' <summary>
    ''' Looks up a transaction by TSE number and transaction number and returns its bon ID, its
    ''' start time both raw and as UTC text, and its start signature counter. All outputs are reset
    ''' first, so on False the caller sees empty strings and zeros. True needs both the file and a
    ''' matching record.
    ''' </summary>
    Public Function getTransactionInfo(ByVal strKasse As String, ByVal strDateiPfad As String, ByVal iTSEID As UInt16, ByVal iTransaktionNr As UInt64, _
                                       ByRef strBonID As String, ByRef iTransaktionStart As UInt64, ByRef strTransaktionStartUTC As String, ByRef iSignaturzaehlerStart As UInt64) As Boolean
        Dim ret As Boolean = False

        strBonID = ""
        iTransaktionStart = 0UL
        strTransaktionStartUTC = ""
        iSignaturzaehlerStart = 0UL

        Dim DBF As New CHISDSFinVK_Bonkopf_TransaktionXXX(strKasse)

        If IO.File.Exists(IO.Path.Combine(strDateiPfad, DBF.cDatenbankName & ".DBF")) Then
            DBF.OeffneDatei(True, strDateiPfad, False, "", False)
            If DBF.SucheTransaktionNr(iTSEID, iTransaktionNr) Then
                strBonID = DBF.FeldBonID.TrimEnd
                iTransaktionStart = DBF.FeldLogTimeStart
                strTransaktionStartUTC = DBF.FeldLogTimeStartUTC.TrimEnd
                iSignaturzaehlerStart = DBF.FeldSignaturzaehlerStart

                ret = True
            End If
            DBF.SchliesseDatei(True)
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Finds the closure whose bon ID range contains strBonID and returns its creation date,
    ''' closure register ID and Z number. Returns True with empty outputs when the bon ID sorts
    ''' after the end of the last closure, i.e. no closure covers it yet. Returns False for a
    ''' missing file, an empty table, or when no range contains the ID.
    ''' </summary>
    Public Function getBonInfo4Referenz_DSFinVK(ByVal strKasse As String, ByVal strDateiPfad As String, ByVal strBonID As String, _
                                                ByRef strZDatum As String, ByRef strZKasseID As String, ByRef iZNr As Integer) As Boolean
        Dim ret As Boolean = False

        strZDatum = ""
        strZKasseID = ""
        iZNr = 0

        Dim DBF As New CHISDSFinVK_AbschlussXXX(strKasse)

        If IO.File.Exists(IO.Path.Combine(strDateiPfad, DBF.cDatenbankName & ".DBF")) Then

            DBF.OeffneDatei(True, strDateiPfad, False, "", False)
            ' Starts at the last record in table order, because both the after-the-last-closure
            ' test and the backward search below begin there.
            DBF.GoBottom()

            ' When BOF is already set at the bottom, ret stays False. Otherwise a bon ID that
            ' compares greater, as text, than this record's end ID gives True with empty outputs,
            ' e.g. "K1/000095" after an end ID of "K1/000090".
            If Not DBF.BOF Then
                ' nur Referenz-Bons ohne Z-Bon berücksichtigen, die später ausgedruckt wurden
                ret = (strBonID > DBF.FeldZEndeID.TrimEnd)
                If Not ret Then
                    ' Walks backwards until a record's start/end range contains the bon ID; e.g.
                    ' "K1/000060" is found in a range "K1/000051" to "K1/000090" before older
                    ' ranges are read. The range test is a plain string comparison, so it depends
                    ' on bon IDs of one register sorting by text in bon order.
                    While (Not DBF.BOF) AndAlso (strZKasseID = String.Empty)
                        If DBF.FeldZStartID.TrimEnd <= strBonID AndAlso DBF.FeldZEndeID.TrimEnd >= strBonID Then
                            strZDatum = DBF.FeldZErstellung.TrimEnd
                            strZKasseID = DBF.FeldZKasseID.TrimEnd
                            iZNr = DBF.FeldZNrInt

                            Exit While
                        End If

                        DBF.Skip(-1)
                    End While

                    ' True only when the matching record has a non-blank closure register ID. A
                    ' match with a blank ID still ends the loop through Exit While, but returns
                    ' False with the date and number filled in.
                    ret = (strZKasseID <> String.Empty)
                End If
            End If

            DBF.SchliesseDatei(True)
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Collects the data for a receipt QR code in three stages, each run only if the previous one
    ''' succeeded. The closure table gives the register serial, the transaction table gives the TSE
    ''' number, process data, counters, times and signature, and the TSE history gives version,
    ''' algorithm, time format, public key and TSE serial numbers. Outputs filled by an earlier
    ''' stage stay set when a later stage fails, so only True means the set is complete.
    ''' </summary>
    Public Function getTransactionInfo4QRCode(ByVal strKasse As String, ByVal strDateiPfad As String, ByVal strBonID As String, _
                                              ByRef strQRCodeVersion As String, ByRef strSerienNrKasse As String, ByRef strProcessTypeTSE As String, ByRef strProcessDataTSE As String, _
                                              ByRef uiTransaktionNr As UInt64, ByRef uiSignaturzaehler As UInt64, ByRef strLogTimeStartUTC As String, ByRef strLogTimeFinishUTC As String, _
                                              ByRef strSignaturAlgorithmus As String, ByRef strZeitformat As String, ByRef strSignatur_Base64 As String, ByRef strPublicKey_Base64 As String, _
                                              ByRef strSerienNrTSE_Base64 As String, ByRef strSerienNrTSE_Octet As String) As Boolean
        Dim ret As Boolean = False
        Dim iTSEID As UInt16 = 0US


        strQRCodeVersion = ""
        strSerienNrKasse = ""
        strProcessTypeTSE = ""
        strProcessDataTSE = ""
        uiTransaktionNr = 0UL
        uiSignaturzaehler = 0UL
        strLogTimeStartUTC = ""
        strLogTimeFinishUTC = ""
        strSignaturAlgorithmus = ""
        strZeitformat = ""
        strSignatur_Base64 = ""
        strPublicKey_Base64 = ""
        strSerienNrTSE_Base64 = ""
        strSerienNrTSE_Octet = ""


        Dim DBF_Abschluss As New CHISDSFinVK_AbschlussXXX(strKasse)

        If IO.File.Exists(IO.Path.Combine(strDateiPfad, DBF_Abschluss.cDatenbankName & ".DBF")) Then
#Region "Kasse ermitteln"
            ' Holds the end ID of the last closure visited without a match. After a scan with no
            ' match, that is the end ID of the last record in table order, which the test after
            ' the loop compares against.
            Dim strLetzterBon As String = ""

            DBF_Abschluss.OeffneDatei(True, strDateiPfad, False, "", False)
            DBF_Abschluss.GoTop()
            ' Scans forward from the first closure, stops at the first range containing the bon ID
            ' and takes that closure's register ID as the register serial. Stage one succeeds if
            ' such a range was found or the bon ID sorts after the last end ID. With an empty
            ' table strLetzterBon stays empty, so any non-empty bon ID passes.
            While (Not DBF_Abschluss.EOF) AndAlso (strSerienNrKasse = String.Empty)
                If DBF_Abschluss.FeldZStartID.TrimEnd <= strBonID AndAlso DBF_Abschluss.FeldZEndeID.TrimEnd >= strBonID Then
                    strSerienNrKasse = DBF_Abschluss.FeldZKasseID.TrimEnd

                    Exit While
                Else
                    strLetzterBon = DBF_Abschluss.FeldZEndeID.TrimEnd
                End If

                DBF_Abschluss.Skip(1)
            End While

            ' nur Referenz-Bons ohne Z-Bon berücksichtigen, die später ausgedruckt wurden
            ret = ((strSerienNrKasse <> String.Empty) OrElse (strBonID > strLetzterBon))

            DBF_Abschluss.SchliesseDatei(True)
#End Region
        End If


        ' wenn es eine Kasse gibt, die die Bedingungen erfüllt, dann gibt es vielleicht einen Bon, der mit einer Transaktionsnummer abgeschlossen wurde (nicht nur Storno-Bons)
        If ret Then
            ' Stage two runs only after stage one succeeded and must set ret again itself, so a
            ' missing transaction file or an unknown bon ID ends the method with False.
            ret = False

#Region "Transaktionsinformationen aus Bonkopf-Transaktion auslesen"
            Dim DBF_Bonkopf_Transaktion As New CHISDSFinVK_Bonkopf_TransaktionXXX(strKasse)

            If IO.File.Exists(IO.Path.Combine(strDateiPfad, DBF_Bonkopf_Transaktion.cDatenbankName & ".DBF")) Then
                DBF_Bonkopf_Transaktion.OeffneDatei(True, strDateiPfad, False, "", False)
                ' Unlike getTransactionInfo, which reports the start signature counter, this stage
                ' returns the end counter and both the start and finish UTC times.
                If DBF_Bonkopf_Transaktion.SucheBonID(strBonID) Then
                    iTSEID = DBF_Bonkopf_Transaktion.FeldTSEIDInt
                    strProcessTypeTSE = DBF_Bonkopf_Transaktion.FeldProcessType.TrimEnd
                    strProcessDataTSE = DBF_Bonkopf_Transaktion.FeldProcessData.TrimEnd
                    uiTransaktionNr = DBF_Bonkopf_Transaktion.FeldTransaktionNrInt
                    uiSignaturzaehler = DBF_Bonkopf_Transaktion.FeldSignaturzaehlerEnde
                    strLogTimeStartUTC = DBF_Bonkopf_Transaktion.FeldLogTimeStartUTC.TrimEnd
                    strLogTimeFinishUTC = DBF_Bonkopf_Transaktion.FeldLogTimeEndeUTC.TrimEnd
                    strSignatur_Base64 = DBF_Bonkopf_Transaktion.FeldSignatur.TrimEnd
                    ret = True
                End If
                DBF_Bonkopf_Transaktion.SchliesseDatei(True)
            End If
#End Region
        End If

        If ret Then
            ret = False
            ' A TSE number of 0 from stage two skips stage three, and the method returns False
            ' without opening the history table.
            If iTSEID > 0US Then

#Region "TSE-Informationen aus Historie-TSE auslesen"
                Dim DBF_Historie_TSE As New CHISDSFinVK_Historie_TSEXXX(strKasse)

                If IO.File.Exists(IO.Path.Combine(strDateiPfad, DBF_Historie_TSE.cDatenbankName & ".DBF")) Then
                    DBF_Historie_TSE.OeffneDatei(True, strDateiPfad, False, "", False)
                    If DBF_Historie_TSE.SucheHistorieTSE(strBonID, iTSEID) Then
                        strQRCodeVersion = DBF_Historie_TSE.FeldQRCodeVersion.TrimEnd
                        strSignaturAlgorithmus = DBF_Historie_TSE.FeldSignaturAlgorithmus.TrimEnd
                        strZeitformat = DBF_Historie_TSE.FeldZeitformat.TrimEnd
                        strPublicKey_Base64 = DBF_Historie_TSE.FeldPublicKey.TrimEnd
                        strSerienNrTSE_Base64 = DBF_Historie_TSE.FeldSerienNrTSE_Base64.TrimEnd
                        strSerienNrTSE_Octet = DBF_Historie_TSE.FeldSerienNrTSE_Octet.TrimEnd
                        ret = True
                    End If
                    DBF_Historie_TSE.SchliesseDatei(True)
                End If
#End Region
            End If
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Converts a country entry to a three-letter ISO 3166 code. The input is upper-cased, looked
    ''' up once in CHISLaender through ISO3166ZuLKZ with length 3, and cached. An empty result then
    ''' falls back, in order, to "DEU" for the spellings in m_listLaenderDEU, to "DEU" for an empty
    ''' input, to the input itself, or to an empty string, each step switchable by its flag. With
    ''' the defaults, an unknown "xy" gives "XY".
    ''' </summary>
    Public Function getLand_ISO3166_ALPHA3(ByVal strLand As String, ByVal strDateiPfad As String, Optional ByVal bFallbackListeDEU As Boolean = True, Optional ByVal bFallbackLeerDEU As Boolean = True, Optional ByVal bFallbackLand As Boolean = True) As String
        strLand = strLand.ToUpper()
        If Not m_slistLaender_ISO3166_ALPHA3.ContainsKey(strLand) Then
            ' The key is added with "" before any lookup, so an empty input never touches the
            ' table, and a failed lookup is cached as "" too.
            m_slistLaender_ISO3166_ALPHA3.Add(strLand, "")
            If strLand <> String.Empty Then
                ' The table is opened from strDateiPfad only for a key not yet cached; a different
                ' strDateiPfad on a later call does not refresh keys already cached.
                Dim DBF As New CHISLaender(strDateiPfad)
                DBF.OeffneDatei(True, strDateiPfad, False, "", False)
                m_slistLaender_ISO3166_ALPHA3(strLand) = DBF.ISO3166ZuLKZ(strLand, 3)
                DBF.SchliesseDatei(True)
            End If
        End If
        ' A non-empty cached code wins over every fallback, so the flags matter only when the
        ' lookup found nothing; e.g. "de" gives the table's code if it has one, otherwise "DEU"
        ' through the list.
        If m_slistLaender_ISO3166_ALPHA3(strLand) <> String.Empty Then
            getLand_ISO3166_ALPHA3 = m_slistLaender_ISO3166_ALPHA3(strLand)
        ElseIf bFallbackListeDEU AndAlso m_listLaenderDEU.Contains(strLand) Then
            getLand_ISO3166_ALPHA3 = "DEU"
        ElseIf bFallbackLeerDEU AndAlso strLand = String.Empty Then
            getLand_ISO3166_ALPHA3 = "DEU"
        ElseIf bFallbackLand Then
            getLand_ISO3166_ALPHA3 = strLand
        Else
            getLand_ISO3166_ALPHA3 = ""
        End If
    End Function

End Module
End Namespace
