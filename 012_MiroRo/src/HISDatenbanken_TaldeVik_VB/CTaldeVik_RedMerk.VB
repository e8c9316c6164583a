Namespace HISDatenbanken_TaldeVik_VB
Public Class CTaldeVik_RedMerk
	Inherits CTaldeVik_Datenbank

	Public Sub New()
		MyBase.New("red_merk", "red_iart")
	End Sub

	Public Function SucheIArtNr(ByVal strIArtNr As String) As Boolean
		SetzeIndex("red_iart")
		Return HISSeek(strIArtNr) = TaldeVik.DBCode.__r4success
	End Function
	Public Function SucheArtikelNr(ByVal strArtikelNr As String) As Boolean
		SetzeIndex("red_merk")
		Return HISSeek(strArtikelNr) = TaldeVik.DBCode.__r4success
	End Function

	Public Property FeldArtikelNr() As String
		Get
			Return GetStringFeld("artikel_nr")
		End Get
		Set(ByVal Value As String)
			SetStringFeld("artikel_nr", Value)
		End Set
	End Property

	Public Property FeldIArtNr() As String
		Get
			Return GetStringFeld("iartnr")
		End Get
		Set(ByVal Value As String)
			SetStringFeld("iartnr", Value)
		End Set
	End Property
	Public Property FeldDatum() As Date
		Get
			Return GetDateFeld("datum")
		End Get
		Set(ByVal Value As Date)
			SetDateFeld("datum", Value)
		End Set
	End Property
	Public Property FeldPreis() As Double
		Get
			Return GetDoubleFeld("preis")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("preis", Value)
		End Set
	End Property
	Public Property FeldAltPreis() As Double
		Get
			Return GetDoubleFeld("alt_preis")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("alt_preis", Value)
		End Set
	End Property
	Public Property FeldGedruckt() As Boolean
		Get
			Return GetBoolFeld("gedruckt")
		End Get
		Set(ByVal Value As Boolean)
			SetBoolFeld("gedruckt", Value)
		End Set
	End Property
	Public Property FeldBestand() As Integer
		Get
			Return GetIntFeld("bestand")
		End Get
		Set(ByVal Value As Integer)
			SetIntFeld("bestand", Value)
		End Set
	End Property
	Public Property FeldVerkauf() As Integer
		Get
			Return GetIntFeld("verkauf")
		End Get
		Set(ByVal Value As Integer)
			SetIntFeld("verkauf", Value)
		End Set
	End Property
End Class
End Namespace
