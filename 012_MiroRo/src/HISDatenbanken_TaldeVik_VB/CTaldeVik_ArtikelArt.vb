' Gives typed access to columns of the arti_art table through the inherited typed field readers
' and writers, holding no state of its own. Five properties are read-only and four can also be
' written. Several property names differ from the column they read, so code that queries the table
' directly must use the column names shown in the getters.
Namespace HISDatenbanken_TaldeVik_VB
    Public Class CTaldeVik_ArtikelArt
        Inherits CTaldeVik_Datenbank

        '//#################################################################################
        '// Konstruktor
        '//#################################################################################

        Public Sub New()
            MyBase.New("arti_art", "arti_art")
        End Sub

        '//#################################################################################
        '// Properties
        '//#################################################################################

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Bezeichnung
        '//----------------------------------------------------------------------------------
        Public ReadOnly Property FeldBezeichnung() As String
            Get
                ' The property name differs from its column: FeldBezeichnung reads the text
                ' column.
                Return GetStringFeld("text")
            End Get
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Buchen
        '//----------------------------------------------------------------------------------
        Public ReadOnly Property FeldBuchen() As String
            Get
                Return GetStringFeld("buchen")
            End Get
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Bezeichnung Ausgabe
        '//----------------------------------------------------------------------------------
        Public ReadOnly Property FeldBezeichnungAusgabe() As String
            Get
                ' FeldBezeichnungAusgabe reads the entnahme column and FeldBezeichnungEinlage
                ' reads einlage, so property names and column names do not match.
                Return GetStringFeld("entnahme")
            End Get
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Bezeichnung Einlage
        '//----------------------------------------------------------------------------------
        Public ReadOnly Property FeldBezeichnungEinlage() As String
            Get
                Return GetStringFeld("einlage")
            End Get
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Mehrwertsteuer
        '//----------------------------------------------------------------------------------
        Public ReadOnly Property FeldMwSt() As Integer
            Get
                ' The column is read as an Integer; there is no setter, so this class cannot
                ' change it.
                Return GetIntFeld("mwst")
            End Get
        End Property


        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Etikettenart
        '//----------------------------------------------------------------------------------
        Public Property FeldEtikettenArt() As Integer
            Get
                Return GetIntFeld("etart")
            End Get
            Set(ByVal Value As Integer)
                ' Writable, unlike the properties above, and any Integer is accepted.
                SetIntFeld("etart", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Preisaufschlag
        '//----------------------------------------------------------------------------------
        Public Property FeldAufschlag() As Double
            Get
                ' Read and written as Double with no range check, so negative or very large
                ' markups pass through unchanged.
                Return GetDoubleFeld("aufschlag")
            End Get
            Set(ByVal Value As Double)
                SetDoubleFeld("aufschlag", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Provisionsart ('P'rozentual, 'A'bsoluter Betrag, 'S'keine)
        '//----------------------------------------------------------------------------------
        Public Property FeldProvisionsart() As String
            Get
                ' Takes any string; the heading lists P, A and S, but neither getter nor setter
                ' checks the letter or normalises its case.
                Return GetStringFeld("provart")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("provart", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Provisionssatz
        '//----------------------------------------------------------------------------------
        Public Property FeldProvisionssatz() As Double
            Get
                ' FeldProvisionssatz is stored separately from FeldProvisionsart and nothing here
                ' links them; how the rate is applied depends on the type letter the caller reads.
                Return GetDoubleFeld("prov")
            End Get
            Set(ByVal Value As Double)
                SetDoubleFeld("prov", Value)
            End Set
        End Property

    End Class
End Namespace
