Namespace HISDatenbanken_TaldeVik_VB
Public Class CTaldeVik_ArtLagerort
	Inherits CTaldeVik_Datenbank

	Public Sub New()
		MyBase.New("art_lagr", "art_lagr")

	End Sub

	Public Property FeldIartNr() As String
		Get
			Return GetStringFeld("iartnr")
		End Get
		Set(ByVal Value As String)
			SetStringFeld("iartnr", Value)
		End Set
	End Property

    Public Property FeldFiliale() As String
        Get
            Return GetStringFeld("filiale")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("filiale", Value)
        End Set
    End Property

	Public Property FeldEtage() As String
		Get
			Return GetStringFeld("etage")
		End Get
		Set(ByVal Value As String)
			SetStringFeld("etage", Value)
		End Set
	End Property
	Public Property FeldGang() As String
		Get
			Return GetStringFeld("gang")
		End Get
		Set(ByVal Value As String)
			SetStringFeld("gang", Value)
		End Set
	End Property
	Public Property FeldRegal() As String
		Get
			Return GetStringFeld("regal")
		End Get
		Set(ByVal Value As String)
			SetStringFeld("regal", Value)
		End Set
	End Property
	Public Property FeldFach() As String
		Get
			Return GetStringFeld("fach")
		End Get
		Set(ByVal Value As String)
			SetStringFeld("fach", Value)
		End Set
	End Property

End Class
End Namespace
