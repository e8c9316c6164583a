
' Maps the artcustd table: IARTNR and ID as strings and DATUM as a DateTime read and written
' through GetDateFeld and SetDateFeld. It is the date-valued member of the artcust classes, whose
' siblings keep the same IARTNR and ID pair with a Boolean, string or numeric-text value.
Namespace HISDatenbanken_TaldeVik_VB
    Public Class CTaldeVik_ArtCustD
        Inherits CTaldeVik_Datenbank

        Public Sub New()
            MyBase.New("artcustd", "artcustd")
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
        '// Eigenschaft: Datum
        '//----------------------------------------------------------------------------------
        Public Property FeldDatum() As DateTime
            Get
                ' Conversion from the stored DATUM to DateTime, and what an empty date returns,
                ' are decided by GetDateFeld; nothing here adds a default.
                Return GetDateFeld("DATUM")
            End Get
            Set(ByVal Value As DateTime)
                ' The full DateTime goes to SetDateFeld; whether the time part is kept depends on
                ' that method.
                SetDateFeld("DATUM", Value)
            End Set
        End Property

    End Class
End Namespace
