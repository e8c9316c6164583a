' Maps the defprops table, whose rows combine identifiers and names, a data type kept as text,
' LAENGE and DEZ settings, list options with a list ID, the ISTPFLICHT and SHOPEXPORT flags, a
' mask, a position and the SHOWVAL2 and LISTENAUSW flags. Every accessor forwards to the inherited
' typed field calls without validation, so whatever rules a row expresses, such as a length or a
' mandatory entry, are enforced only by the code that reads these values.
Namespace HISDatenbanken_TaldeVik_VB
    Public Class CTaldeVik_DefProps
        Inherits CTaldeVik_Datenbank

        '//#################################################################################
        '// Konstruktor
        '//#################################################################################

        Public Sub New()
            MyBase.New("defprops", "defprops")
        End Sub

        '//#################################################################################
        '// Properties
        '//#################################################################################

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: ID
        '//----------------------------------------------------------------------------------
        Public Property FeldID() As String
            Get
                ' Read and written untrimmed, with no uniqueness check in this class, so two rows
                ' may carry the same ID unless the table prevents it.
                Return GetStringFeld("ID")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("ID", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Kurzname
        '//----------------------------------------------------------------------------------
        Public Property FeldKurzname() As String
            Get
                ' KURZNAME and NAME are separate columns, read and written independently with no
                ' length check here.
                Return GetStringFeld("KURZNAME")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("KURZNAME", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Name
        '//----------------------------------------------------------------------------------
        Public Property FeldName() As String
            Get
                Return GetStringFeld("NAME")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("NAME", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Datentyp
        '//----------------------------------------------------------------------------------
        Public Property FeldDataType() As String
            Get
                ' DATATYPE is text here too, as in CTaldeVik_DefColls. Its values are interpreted by
                ' whoever reads them.
                Return GetStringFeld("DATATYPE")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("DATATYPE", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Max. Länge
        '//----------------------------------------------------------------------------------
        Public Property FeldLaenge() As Integer
            Get
                ' LAENGE and DEZ are plain Integers; this class does not check that DEZ stays
                ' below LAENGE or that either is positive, so a row with LAENGE 5 and DEZ 7 is
                ' written without complaint.
                Return GetIntFeld("LAENGE")
            End Get
            Set(ByVal Value As Integer)
                SetIntFeld("LAENGE", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Dezimalstellen
        '//----------------------------------------------------------------------------------
        Public Property FeldDezimalstellen() As Integer
            Get
                Return GetIntFeld("DEZ")
            End Get
            Set(ByVal Value As Integer)
                ' Any Integer is accepted, including negatives.
                SetIntFeld("DEZ", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Mit Liste
        '//----------------------------------------------------------------------------------
        Public Property FeldMitListe() As Boolean
            Get
                ' MITLISTE and COLL_ID are independent: setting the flag does not require a list
                ' ID, and a list ID can be stored while the flag is False.
                Return GetBoolFeld("MITLISTE")
            End Get
            Set(ByVal Value As Boolean)
                SetBoolFeld("MITLISTE", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Listen-ID
        '//----------------------------------------------------------------------------------
        Public Property FeldListID() As String
            Get
                ' The property name FeldListID differs from its column, COLL_ID; code that queries
                ' the table directly must use the column name.
                Return GetStringFeld("COLL_ID")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("COLL_ID", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Ist Pflicht
        '//----------------------------------------------------------------------------------
        Public Property FeldIstPflicht() As Boolean
            Get
                ' ISTPFLICHT is only stored here; nothing in this class rejects an empty value for
                ' a row marked with it.
                Return GetBoolFeld("ISTPFLICHT")
            End Get
            Set(ByVal Value As Boolean)
                SetBoolFeld("ISTPFLICHT", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Export für den Shop
        '//----------------------------------------------------------------------------------
        Public Property FeldShopExport() As Boolean
            Get
                ' SHOPEXPORT is a plain Boolean with no effect inside this class.
                Return GetBoolFeld("SHOPEXPORT")
            End Get
            Set(ByVal Value As Boolean)
                SetBoolFeld("SHOPEXPORT", Value)
            End Set
        End Property

        '//------------------------------------------------------------------------------
        '// Eigenschaft: Maske
        '//------------------------------------------------------------------------------
        Public Property FeldMaske() As String
            Get
                ' MASKE is stored as free text; its syntax is neither parsed nor checked here.
                Return GetStringFeld("MASKE")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("MASKE", Value)
            End Set
        End Property

        '//------------------------------------------------------------------------------
        '// Eigenschaft: Position
        '//------------------------------------------------------------------------------
        Public Property FeldPosition() As String
            Get
                ' POS is text, not a number, so if rows are ever ordered by it as text, "10" sorts
                ' before "9" unless the values share one width.
                Return GetStringFeld("POS")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("POS", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Value2 anzeigen (nur wenn Inhalte in z.B. Art_Txt2 oder Kunden-Properties)
        '//----------------------------------------------------------------------------------
        Public Property FeldShowVal2() As Boolean
            Get
                ' Same SHOWVAL2 flag as in CTaldeVik_DefColls, kept here per property.
                Return GetBoolFeld("SHOWVAL2")
            End Get
            Set(ByVal Value As Boolean)
                SetBoolFeld("SHOWVAL2", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Listenauswahl
        '//----------------------------------------------------------------------------------
        Public Property FeldListenAUSW() As Boolean
            Get
                ' LISTENAUSW is a separate flag from MITLISTE, and this class does not keep the
                ' two consistent.
                Return GetBoolFeld("LISTENAUSW")
            End Get
            Set(ByVal Value As Boolean)
                SetBoolFeld("LISTENAUSW", Value)
            End Set
        End Property


    End Class
End Namespace
