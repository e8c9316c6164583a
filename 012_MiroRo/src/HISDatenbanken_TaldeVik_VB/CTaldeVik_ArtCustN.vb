
' Maps the artcustn table, where VALUE is a number kept as text. FeldValue and FeldValueStr are
' two identical string views of that column, while FeldValueInt and FeldValueDbl parse the trimmed
' text on read and write the number's ToString form back. All four properties share the one VALUE
' column, so writing through any of them changes what the others return.
Namespace HISDatenbanken_TaldeVik_VB
    Public Class CTaldeVik_ArtCustN
        Inherits CTaldeVik_Datenbank

        Public Sub New()
            MyBase.New("artcustn", "artcustn")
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
        '// Eigenschaft: Number (Default-Typ) -> wird als String gespeichert
        '//----------------------------------------------------------------------------------
        Public Property FeldValue() As String
            Get
                Return GetStringFeld("VALUE")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("VALUE", Value)
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes exactly the same VALUE column as FeldValue, with no difference in
        ''' conversion.
        ''' </summary>
        Public Property FeldValueStr() As String
            Get
                Return GetStringFeld("VALUE")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("VALUE", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Number (Default-Typ) als Integer-Wert
        '//----------------------------------------------------------------------------------
        Public Property FeldValueInt() As Integer
            Get
                Dim iReturn As Integer = 0
                ' Trimmed before parsing so spaces around the digits do not make Convert.ToInt32
                ' fail; an empty result skips parsing and yields 0.
                Dim strTmpValue As String = GetStringFeldTrim("VALUE")

                If strTmpValue <> String.Empty Then
                    Try
                        ' Any parse failure is swallowed and 0 returned, so 0 can mean a stored
                        ' zero, an empty field or unparsable text: "12" gives 12, while "12.5",
                        ' "abc" or "3000000000" (beyond Int32) all give 0.
                        iReturn = Convert.ToInt32(strTmpValue)
                    Catch
                    End Try
                End If

                Return iReturn
            End Get
            Set(ByVal Value As Integer)
                ' Integer.ToString writes plain digits with a leading sign for negatives, so 42 is
                ' stored as "42" and reads back as 42.
                SetStringFeld("VALUE", Value.ToString())
            End Set
        End Property


        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Number (Default-Typ) als Double-Wert
        '//----------------------------------------------------------------------------------
        Public Property FeldValueDbl() As Double
            Get
                Dim dblReturn As Double = 0
                Dim strTmpValue As String = GetStringFeldTrim("VALUE")

                If strTmpValue <> String.Empty Then
                    Try
                        dblReturn = Convert.ToDouble(strTmpValue)
                    Catch
                    End Try
                End If

                Return dblReturn
            End Get

            Set(ByVal Value As Double)
                ' Double.ToString also follows the current culture, so a value written and read
                ' back under the same culture round-trips, for example 2.5 stored as "2,5" under a
                ' comma-decimal culture.
                SetStringFeld("VALUE", Value.ToString())
            End Set
        End Property

    End Class
End Namespace
