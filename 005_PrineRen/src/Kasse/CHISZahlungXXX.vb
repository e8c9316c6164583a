' Wraps one row of a per-register payment table and is built and accessed just like the sales
' record. The private constructor sets the ZAHL_XXX template with index expression NUMMER, and the
' public one fills in the register text. Each property reads or writes its column through the
' CHISDatenbank helpers on db. The percent-coupon columns are optional and fall back to an empty
' string or 0 when the table lacks them.
Namespace Kasse
Public Class CHISZahlungXXX
	Inherits CHISDatenbank


	''' <summary>
	''' Leaves XXX in the table and index names. Only New(strKasse) replaces it, so outside code
	''' never holds an instance with the raw template.
	''' </summary>
	Private Sub New()
		MyBase.New()
		'HISKasse XXXX
		cDatenbankName = "ZAHL_XXX"
		'				    ZAHL_XXXNUMMER
		cIndexName(0) = "ZAHL_XXX"
		'   				ZAHL_XXXNUMMER
		cIndexAusdruck(0) = "NUMMER"

	End Sub
	''' <summary>
	''' Example: strKasse "12" yields table ZAHL_12 and index name ZAHL_12. Slots that are Nothing
	''' or empty compare equal to String.Empty in VB and are skipped.
	''' </summary>
	Public Sub New(ByVal strKasse As String)
		Me.New()
		'XXX mit Kassentext füllen
		Dim i As Integer

		cDatenbankName = cDatenbankName.Replace("XXX", strKasse)
		For i = 0 To cIndexName.Length - 1
			If cIndexName(i) <> String.Empty Then
				cIndexName(i) = cIndexName(i).Replace("XXX", strKasse)
			End If
		Next

	End Sub
	Public Property FeldDatum() As Date
		Get
			Return GetDateFeld(db, "datum")

		End Get
		Set(ByVal NewValue As Date)
			SetDateFeld(db, "datum", NewValue)

		End Set
	End Property
	Public Property FeldInWaehrung() As String
		Get
			Return GetStringFeld(db, "inwaehrung")

		End Get
		Set(ByVal NewValue As String)
			SetStringFeld(db, "inwaehrung", NewValue)

		End Set
	End Property
	Public Property FeldFremdwaehrung() As String
		Get
			Return GetStringFeld(db, "fremdwaehr")

		End Get
		Set(ByVal NewValue As String)
			SetStringFeld(db, "fremdwaehr", NewValue)

		End Set
	End Property
	''' <summary>
	''' The time is kept as text in its own column, separate from the Date held in FeldDatum.
	''' </summary>
	Public Property FeldZeit() As String
		Get
			Return GetStringFeld(db, "zeit")

		End Get
		Set(ByVal NewValue As String)
			SetStringFeld(db, "zeit", NewValue)

		End Set
	End Property
	Public Property FeldKartenArt() As Integer
		Get
			Return GetIntFeld(db, "kart_art")

		End Get
		Set(ByVal NewValue As Integer)
			SetIntFeld(db, "kart_art", NewValue)

		End Set
	End Property
	Public Property FeldNachlassProzent() As Double
		Get
			Return GetDoubleFeld(db, "nachlass")

		End Get
		Set(ByVal NewValue As Double)
			SetDoubleFeld(db, "nachlass", NewValue)

		End Set
	End Property
	''' <summary>
	''' The absolute discount is a separate column from the percentage in FeldNachlassProzent;
	''' nothing here derives one from the other.
	''' </summary>
	Public Property FeldNachlassBetrag() As Double
		Get
			Return GetDoubleFeld(db, "nachbetrag")

		End Get
		Set(ByVal NewValue As Double)
			SetDoubleFeld(db, "nachbetrag", NewValue)

		End Set
	End Property
	Public Property FeldPersonalkaufNummer() As String
		Get
			Return GetStringFeld(db, "pers_nr")

		End Get
		Set(ByVal NewValue As String)
			SetStringFeld(db, "pers_nr", NewValue)

		End Set
	End Property
	Public Property FeldReduzierGrund() As Integer
		Get
			Return GetIntFeld(db, "redgrund")

		End Get
		Set(ByVal NewValue As Integer)
			SetIntFeld(db, "redgrund", NewValue)

		End Set
	End Property
	Public Property FeldStorniert() As Boolean
		Get
			Return GetBoolFeld(db, "storniert")

		End Get
		Set(ByVal NewValue As Boolean)
			SetBoolFeld(db, "storniert", NewValue)

		End Set
	End Property
	''' <summary>
	''' This is the column behind the index expression NUMMER. It goes through the Long helpers even
	''' though the property is Integer.
	''' </summary>
	Public Property FeldNummer() As Integer
	' CHISZahlungXXX.LaufendeNummer
		Get
			Return GetLongFeld(db, "nummer")

		End Get
		Set(ByVal NewValue As Integer)
			SetLongFeld(db, "nummer", NewValue)

		End Set
	End Property

	#Region "ProzentCoupon"
	''' <summary>
	''' Each coupon getter probes its column with GibtEsFeld first and gives an empty string or 0
	''' when the column is missing. None of these coupon properties has a setter.
	''' </summary>
	Public ReadOnly Property FeldProzentCoupon_Mandant() As String
		Get
			If GibtEsFeld("prozc_mand") = True Then
				FeldProzentCoupon_Mandant = GetStringFeld(db, "prozc_mand")
			Else
				FeldProzentCoupon_Mandant = ""
			End If
		End Get
	End Property
	Public ReadOnly Property FeldProzentCoupon_Nummer() As String
		Get
			If GibtEsFeld("prozc_nr") = True Then
				FeldProzentCoupon_Nummer = GetStringFeld(db, "prozc_nr")
			Else
				FeldProzentCoupon_Nummer = ""
			End If
		End Get
	End Property
	Public ReadOnly Property FeldProzentCoupon_Position() As String
		Get
			If GibtEsFeld("prozc_pos") = True Then
				FeldProzentCoupon_Position = GetStringFeld(db, "prozc_pos")
			Else
				FeldProzentCoupon_Position = ""
			End If
		End Get
	End Property
	Public ReadOnly Property FeldProzentCoupon_RedGrund() As Integer
		Get
			If GibtEsFeld("prozc_redg") = True Then
				Return GetIntFeld(db, "prozc_redg")
			Else
				Return 0
			End If
		End Get
	End Property
	Public ReadOnly Property FeldProzentCoupon_Wert() As Double
		Get
			If GibtEsFeld("prozc_wert") = True Then
				Return GetDoubleFeld(db, "prozc_wert")
			Else
				Return 0
			End If
		End Get
	End Property
	#End Region

End Class
End Namespace
