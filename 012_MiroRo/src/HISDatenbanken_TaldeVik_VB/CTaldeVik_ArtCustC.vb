
' Maps the artcustc table, holding the IARTNR and ID text pair and a VALUE column read and written
' as a plain string. It is the text variant of the artcust classes: CTaldeVik_ArtCustN also stores
' VALUE as a string but adds numeric views, while this class offers none.
Namespace HISDatenbanken_TaldeVik_VB
    Public Class CTaldeVik_ArtCustC
        Inherits CTaldeVik_Datenbank

        Public Sub New()
            MyBase.New("artcustc", "artcustc")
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
                ' ID is read without trimming, like IARTNR, so keys built from it keep whatever
                ' spacing the stored value has.
                Return GetStringFeld("ID")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("ID", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: String (bis zu 1000 Zeichen)
        '//----------------------------------------------------------------------------------
        Public Property FeldValue() As String
            Get
                ' Unlike FeldValueInt in CTaldeVik_ArtCustN, this getter uses GetStringFeld, not
                ' GetStringFeldTrim. Callers that compare values must decide about trimming
                ' themselves.
                Return GetStringFeld("VALUE")
            End Get
            Set(ByVal Value As String)
                ' The setter hands the string on unchanged with no length check in this class, so
                ' any limit on VALUE is up to SetStringFeld or the table.
                SetStringFeld("VALUE", Value)
            End Set
        End Property

    End Class
End Namespace
