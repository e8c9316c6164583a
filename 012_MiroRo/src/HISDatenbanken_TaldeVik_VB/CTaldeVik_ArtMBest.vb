' Wraps the artmbest table. The constructor binds the base class to that table, and each of the
' two search methods selects an index and then calls HISSeek with a key built by plain string
' concatenation. The Boolean result is True only when HISSeek returns __r4success; every other
' code gives False. The Feld properties read and write one named column each through the base
' Get/Set helpers and keep no state of their own.
Namespace HISDatenbanken_TaldeVik_VB

Public Class CTaldeVik_ArtMBest
    Inherits CTaldeVik_Datenbank

    Public Sub New()
        ' Both base-constructor arguments are the same table name, artmbest.
        MyBase.New("artmbest", "artmbest")
    End Sub

    'Sucht in ArtMBest nach Jahr und Monat
    Function SucheJahrMonat(ByVal strJahr As String, Optional ByVal strMonat As String = "") As Boolean

        ' Selects artmdat before every seek, so the key below is matched against that index no
        ' matter which index an earlier call chose.
        Call SetzeIndex("artmdat")

        ' Year and month are joined with no padding or separator: "2023" and "07" give "202307".
        ' The default empty month leaves the shorter key "2023".
        SucheJahrMonat = (HISSeek(strJahr & strMonat) = TaldeVik.DBCode.__r4success)

    End Function

    'Sucht in ArtMBest nach Iartnr, Filiale, Jahr, Monat
    Function SucheIartNrFilialeJahrMonat(ByVal strIArtNr As String, Optional ByVal strFiliale As String = "", _
                                         Optional ByVal strJahr As String = "", Optional ByVal strMonat As String = "") As Boolean
        ' Switches to the artmbest index before seeking, because SucheJahrMonat selects artmdat on
        ' this same object.
        Call SetzeIndex("artmbest")

        ' Article number, branch, year and month are joined in that fixed order, and each trailing
        ' part defaults to "". Passing only strIArtNr seeks on the article number alone. A blank
        ' branch given together with a year shifts the year into the position the branch would
        ' take in the key.
        SucheIartNrFilialeJahrMonat = (HISSeek(strIArtNr & strFiliale & strJahr & strMonat) = TaldeVik.DBCode.__r4success)

    End Function

    ''' <summary>
    ''' Stock quantity is an Integer through GetIntFeld/SetIntFeld, while the best_* value columns
    ''' below are Doubles.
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


End Class
End Namespace
