' Looks up an article text by a composite key and returns the text column of the row found.
' HoleText joins the article number and text number into one seek key and reads FeldText only
' after a successful HISSeek; HoleText_Intern, HoleText_Warendeklaration and HoleText_Katalog are
' fixed calls of HoleText with text numbers 1, 2 and 3. FeldText is read right after the seek, so
' HoleText relies on the seek leaving the found row as the one the Feld properties read.
Namespace HISDatenbanken_TaldeVik_VB
    ''' <summary>
    ''' Text accessor over the art_txt2 table, the same table that CTaldeVik_ArtTxt2 opens. Texts are
    ''' addressed by article number plus a two-place text number.
    ''' </summary>
    Public Class CTaldeVik_ArtTxt
        Inherits CTaldeVik_Datenbank

        Public Sub New()
            MyBase.New("art_txt2", "art_txt2")
        End Sub

        '//#################################################################################
        '// Methoden 
        '//#################################################################################

        '//-----------------------------------------------------------------------------------------------------------------------
        '// Holt den Text einer Artikelnummer
        '//-----------------------------------------------------------------------------------------------------------------------
        Public Function HoleText(strIArtNr As String, iNummer As Short) As String

            ' Starts empty so that every non-success seek result, not only a missing key, yields
            ' "" and never Nothing.
            Dim strReturn As String = ""

            ' The article number goes into the key exactly as passed, with no trimming or padding
            ' here, followed by StrZero(iNummer, 2); for the Katalog call that suffix is
            ' StrZero(3, 2).
            If HISSeek(strIArtNr & StrZero(iNummer, 2)) = TaldeVik.DBCode.__r4success Then

                ' No trimming is applied here, so the text comes back as GetStringFeld returns it.
                strReturn = FeldText

            End If

            Return strReturn

        End Function

        Public Function HoleText_Intern(strIArtNr As String) As String
            Return HoleText(strIArtNr, 1)
        End Function

        Public Function HoleText_Warendeklaration(strIArtNr As String) As String
            Return HoleText(strIArtNr, 2)
        End Function

        Public Function HoleText_Katalog(strIArtNr As String) As String
            Return HoleText(strIArtNr, 3)
        End Function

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
        '// Eigenschaft: Art
        '//----------------------------------------------------------------------------------
        Public Property FeldArt() As String
            Get
                ' FeldArt reads the art column; HoleText does not use it, since the text number is
                ' built into the seek key instead.
                Return GetStringFeld("art")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("art", Value)
            End Set
        End Property

        '//----------------------------------------------------------------------------------
        '// Eigenschaft: Text
        '//----------------------------------------------------------------------------------
        Public Property FeldText() As String
            Get
                Return GetStringFeld("text")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("text", Value)
            End Set
        End Property

    End Class
End Namespace
