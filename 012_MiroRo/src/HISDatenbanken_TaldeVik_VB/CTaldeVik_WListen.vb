' Wraps the wlisten table of lists, holding number, name, type and path as strings. SucheListe
' seeks by the list number padded to the width of the current row's list_nr value. The table
' therefore has to be open with a current row before searching.
Imports MiroRo.globale_Funktionen

Namespace HISDatenbanken_TaldeVik_VB
    Public Class CTaldeVik_WListen
        Inherits CTaldeVik_Datenbank

        Public Sub New()
            MyBase.New("wlisten", "wlisten")
        End Sub

        ' Datenbank muss bereits offen sein !
        Public Function SucheListe(ByVal iListenNr As Integer) As Boolean
            ' Example: if list_nr currently reads as 4 characters, list 12 seeks StrZero(12, 4).
            ' Only DBCode.__r4success counts as found; any other code gives False, with no GoLeer
            ' call.
            Return (HISSeek(StrZero(iListenNr, Me.FeldListNr.Length)) = DBCode.__r4success)
        End Function

        Public Property FeldListNr() As String
            Get
                Return GetStringFeld("list_nr")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("list_nr", Value)
            End Set
        End Property

        Public Property FeldName() As String
            Get
                Return GetStringFeld("name")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("name", Value)
            End Set
        End Property

        Public Property FeldTyp() As String
            Get
                Return GetStringFeld("typ")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("typ", Value)
            End Set
        End Property

        Public Property FeldPfad() As String
            Get
                Return GetStringFeld("pfad")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("pfad", Value)
            End Set
        End Property

    End Class
End Namespace
