
' Exposes the wfilter table by user, list number, info type, Kennung and running number, all as
' read-only strings. Only the attribut column can be written. No search method is defined here, so
' positioning comes from the inherited CTaldeVik_Datenbank cursor.
Namespace HISDatenbanken_TaldeVik_VB
    Public Class CTaldeVik_WFilter
        Inherits CTaldeVik_Datenbank
        Public Sub New()
            MyBase.New("wfilter", "wfilter")
        End Sub
        Public ReadOnly Property FeldBenutzer() As String
            Get
                Return GetStringFeld("benutzer")
            End Get
        End Property
        Public ReadOnly Property FeldListNr() As String
            Get
                Return GetStringFeld("list_nr")
            End Get
        End Property
        Public ReadOnly Property FeldInfoTyp() As String
            Get
                Return GetStringFeld("infotyp")
            End Get
        End Property
        Public ReadOnly Property FeldKennung() As String
            Get
                Return GetStringFeld("kennung")
            End Get
        End Property
        Public ReadOnly Property FeldLaufNr() As String
            Get
                Return GetStringFeld("lfdnr")
            End Get
        End Property
        ''' <summary>
        ''' This is the only property with a setter, so attribut is the one column a caller can
        ''' change.
        ''' </summary>
        Public Property FeldAttribut() As String
            Get
                Return GetStringFeld("attribut")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("attribut", Value)
            End Set
        End Property
    End Class
End Namespace
