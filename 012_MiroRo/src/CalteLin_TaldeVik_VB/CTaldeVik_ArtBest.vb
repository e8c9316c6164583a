' Keeps a cursor on the artbest table of order records per article. The Suche methods pick an
' index and position that cursor by a concatenated key, and the Feld properties then read or write
' the columns of the current record. Order quantities live in numbered columns begr1, begr2 and so
' on. OeffneDatei must run before the summing and loading methods, because it caches how many of
' those columns exist. Quantities are stored as right-aligned text whose width is kept on each
' write, and the jahr, monat and dekade fields are turned into period start and end dates.
Option Explicit On
Namespace CalteLin_TaldeVik_VB
Public Class CTaldeVik_ArtBest
    Inherits CTaldeVik_Datenbank
    ''' <summary>
    ''' Number of begr size columns, set by OeffneDatei. It stays 0 until then, so the size loops
    ''' below do nothing on an unopened table.
    ''' </summary>
    Private m_iMaxGr As Short

    Public Sub New()
        MyBase.New("artbest", "artbest")
    End Sub
    Public Overloads Function OeffneDatei(Optional ByVal bOpenMode As Boolean = False, Optional ByVal strDateiPfad As String = "", Optional ByVal bExclusive As Boolean = False, Optional ByVal strIndexName As String = "", Optional ByVal bNurLesen As Boolean = False) As Integer
        OeffneDatei = MyBase.OeffneDatei(bOpenMode, strDateiPfad, bExclusive, strIndexName, bNurLesen)
        ' Cached only after the base open succeeds in positioning the table, so reopening
        ' refreshes the count.
        m_iMaxGr = getMaxGr("begr")
    End Function

    ''' <summary>
    ''' Suchen eines Artikelbestellsatzes auf Artikelnummer und Termin
    ''' </summary>
    ''' <param name="strIArtNr">Interne Artikelnummer</param>
    ''' <param name="strJahr">Jahr</param>
    ''' <param name="strMonat">Monat</param>
    ''' <param name="strDekade">Dekade Aufbau (1,2,3 oder Kalendertage (1,11,21 oder 1,10,20) oder dekadentage als char (a,b,... oder u,v,...)</param>
    ''' <param name="strFiliale">wenn keine übergeben wird leerschluessel der Filliale: ----</param>
    ''' <returns>True wenn Gefunden</returns>
    Public Function SucheIartNrTermin(ByVal strIArtNr As String, ByVal strJahr As String, ByVal strMonat As String, ByVal strDekade As String, Optional ByVal strFiliale As String = "") As Boolean
        ' The key is a plain concatenation with no separators, so each part must be passed in the
        ' width and form the bestdek index stores. The result is True only when HISSeek returns
        ' __r4success.
        SetzeIndex("bestdek")
        SucheIartNrTermin = (HISSeek(strIArtNr & strJahr & strMonat & strDekade & strFiliale) = TaldeVik.DBCode.__r4success)
    End Function

    ''' <summary>
    ''' Sucht den Art-Best-Satz über seine interne Auftragsnummer
    ''' </summary>
    ''' <param name="strInterneAuftragsNr">interne Auftragsnummer (nur die Laufnummer)</param>
    ''' <returns>bool - true wenn der Satz gefunden wurde
    ''' Aktueller Index : ARTBESID</returns>
    Public Function SucheInterneAuftragsNr(ByVal strInterneAuftragsNr As String, Optional ByVal strFiliale As String = "") As Boolean
        SetzeIndex("artbesid")
        ' Same pattern on the artbesid index: order number followed by an optional branch, joined
        ' without separators.
        SucheInterneAuftragsNr = (HISSeek(strInterneAuftragsNr & strFiliale) = TaldeVik.DBCode.__r4success)
    End Function

    ''' <summary>
    ''' Sucht nach dem ersten Satz mit der angegebenen internen Artikelnummer in der Datei Artbest
    ''' </summary>
    ''' <param name="strIArtNr">gesuchte interne Artikelnummer</param>
    ''' <returns>gefunden ja/nein</returns>
    Public Function SucheIartNr(ByVal strIArtNr As String) As Boolean
        SetzeIndex("artbest")
        ' On success the cursor stays on the first matching record, so the Feld properties read
        ' that record.
        SucheIartNr = (HISSeek(strIArtNr) = TaldeVik.DBCode.__r4success)
    End Function

    Public Function SucheIartNrFiliale(ByVal strIArtNr As String, ByVal strFiliale As String) As Boolean
        SetzeIndex("artbest")
        SucheIartNrFiliale = (HISSeek(strIArtNr & strFiliale) = TaldeVik.DBCode.__r4success)
    End Function

    ''Suche Artikelnummer über Artikelnummer  und Auftragsnummr
    ''Input:    strIartNr       -->     Interne Artikelnummer
    ''          strFiliale      -->     artbest-Filiale
    ''          strAuftragsNr   -->     weitere Auftragsnummer zu der ArtNr BeNr
    ''Output:       True     -->     Artikelnummer wurde gefunden
    ''              False    -->     Artikelnummer wurde nicht gefunden
    Function SucheIartNrFilialeAuftragNr(ByVal strIArtNr As String, ByVal strFiliale As String, ByVal strAuftragNr As String) As Boolean
        Dim bGefunden As Boolean = False

        SetzeIndex("artbest")
        If HISSeek(strIArtNr & strFiliale) = TaldeVik.DBCode.__r4success Then
            ' These are exact string comparisons against untrimmed field values, so strIArtNr and
            ' strFiliale must carry the stored padding. Only the stored order number is trimmed,
            ' so strAuftragNr must be passed without padding.
            While strIArtNr = FeldIArtNr AndAlso strFiliale = FeldFiliale AndAlso Not EOF() AndAlso bGefunden = False
                'wenn aktueller Aufrtrag der gesuchte ist dann ok
                If FeldAuftragsNummer.Trim = strAuftragNr Then
                    bGefunden = True
                Else
                    Skip(1)
                End If
            End While

        End If
        Return bGefunden
    End Function
    ''Suche Letzte Disposition eines Artikels
    ''Input:    strIartNr       -->     Interne Artikelnummer
    ''Ausgabe: True--->Auftrag gefunden
    Function SucheLetzteDispo(ByVal strIArtNr As String) As Boolean
        HISSeek(strIArtNr)

        'Jetzt wird zur letzten Artikel-Bestellung vorgerückt
        While strIArtNr = FeldIArtNr AndAlso EOF() = False
            ' The forward walk stops on the first record of a different article or at EOF.
            ' Stepping back one then lands on the last record read in the wanted article's block,
            ' and the result is True only when that record carries strIArtNr.
            Skip(1)
        End While
        Skip(-1)
        SucheLetzteDispo = (strIArtNr = FeldIArtNr)
    End Function
    ''Summendispo von Art-Best-Satz
    ''Input:    Referenz-Feld h aus dem disposition wird 
    ''           um die Veränderung pro gelesenem artbest-Satz verändert
    Sub AddiereDispo(ByRef viDispo() As Integer)
        Dim iGroesse As Short

        For iGroesse = 1 To m_iMaxGr
            viDispo(iGroesse) += GetIntFeld("begr" & iGroesse)
        Next iGroesse

    End Sub

    ''Summe der Bestellmengen über alle Größen
    Public Function SumBestell() As Integer
        Dim iGroesse As Short

        For iGroesse = 1 To m_iMaxGr
            ' The function's return variable starts at 0. Sizes above ngMaxGr add 0 through
            ' FeldBEGR.
            SumBestell += FeldBEGR(iGroesse)
        Next iGroesse
    End Function

    '' Bestellmengen in Datei-Access-Datei-
    '' Berechnung ist somit per feldzugriff verfügbar
    Default Public Property FeldBEGR(ByVal iGroesse As Short) As Integer
        Get
            If iGroesse <= ngMaxGr Then
                FeldBEGR = GetIntFeld("begr" & iGroesse)
            Else
                FeldBEGR = 0
            End If
        End Get
        Set(ByVal iMenge As Integer)
            Dim iLen As Integer
            If iGroesse <= ngMaxGr Then
                iLen = GetStringFeld("begr" & iGroesse).Length

                If iMenge = 0 Then
                    SetStringFeld("begr" & iGroesse, "")
                Else
                    SetStringFeld("begr" & iGroesse, CStr(iMenge).PadLeft(iLen))
                End If
            End If
        End Set
    End Property
    '' Bestellmengen in Datei-Access-Datei-
    '' gibt bestellmenge führend mit 0 formartiert zurück
    Public ReadOnly Property FeldBEGRStr(ByVal iGroesse As Short) As String
        Get
            If iGroesse <= ngMaxGr Then
                FeldBEGRStr = GetStringFeld("begr" & iGroesse)
            Else
                FeldBEGRStr = ""
            End If

        End Get
    End Property
    ''Interne Artikelnummer des Datenbank-Satzes
    Public Property FeldIArtNr() As String
        Get
            FeldIArtNr = GetStringFeld("iartnr")
        End Get
        Set(ByVal strIartNr As String)
            SetStringFeld("iartnr", strIartNr)
        End Set
    End Property

    Public Property FeldAuftragsText() As String
        Get
            FeldAuftragsText = GetMemoFeld("auf_text")
        End Get
        Set(ByVal strAuftragsTextvalue As String)
            SetMemoFeld("auf_text", strAuftragsTextvalue)
        End Set

    End Property
    Public Property FeldAuftragsTextIntern() As String
        Get
            FeldAuftragsTextIntern = GetMemoFeld("intern_txt")
        End Get
        Set(ByVal strAuftragsTextvalue As String)
            SetMemoFeld("intern_txt", strAuftragsTextvalue)
        End Set

    End Property
    Public Property FeldAuftragsNrIntern() As String
        Get
            ' Trimmed on read only; the setter stores the value as given.
            FeldAuftragsNrIntern = GetStringFeld("auf_nrint").Trim
        End Get
        Set(ByVal strAuftragsNrIntern As String)
            SetStringFeld("auf_nrint", strAuftragsNrIntern)
        End Set
    End Property

    Public Property FeldFiliale() As String
        Get
            FeldFiliale = GetStringFeld("filiale")
        End Get
        Set(ByVal strFiliale As String)
            SetStringFeld("filiale", strFiliale)
        End Set
    End Property
    Public Property FeldVormerk() As String
        Get
            Return GetStringFeld("vormerk")
        End Get
        Set(ByVal value As String)
            SetStringFeld("vormerk", value)
        End Set
    End Property
    Public Property FeldOrderTyp() As String
        Get
            Return GetStringFeld("ordertyp")
        End Get
        Set(ByVal value As String)
            SetStringFeld("ordertyp", value)
        End Set
    End Property
    Public Property FeldJahr() As String
        Get
            Return GetStringFeld("jahr")
        End Get
        Set(ByVal value As String)
            SetStringFeld("jahr", value)
        End Set
    End Property
    Public Property FeldAuftragsNummer() As String
        Get
            Return GetStringFeld("auf_nr")
        End Get
        Set(ByVal value As String)
            SetStringFeld("auf_nr", value)
        End Set
    End Property
    Public Property FeldMonat() As String
        Get
            Return GetStringFeld("monat")
        End Get
        Set(ByVal value As String)
            SetStringFeld("monat", value)
        End Set
    End Property
    Public Property FeldDekade() As String
        Get
            Return GetStringFeld("dekade")
        End Get
        Set(ByVal value As String)
            SetStringFeld("dekade", value)
        End Set
    End Property
    ''' <summary>
    ''' Decades "1" to "3" come back unchanged. Any other value is read as a letter whose first
    ''' character's code minus 64 gives a day number, padded by StrZero to width 2, so "K" (75)
    ''' gives 11.
    ''' </summary>
    Public ReadOnly Property FeldDekadeUmgewandelt As String
        'Dekade umgewandelt   RückgabeWert A=1    B=2    etc....
        Get
            Dim strDekade As String

            strDekade = GetStringFeld("dekade")

            If strDekade <> "1" AndAlso strDekade <> "2" AndAlso strDekade <> "3" Then
                strDekade = StrZero(Asc(strDekade) - 64, 2)
            End If
            Return strDekade
        End Get
    End Property
    ''' <summary>
    ''' Decades 1, 2 and 3 start on day 1, 11 and 21 of the stored month. Any other value is a
    ''' letter for a single day, character code minus 64, so "C" gives day 3. A day that does not
    ''' exist in that month makes the Date constructor throw.
    ''' </summary>
    Public ReadOnly Property FeldDispoTerminStart() As Date
        Get
            Select Case GetStringFeld("dekade")
                Case "1"
                    Return New Date(CInt(GetStringFeld("jahr")), CInt(GetStringFeld("monat")), 1)

                Case "2"
                    Return New Date(CInt(GetStringFeld("jahr")), CInt(GetStringFeld("monat")), 11)
                Case "3"
                    Return New Date(CInt(GetStringFeld("jahr")), CInt(GetStringFeld("monat")), 21)
                Case Else
                    Return New Date(CInt(GetStringFeld("jahr")), CInt(GetStringFeld("monat")), Asc(GetStringFeld("dekade")) - 64)
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Decades 1 and 2 end on day 10 and 20. Decade 3 ends on the last day of the month, found as
    ''' the first of the month plus one month minus one day, so a leap-year February gives 29. A
    ''' letter value gives the same day as FeldDispoTerminStart, making that period one day long.
    ''' </summary>
    Public ReadOnly Property FeldDispoTerminEnde() As Date
        Get
            Dim datBis As Date
            Select Case GetStringFeld("dekade")
                Case "1"
                    Return New Date(CInt(GetStringFeld("jahr")), CInt(GetStringFeld("monat")), 10)
                Case "2"
                    Return New Date(CInt(GetStringFeld("jahr")), CInt(GetStringFeld("monat")), 20)
                Case "3"
                    datBis = New Date(CInt(GetStringFeld("jahr")), CInt(GetStringFeld("monat")), 1)
                    Return datBis.AddMonths(1).AddDays(-1)
                Case Else
                    Return New Date(CInt(GetStringFeld("jahr")), CInt(GetStringFeld("monat")), Asc(GetStringFeld("dekade")) - 64)
            End Select
        End Get
    End Property
    Public Property FeldVerbund() As String
        Get
            Return GetStringFeld("verbund")
        End Get
        Set(ByVal value As String)
            SetStringFeld("verbund", value)
        End Set
    End Property
    Public Property FeldFuerSais() As String
        Get
            Return GetStringFeld("fuersais")
        End Get
        Set(ByVal value As String)
            SetStringFeld("fuersais", value)
        End Set
    End Property
    Public Property FeldEtiDruck() As String
        Get
            Return GetStringFeld("etidruck")
        End Get
        Set(ByVal value As String)
            SetStringFeld("etidruck", value)
        End Set
    End Property
    Public Property FeldKundBest() As String
        Get
            Return GetStringFeld("kund_best")
        End Get
        Set(ByVal value As String)
            SetStringFeld("kund_best", value)
        End Set
    End Property
    Public ReadOnly Property FeldDruckDat() As Date
        Get
            Return GetDateFeld("druckdat")
        End Get
    End Property
    ''Lade Dispositions- und Lagermengen
    Sub LadeDispo(ByRef viDispo() As Integer)
        Dim iGroesse As Short

        For iGroesse = 1 To m_iMaxGr
            viDispo(iGroesse) = GetIntFeld("begr" & iGroesse)
        Next iGroesse
    End Sub

    ''Erfassungsdatum des ART-BEST-Satzes
    ''Output: Erfassungsdatum

    Public Property FeldErfDatum() As Date
        Get
            FeldErfDatum = GetDateFeld("erf_datum")
        End Get
        Set(ByVal Wert As Date)
            SetDateFeld("erf_datum", Wert)
        End Set
    End Property
    ''Datum der Etikettendruckfreigabe
    ''Output: Etikettendruckfreigabedatum

    Public Property FeldEtiDruckDatum() As Date
        Get
            FeldEtiDruckDatum = GetDateFeld("etidatum")
        End Get
        Set(ByVal Wert As Date)
            SetDateFeld("etidatum", Wert)
        End Set
    End Property
    '-- Geplanter Einteilungstermin
    Public Property FeldEinteilungstermin() As Date
        '-- Geplanter Einteilungstermin
        Get
            FeldEinteilungstermin = GetDateFeld("etermin")
        End Get
        Set(ByVal Wert As Date)
            SetDateFeld("etermin", Wert)
        End Set
    End Property
    '' Auftragsdatum
    Public Property FeldAuftragsDatum() As Date
        '-- Datum der Transaktion bzw. erstes Arbeitsdatum der Transaktion
        Get
            FeldAuftragsDatum = GetDateFeld("auf_datum")
        End Get
        Set(ByVal value As Date)
            SetDateFeld("auf_datum", value)
        End Set
    End Property
    ''Addiert Bestellmengen in Datei-Access-Datei-
    ''Input: Größe und Menge
    Sub FeldBEGRAdd(ByVal iGroesse As Short, ByVal iMenge As Integer)
        Dim iNewMenge As Integer
        Dim iLen As Integer

        If iGroesse <= ngMaxGr Then
            iLen = GetStringFeld("begr" & iGroesse).Length
            iNewMenge = FeldBEGR(iGroesse) + iMenge

            If iNewMenge = 0 Then
                SetStringFeld("begr" & iGroesse, "")
            Else
                SetStringFeld("begr" & iGroesse, CStr(iNewMenge).PadLeft(iLen))
            End If
        End If
    End Sub
    Public Property FeldLieferant As String
        Get
            Return GetStringFeld("lieferant")
        End Get
        Set(value As String)
            SetStringFeld("lieferant", value)
        End Set
    End Property

End Class

End Namespace
