Namespace HISDatenbanken_TaldeVik_VB
Public Class CTaldeVik_FilialPreis
	Inherits CTaldeVik_Datenbank

	Public Sub New()
        MyBase.New("fil_prei", "fil_prei")
	End Sub

	Public Function SucheIartNr(ByVal strIArtNr As String) As Boolean
		Return HISSeek(strIArtNr) = TaldeVik.DBCode.__r4success
	End Function
	Public Function SuchePreis(ByVal strIArtNr As String, ByVal strFiliale As String, ByVal strGruppe As String) As Boolean
		Return HISSeek(strIArtNr + strFiliale + strGruppe) = TaldeVik.DBCode.__r4success
	End Function
	Public Property FeldFiliale() As String
		Get
			Return GetStringFeld("filiale")
		End Get
		Set(ByVal Value As String)
			SetStringFeld("filiale", Value)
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
	Public Property FeldGruppe() As String
		Get
			Return GetStringFeld("gruppe")
		End Get
		Set(ByVal Value As String)
			SetStringFeld("gruppe", Value)
		End Set
	End Property
	Public Property FeldValuta() As Integer
		Get
			Return GetIntFeld("valuta")
		End Get
		Set(ByVal Value As Integer)
			SetIntFeld("valuta", Value)
		End Set
	End Property
	Public Property FeldVK1() As Double
		Get
			Return GetDoubleFeld("VK1")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("vk1", Value)
		End Set
	End Property
	Public Property FeldVK2() As Double
		Get
			Return GetDoubleFeld("VK2")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("vk2", Value)
		End Set
	End Property
	Public Property FeldVK3() As Double
		Get
			Return GetDoubleFeld("VK3")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("vk3", Value)
		End Set
	End Property

	Public Property FeldEVK1() As Double
		Get
            Return GetDoubleFeld("EVK1")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("evk1", Value)
		End Set
	End Property
	Public Property FeldEVK2() As Double
		Get
            Return GetDoubleFeld("EVK2")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("evk2", Value)
		End Set
	End Property
	Public Property FeldEVK3() As Double
		Get
            Return GetDoubleFeld("EVK3")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("evk3", Value)
		End Set
	End Property

	Public Property FeldPrAktiv() As String
		Get
			Return GetStringFeld("pr_aktiv")
		End Get
		Set(ByVal Value As String)
			SetStringFeld("pr_aktiv", Value)
		End Set
	End Property

End Class
End Namespace
