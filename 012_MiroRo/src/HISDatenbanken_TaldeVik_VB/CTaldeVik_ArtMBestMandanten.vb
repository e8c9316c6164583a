' Works the same way as CTaldeVik_ArtMBest but against artmbesm and its own index names. Each
' search selects an index and then seeks on a concatenated key, returning True only for
' __r4success, and the Feld properties map columns through the base class. Unlike the plain stock
' class, SucheJahrMonat here has no default for the month. Mandant and waehrung are exposed as
' plain strings with no formatting or conversion.
Namespace HISDatenbanken_TaldeVik_VB

''' <summary>
''' Client-company variant of the monthly stock table (artmbesm). It has the same stock fields as
''' CTaldeVik_ArtMBest plus mandant and waehrung.
''' </summary>
Public Class CTaldeVik_ArtMBestMandanten
    Inherits CTaldeVik_Datenbank

    Public Sub New()
        ' Both base arguments are artmbesm, and the same name is reused as the index selected in
        ' SucheIartNrFilialeJahrMonat.
        MyBase.New("artmbesm", "artmbesm")
    End Sub

    'Sucht in ArtMBest nach Jahr und Monat
    Function SucheJahrMonat(ByVal strJahr As String, ByVal strMonat As String) As Boolean

        ' Selects artmbdam, the year/month index name for this table, rather than the artmdat name
        ' used by CTaldeVik_ArtMBest.
        Call SetzeIndex("artmbdam")

        ' Both parts must be passed, but neither is checked. "2024" and "03" give "202403", and an
        ' empty strMonat still shortens the key to the year alone.
        SucheJahrMonat = (HISSeek(strJahr & strMonat) = TaldeVik.DBCode.__r4success)

    End Function

    'Sucht in ArtMBest nach Iartnr, Filiale, Jahr, Monat
    Function SucheIartNrFilialeJahrMonat(ByVal strIArtNr As String, Optional ByVal strFiliale As String = "", _
                                            Optional ByVal strJahr As String = "", Optional ByVal strMonat As String = "") As Boolean

        ' Reselects artmbesm on each call, because SucheJahrMonat switches this object to
        ' artmbdam.
        Call SetzeIndex("artmbesm")
        ' The key order is article, branch, year, month, with no padding. Omitted trailing parts
        ' are "" and simply shorten the key: "4711" and "01" give "471101", with no year or month
        ' part.
        SucheIartNrFilialeJahrMonat = (HISSeek(strIArtNr & strFiliale & strJahr & strMonat) = TaldeVik.DBCode.__r4success)

    End Function

    ''' <summary>
    ''' Integer stock count; the best_* columns that follow are Doubles with the same names as in
    ''' CTaldeVik_ArtMBest.
    ''' </summary>
    Property FeldBestand() As Integer
        Get
            Return GetIntFeld("bestand")
        End Get
        Set(ByVal Value As Integer)
            SetIntFeld("bestand", Value)
        End Set
    End Property

    Property FeldBestEKBrutto() As Double
        Get
            Return GetDoubleFeld("best_ekb")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("best_ekb", Value)
        End Set
    End Property

    Property FeldBestEKNetto() As Double
        Get
            Return GetDoubleFeld("best_ekn")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("best_ekn", Value)
        End Set
    End Property

    Property FeldBestMischEKBrutto() As Double
        Get
            Return GetDoubleFeld("best_ekbm")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("best_ekbm", Value)
        End Set
    End Property

    Property FeldBestMischEKNetto() As Double
        Get
            Return GetDoubleFeld("best_eknm")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("best_eknm", Value)
        End Set
    End Property

    Property FeldBestVK() As Double
        Get
            Return GetDoubleFeld("best_vk")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("best_vk", Value)
        End Set
    End Property

    Property FeldBestVKA() As Double
        Get
            Return GetDoubleFeld("best_vka")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("best_vka", Value)
        End Set
    End Property

    Property FeldIArtNr() As String
        Get
            Return GetStringFeld("iartnr")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("iartnr", Value)
        End Set
    End Property

    Property FeldFiliale() As String
        Get
            Return GetStringFeld("filiale")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("filiale", Value)
        End Set
    End Property

    Property FeldJahr() As String
        Get
            Return GetStringFeld("jahr")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("jahr", Value)
        End Set
    End Property

    Property FeldMonat() As String
        Get
            Return GetStringFeld("monat")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("monat", Value)
        End Set
    End Property

    ''' <summary>
    ''' Mandant is read and written as the raw column string with no two-digit formatting, so
    ''' callers pass it exactly as it should be stored.
    ''' </summary>
    Property FeldMandant() As String
        Get
            Return GetStringFeld("mandant")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("mandant", Value)
        End Set
    End Property

    ''' <summary>
    ''' The currency column is also passed through unchanged as a string.
    ''' </summary>
    Property FeldWaehrung() As String
        Get
            Return GetStringFeld("waehrung")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("waehrung", Value)
        End Set
    End Property


End Class
End Namespace
