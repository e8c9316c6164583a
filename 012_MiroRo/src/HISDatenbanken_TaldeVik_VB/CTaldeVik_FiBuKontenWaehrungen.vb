Imports MiroRo.globale_Funktionen

Namespace HISDatenbanken_TaldeVik_VB
    ''' <summary>
    ''' Accounting accounts per till and currency type, in the fil_waeh table. The layout matches
    ''' fil_kart, including the differenz and gegdiff pair, but without EinzelBuch and without
    ''' setBezeichnung.
    ''' </summary>
    Public Class CTaldeVik_FiBuKontenWaehrungen
        Inherits CTaldeVik_Datenbank

        Public Sub New()
            ' Both base arguments name the same table, fil_waeh; the class adds only the keyed
            ' lookup and typed column accessors.
            MyBase.New("fil_waeh", "fil_waeh")
        End Sub

        ''' <summary>
        ''' The key is the till string followed directly by the three-wide type, with no separator,
        ''' so till "12" with type 5 gives a five-character key. The type arrives as Int16, narrower
        ''' than the Integer that FeldArt accepts.
        ''' </summary>
        Public Function SucheKonto(ByVal strKasse As String, ByVal iArt As Int16) As Boolean
            ' The key is the till plus the type padded to 3, the same width FeldArt writes.
            If (Suche(strKasse & StrZero(iArt, 3))) Then
                SucheKonto = True
            Else
                ' Every miss runs GoLeer before False is returned.
                GoLeer()
                SucheKonto = False
            End If
        End Function

        ''' <summary>
        ''' Each string property passes its value straight through to one column of the current
        ''' record, with no padding or checks, unlike FeldArt.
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
        ''' The getter and setter go through different accessor types: the setter writes text while
        ''' the getter reads the same column as an integer. A type above the Int16 range can be
        ''' stored here but cannot be passed to SucheKonto.
        ''' </summary>
        Public Property FeldArt() As Integer
            Get
                Return GetIntFeld("art")
            End Get
            Set(ByVal Value As Integer)
                ' Stored as text at width 3 and read back as an integer. Keep this width in step
                ' with SucheKonto.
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
        Public Property FeldKostenstelle() As String
            Get
                Return GetStringFeld("kst")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("kst", Value)
            End Set
        End Property
        ''' <summary>
        ''' Unlike FeldArt, this reads and writes the mwst column as Double in both directions, so
        ''' there is no text round trip.
        ''' </summary>
        Public Property FeldMwSt() As Double
            Get
                Return GetDoubleFeld("mwst")
            End Get
            Set(ByVal Value As Double)
                SetDoubleFeld("mwst", Value)
            End Set
        End Property
        ''' <summary>
        ''' The differenz and gegdiff columns use the same plain string accessors as konto and
        ''' gegkonto.
        ''' </summary>
        Public Property FeldDifferenzKonto() As String
            Get
                Return GetStringFeld("differenz")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("differenz", Value)
            End Set
        End Property
        Public Property FeldDifferenzGegenKonto() As String
            Get
                Return GetStringFeld("gegdiff")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("gegdiff", Value)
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
        Public Property FeldModus() As String
            Get
                Return GetStringFeld("modus")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("modus", Value)
            End Set
        End Property
        ''' <summary>
        ''' modus_diff is kept as its own column, apart from modus, and set with no link between the
        ''' two.
        ''' </summary>
        Public Property FeldModusDifferenz() As String
            Get
                Return GetStringFeld("modus_diff")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("modus_diff", Value)
            End Set
        End Property
    End Class
End Namespace
