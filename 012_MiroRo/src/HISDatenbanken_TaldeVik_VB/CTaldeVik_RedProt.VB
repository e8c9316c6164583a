Namespace HISDatenbanken_TaldeVik_VB
Public Class CTaldeVik_RedProt
	Inherits CTaldeVik_Datenbank

	Public Sub New()
		MyBase.New("red_prot", "red_prot")

	End Sub

	Public Function SucheIArtNr(ByVal strIArtNr As String) As Boolean
		SetzeIndex("red_prot")
		Return HISSeek(strIArtNr) = TaldeVik.DBCode.__r4success
	End Function
	Public Property FeldIArtNr() As String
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
	Public Property FeldGruppe() As String
		Get
			Return GetStringFeld("gruppe")
		End Get
		Set(ByVal Value As String)
			SetStringFeld("gruppe", Value)
		End Set
	End Property
	Public Property FeldAktion() As String
		Get
			Return GetStringFeld("preisakt")
		End Get
		Set(ByVal Value As String)
			SetStringFeld("preisakt", Value)
		End Set
	End Property
	Public Property FeldErfZeit() As String
		Get
			Return GetStringFeld("erf_zeit")
		End Get
		Set(ByVal Value As String)
			SetStringFeld("erf_zeit", Value)
		End Set
	End Property
	Public Property FeldErfDatum() As Date
		Get
			Return GetDateFeld("erf_dat")
		End Get
		Set(ByVal Value As Date)
			SetDateFeld("erf_dat", Value)
		End Set
	End Property
	Public Property FeldAktStartDatum() As Date
		Get
			Return GetDateFeld("akt_start")
		End Get
		Set(ByVal Value As Date)
			SetDateFeld("akt_start", Value)
		End Set
	End Property
	Public Property FeldAktEndDatum() As Date
		Get
			Return GetDateFeld("akt_end")
		End Get
		Set(ByVal Value As Date)
			SetDateFeld("akt_end", Value)
		End Set
	End Property
	Public Property FeldAktivStart() As Date
		Get
			Return GetDateFeld("aktiv_strt")
		End Get
		Set(ByVal Value As Date)
			SetDateFeld("aktiv_strt", Value)
		End Set
	End Property
	Public Property FeldAktivEnd() As Date
		Get
			Return GetDateFeld("aktiv_end")
		End Get
		Set(ByVal Value As Date)
			SetDateFeld("aktiv_end", Value)
		End Set
	End Property
	Public Property FeldErfAnz() As Integer
		Get
			Return GetIntFeld("erf_anz")
		End Get
		Set(ByVal Value As Integer)
			SetIntFeld("erf_anz", Value)
		End Set
	End Property
	Public Property FeldStartAnz() As Integer
		Get
			Return GetIntFeld("anz_start")
		End Get
		Set(ByVal Value As Integer)
			SetIntFeld("anz_start", Value)
		End Set
	End Property
	Public Property FeldEndeAnz() As Integer
		Get
			Return GetIntFeld("anz_end")
		End Get
		Set(ByVal Value As Integer)
			SetIntFeld("anz_end", Value)
		End Set
	End Property
	Public Property FeldAktivAlt() As String
		Get
			Return GetStringFeld("aktiv_alt")
		End Get
		Set(ByVal Value As String)
			SetStringFeld("aktiv_alt", Value)
		End Set
	End Property
	Public Property FeldAktivNeu() As String
		Get
			Return GetStringFeld("aktiv_neu")
		End Get
		Set(ByVal Value As String)
			SetStringFeld("aktiv_neu", Value)
		End Set
	End Property
	Public Property FeldPreisAlt() As Double
		Get
			Return GetDoubleFeld("preis_alt")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("preis_alt", Value)
		End Set
	End Property
	Public Property FeldPreisAltMandant() As Double
		Get
			Return GetDoubleFeld("mpreis_alt")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("mpreis_alt", Value)
		End Set
	End Property
	Public Property FeldPreisNeu() As Double
		Get
			Return GetDoubleFeld("preis_neu")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("preis_neu", Value)
		End Set
	End Property
	Public Property FeldPreisNeuMandant() As Double
		Get
			Return GetDoubleFeld("mpreis_neu")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("mpreis_neu", Value)
		End Set
	End Property
End Class
End Namespace
