' Maps the custprop table to four string properties, ID, KEY, VALUE and VALUE2, each read and
' written untrimmed through the inherited string field calls. A row is thus a text key and value
' tied to an ID, with VALUE2 as a second value beside VALUE.
Namespace HISDatenbanken_TaldeVik_VB
    Public Class CTaldeVik_CustProp
        Inherits CTaldeVik_Datenbank

        '//#################################################################################
        '// Konstruktor
        '//#################################################################################

        Public Sub New()
            MyBase.New("custprop", "custprop")
        End Sub

        '//#################################################################################
        '// Properties
        '//#################################################################################

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: ID
        '//----------------------------------------------------------------------------------
        Public Property FeldID() As String
            Get
                ' Read without trimming, so callers matching IDs against other tables must bring
                ' both sides to the same form.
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
                ' KEY is plain text with no uniqueness or format check in this class; duplicate or
                ' empty keys are written as given.
                Return GetStringFeld("KEY")
            End Get

            Set(ByVal Value As String)
                SetStringFeld("KEY", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Value
        '//----------------------------------------------------------------------------------
        Public Property FeldValue() As String
            Get
                Return GetStringFeld("VALUE")
            End Get

            Set(ByVal Value As String)
                ' Any string, including an empty one, is written as given; this class does no type
                ' conversion, so numbers or dates must be formatted by the caller.
                SetStringFeld("VALUE", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Value2
        '//----------------------------------------------------------------------------------
        Public Property FeldValue2() As String
            Get
                ' VALUE2 is a second, independent text column. The ShowVal2 flags in
                ' CTaldeVik_DefColls and CTaldeVik_DefProps name customer properties as a place where
                ' such second values appear.
                Return GetStringFeld("VALUE2")
            End Get

            Set(ByVal Value As String)
                ' Writing VALUE2 leaves VALUE untouched, and writing VALUE leaves VALUE2
                ' untouched.
                SetStringFeld("VALUE2", Value)
            End Set
        End Property


    End Class
End Namespace
