' Wraps the fil_ftxt table of texts per Kasse and two-digit ID, each row holding a header text, a
' body text and a mode. SucheKasseID positions the inherited cursor, and the Feld properties then
' act on that row.
Imports MiroRo.globale_Funktionen

Namespace HISDatenbanken_TaldeVik_VB
    Public Class CTaldeVik_FiBuStatischeTexte
        Inherits CTaldeVik_Datenbank

        Public Sub New()
            MyBase.New("fil_ftxt", "fil_ftxt")
        End Sub

        ''' <summary>
        ''' The key is the Kasse followed by the ID at width 2, so ID 7 is searched as strKasse
        ''' &amp; StrZero(7, 2). A miss calls GoLeer and returns False.
        ''' </summary>
        Public Function SucheKasseID(ByVal strKasse As String, ByVal iId As Int16) As Boolean
            If (Suche(strKasse & StrZero(iId, 2))) Then
                SucheKasseID = True
            Else
                GoLeer()
                SucheKasseID = False
            End If
        End Function

        Public Property FeldKasse() As String
            Get
                Return GetStringFeld("filiale")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("filiale", Value)
            End Set
        End Property
        ''' <summary>
        ''' Uses the same width 2 as the search key. It is written as text and read back through
        ''' GetIntFeld.
        ''' </summary>
        Public Property FeldID() As Integer
            Get
                Return GetIntFeld("ID")
            End Get
            Set(ByVal Value As Integer)
                SetStringFeld("ID", StrZero(Value, 2))
            End Set
        End Property
        Public Property FeldKopftext() As String
            Get
                Return GetStringFeld("kopf")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("kopf", Value)
            End Set
        End Property
        Public Property FeldText() As String
            Get
                Return GetStringFeld("text")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("text", Value)
            End Set
        End Property
        Public Property FeldModus() As String
            Get
                Return GetStringFeld("modus")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("modus", Value)
            End Set
        End Property
    End Class
End Namespace
