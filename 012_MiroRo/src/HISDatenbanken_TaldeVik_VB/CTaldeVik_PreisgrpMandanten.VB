Namespace HISDatenbanken_TaldeVik_VB
Public Class CTaldeVik_PreisgrpMandanten
	Inherits CTaldeVik_Datenbank

	Public Sub New()
		MyBase.New("manprgr", "manprgr")
	End Sub

	Public Function SucheIartNr(ByVal strIArtNr As String) As Boolean
		SetzeIndex("manpgart")
		Return HISSeek(strIArtNr) = TaldeVik.DBCode.__r4success
	End Function

	Public Function SucheMandantIartNr(ByVal strMandant As String, ByVal strIArtNr As String) As Boolean
		SetzeIndex("manprgr")
		Return HISSeek(strMandant + strIArtNr) = TaldeVik.DBCode.__r4success
	End Function
	Public Function SucheMandantIartNr(ByVal iMandant As Integer, ByVal strIArtNr As String) As Boolean
		SetzeIndex("manprgr")
		Return HISSeek(StrZero(iMandant, FeldMandant.Length) + strIArtNr) = TaldeVik.DBCode.__r4success
	End Function

	Public Function SucheMandantIartNrGruppe(ByVal strMandant As String, ByVal strIArtNr As String, ByVal strGruppe As String) As Boolean
		SetzeIndex("manprgr")
		Return HISSeek(strMandant + strIArtNr + strGruppe) = TaldeVik.DBCode.__r4success
	End Function

	Public Function SuchePreisFuerGroesse(ByVal strMandant As String, ByVal strIArtNr As String, ByVal iGroesse As Integer) As Boolean
		SuchePreisFuerGroesse = False
		If ((iGroesse > 0) AndAlso (iGroesse <= 40)) OrElse (iGroesse = -1) Then
			Dim iErgebnis As Integer = HISSeek(strMandant + strIArtNr)
			Do While (iErgebnis = TaldeVik.DBCode.__r4success) AndAlso ((strIArtNr = Me.FeldIArtNr) AndAlso (strMandant = Me.FeldMandant))
				If ((iGroesse = -1) OrElse ((iGroesse >= Me.FeldGrVon) AndAlso (iGroesse <= Me.FeldGrBis))) Then
					SuchePreisFuerGroesse = True
					Exit Do
				End If
				iErgebnis = Skip(1)
			Loop
		End If
	End Function

	Public Property FeldMandant() As String
		Get
			Return GetStringFeld("mandant")
		End Get
		Set(ByVal Value As String)
			SetStringFeld("mandant", Value)
		End Set
	End Property
	Public Property FeldMandantWaehrung() As String
		Get
			Return GetStringFeld("mwaehrung")
		End Get
		Set(ByVal Value As String)
			SetStringFeld("mwaehrung", Value)
		End Set
	End Property

	Public Property FeldEKBruttoMandant() As Double
		Get
			Return GetDoubleFeld("mek_preis")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("mek_preis", Value)
		End Set
	End Property
	Public Property FeldEKNettoMandant() As Double
		Get
			Return GetDoubleFeld("mred_skont")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("mred_skont", Value)
		End Set
	End Property
	Public Property FeldVK1Mandant() As Double
		Get
			Return GetDoubleFeld("mVK1")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("mvk1", Value)
		End Set
	End Property
	Public Property FeldVK2Mandant() As Double
		Get
			Return GetDoubleFeld("mVK2")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("mvk2", Value)
		End Set
	End Property
	Public Property FeldVK3Mandant() As Double
		Get
			Return GetDoubleFeld("mVK3")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("mvk3", Value)
		End Set
	End Property
	Public Property FeldPraemieMandant() As Double
		Get
			Return GetDoubleFeld("mpraemie")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("mpraemie", Value)
		End Set
	End Property

	Public Property FeldMischEKBruttoMandant() As Double
		Get
			Return GetDoubleFeld("mmischekb")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("mmischekb", Value)
		End Set
	End Property
	Public Property FeldMischEKNettoMandant() As Double
		Get
			Return GetDoubleFeld("mmischekn")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("mmischekn", Value)
		End Set
	End Property
	Public Property FeldMischEKBruttoEinsatzMandant() As Double
		Get
			Return GetDoubleFeld("mmischekbe")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("mmischekbe", Value)
		End Set
	End Property
	Public Property FeldMischEKNettoEinsatzMandant() As Double
		Get
			Return GetDoubleFeld("mmischekne")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("mmischekne", Value)
		End Set
	End Property

	Public Property FeldTransKostMandant() As Double
		Get
			Return GetDoubleFeld("mtrans_kos")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("mtrans_kos", Value)
		End Set
	End Property

	Public Property FeldMwStMandant() As Integer
		Get
			Return GetIntFeld("mwst")
		End Get
		Set(ByVal Value As Integer)
			SetIntFeld("mwst", Value)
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
	Public Property FeldMwSt() As Integer
		Get
			Return GetIntFeld("mwst")
		End Get
		Set(ByVal Value As Integer)
			SetIntFeld("mwst", Value)
		End Set
	End Property
	Public ReadOnly Property FeldValuta() As Integer
		Get
			Return GetIntFeld("valuta")
		End Get
	End Property
	Public Property FeldSkonto() As Double
		Get
			Return GetDoubleFeld("skonto")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("skonto", Value)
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

	Public ReadOnly Property FeldEVK1() As Double
		Get
			Return GetDoubleFeld("EVK1")
		End Get
	End Property
	Public ReadOnly Property FeldEVK2() As Double
		Get
			Return GetDoubleFeld("EVK2")
		End Get
	End Property
	Public ReadOnly Property FeldEVK3() As Double
		Get
			Return GetDoubleFeld("EVK3")
		End Get
	End Property

	Public Property FeldEKBrutto() As Double
		Get
			Return GetDoubleFeld("ek_preis")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("ek_preis", Value)
		End Set
	End Property
	Public Property FeldEKNetto() As Double
		Get
			Return GetDoubleFeld("red_skonto")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("red_skonto", Value)
		End Set
	End Property
	Public Property FeldMischEKBrutto() As Double
		Get
			Return GetDoubleFeld("mischekb")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("mischekb", Value)
		End Set
	End Property
	Public Property FeldMischEKNetto() As Double
		Get
			Return GetDoubleFeld("mischekn")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("mischekn", Value)
		End Set
	End Property
	Public Property FeldMischEKBruttoEinsatz() As Double
		Get
			Return GetDoubleFeld("mischekbe")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("mischekbe", Value)
		End Set
	End Property
	Public Property FeldMischEKNettoEinsatz() As Double
		Get
			Return GetDoubleFeld("mischekne")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("mischekne", Value)
		End Set
	End Property
	Public ReadOnly Property FeldRabatt() As Double
		Get
			Return GetDoubleFeld("rabatt")
		End Get
	End Property
	Public ReadOnly Property FeldPrAktiv() As String
		Get
			Return GetStringFeld("pr_aktiv")
		End Get
	End Property

	Public Property FeldTransKost() As Double
		Get
			Return GetDoubleFeld("trans_kost")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("trans_kost", Value)
		End Set
	End Property

	Public Property FeldWaehrBet() As Double
		Get
			Return GetDoubleFeld("waehrbet")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("waehrbet", Value)
		End Set
	End Property
	Public Property FeldWaehrKurs() As Double
		Get
			Return GetDoubleFeld("waehrkurs")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("waehrkurs", Value)
		End Set
	End Property
	Public Property FeldWaehrDatum() As Date
		Get
			Return GetDateFeld("waehrdat")
		End Get
		Set(ByVal Value As Date)
			SetDateFeld("waehrdat", Value)
		End Set
	End Property

	Default Public Property FeldRabTxt(ByVal iIndex As Integer) As String
		Get
			Return GetStringFeld("rabtxt" & iIndex)
		End Get
		Set(ByVal Value As String)
			SetStringFeld("rabtxt" & iIndex, Value)
		End Set
	End Property
	Public Property FeldRabVon(ByVal iIndex As Integer) As String
		Get
			Return GetStringFeld("rabvon" & iIndex)
		End Get
		Set(ByVal Value As String)
			SetStringFeld("rabvon" & iIndex, Value)
		End Set
	End Property
	Public Property FeldRabProz(ByVal iIndex As Integer) As Double
		Get
			Return GetDoubleFeld("rabproz" & iIndex)
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("rabproz" & iIndex, Value)
		End Set
	End Property
	Public Property FeldRabProzMandant(ByVal iIndex As Integer) As Double
		Get
			Return GetDoubleFeld("mrabproz" & iIndex)
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("mrabproz" & iIndex, Value)
		End Set
	End Property

	Public Property FeldReklaRabatt() As Double
		Get
			Return GetDoubleFeld("rekla_rab")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("rekla_rab", Value)
		End Set
	End Property

	Public Property FeldGrVon() As Short
		Get
			Return max(CShort(GetIntFeld("grvon")), CShort(1))
		End Get
		Set(ByVal Value As Short)
			SetIntFeld("grvon", Value)
		End Set
	End Property
	Public Property FeldGrAnf() As Short
		Get
			Return max(CShort(GetIntFeld("granf")), CShort(1))
		End Get
		Set(ByVal Value As Short)
			SetIntFeld("granf", Value)
		End Set
	End Property
	Public Property FeldGrBis() As Short
		Get
			Return CShort(GetIntFeld("grbis"))
		End Get
		Set(ByVal Value As Short)
			SetIntFeld("grbis", Value)
		End Set
	End Property
	Public Property FeldGrEnd() As Short
		Get
			Return CShort(GetIntFeld("grend"))
		End Get
		Set(ByVal Value As Short)
			SetIntFeld("grend", Value)
		End Set
	End Property

	Public Property FeldWaehrung() As String
		Get
			Return GetStringFeld("waehrung")
		End Get
		Set(ByVal Value As String)
			SetStringFeld("waehrung", Value)
		End Set
	End Property
	Public Property FeldPraemie() As Double
		Get
			Dim temp As Double = GetDoubleFeld("praemie")
			Return temp
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("praemie", Value)
		End Set
	End Property

	Public Property FeldIstEuro() As String
		Get
			Return GetStringFeld("ist_euro")
		End Get
		Set(ByVal Value As String)
			SetStringFeld("ist_euro", Value)
		End Set
	End Property
	Public Property FeldZoll() As Double
		Get
			Return GetDoubleFeld("zoll")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("zoll", Value)
		End Set
	End Property
	Public Property FeldZollMandant() As Double
		Get
			Return GetDoubleFeld("mzoll")
		End Get
		Set(ByVal Value As Double)
			SetDoubleFeld("mzoll", Value)
		End Set
	End Property
End Class
End Namespace
