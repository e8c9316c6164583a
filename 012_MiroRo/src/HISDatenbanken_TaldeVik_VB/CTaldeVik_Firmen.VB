Imports System
Imports TaldeVik

Namespace HISDatenbanken_TaldeVik_VB

Public Class CTaldeVik_Firmen
    Inherits CTaldeVik_Datenbank
    Public Sub New()
        MyBase.New("firmen", "firmen")
    End Sub
    Public Function SucheFirma(ByVal strNummer As String) As Boolean
        Return (HISSeek(strNummer) = TaldeVik.DBCode.__r4success)
    End Function

    Public Property FeldNummer() As String
        Get
            Return GetStringFeld("nummer")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("nummer", Value)
        End Set
    End Property

    Public Property FeldMandant() As String
        Get
            Return GetStringFeld("mandant")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("mandant", Value)
        End Set
    End Property

    Public Property FeldMonatsUmsatz() As Double
        Get
            Return GetDoubleFeld("m_umsatz")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("m_umsatz", Value)
        End Set
    End Property

    Public Property FeldSaisonUmsatz() As Double
        Get
            Return GetDoubleFeld("s_umsatz")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("s_umsatz", Value)
        End Set
    End Property

    Public Property FeldJahresUmsatz() As Double
        Get
            Return GetDoubleFeld("j_umsatz")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("j_umsatz", Value)
        End Set
    End Property

    Public Property FeldLand() As String
        Get
            Return GetStringFeld("land")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("land", Value)
        End Set
    End Property

    Public Property FeldName1() As String
        Get
            Return GetStringFeld("name1")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("name1", Value)
        End Set
    End Property

    Public Property FeldName2() As String
        Get
            Return GetStringFeld("name2")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("name2", Value)
        End Set
    End Property

    Public Property FeldOrt() As String
        Get
            Return GetStringFeld("ort")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("ort", Value)
        End Set
    End Property

    Public Property FeldPLZ() As String
        Get
            Return GetStringFeld("plz")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("plz", Value)
        End Set
    End Property

    Public Property FeldStrasse() As String
        Get
            Return GetStringFeld("strasse")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("strasse", Value)
        End Set
    End Property

    Public Property FeldTelefax() As String
        Get
            Return GetStringFeld("telefax")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("telefax", Value)
        End Set
    End Property

    Public Property FeldTelefon() As String
        Get
            Return GetStringFeld("telefon")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("telefon", Value)
        End Set
    End Property
End Class

End Namespace
