
' Maps the artcustb table to typed properties: IARTNR and ID as text through GetStringFeld and
' SetStringFeld, and VALUE as a Boolean through GetBoolFeld and SetBoolFeld. The IARTNR and ID
' pair is the same as in the other artcust classes, so the Boolean type of VALUE is what sets this
' class apart.
Namespace HISDatenbanken_TaldeVik_VB
    Public Class CTaldeVik_ArtCustB
        Inherits CTaldeVik_Datenbank

        Public Sub New()
            MyBase.New("artcustb", "artcustb")
        End Sub

        '//#################################################################################
        '// Properties
        '//#################################################################################

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Neu festzulegender Schlüssel
        '//----------------------------------------------------------------------------------
        Public Property FeldIartNr() As String
            Get
                Return GetStringFeld("IARTNR")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("IARTNR", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: ID 
        '//----------------------------------------------------------------------------------
        Public Property FeldID() As String
            Get
                Return GetStringFeld("ID")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("ID", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Yes/No
        '//----------------------------------------------------------------------------------
        Public Property FeldValue() As Boolean
            Get
                ' How VALUE is stored and turned into True or False is left entirely to
                ' GetBoolFeld; this getter adds no default or conversion of its own.
                Return GetBoolFeld("VALUE")
            End Get
            Set(ByVal Value As Boolean)
                SetBoolFeld("VALUE", Value)
            End Set
        End Property

    End Class
End Namespace
