' Works on the same art_txt2 rows as CTaldeVik_ArtTxt but names the text-number column pos, with
' properties for the article number, pos and text. HoleText concatenates article number and text
' number into one seek key and returns the text of the found row, or an empty string.
' HoleFarbZusatzText, HoleMaterialZusatzText, HoleFormZusatzText and HoleWeiteZusatzText are fixed
' calls of HoleText, so all share its empty-on-failure rule.
Namespace HISDatenbanken_TaldeVik_VB
    ''' <summary>
    ''' Accessor for art_txt2, with the text number held in pos. It does the same lookup as
    ''' CTaldeVik_ArtTxt.HoleText and adds helpers for text numbers 50 to 53.
    ''' </summary>
    Public Class CTaldeVik_ArtTxt2
        Inherits CTaldeVik_Datenbank

        Public Sub New()
            MyBase.New("art_txt2", "art_txt2")
        End Sub


        '//#################################################################################
        '// Properties
        '//#################################################################################

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Zugehörige Artikelnummer
        '//----------------------------------------------------------------------------------

        Public Property FeldIArtNr() As String
            Get
                Return GetStringFeld("iartnr")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("iartnr", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Art (2 Zeichen!)
        '//          10 = EAN-Code
        '//          20 = Supplier-Code
        '//----------------------------------------------------------------------------------

        Public Property FeldPos() As String
            Get
                ' pos is text; a comparison with a number given to HoleText must use the same
                ' two-place form that StrZero(iNummer, 2) builds, not the bare integer.
                Return GetStringFeld("pos")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("pos", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Text (40 Zeichen)
        '//----------------------------------------------------------------------------------

        Public Property FeldText() As String
            Get
                ' No trimming here, so HoleText hands back the stored text exactly as
                ' GetStringFeld returns it.
                Return GetStringFeld("text")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("text", Value)
            End Set
        End Property
        '//#################################################################################
        '// Methoden 
        '//#################################################################################

        '//-----------------------------------------------------------------------------------------------------------------------
        '// Holt den Text einer Artikelnummer
        '//-----------------------------------------------------------------------------------------------------------------------
        Public Function HoleText(strIArtNr As String, iNummer As Short) As String

            ' Initialised to "" so that a failed seek returns an empty string and never Nothing.
            Dim strReturn As String = ""

            ' The key is strIArtNr followed by StrZero(iNummer, 2), matching CTaldeVik_ArtTxt. Any
            ' result other than __r4success returns "".
            If HISSeek(strIArtNr & StrZero(iNummer, 2)) = TaldeVik.DBCode.__r4success Then

                ' FeldText is read only after a successful seek, so the returned text belongs to
                ' the row that matched the built key.
                strReturn = FeldText

            End If

            Return strReturn


        End Function

        '//-----------------------------------------------------------------------------------------------------------------------
        '// Holt den Text einer Artikelnummer
        '//-----------------------------------------------------------------------------------------------------------------------
        Public Function HoleFarbZusatzText(strIArtNr As String) As String
            ' Text number 50; like the other three helpers it passes the article number through
            ' unchanged and returns "" when no row matches.
            Return HoleText(strIArtNr, 50)
        End Function

        Public Function HoleMaterialZusatzText(strIArtNr As String) As String
            Return HoleText(strIArtNr, 51)
        End Function

        Public Function HoleFormZusatzText(strIArtNr As String) As String
            Return HoleText(strIArtNr, 52)
        End Function

        Public Function HoleWeiteZusatzText(strIArtNr As String) As String
            Return HoleText(strIArtNr, 53)
        End Function

    End Class
End Namespace
