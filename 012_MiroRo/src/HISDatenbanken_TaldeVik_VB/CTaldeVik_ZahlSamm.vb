
' Typed access to zahlsamm rows: the Kasse as c_kasse, a Date, an integer redgrund and a Boolean
' storniert. No search method is defined, so positioning uses the inherited cursor.
Namespace HISDatenbanken_TaldeVik_VB
    Public Class CTaldeVik_ZahlSamm
        Inherits CTaldeVik_Datenbank
        Public Sub New()
            MyBase.New("zahlsamm", "zahlsamm")
        End Sub
        Public Property FeldCKasse() As String
            Get
                Return GetStringFeld("c_kasse")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("c_kasse", Value)
            End Set
        End Property
        ''' <summary>
        ''' Unlike the string date columns of belegb, datum is read and written as a Date.
        ''' </summary>
        Public Property FeldDatum() As Date
            Get
                Return GetDateFeld("datum")
            End Get
            Set(ByVal Value As Date)
                SetDateFeld("datum", Value)
            End Set
        End Property
        Public Property FeldRedGrund() As Integer
            Get
                Return GetIntFeld("redgrund")
            End Get
            Set(ByVal Value As Integer)
                SetIntFeld("redgrund", Value)
            End Set
        End Property
        Public Property FeldStorniert() As Boolean
            Get
                Return GetBoolFeld("storniert")
            End Get
            Set(ByVal Value As Boolean)
                SetBoolFeld("storniert", Value)
            End Set
        End Property
    End Class
End Namespace
