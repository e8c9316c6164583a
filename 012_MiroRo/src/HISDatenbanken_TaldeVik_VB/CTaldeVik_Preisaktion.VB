Namespace HISDatenbanken_TaldeVik_VB
Public Class CTaldeVik_Preisaktion
	Inherits CTaldeVik_Datenbank

	Public Sub New()
        MyBase.New("preisakt", "preisakt")

    End Sub
	Public Function SucheAktion(ByVal strAktion As String) As Boolean
		SetzeIndex("preisakt")
		Return HISSeek(strAktion) = TaldeVik.DBCode.__r4success
	End Function
	Public Function HoleAktion(ByVal strAktion As String, ByVal dtDatum As Date) As Short
		Dim temp As Integer
		Select Case Trim(strAktion)
			Case "", "1", "01"
				'#### normaler Verkaufspreis
				temp = 1
			Case "2", "02"
				'#### Sonderpreis-aktion 1
				temp = 2
			Case "3", "03"
				'#### Sonderpreis-aktion 2
				temp = 3
			Case Else
				'#### Verkaufspreis aus preisaktions-datei zurückgeben
				If HISSeek(strAktion) = TaldeVik.DBCode.__r4success Then
					If Not(Date.Compare(dtDatum, Me.FeldStartDat) < 0) Then
						If (Me.GetStringFeldTrim("enddat").Length = 0) OrElse (HISValInt(Me.GetStringFeldTrim("enddat")) = 0) Then
							temp = Me.FeldPreis
						Else
							If Not(Date.Compare(dtDatum, Me.FeldEndDat) > 0) Then
								temp = Me.FeldPreis
							Else
								temp = Me.FeldAltPreis
							End If
						End If
					Else
						temp = Me.FeldAltPreis
					End If
				Else
					'#### Angegebene Aktion existiert nicht
					temp = 1
				End If
		End Select
		If temp < 1 Then temp = 1
		If temp > 3 Then temp = 3
		Return CShort(temp)
	End Function
	Public Function HoleAktionText(ByVal strAktion As String, ByVal bNurAktiv As Boolean, ByVal dtDatum As Date) As String
		HoleAktionText = ""
		If Not(strAktion.Trim = String.Empty) AndAlso Not(strAktion.Trim = "1") AndAlso Not(strAktion.Trim = "2") AndAlso Not(strAktion.Trim = "3") Then
			If HISSeek(strAktion) = TaldeVik.DBCode.__r4success Then
				If (Not(bNurAktiv) OrElse ((Not(Date.Compare(dtDatum, Me.GetDateFeld("startdat")) < 0)) AndAlso ((Me.GetStringFeldTrim("enddat").Length = 0) OrElse (HISValInt(Me.GetStringFeldTrim("enddat")) = 0) OrElse (Not(Date.Compare(dtDatum, Me.GetDateFeld("enddat")) > 0))))) Then
					HoleAktionText = Me.GetStringFeldTrim("bezeich")
				End If
			End If
		End If
	End Function
	Public Property FeldBezeich() As String
		Get
			Return GetStringFeld("bezeich")
		End Get
		Set(ByVal Value As String)
			SetStringFeld("bezeich", Value)
		End Set
	End Property
	Public ReadOnly Property FeldPreis() As Integer
		Get
			Return GetIntFeld("preis")
		End Get
	End Property
	Public ReadOnly Property FeldAltPreis() As Integer
		Get
			Return GetIntFeld("alt_preis")
		End Get
	End Property
	Public ReadOnly Property FeldEndDat() As Date
		Get
			Return GetDateFeld("enddat")
		End Get
	End Property
	Public ReadOnly Property FeldStartDat() As Date
		Get
			Return GetDateFeld("startdat")
		End Get
	End Property
	Public Property FeldAktion() As String
		Get
			Return GetStringFeld("aktion")
		End Get
		Set(ByVal Value As String)
			SetStringFeld("aktion", Value)
		End Set
	End Property
End Class
End Namespace
