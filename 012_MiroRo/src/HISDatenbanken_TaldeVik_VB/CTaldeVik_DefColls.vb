' Maps the defcolls table to typed properties for its ID, NAME, PLURAL, DATATYPE, LAENGE and
' SHOWVAL2 columns. Every accessor passes straight through the inherited typed field calls, so no
' value is checked, defaulted or derived here and all meaning of the columns lies with the
' callers.
Namespace HISDatenbanken_TaldeVik_VB
    Public Class CTaldeVik_DefColls
        Inherits CTaldeVik_Datenbank

        Public Sub New()
            MyBase.New("defcolls", "defcolls")
        End Sub

        '//------------------------------------------------------------------------------
        '// Eigenschaft: ID
        '//------------------------------------------------------------------------------
        Public Property FeldID() As String
            Get
                Return GetStringFeld("ID")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("ID", Value)
            End Set
        End Property

        '//------------------------------------------------------------------------------
        '// Eigenschaft: Name
        '//------------------------------------------------------------------------------
        Public Property FeldName() As String
            Get
                ' NAME and PLURAL are independent columns; setting one does not fill the other.
                Return GetStringFeld("NAME")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("NAME", Value)
            End Set
        End Property

        '//------------------------------------------------------------------------------
        '// Eigenschaft: Plural
        '//------------------------------------------------------------------------------
        Public Property FeldPlural() As String
            Get
                Return GetStringFeld("PLURAL")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("PLURAL", Value)
            End Set
        End Property

        '//------------------------------------------------------------------------------
        '// Eigenschaft: Datentyp
        '//------------------------------------------------------------------------------
        Public Property FeldDataType() As String
            Get
                ' DATATYPE is free text here, with no list of allowed values and no check on
                ' write.
                Return GetStringFeld("DATATYPE")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("DATATYPE", Value)
            End Set
        End Property

        '//------------------------------------------------------------------------------
        '// Eigenschaft: Max. Länge des Items
        '//------------------------------------------------------------------------------
        Public Property FeldLaenge() As Integer
            Get
                ' LAENGE is an Integer with no lower or upper bound enforced; zero or negative
                ' values are stored as given.
                Return GetIntFeld("LAENGE")
            End Get
            Set(ByVal Value As Integer)
                SetIntFeld("LAENGE", Value)
            End Set
        End Property

        '//------------------------------------------------------------------------------
        '// Eigenschaft: Value2 anzeigen (nur wenn Inhalte in z.B. Art_Txt2 oder Kunden-Properties)
        '//------------------------------------------------------------------------------
        Public Property FeldShowVal2() As Boolean
            Get
                ' The flag is only stored and returned; this class never reads any VALUE2 itself,
                ' so acting on the flag is up to the caller.
                Return GetBoolFeld("SHOWVAL2")
            End Get
            Set(ByVal Value As Boolean)
                SetBoolFeld("SHOWVAL2", Value)
            End Set
        End Property

    End Class
End Namespace
