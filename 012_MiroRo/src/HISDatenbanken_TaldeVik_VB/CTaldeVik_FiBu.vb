' Maps booking kinds to integer codes: an enum of single codes from 1 to 97, plus seven numbered
' families starting at 1000, 2000, 3000, 4000, 4500, 5000 and 5500. Each family has a hole
' function and an ist function. The hole function builds a code as base plus a number. The ist
' function tests whether a code lies in the family's inclusive range, from its base member to its
' last numbered member. A hole result passes the matching ist test only when the number is 0 to 99
' for Artikelart, Entnahme and Einlage, or 0 to 10 for the four credit-card and foreign-currency
' families. The module holds no state, so the functions can be called in any order.
Namespace HISDatenbanken_TaldeVik_VB


Public Module CTaldeVik_FiBu

    ''' <summary>
    ''' Adds iArt to 1000 and casts the sum to BuchungsArt. The cast does not check that the sum
    ''' names a member: iArt = 5 gives 1005 (Artikelart05) and iArt = 0 gives the base Artikelart.
    ''' iArt = 150 gives the unnamed 1150, which istBuchungArtikelart rejects. iArt = -999 gives 1,
    ''' which is Schecks.
    ''' </summary>
    Public Function holeBuchungsartArtikelart(ByVal iArt As Integer) As BuchungsArt
        Try
            holeBuchungsartArtikelart = CType(1000 + iArt, BuchungsArt)
        Catch ex As Exception
            holeBuchungsartArtikelart = BuchungsArt.Artikelart
        End Try
    End Function

    ''' <summary>
    ''' Inclusive range test on the numeric code, 1000 through 1099, so the bare base Artikelart
    ''' counts as well. Every single code below 1000 returns False, and so does 1100, which comes
    ''' from holeBuchungsartArtikelart(100).
    ''' </summary>
    Public Function istBuchungArtikelart(ByVal iBuchungsArt As BuchungsArt) As Boolean
        If (iBuchungsArt >= BuchungsArt.Artikelart) AndAlso (iBuchungsArt <= BuchungsArt.Artikelart99) Then
            istBuchungArtikelart = True
        Else
            istBuchungArtikelart = False
        End If
    End Function

    ''' <summary>
    ''' Same scheme with base 2000: iArt = 12 gives 2012 (Entnahme12). Because the families sit 1000
    ''' apart, iArt = 1000 yields 3000, the Einlage base, so a number outside 0 to 99 can land in
    ''' another family without any error.
    ''' </summary>
    Public Function holeBuchungsartEntnahme(ByVal iArt As Integer) As BuchungsArt
        Try
            holeBuchungsartEntnahme = CType(2000 + iArt, BuchungsArt)
        Catch ex As Exception
            holeBuchungsartEntnahme = BuchungsArt.Entnahme
        End Try
    End Function

    ''' <summary>
    ''' Accepts 2000 to 2099 inclusive; the codes 2100 to 2999 belong to no family and return False
    ''' from every ist function in this module.
    ''' </summary>
    Public Function istBuchungEntnahme(ByVal iBuchungsArt As BuchungsArt) As Boolean
        If (iBuchungsArt >= BuchungsArt.Entnahme) AndAlso (iBuchungsArt <= BuchungsArt.Entnahme99) Then
            istBuchungEntnahme = True
        Else
            istBuchungEntnahme = False
        End If
    End Function

    ''' <summary>
    ''' Base 3000: iArt = 99 gives 3099 (Einlage99), the last value istBuchungEinlage accepts, while
    ''' iArt = 100 gives 3100, which none of the ist functions accept.
    ''' </summary>
    Public Function holeBuchungsartEinlage(ByVal iArt As Integer) As BuchungsArt
        Try
            holeBuchungsartEinlage = CType(3000 + iArt, BuchungsArt)
        Catch ex As Exception
            holeBuchungsartEinlage = BuchungsArt.Einlage
        End Try
    End Function

    ''' <summary>
    ''' Tests 3000 to 3099 inclusive, the last of the three families that have one hundred numbered
    ''' slots after the base.
    ''' </summary>
    Public Function istBuchungEinlage(ByVal iBuchungsArt As BuchungsArt) As Boolean
        If (iBuchungsArt >= BuchungsArt.Einlage) AndAlso (iBuchungsArt <= BuchungsArt.Einlage99) Then
            istBuchungEinlage = True
        Else
            istBuchungEinlage = False
        End If
    End Function

    ''' <summary>
    ''' Base 4000 with only ten numbered slots: iArt 0 to 10 map to Kreditkarte through
    ''' Kreditkarte10. iArt = 11 gives 4011, which istBuchungKreditkarte rejects. iArt = 500 gives
    ''' 4500, the KreditkarteDifferenz base.
    ''' </summary>
    Public Function holeBuchungsartKreditkarte(ByVal iArt As Integer) As BuchungsArt
        Try
            holeBuchungsartKreditkarte = CType(4000 + iArt, BuchungsArt)
        Catch ex As Exception
            holeBuchungsartKreditkarte = BuchungsArt.Kreditkarte
        End Try
    End Function

    ''' <summary>
    ''' The upper bound is Kreditkarte10 (4010), not 4099, so new enum members above 4010 would not
    ''' be recognized unless this bound moves with them.
    ''' </summary>
    Public Function istBuchungKreditkarte(ByVal iBuchungsArt As BuchungsArt) As Boolean
        If (iBuchungsArt >= BuchungsArt.Kreditkarte) AndAlso (iBuchungsArt <= BuchungsArt.Kreditkarte10) Then
            istBuchungKreditkarte = True
        Else
            istBuchungKreditkarte = False
        End If
    End Function

    ''' <summary>
    ''' The offset is 4500, so slot n here and slot n of Kreditkarte differ by exactly 500:
    ''' Kreditkarte3 is 4003 and KreditkarteDifferenz3 is 4503.
    ''' </summary>
    Public Function holeBuchungsartKreditkarteDifferenz(ByVal iArt As Integer) As BuchungsArt
        Try
            holeBuchungsartKreditkarteDifferenz = CType(4500 + iArt, BuchungsArt)
        Catch ex As Exception
            holeBuchungsartKreditkarteDifferenz = BuchungsArt.KreditkarteDifferenz
        End Try
    End Function

    ''' <summary>
    ''' Accepts 4500 to 4510 inclusive; the unused gap 4011 to 4499 keeps this test and
    ''' istBuchungKreditkarte from both returning True for the same code.
    ''' </summary>
    Public Function istBuchungKreditkarteDifferenz(ByVal iBuchungsArt As BuchungsArt) As Boolean
        If (iBuchungsArt >= BuchungsArt.KreditkarteDifferenz) AndAlso (iBuchungsArt <= BuchungsArt.KreditkarteDifferenz10) Then
            istBuchungKreditkarteDifferenz = True
        Else
            istBuchungKreditkarteDifferenz = False
        End If
    End Function

    ''' <summary>
    ''' Base 5000 with ten numbered slots: iArt = 7 gives 5007 (Fremdwaehrung7), and iArt = 11 gives
    ''' 5011, which matches no member and no range.
    ''' </summary>
    Public Function holeBuchungsartFremdwaehrung(ByVal iArt As Integer) As BuchungsArt
        Try
            holeBuchungsartFremdwaehrung = CType(5000 + iArt, BuchungsArt)
        Catch ex As Exception
            holeBuchungsartFremdwaehrung = BuchungsArt.Fremdwaehrung
        End Try
    End Function

    ''' <summary>
    ''' Accepts 5000 to 5010 inclusive, with the same width as the Kreditkarte test.
    ''' </summary>
    Public Function istBuchungFremdwaehrung(ByVal iBuchungsArt As BuchungsArt) As Boolean
        If (iBuchungsArt >= BuchungsArt.Fremdwaehrung) AndAlso (iBuchungsArt <= BuchungsArt.Fremdwaehrung10) Then
            istBuchungFremdwaehrung = True
        Else
            istBuchungFremdwaehrung = False
        End If
    End Function

    ''' <summary>
    ''' Base 5500, again 500 above its partner family: iArt = 10 gives 5510
    ''' (FremdwaehrungDifferenz10), the last slot the matching test accepts.
    ''' </summary>
    Public Function holeBuchungsartFremdwaehrungDifferenz(ByVal iArt As Integer) As BuchungsArt
        Try
            holeBuchungsartFremdwaehrungDifferenz = CType(5500 + iArt, BuchungsArt)
        Catch ex As Exception
            holeBuchungsartFremdwaehrungDifferenz = BuchungsArt.FremdwaehrungDifferenz
        End Try
    End Function

    ''' <summary>
    ''' Accepts 5500 to 5510 inclusive; 5510 is the highest enum value, so no ist function accepts
    ''' any code above it.
    ''' </summary>
    Public Function istBuchungFremdwaehrungDifferenz(ByVal iBuchungsArt As BuchungsArt) As Boolean
        If (iBuchungsArt >= BuchungsArt.FremdwaehrungDifferenz) AndAlso (iBuchungsArt <= BuchungsArt.FremdwaehrungDifferenz10) Then
            istBuchungFremdwaehrungDifferenz = True
        Else
            istBuchungFremdwaehrungDifferenz = False
        End If
    End Function

    ''' <summary>
    ''' The single codes up to 97 are compared by exact value. From 1000 on, each run's first member
    ''' is the base used by a hole function and its last member is the upper bound of the matching
    ''' ist test. Renumbering a base or a last member therefore changes what those functions produce
    ''' and accept. No member uses 8 or 12.
    ''' </summary>
    Public Enum BuchungsArt
        Schecks = 1
        Lastschriften_Postcard = 2
        ecCash_ecDirekt = 3
        Bargeldabschoepfung_Bankeinzahlung = 4
        Rechnungen_ausgestellt = 5
        Geschenkgutscheine_eingeloest = 6
        Warengutschriften_eingeloest = 7
        Geschenkgutscheine_ausgestellt = 9

        Warengutschriften_ausgestellt = 10

        Anzahlungen_geleistet = 11

        ''' <summary>
        ''' MwSt1 to MwSt3 take 13 to 15, but their alt counterparts sit at 41, 42 and 71, so these
        ''' tax codes do not form one contiguous range.
        ''' </summary>
        Erloese_MwSt1 = 13
        Erloese_MwSt2 = 14
        Erloese_MwSt3 = 15

        WIR = 16
        Sozialscheinzahlungen = 17


        ''' <summary>
        ''' These Differenz codes pair with earlier codes by name only, with no fixed offset:
        ''' Schecks is 1 but Schecks_Differenz is 19, and ecCash_ecDirekt is 3 but its Differenz is
        ''' 22.
        ''' </summary>
        Bargeld_Differenz = 18
        Schecks_Differenz = 19
        Geschenkgutschein_Differenz = 20
        Warengutschriften_Differenz = 21
        ecCash_ecDirekt_Differenz = 22
        Lastschriften_Postcard_Differenz = 23

        ' 24,25 obsolet


        TGutscheine_ausgestellt = 26
        TGutscheine_eingeloest_Buchung1 = 27
        TGutscheine_Differenz = 28
        Werbegutscheine_eingeloest = 29
        Werbegutscheine_Differenz = 30
        Rabattgutscheine_eingeloest = 31
        Rabattgutscheine_Differenz = 32
        TGutscheine_eingeloest_Buchung2 = 33
        Rueckueberweisungen_Differenz = 34

        ELV = 35
        ELV_Differenz = 36

        OnlineLastschrift = 37
        OnlineLastschrift_Differenz = 38

        POZ = 39
        POZ_Differenz = 40

        Erloese_MwSt1alt = 41
        Erloese_MwSt2alt = 42

        Restzahlung_offen = 43
        Restzahlung_geleistet = 44

        Lieferscheine = 45

        Zebra_Umsatz_brutto_incl_MwSt = 46
        Zebra_Rabatte = 47
        Zebra_Kassendifferenz = 48
        Zebra_IstEinzahlung = 49
        Zebra_MwStAktuell = 50

        Rueckueberweisungen = 51
        Rundungsverluste = 52

        ''' <summary>
        ''' The eGS04 members (53 to 66), eGS05 (67 to 69), eGS06 (73 to 75) and eGS07 (76 to 78)
        ''' are single codes; no ist function groups them, so callers must compare exact values.
        ''' </summary>
        eGS04_Geschenkgutscheine_ausgestellt = 53
        eGS04_Geschenkgutscheine_eingeloest = 54
        eGS04_Geschenkgutscheine_Differenz = 55
        eGS04_Warengutschriften_ausgestellt = 56
        eGS04_Warengutschriften_eingeloest = 57
        eGS04_Warengutschriften_Differenz = 58
        eGS04_Rabattgutscheine_eingeloest = 59
        eGS04_Rabattgutscheine_Differenz = 60
        eGS04_Werbegutscheine_eingeloest = 61
        eGS04_Werbegutscheine_Differenz = 62
        eGS04_TGutscheine_ausgestellt = 63
        eGS04_TGutscheine_eingeloest_Buchung1 = 64
        eGS04_TGutscheine_eingeloest_Buchung2 = 65
        eGS04_TGutscheine_Differenz = 66

        eGS05_Geschenkgutscheine_ausgestellt = 67
        eGS05_Geschenkgutscheine_eingeloest = 68
        eGS05_Geschenkgutscheine_Differenz = 69

        Wechselgeldaenderungen = 70

        Erloese_MwSt3alt = 71

        Erloese_MwSt0_MwStRueckerstattung = 72

        eGS06_Geschenkgutscheine_ausgestellt = 73
        eGS06_Geschenkgutscheine_eingeloest = 74
        eGS06_Geschenkgutscheine_Differenz = 75

        eGS07_Geschenkgutscheine_ausgestellt = 76
        eGS07_Geschenkgutscheine_eingeloest = 77
        eGS07_Geschenkgutscheine_Differenz = 78

        ''' <summary>
        ''' The Einzweck members fill 79 to 92, with MwSt1 and MwSt1alt variants for both issuance
        ''' revenue and Differenz.
        ''' </summary>
        Einzweck_Geschenkgutscheine_Erloese_MwSt1 = 79
        Einzweck_Geschenkgutscheine_Erloese_MwSt1alt = 80

        Einzweck_Geschenkgutscheine_ausgestellt = 81
        Einzweck_Geschenkgutscheine_eingeloest = 82
        Einzweck_Geschenkgutscheine_Differenz = 83

        Einzweck_Warengutschriften_Erloese_MwSt1 = 84
        Einzweck_Warengutschriften_Erloese_MwSt1alt = 85

        Einzweck_Warengutschriften_ausgestellt = 86
        Einzweck_Warengutschriften_eingeloest = 87
        Einzweck_Warengutschriften_Differenz = 88

        Einzweck_Geschenkgutscheine_Differenz_MwSt1 = 89
        Einzweck_Geschenkgutscheine_Differenz_MwSt1alt = 90

        Einzweck_Warengutschriften_Differenz_MwSt1 = 91
        Einzweck_Warengutschriften_Differenz_MwSt1alt = 92

        Werbegutscheine_Nachlass_eingeloest = 93
        Werbegutscheine_Nachlass_Differenz = 94

        Rabattgutscheine_Nachlass_eingeloest = 95
        Rabattgutscheine_Nachlass_Differenz = 96

        ''' <summary>
        ''' At 97 this is the highest single code; 98 to 999 are unused, so the single codes never
        ''' overlap the first family range.
        ''' </summary>
        Bargeld_Differenz_Tagesbeginn = 97

        ''' <summary>
        ''' Artikelart serves as the base added by holeBuchungsartArtikelart and as the lower bound
        ''' of istBuchungArtikelart; Artikelart99 is the upper bound.
        ''' </summary>
        Artikelart = 1000
        Artikelart01 = 1001 ' HIS-16214
        Artikelart02 = 1002 ' HIS-16214
        Artikelart03 = 1003 ' HIS-16214
        Artikelart04 = 1004 ' HIS-16214
        Artikelart05 = 1005 ' HIS-16214
        Artikelart06 = 1006 ' HIS-16214
        Artikelart07 = 1007 ' HIS-16214
        Artikelart08 = 1008 ' HIS-16214
        Artikelart09 = 1009 ' HIS-16214

        Artikelart10 = 1010 ' HIS-16214
        Artikelart11 = 1011 ' HIS-16214
        Artikelart12 = 1012 ' HIS-16214
        Artikelart13 = 1013 ' HIS-16214
        Artikelart14 = 1014 ' HIS-16214
        Artikelart15 = 1015 ' HIS-16214
        Artikelart16 = 1016 ' HIS-16214
        Artikelart17 = 1017 ' HIS-16214
        Artikelart18 = 1018 ' HIS-16214
        Artikelart19 = 1019 ' HIS-16214

        Artikelart20 = 1020 ' HIS-16214
        Artikelart21 = 1021 ' HIS-16214
        Artikelart22 = 1022 ' HIS-16214
        Artikelart23 = 1023 ' HIS-16214
        Artikelart24 = 1024 ' HIS-16214
        Artikelart25 = 1025 ' HIS-16214
        Artikelart26 = 1026 ' HIS-16214
        Artikelart27 = 1027 ' HIS-16214
        Artikelart28 = 1028 ' HIS-16214
        Artikelart29 = 1029 ' HIS-16214

        Artikelart30 = 1030 ' HIS-16214
        Artikelart31 = 1031 ' HIS-16214
        Artikelart32 = 1032 ' HIS-16214
        Artikelart33 = 1033 ' HIS-16214
        Artikelart34 = 1034 ' HIS-16214
        Artikelart35 = 1035 ' HIS-16214
        Artikelart36 = 1036 ' HIS-16214
        Artikelart37 = 1037 ' HIS-16214
        Artikelart38 = 1038 ' HIS-16214
        Artikelart39 = 1039 ' HIS-16214

        Artikelart40 = 1040 ' HIS-16214
        Artikelart41 = 1041 ' HIS-16214
        Artikelart42 = 1042 ' HIS-16214
        Artikelart43 = 1043 ' HIS-16214
        Artikelart44 = 1044 ' HIS-16214
        Artikelart45 = 1045 ' HIS-16214
        Artikelart46 = 1046 ' HIS-16214
        Artikelart47 = 1047 ' HIS-16214
        Artikelart48 = 1048 ' HIS-16214
        Artikelart49 = 1049 ' HIS-16214

        Artikelart50 = 1050 ' HIS-16214
        Artikelart51 = 1051 ' HIS-16214
        Artikelart52 = 1052 ' HIS-16214
        Artikelart53 = 1053 ' HIS-16214
        Artikelart54 = 1054 ' HIS-16214
        Artikelart55 = 1055 ' HIS-16214
        Artikelart56 = 1056 ' HIS-16214
        Artikelart57 = 1057 ' HIS-16214
        Artikelart58 = 1058 ' HIS-16214
        Artikelart59 = 1059 ' HIS-16214
        Artikelart60 = 1060 ' HIS-16214
        Artikelart61 = 1061 ' HIS-16214
        Artikelart62 = 1062 ' HIS-16214
        Artikelart63 = 1063 ' HIS-16214
        Artikelart64 = 1064 ' HIS-16214
        Artikelart65 = 1065 ' HIS-16214
        Artikelart66 = 1066 ' HIS-16214
        Artikelart67 = 1067 ' HIS-16214
        Artikelart68 = 1068 ' HIS-16214
        Artikelart69 = 1069 ' HIS-16214
        Artikelart70 = 1070 ' HIS-16214
        Artikelart71 = 1071 ' HIS-16214
        Artikelart72 = 1072 ' HIS-16214
        Artikelart73 = 1073 ' HIS-16214
        Artikelart74 = 1074 ' HIS-16214
        Artikelart75 = 1075 ' HIS-16214
        Artikelart76 = 1076 ' HIS-16214
        Artikelart77 = 1077 ' HIS-16214
        Artikelart78 = 1078 ' HIS-16214
        Artikelart79 = 1079 ' HIS-16214
        Artikelart80 = 1080 ' HIS-16214
        Artikelart81 = 1081 ' HIS-16214
        Artikelart82 = 1082 ' HIS-16214
        Artikelart83 = 1083 ' HIS-16214
        Artikelart84 = 1084 ' HIS-16214
        Artikelart85 = 1085 ' HIS-16214
        Artikelart86 = 1086 ' HIS-16214
        Artikelart87 = 1087 ' HIS-16214
        Artikelart88 = 1088 ' HIS-16214
        Artikelart89 = 1089 ' HIS-16214
        Artikelart90 = 1090 ' HIS-16214
        Artikelart91 = 1091 ' HIS-16214
        Artikelart92 = 1092 ' HIS-16214
        Artikelart93 = 1093 ' HIS-16214
        Artikelart94 = 1094 ' HIS-16214
        Artikelart95 = 1095 ' HIS-16214
        Artikelart96 = 1096 ' HIS-16214
        Artikelart97 = 1097 ' HIS-16214
        Artikelart98 = 1098 ' HIS-16214
        Artikelart99 = 1099 ' HIS-16214

        ''' <summary>
        ''' Entnahme (2000) and Entnahme99 (2099) are the bounds used by istBuchungEntnahme.
        ''' </summary>
        Entnahme = 2000
        Entnahme01 = 2001 ' HIS-16214
        Entnahme02 = 2002 ' HIS-16214
        Entnahme03 = 2003 ' HIS-16214
        Entnahme04 = 2004 ' HIS-16214
        Entnahme05 = 2005 ' HIS-16214
        Entnahme06 = 2006 ' HIS-16214
        Entnahme07 = 2007 ' HIS-16214
        Entnahme08 = 2008 ' HIS-16214
        Entnahme09 = 2009 ' HIS-16214

        Entnahme10 = 2010 ' HIS-16214
        Entnahme11 = 2011 ' HIS-16214
        Entnahme12 = 2012 ' HIS-16214
        Entnahme13 = 2013 ' HIS-16214
        Entnahme14 = 2014 ' HIS-16214
        Entnahme15 = 2015 ' HIS-16214
        Entnahme16 = 2016 ' HIS-16214
        Entnahme17 = 2017 ' HIS-16214
        Entnahme18 = 2018 ' HIS-16214
        Entnahme19 = 2019 ' HIS-16214

        Entnahme20 = 2020 ' HIS-16214
        Entnahme21 = 2021 ' HIS-16214
        Entnahme22 = 2022 ' HIS-16214
        Entnahme23 = 2023 ' HIS-16214
        Entnahme24 = 2024 ' HIS-16214
        Entnahme25 = 2025 ' HIS-16214
        Entnahme26 = 2026 ' HIS-16214
        Entnahme27 = 2027 ' HIS-16214
        Entnahme28 = 2028 ' HIS-16214
        Entnahme29 = 2029 ' HIS-16214

        Entnahme30 = 2030 ' HIS-16214
        Entnahme31 = 2031 ' HIS-16214
        Entnahme32 = 2032 ' HIS-16214
        Entnahme33 = 2033 ' HIS-16214
        Entnahme34 = 2034 ' HIS-16214
        Entnahme35 = 2035 ' HIS-16214
        Entnahme36 = 2036 ' HIS-16214
        Entnahme37 = 2037 ' HIS-16214
        Entnahme38 = 2038 ' HIS-16214
        Entnahme39 = 2039 ' HIS-16214

        Entnahme40 = 2040 ' HIS-16214
        Entnahme41 = 2041 ' HIS-16214
        Entnahme42 = 2042 ' HIS-16214
        Entnahme43 = 2043 ' HIS-16214
        Entnahme44 = 2044 ' HIS-16214
        Entnahme45 = 2045 ' HIS-16214
        Entnahme46 = 2046 ' HIS-16214
        Entnahme47 = 2047 ' HIS-16214
        Entnahme48 = 2048 ' HIS-16214
        Entnahme49 = 2049 ' HIS-16214

        Entnahme50 = 2050 ' HIS-16214
        Entnahme51 = 2051 ' HIS-16214
        Entnahme52 = 2052 ' HIS-16214
        Entnahme53 = 2053 ' HIS-16214
        Entnahme54 = 2054 ' HIS-16214
        Entnahme55 = 2055 ' HIS-16214
        Entnahme56 = 2056 ' HIS-16214
        Entnahme57 = 2057 ' HIS-16214
        Entnahme58 = 2058 ' HIS-16214
        Entnahme59 = 2059 ' HIS-16214

        Entnahme60 = 2060 ' HIS-16214
        Entnahme61 = 2061 ' HIS-16214
        Entnahme62 = 2062 ' HIS-16214
        Entnahme63 = 2063 ' HIS-16214
        Entnahme64 = 2064 ' HIS-16214
        Entnahme65 = 2065 ' HIS-16214
        Entnahme66 = 2066 ' HIS-16214
        Entnahme67 = 2067 ' HIS-16214
        Entnahme68 = 2068 ' HIS-16214
        Entnahme69 = 2069 ' HIS-16214

        Entnahme70 = 2070 ' HIS-16214
        Entnahme71 = 2071 ' HIS-16214
        Entnahme72 = 2072 ' HIS-16214
        Entnahme73 = 2073 ' HIS-16214
        Entnahme74 = 2074 ' HIS-16214
        Entnahme75 = 2075 ' HIS-16214
        Entnahme76 = 2076 ' HIS-16214
        Entnahme77 = 2077 ' HIS-16214
        Entnahme78 = 2078 ' HIS-16214
        Entnahme79 = 2079 ' HIS-16214

        Entnahme80 = 2080 ' HIS-16214
        Entnahme81 = 2081 ' HIS-16214
        Entnahme82 = 2082 ' HIS-16214
        Entnahme83 = 2083 ' HIS-16214
        Entnahme84 = 2084 ' HIS-16214
        Entnahme85 = 2085 ' HIS-16214
        Entnahme86 = 2086 ' HIS-16214
        Entnahme87 = 2087 ' HIS-16214
        Entnahme88 = 2088 ' HIS-16214
        Entnahme89 = 2089 ' HIS-16214

        Entnahme90 = 2090 ' HIS-16214
        Entnahme91 = 2091 ' HIS-16214
        Entnahme92 = 2092 ' HIS-16214
        Entnahme93 = 2093 ' HIS-16214
        Entnahme94 = 2094 ' HIS-16214
        Entnahme95 = 2095 ' HIS-16214
        Entnahme96 = 2096 ' HIS-16214
        Entnahme97 = 2097 ' HIS-16214
        Entnahme98 = 2098 ' HIS-16214
        Entnahme99 = 2099 ' HIS-16214

        ''' <summary>
        ''' Einlage (3000) and Einlage99 (3099) are the bounds used by istBuchungEinlage.
        ''' </summary>
        Einlage = 3000
        Einlage01 = 3001 ' HIS-16214
        Einlage02 = 3002 ' HIS-16214
        Einlage03 = 3003 ' HIS-16214
        Einlage04 = 3004 ' HIS-16214
        Einlage05 = 3005 ' HIS-16214
        Einlage06 = 3006 ' HIS-16214
        Einlage07 = 3007 ' HIS-16214
        Einlage08 = 3008 ' HIS-16214
        Einlage09 = 3009 ' HIS-16214

        Einlage10 = 3010 ' HIS-16214
        Einlage11 = 3011 ' HIS-16214
        Einlage12 = 3012 ' HIS-16214
        Einlage13 = 3013 ' HIS-16214
        Einlage14 = 3014 ' HIS-16214
        Einlage15 = 3015 ' HIS-16214
        Einlage16 = 3016 ' HIS-16214
        Einlage17 = 3017 ' HIS-16214
        Einlage18 = 3018 ' HIS-16214
        Einlage19 = 3019 ' HIS-16214

        Einlage20 = 3020 ' HIS-16214
        Einlage21 = 3021 ' HIS-16214
        Einlage22 = 3022 ' HIS-16214
        Einlage23 = 3023 ' HIS-16214
        Einlage24 = 3024 ' HIS-16214
        Einlage25 = 3025 ' HIS-16214
        Einlage26 = 3026 ' HIS-16214
        Einlage27 = 3027 ' HIS-16214
        Einlage28 = 3028 ' HIS-16214
        Einlage29 = 3029 ' HIS-16214

        Einlage30 = 3030 ' HIS-16214
        Einlage31 = 3031 ' HIS-16214
        Einlage32 = 3032 ' HIS-16214
        Einlage33 = 3033 ' HIS-16214
        Einlage34 = 3034 ' HIS-16214
        Einlage35 = 3035 ' HIS-16214
        Einlage36 = 3036 ' HIS-16214
        Einlage37 = 3037 ' HIS-16214
        Einlage38 = 3038 ' HIS-16214
        Einlage39 = 3039 ' HIS-16214

        Einlage40 = 3040 ' HIS-16214
        Einlage41 = 3041 ' HIS-16214
        Einlage42 = 3042 ' HIS-16214
        Einlage43 = 3043 ' HIS-16214
        Einlage44 = 3044 ' HIS-16214
        Einlage45 = 3045 ' HIS-16214
        Einlage46 = 3046 ' HIS-16214
        Einlage47 = 3047 ' HIS-16214
        Einlage48 = 3048 ' HIS-16214
        Einlage49 = 3049 ' HIS-16214

        Einlage50 = 3050 ' HIS-16214
        Einlage51 = 3051 ' HIS-16214
        Einlage52 = 3052 ' HIS-16214
        Einlage53 = 3053 ' HIS-16214
        Einlage54 = 3054 ' HIS-16214
        Einlage55 = 3055 ' HIS-16214
        Einlage56 = 3056 ' HIS-16214
        Einlage57 = 3057 ' HIS-16214
        Einlage58 = 3058 ' HIS-16214
        Einlage59 = 3059 ' HIS-16214

        Einlage60 = 3060 ' HIS-16214
        Einlage61 = 3061 ' HIS-16214
        Einlage62 = 3062 ' HIS-16214
        Einlage63 = 3063 ' HIS-16214
        Einlage64 = 3064 ' HIS-16214
        Einlage65 = 3065 ' HIS-16214
        Einlage66 = 3066 ' HIS-16214
        Einlage67 = 3067 ' HIS-16214
        Einlage68 = 3068 ' HIS-16214
        Einlage69 = 3069 ' HIS-16214

        Einlage70 = 3070 ' HIS-16214
        Einlage71 = 3071 ' HIS-16214
        Einlage72 = 3072 ' HIS-16214
        Einlage73 = 3073 ' HIS-16214
        Einlage74 = 3074 ' HIS-16214
        Einlage75 = 3075 ' HIS-16214
        Einlage76 = 3076 ' HIS-16214
        Einlage77 = 3077 ' HIS-16214
        Einlage78 = 3078 ' HIS-16214
        Einlage79 = 3079 ' HIS-16214

        Einlage80 = 3080 ' HIS-16214
        Einlage81 = 3081 ' HIS-16214
        Einlage82 = 3082 ' HIS-16214
        Einlage83 = 3083 ' HIS-16214
        Einlage84 = 3084 ' HIS-16214
        Einlage85 = 3085 ' HIS-16214
        Einlage86 = 3086 ' HIS-16214
        Einlage87 = 3087 ' HIS-16214
        Einlage88 = 3088 ' HIS-16214
        Einlage89 = 3089 ' HIS-16214

        Einlage90 = 3090 ' HIS-16214
        Einlage91 = 3091 ' HIS-16214
        Einlage92 = 3092 ' HIS-16214
        Einlage93 = 3093 ' HIS-16214
        Einlage94 = 3094 ' HIS-16214
        Einlage95 = 3095 ' HIS-16214
        Einlage96 = 3096 ' HIS-16214
        Einlage97 = 3097 ' HIS-16214
        Einlage98 = 3098 ' HIS-16214
        Einlage99 = 3099 ' HIS-16214

        ''' <summary>
        ''' From here on the slots are numbered without a leading zero (Kreditkarte1, not
        ''' Kreditkarte01), and each family stops at 10.
        ''' </summary>
        Kreditkarte = 4000
        Kreditkarte1 = 4001
        Kreditkarte2 = 4002
        Kreditkarte3 = 4003
        Kreditkarte4 = 4004
        Kreditkarte5 = 4005
        Kreditkarte6 = 4006
        Kreditkarte7 = 4007
        Kreditkarte8 = 4008
        Kreditkarte9 = 4009
        Kreditkarte10 = 4010

        ''' <summary>
        ''' KreditkarteDifferenz (4500) and KreditkarteDifferenz10 (4510) bound
        ''' istBuchungKreditkarteDifferenz.
        ''' </summary>
        KreditkarteDifferenz = 4500
        KreditkarteDifferenz1 = 4501
        KreditkarteDifferenz2 = 4502
        KreditkarteDifferenz3 = 4503
        KreditkarteDifferenz4 = 4504
        KreditkarteDifferenz5 = 4505
        KreditkarteDifferenz6 = 4506
        KreditkarteDifferenz7 = 4507
        KreditkarteDifferenz8 = 4508
        KreditkarteDifferenz9 = 4509
        KreditkarteDifferenz10 = 4510

        ''' <summary>
        ''' Fremdwaehrung (5000) and Fremdwaehrung10 (5010) bound istBuchungFremdwaehrung.
        ''' </summary>
        Fremdwaehrung = 5000
        Fremdwaehrung1 = 5001
        Fremdwaehrung2 = 5002
        Fremdwaehrung3 = 5003
        Fremdwaehrung4 = 5004
        Fremdwaehrung5 = 5005
        Fremdwaehrung6 = 5006
        Fremdwaehrung7 = 5007
        Fremdwaehrung8 = 5008
        Fremdwaehrung9 = 5009
        Fremdwaehrung10 = 5010

        ''' <summary>
        ''' FremdwaehrungDifferenz (5500) and FremdwaehrungDifferenz10 (5510) bound
        ''' istBuchungFremdwaehrungDifferenz.
        ''' </summary>
        FremdwaehrungDifferenz = 5500
        FremdwaehrungDifferenz1 = 5501
        FremdwaehrungDifferenz2 = 5502
        FremdwaehrungDifferenz3 = 5503
        FremdwaehrungDifferenz4 = 5504
        FremdwaehrungDifferenz5 = 5505
        FremdwaehrungDifferenz6 = 5506
        FremdwaehrungDifferenz7 = 5507
        FremdwaehrungDifferenz8 = 5508
        FremdwaehrungDifferenz9 = 5509
        FremdwaehrungDifferenz10 = 5510
    End Enum

End Module

End Namespace
