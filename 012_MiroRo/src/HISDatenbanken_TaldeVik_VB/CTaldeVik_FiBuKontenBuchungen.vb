' Wraps the fil_absc table of account settings per Kasse and three-digit Art: konto, gegkonto,
' kst, mwst, modus, text and EinzelBuch. SucheKonto positions the shared base cursor by key. The
' Feld properties then read and write the row found.
Imports MiroRo.globale_Funktionen

Namespace HISDatenbanken_TaldeVik_VB
    Public Class CTaldeVik_FiBuKontenBuchungen
        Inherits CTaldeVik_Datenbank

        Public Sub New()
            MyBase.New("fil_absc", "fil_absc")
        End Sub

        ''' <summary>
        ''' Converts the BuchungsArt value to Int16 and delegates, so both overloads build the same
        ''' key.
        ''' </summary>
        Public Function SucheKonto(ByVal strKasse As String, ByVal iArt As CTaldeVik_FiBu.BuchungsArt) As Boolean
            Return SucheKonto(strKasse, CType(iArt, Int16))
        End Function
        ''' <summary>
        ''' The key is strKasse followed by StrZero(iArt, 3); this fixed width must match the width
        ''' FeldArt writes. On a miss GoLeer runs before False is returned, so field reads after a
        ''' failed search do not show whatever Suche left current.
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
        ''' The Kasse is kept in the column filiale.
        ''' </summary>
        Public Property FeldKasse() As String
            Get
                Return GetStringFeld("filiale")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("filiale", Value)
            End Set
        End Property
        ''' <summary>
        ''' Stored as text through StrZero(Value, 3) but read back as an integer.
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
        Public Property FeldEinzelBuchung() As String
            Get
                Return GetStringFeld("EinzelBuch")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("EinzelBuch", Value)
            End Set
        End Property
    End Class
End Namespace
