Imports TaldeVik

Namespace HISDatenbanken_TaldeVik_VB

Public Class CTaldeVik_Waehrung
    Inherits CTaldeVik_Datenbank
    Public Sub New()
        MyBase.New("waehrung", "")
    End Sub

    Public Function SucheKassenKurs(ByVal strWaehrung As String) As Double
        Dim dKurs As Double = 0
        GoTop()
        While Not EOF()
            If FeldKurzBezeichnung.ToUpper = strWaehrung.ToUpper Then
                dKurs = FeldKassenFaktor
                Exit While
            End If
            Skip()
        End While
        Return dKurs
    End Function

    Public Property FeldBezeichnung() As String
        Get
            Return GetStringFeld("bezeich")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("bezeich", Value)
        End Set
    End Property

    Public Property FeldKurzBezeichnung() As String
        Get
            Return GetStringFeld("kurz")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("kurz", Value)
        End Set
    End Property

    Public Property FeldFaktor() As Double
        Get
            Return GetDoubleFeld("faktor")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("faktor", Value)
        End Set
    End Property

    Public Property FeldKassenFaktor() As Double
        Get
            Return GetDoubleFeld("kassfak")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("kassfak", Value)
        End Set
    End Property

    Public Property FeldDatum() As Date
        Get
            Return GetDateFeld("datum")
        End Get
        Set(ByVal Value As Date)
            SetDateFeld("datum", Value)
        End Set
    End Property
    Public Property FeldReserveProzent() As Integer
        Get
            Return GetIntFeld("res_proz")
        End Get
        Set(ByVal Value As Integer)
            SetIntFeld("res_proz", Value)
        End Set
    End Property
End Class 'Waehrung


End Namespace
