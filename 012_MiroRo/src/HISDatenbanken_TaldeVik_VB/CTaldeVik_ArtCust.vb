
' Exposes three text columns of the art_cust table, IARTNR, ID and KEY, as string properties that
' read and write through the inherited GetStringFeld and SetStringFeld. The same name is passed
' for both base constructor arguments. The classes for artcustb, artcustc, artcustd and artcustn
' repeat the IARTNR and ID pair and carry a typed VALUE column, while this class carries a KEY
' column in its place.
Namespace HISDatenbanken_TaldeVik_VB
    Public Class CTaldeVik_ArtCust
        Inherits CTaldeVik_Datenbank

        Public Sub New()
            MyBase.New("art_cust", "art_cust")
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
        '// Eigenschaft: Key 
        '//----------------------------------------------------------------------------------
        Public Property FeldKey() As String
            Get
                ' KEY is passed through as text with no trimming, uniqueness or format check in
                ' this class, so any comparison must handle spacing itself.
                Return GetStringFeld("KEY")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("KEY", Value)
            End Set
        End Property

    End Class
End Namespace
