
' Read-only access to wlistart, which seeks by iartnr and returns the article number either
' trimmed or formatted.
Namespace HISDatenbanken_TaldeVik_VB
    Public Class CTaldeVik_WListArt
        Inherits CTaldeVik_Datenbank
        Public Sub New()
            MyBase.New("wlistart", "wlistart")
        End Sub
        ''' <summary>
        ''' strIArtNr is passed unpadded, so it must already have its stored width.
        ''' </summary>
        Public Function SucheIartNr(ByVal strIArtNr As String) As Boolean
            Return (HISSeek(strIArtNr) = DBCode.__r4success)
        End Function
        Public ReadOnly Property FeldIArtNr() As String
            Get
                Return GetStringFeld("iartnr")
            End Get
        End Property
        Public ReadOnly Property FeldArtikelNr() As String
            Get
                Return GetStringFeldTrim("artnr")
            End Get
        End Property
        ''' <summary>
        ''' Trims the value before applying HISFormat with the global mask cgHISArtikelMaske.
        ''' </summary>
        Public ReadOnly Property FeldArtikelNrFormatiert() As String
            Get
                Return globale_Funktionen.HISFormat(GetStringFeldTrim("artnr"), globaleVariablen.cgHISArtikelMaske)
            End Get
        End Property
    End Class
End Namespace
