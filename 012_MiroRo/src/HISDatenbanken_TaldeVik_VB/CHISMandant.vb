' Gives typed access to the mandant table by handing its names to the CTaldeVik_Datenbank base and
' exposing columns as string properties. Lookups go through HISSeek and report success as a
' Boolean, after which the Feld properties read and write the positioned record. The language
' property picks its column at runtime, so one class serves tables with either column name.
Imports System
Imports TaldeVik
Imports TaldeVik.globale_Funktionen

Namespace HISDatenbanken_TaldeVik_VB

Public Class CHISMandant
    Inherits CTaldeVik_Datenbank

    Public Sub New()
        MyBase.New("mandant", "mandant")
    End Sub

    Public Function SucheMandantNr(ByVal iMandantNr As Integer) As Boolean
        ' The number goes through StrZero with the length of the nummer value as currently read,
        ' so the key width follows the field contents; the result is True only when HISSeek
        ' returns __r4success.
        Return (HISSeek(globale_Funktionen.StrZero(iMandantNr, FeldNummer.Length)) = TaldeVik.DBCode.__r4success)
    End Function
    Public Function SucheMandantNr(ByVal strMandantNr As String) As Boolean
        ' The string is used as the seek key unchanged, so the caller must supply it in the stored
        ' format.
        Return (HISSeek(strMandantNr) = TaldeVik.DBCode.__r4success)
    End Function

    Public Property FeldName() As String
        Get
            Return GetStringFeld("name")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("name", Value)
        End Set
    End Property

    Public Property FeldNummer() As String
        Get
            Return GetStringFeld("nummer")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("nummer", Value)
        End Set
    End Property

    Public Property FeldHauptmandant() As String
        Get
            Return GetStringFeld("hauptmanda")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("hauptmanda", Value)
        End Set
    End Property

    Public Property FeldWaehrung() As String
        Get
            Return GetStringFeld("waehrung")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("waehrung", Value)
        End Set
    End Property
    Public Property FeldLanguage() As String
        Get
            ' Getter and setter make the same GibtEsFeld check, so both target the same column:
            ' language when it exists, otherwise sprache.
            If GibtEsFeld("language") Then
                Return GetStringFeld("language")
            Else
                Return GetStringFeld("sprache")
            End If
        End Get
        Set(ByVal value As String)
            If GibtEsFeld("language") Then
                SetStringFeld("language", value)
            Else
                SetStringFeld("sprache", value)
            End If
        End Set
    End Property
    Public Property FeldKalkulationMitTransportkosten() As String
        Get
            Return GetStringFeld("KALKTRANS")
        End Get
        Set(ByVal value As String)
            SetStringFeld("KALKTRANS", value)
        End Set
    End Property
    Public Property FeldKalkulationMitZoll() As String
        Get
            Return GetStringFeld("KALKZOLL")
        End Get
        Set(ByVal value As String)
            SetStringFeld("KALKZOLL", value)
        End Set
    End Property

End Class
End Namespace
