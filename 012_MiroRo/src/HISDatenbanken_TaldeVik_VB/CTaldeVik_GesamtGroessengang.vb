
' Gives access to the groesges table through an indexed property over columns named gr followed by
' a number, plus two readers of the txt column. SucheGGGang forwards its number to Go with no
' range check, unlike CTaldeVik_Groessen.HoleGroesse, which accepts only 1 to 999.
Namespace HISDatenbanken_TaldeVik_VB
    Public Class CTaldeVik_GesamtGroessengang
        Inherits CTaldeVik_Datenbank

        '//#################################################################################
        '// Konstruktor
        '//#################################################################################

        Public Sub New()
            ' The second constructor argument is empty here, while the other table classes in this
            ' folder pass the table name twice.
            MyBase.New("groesges", "")
        End Sub

        '//#################################################################################
        '// Methoden
        '//#################################################################################

        '//----------------------------------------------------------------------------------
        '// Suchen nach dem eingegebenen Gesamtgrößengang
        '//----------------------------------------------------------------------------------
        Public Sub SucheGGGang(ByVal iGGGang As Integer)
            Go(iGGGang)
        End Sub

        '//#################################################################################
        '// Properties
        '//#################################################################################

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Größe für Größengang 
        '//----------------------------------------------------------------------------------
        Default Public Property FeldGr(ByVal iGroesse As Integer) As String
            Get
                ' Default property, so obj(12) reads column gr12; the index is not checked, so a
                ' number with no matching column is passed on to GetStringFeld as is.
                Return GetStringFeld("gr" & CStr(iGroesse))
            End Get
            Set(ByVal Value As String)
                SetStringFeld("gr" & CStr(iGroesse), Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Text
        '//----------------------------------------------------------------------------------
        Public Function FeldText() As String
            ' Returns the same txt column as FeldGGBezeichnung, but as a read-only function rather
            ' than a property.
            Dim strReturn As String = GetStringFeld("txt")

            Return strReturn
        End Function

        Public Property FeldGGBezeichnung() As String
            Get
                Return GetStringFeld("txt")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("txt", Value)
            End Set
        End Property

    End Class
End Namespace
