' Mirrors CTaldeVik_ArtMDisp for the artmdism table, using the index names artmddam and artmdism.
' Each search selects its index first and then seeks on the concatenation of its arguments, giving
' True only for __r4success. The Feld properties are one-column wrappers over the base Get/Set
' helpers. Mandant and waehrung are plain strings, stored exactly as passed.
Namespace HISDatenbanken_TaldeVik_VB

''' <summary>
''' Client-company variant of the planned-stock table (artmdism). It has the same fields as
''' CTaldeVik_ArtMDisp plus mandant and waehrung.
''' </summary>
Public Class CTaldeVik_ArtMDispMandanten
    Inherits CTaldeVik_Datenbank

    Public Sub New()
        ' Both base arguments are artmdism, the same name selected as the index in
        ' SucheIartNrFilialeJahrMonat.
        MyBase.New("artmdism", "artmdism")
    End Sub

    'Sucht in ArtMDisp nach Jahr und Monat
    Function SucheJahrMonat(ByVal strJahr As String, ByVal strMonat As String) As Boolean

        ' Selects artmddam for the year/month search, not the artmdat name used by the plain
        ' class.
        Call SetzeIndex("artmddam")
        ' Year and month are concatenated directly, so "2021" and "09" seek "202109". An empty
        ' month leaves only the year in the key.
        SucheJahrMonat = (HISSeek(strJahr & strMonat) = TaldeVik.DBCode.__r4success)

    End Function

    'Sucht in ArtMDisp nach Iartnr, Filiale, Jahr, Monat
    Function SucheIartNrFilialeJahrMonat(ByVal strIArtNr As String, ByVal strFiliale As String, _
                                         ByVal strJahr As String, ByVal strMonat As String) As Boolean

        ' Reselects artmdism, because SucheJahrMonat leaves artmddam chosen on this object.
        Call SetzeIndex("artmdism")

        ' Article, branch, year and month are joined in that order without separators, so each
        ' part has to arrive already in the form and width held in the index.
        SucheIartNrFilialeJahrMonat = _
            (HISSeek(strIArtNr & strFiliale & strJahr & strMonat) = TaldeVik.DBCode.__r4success)

    End Function

    ''' <summary>
    ''' Integer quantity; the disp_* values that follow are Doubles with the same column names as in
    ''' CTaldeVik_ArtMDisp.
    ''' </summary>
    Property FeldDispo() As Integer
        Get
            Return GetIntFeld("dispo")
        End Get
        Set(ByVal Value As Integer)
            SetIntFeld("dispo", Value)
        End Set
    End Property

    Property FeldDispEKBrutto() As Double
        Get
            Return GetDoubleFeld("disp_ekb")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("disp_ekb", Value)
        End Set
    End Property

    Property FeldDispEKNetto() As Double
        Get
            Return GetDoubleFeld("disp_ekn")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("disp_ekn", Value)
        End Set
    End Property

    Property FeldDispMischEKBrutto() As Double
        Get
            Return GetDoubleFeld("disp_ekbm")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("disp_ekbm", Value)
        End Set
    End Property

    Property FeldDispMischEKNetto() As Double
        Get
            Return GetDoubleFeld("disp_eknm")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("disp_eknm", Value)
        End Set
    End Property

    Property FeldDispVK() As Double
        Get
            Return GetDoubleFeld("disp_vk")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("disp_vk", Value)
        End Set
    End Property

    Property FeldDispVKA() As Double
        Get
            Return GetDoubleFeld("disp_vka")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("disp_vka", Value)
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
    ''' Mandant is a raw string column here, with no numeric conversion or zero padding.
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
    ''' The currency string is stored and returned unchanged.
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
