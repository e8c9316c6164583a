' Wraps the fil_entn table, with one row per Kasse and Art holding konto, gegkonto, kst, mwst,
' modus and a description. SucheKonto seeks with the Kasse followed by the Art at fixed width 3
' and moves the inherited cursor. setBezeichnung and the Feld properties then act on that row.
Imports MiroRo.globale_Funktionen

Namespace HISDatenbanken_TaldeVik_VB
    Public Class CTaldeVik_FiBuKontenEntnahme
        Inherits CTaldeVik_Datenbank

        Public Sub New()
            MyBase.New("fil_entn", "fil_entn")
        End Sub

        ''' <summary>
        ''' A miss calls GoLeer before returning False, so callers never read fields from whatever
        ''' record the failed Suche left current.
        ''' </summary>
        Public Function SucheKonto(ByVal strKasse As String, ByVal iArt As Int16) As Boolean
            If (Suche(strKasse & StrZero(iArt, 3))) Then
                SucheKonto = True
            Else
                GoLeer()
                SucheKonto = False
            End If
        End Function
        ''' <summary>
        ''' Changes the text only when the exact Kasse and Art row exists; otherwise the call does
        ''' nothing and reports nothing.
        ''' </summary>
        Public Sub setBezeichnung(ByVal strKasse As String, ByVal iArt As Int16, ByVal strBezeichnung As String)
            If (SucheKonto(strKasse, iArt)) Then
                FeldBezeichnung = strBezeichnung
            End If
        End Sub

        Public Property FeldKasse() As String
            Get
                Return GetStringFeld("filiale")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("filiale", Value)
            End Set
        End Property
        ''' <summary>
        ''' Kept as text of width 3 to match the search key, but read back as an integer.
        ''' </summary>
        Public Property FeldArt() As Integer
            Get
                Return GetIntFeld("art")
            End Get
            Set(ByVal Value As Integer)
                SetStringFeld("art", StrZero(Value, 3))
            End Set
        End Property
        Public Property FeldBezeichnung() As String
            Get
                Return GetStringFeld("text")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("text", Value)
            End Set
        End Property
        Public Property FeldGegenKonto() As String
            Get
                Return GetStringFeld("gegkonto")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("gegkonto", Value)
            End Set
        End Property
        Public Property FeldKonto() As String
            Get
                Return GetStringFeld("konto")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("konto", Value)
            End Set
        End Property
        Public Property FeldKostenstelle() As String
            Get
                Return GetStringFeld("kst")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("kst", Value)
            End Set
        End Property
        Public Property FeldMwSt() As Double
            Get
                Return GetDoubleFeld("mwst")
            End Get
            Set(ByVal Value As Double)
                SetDoubleFeld("mwst", Value)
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
