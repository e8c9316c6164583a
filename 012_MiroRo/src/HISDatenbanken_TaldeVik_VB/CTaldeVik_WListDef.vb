
' Read-only view of wlistdef rows, each linking a list number to a station and a user, all
' returned as strings through GetStringFeld, with positioning left to the inherited cursor.
Namespace HISDatenbanken_TaldeVik_VB
    Public Class CTaldeVik_WListDef
        Inherits CTaldeVik_Datenbank
        Public Sub New()
            MyBase.New("wlistdef", "wlistdef")
        End Sub
        Public ReadOnly Property FeldListNr() As String
            Get
                Return GetStringFeld("list_nr")
            End Get
        End Property
        Public ReadOnly Property FeldStation() As String
            Get
                Return GetStringFeld("station")
            End Get
        End Property
        Public ReadOnly Property FeldBenutzer() As String
            Get
                Return GetStringFeld("benutzer")
            End Get
        End Property
    End Class
End Namespace
