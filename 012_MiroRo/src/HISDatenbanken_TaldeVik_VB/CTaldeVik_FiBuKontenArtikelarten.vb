' Wraps the fil_aart table, whose rows are keyed by Kasse, Art number and VAT code and carry
' konto, gegkonto, kst, mwst, modus and text columns. Art and VAT code are stored as text built
' with StrZero. Their widths, m_iLenArt and m_iLenMwStKZ, start at 3 and 1 and are replaced by the
' actual lengths once OeffneDatei succeeds. Both search methods and the FeldArt and FeldMwStKZ
' setters use those widths, so the file should be opened through this class before searching or
' writing.
Imports MiroRo.globale_Funktionen

Namespace HISDatenbanken_TaldeVik_VB
    Public Class CTaldeVik_FiBuKontenArtikelarten
        Inherits CTaldeVik_Datenbank

        Public Sub New()
            MyBase.New("fil_aart", "fil_aart")
        End Sub

        Private m_iLenArt As Integer = 3
        Private m_iLenMwStKZ As Integer = 1
        ''' <summary>
        ''' Declared Overloads, not Overrides. A call through a CTaldeVik_Datenbank reference runs the
        ''' base method instead of this one, and the widths stay at 3 and 1.
        ''' </summary>
        Public Overloads Function OeffneDatei(Optional ByVal bOpenMode As Boolean = False, Optional ByVal strDateiPfad As String = "", Optional ByVal bExclusive As Boolean = False, Optional ByVal strIndexName As String = "", Optional ByVal bNurLesen As Boolean = False) As Integer
            ' The base open runs first, because the widths can only be taken from a record once
            ' the file is open.
            OeffneDatei = MyBase.OeffneDatei(bOpenMode, strDateiPfad, bExclusive, strIndexName, bNurLesen)

            If (OeffneDatei = DBCode.__r4success) Then
                ' The widths become the lengths of the art and mwst_kz strings of the current
                ' record, so keys and written values match the file layout. Example: if art reads
                ' back as four characters, SucheKonto pads the Art to width 4 instead of 3. On a
                ' failed open the defaults stay in place.
                m_iLenArt = GetStringFeld("art").Length
                m_iLenMwStKZ = GetStringFeld("mwst_kz").Length
            End If
        End Function

        ''' <summary>
        ''' The full key is the Kasse, then the Art at width m_iLenArt, then the VAT code at width
        ''' m_iLenMwStKZ. With the defaults, Kasse "K1", Art 5 and code 2 give "K1" &amp; StrZero(5,
        ''' 3) &amp; StrZero(2, 1). Unlike the other account tables, a miss does not call GoLeer.
        ''' </summary>
        Public Function SucheKonto(ByVal strKasse As String, ByVal iArt As Integer, ByVal iMwStKZ As Integer) As Boolean
            Return Suche(strKasse & StrZero(iArt, m_iLenArt) & StrZero(iMwStKZ, m_iLenMwStKZ))
        End Function
        ''' <summary>
        ''' Leaves out the VAT part of the key, so it searches by Kasse and Art alone across all VAT
        ''' codes; setBezeichnung uses it as the start of its walk.
        ''' </summary>
        Public Function SucheKontoErst(ByVal strKasse As String, ByVal iArt As Int16) As Boolean
            Return Suche(strKasse & StrZero(iArt, m_iLenArt))
        End Function
        Public Sub setBezeichnung(ByVal strKasse As String, ByVal iArt As Int16, ByVal strBezeichnung As String)
            If (SucheKontoErst(strKasse, iArt)) Then
                ' Writes the text into each following row while Kasse and Art still match. It
                ' therefore relies on the index keeping those rows adjacent, and the first row
                ' with another Kasse or Art ends the walk.
                While (FeldKasse = strKasse AndAlso FeldArt = iArt)
                    FeldBezeichnung = strBezeichnung
                    Skip(1)
                End While
            End If
        End Sub

        Public Property FeldKasse() As String
            Get
                Return GetStringFeld("kasse")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("kasse", Value)
            End Set
        End Property
        Public Property FeldArt() As Integer
            Get
                Return GetIntFeld("art")
            End Get
            Set(ByVal Value As Integer)
                ' Written as text padded by StrZero to m_iLenArt but read back through GetIntFeld.
                ' Setting it before OeffneDatei succeeds uses the default width 3.
                SetStringFeld("art", StrZero(Value, m_iLenArt))
            End Set
        End Property
        Public Property FeldMwStKZ() As Integer
            Get
                Return GetIntFeld("mwst_kz")
            End Get
            Set(ByVal Value As Integer)
                SetStringFeld("mwst_kz", StrZero(Value, m_iLenMwStKZ))
            End Set
        End Property
        ''' <summary>
        ''' The description lives in the column text.
        ''' </summary>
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
        Public Property FeldGegenKontoAlt() As String
            Get
                Return GetStringFeld("gegkon_alt")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("gegkon_alt", Value)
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
        Public Property FeldKontoAlt() As String
            Get
                Return GetStringFeld("konto_alt")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("konto_alt", Value)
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
        Public Property FeldMwStAlt() As Double
            Get
                Return GetDoubleFeld("mwst_alt")
            End Get
            Set(ByVal Value As Double)
                SetDoubleFeld("mwst_alt", Value)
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
