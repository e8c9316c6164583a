
' Maps the verksamm table, which is opened with the index of the same name, to three typed
' properties. kund_nr and c_kasse are read and written as raw strings with no padding, and
' redgrund is an integer.
Namespace HISDatenbanken_TaldeVik_VB
Public Class CTaldeVik_VerkSamm
    Inherits CTaldeVik_Datenbank

    Public Sub New()
        MyBase.New("verksamm", "verksamm")
    End Sub


    Public Property FeldKunde As String
        Get
            Return (GetStringFeld("kund_nr"))
        End Get
        Set
            SetStringFeld("kund_nr", Value)
        End Set
    End Property

    Public Property FeldCKasse As String
        Get
            Return (GetStringFeld("c_kasse"))
        End Get
        Set
            SetStringFeld("c_kasse", Value)
        End Set
    End Property


    Public Property FeldRedGrund As Integer
        Get
            Return (GetIntFeld("redgrund"))
        End Get
        Set
            SetIntFeld("redgrund", Value)
        End Set
    End Property

End Class
End Namespace
