' Wraps one row of a per-register sales table and exposes each column as a typed property. The
' table name is built from the register identifier. The public constructor first runs the private
' one, which sets the template VERK_XXX, index 0 and the index expression NUMMER, and then
' replaces the XXX placeholder with the register text. Every property reads or writes its column
' through the CHISDatenbank helpers on db. ArtText turns the art code into a display label.
' Optional columns are probed with GibtEsFeld before reading, so a table without them yields an
' empty string or 0.
Namespace Kasse
Public Class CHISVerkaufXXX
	Inherits CHISDatenbank
	''' <summary>
	''' Codes stored in the art column. ArtText has one Case for each of these values plus the block
	''' 100 to 199, so a new member also needs a matching Case there or it shows up as UNBEKANNT.
	''' </summary>
	Public Enum VKArt As Integer
		ArtArtikel = 1
		ArtEingeloestGeschenkgutschein = 2
		ArtBetragsRuecknahme = 3
		ArtRestzahlung = 4
		ArtAusgestelltGeschenkgutschein = 5
		ArtEingeloestWerbegutschein = 6
		ArtArtikelruecknahme = 7
		ArtRueckgabeAusAuswahl = 8
		ArtAnzahlung = 9
		ArtAusgestelltWarengutschrift = 10
		ArtEingeloestWarengutschrift = 11
		ArtEingeloestRabattgutschein = 12
		ArtSammelartikel = 13
		ArtRuecknahmeSammelartikel = 14
		ArtEingeloestTGutschein = 15
		ArtAusgestelltTGutschein = 16
		ArtAuswahlRueckgabe = 17
		ArtEingeloestHDGutschein = 18
		ArtAusgestelltHDGutschein = 19
		ArtRueckgabeAusAuswahlBCArtikel = 20
		ArtRueckgabeAusAuswahlNebenartikel = 21
		ArtRueckgabeAusAuswahlSammelartikel = 22
		ArtKundenReklaBCArtikel = 23
		ArtKundenReklaNebenartikel = 24
		ArtKundenReklaSammelartikel = 25
	End Enum

	''' <summary>
	''' Sets templates that still contain the XXX placeholder. Because this is private, code outside
	''' the class can only get an instance through New(strKasse), which completes the names.
	''' </summary>
	Private Sub New()
	'Private ausserhalb der Klasse kann niemand etwas anderes als einen Kassen-Verkauf draus machen
		MyBase.New()

		'HISKasse XXXX
		cDatenbankName = "VERK_XXX"
		'				    VERK_XXXNUMMER
		cIndexName(0) = "VERK_XXX"
		'   				VERK_XXXNUMMER
		cIndexAusdruck(0) = "NUMMER"

	End Sub
	''' <summary>
	''' Example: strKasse "03" turns VERK_XXX into VERK_03 for both the table name and index 0.
	''' Replace substitutes every occurrence of XXX. cIndexAusdruck is left untouched because NUMMER
	''' holds no placeholder.
	''' </summary>
	Public Sub New(ByVal strKasse As String)
		Me.New()
		'XXX mit Kassentext füllen
		Dim i As Integer

		cDatenbankName = cDatenbankName.Replace("XXX", strKasse)
		For i = 0 To cIndexName.Length - 1
			' In VB, Nothing compares equal to String.Empty, so slots that are unset or empty are
			' both skipped and Replace is never called on a Nothing entry. The loop covers the
			' whole cIndexName array, not just slot 0.
			If cIndexName(i) <> String.Empty Then
				cIndexName(i) = cIndexName(i).Replace("XXX", strKasse)
			End If
		Next

	End Sub
	''' <summary>
	''' The setter passes any integer straight to the column, so codes outside VKArt can be stored;
	''' ArtText then reports them as UNBEKANNT with the number.
	''' </summary>
	Public Property FeldArt() As Integer
		Get
			Return GetIntFeld(db, "art")

		End Get
		Set(ByVal NewValue As Integer)
			SetIntFeld(db, "art", NewValue)

		End Set
	End Property
	''' <summary>
	''' Reads FeldArt once and picks the label by value. For example, art 7 gives "Rücknahme
	''' (Artikel)", 150 gives "Verkauf (Nebenartikel)" and 42 gives "UNBEKANNT (42)".
	''' </summary>
	Public ReadOnly Property ArtText() As String
		Get
			Dim IntArt As Integer
			Dim strArtText As String

			IntArt = Me.FeldArt
			strArtText = ""
			Select Case IntArt
				Case CHISVerkaufXXX.VKArt.ArtArtikel
					strArtText = "Verkauf (Artikel)"

				Case CHISVerkaufXXX.VKArt.ArtEingeloestGeschenkgutschein
					strArtText = "Gutscheineinlösung (Geschenkgutschein)"

				Case CHISVerkaufXXX.VKArt.ArtBetragsRuecknahme
					strArtText = "Rücknahme (Nebenartikel)"

				Case CHISVerkaufXXX.VKArt.ArtRestzahlung
					strArtText = "Restzahlung"

				Case CHISVerkaufXXX.VKArt.ArtAusgestelltGeschenkgutschein
					strArtText = "Geschenkgutschein (ausgestellt)"

				Case CHISVerkaufXXX.VKArt.ArtEingeloestWerbegutschein
					strArtText = "Gutscheineinlösung (Werbegutschein)"

				Case CHISVerkaufXXX.VKArt.ArtArtikelruecknahme
					strArtText = "Rücknahme (Artikel)"

				Case CHISVerkaufXXX.VKArt.ArtRueckgabeAusAuswahl
					strArtText = "Rückgabe Auswahl"

				Case CHISVerkaufXXX.VKArt.ArtAnzahlung
					strArtText = "Anzahlung"

				Case CHISVerkaufXXX.VKArt.ArtAusgestelltWarengutschrift
					strArtText = "Warengutschrift (ausgestellt)"

				Case CHISVerkaufXXX.VKArt.ArtEingeloestWarengutschrift
					strArtText = "Gutscheineinlösung (Warengutschrift)"

				Case CHISVerkaufXXX.VKArt.ArtEingeloestRabattgutschein
					strArtText = "Gutscheineinlösung (Rabattgutschein)"

				Case CHISVerkaufXXX.VKArt.ArtSammelartikel
					strArtText = "Verkauf (Sammelartikel)"

				Case CHISVerkaufXXX.VKArt.ArtRuecknahmeSammelartikel
					strArtText = "Rücknahme (Sammelartikel)"

				Case CHISVerkaufXXX.VKArt.ArtEingeloestTGutschein
					strArtText = "Gutscheineinlösung (T-Gutschein)"

				Case CHISVerkaufXXX.VKArt.ArtAusgestelltTGutschein
					strArtText = "Gutscheinausstellung (T-Gutschein)"

				Case CHISVerkaufXXX.VKArt.ArtAuswahlRueckgabe
					strArtText = "Auswahl-Rückgabe"

				Case CHISVerkaufXXX.VKArt.ArtEingeloestHDGutschein
					strArtText = "Gutscheineinlösung (HD-Gutschein)"

				Case CHISVerkaufXXX.VKArt.ArtAusgestelltHDGutschein
					strArtText = "Gutscheinausstellung (HD-Gutschein)"

				Case CHISVerkaufXXX.VKArt.ArtRueckgabeAusAuswahlBCArtikel
					strArtText = "Auswahl-Rückgabe (Artikel)"

				Case CHISVerkaufXXX.VKArt.ArtRueckgabeAusAuswahlNebenartikel
					strArtText = "Auswahl-Rückgabe (Nebenartikel)"

				Case CHISVerkaufXXX.VKArt.ArtRueckgabeAusAuswahlSammelartikel
					strArtText = "Auswahl-Rückgabe (Sammelartikel)"

				Case CHISVerkaufXXX.VKArt.ArtKundenReklaBCArtikel
					strArtText = "Kundenreklamation (Artikel)"

				Case CHISVerkaufXXX.VKArt.ArtKundenReklaNebenartikel
					strArtText = "Kundenreklamation (Nebenartikel)"

				Case CHISVerkaufXXX.VKArt.ArtKundenReklaSammelartikel
					strArtText = "Kundenreklamation (Sammelartikel)"

				' The whole range 100 to 199 shares one label. It lies above the highest enum
				' value of 25, so it cannot shadow a named case.
				Case 100 To 199		'bis hier war das 71 (vor xChange-Umstellung)
					strArtText = "Verkauf (Nebenartikel)"

				Case Else
					' Keeps the raw code in the text so an unmapped value stays visible in the
					' display.
					strArtText = "UNBEKANNT (" & IntArt & ")"

			End Select

			Return strArtText
		End Get
	End Property
	Public Property FeldEDVNr() As String
		Get
			Return GetStringFeld(db, "edv_nr")

		End Get
		Set(ByVal NewValue As String)
			SetStringFeld(db, "edv_nr", NewValue)

		End Set
	End Property
	Public Property FeldFehler() As Integer
		Get
			Return GetIntFeld(db, "fehler")

		End Get
		Set(ByVal NewValue As Integer)
			SetIntFeld(db, "fehler", NewValue)

		End Set
	End Property
	Public Property FeldFiliale() As String
		Get
			Return GetStringFeld(db, "filiale")

		End Get
		Set(ByVal NewValue As String)
			SetStringFeld(db, "filiale", NewValue)

		End Set
	End Property
	Public Property FeldGebucht() As Boolean
		Get
			Return GetBoolFeld(db, "gebucht")

		End Get
		Set(ByVal NewValue As Boolean)
			SetBoolFeld(db, "gebucht", NewValue)

		End Set
	End Property
	Public Property FeldGutscheinNr() As String
		Get
			Return GetStringFeld(db, "gut_nr")

		End Get
		Set(ByVal NewValue As String)
			SetStringFeld(db, "gut_nr", NewValue)

		End Set
	End Property
	Public Property FeldKasse() As String
		Get
			Return GetStringFeld(db, "kasse")

		End Get
		Set(ByVal NewValue As String)
			SetStringFeld(db, "kasse", NewValue)

		End Set
	End Property
	Public Property FeldKundenNummer() As String
	' CHISVerkaufXXX.KundenNummer
		Get
			Return GetStringFeld(db, "kund_nr")

		End Get
		Set(ByVal NewValue As String)
			SetStringFeld(db, "kund_nr", NewValue)

		End Set
	End Property
	''' <summary>
	''' This is the column behind the index expression NUMMER set in the constructor. It is read and
	''' written through the Long helpers even though the property is Integer.
	''' </summary>
	Public Property FeldNummer() As Integer
	' CHISVerkaufXXX.LaufendeNummer
		Get
			Return GetLongFeld(db, "nummer")

		End Get
		Set(ByVal NewValue As Integer)
			SetLongFeld(db, "nummer", NewValue)

		End Set
	End Property
	Public Property FeldOrgPreis() As Double
	' CHISVerkaufXXX.OriginalPreis
		Get
			Return GetDoubleFeld(db, "org_preis")

		End Get
		Set(ByVal NewValue As Double)
			SetDoubleFeld(db, "org_preis", NewValue)

		End Set
	End Property
	Public Property FeldPraemie() As Double
		Get
			Return GetDoubleFeld(db, "praemie")

		End Get
		Set(ByVal NewValue As Double)
			SetDoubleFeld(db, "praemie", NewValue)

		End Set
	End Property
	Public Property FeldPreis() As Double
		Get
			Return GetDoubleFeld(db, "preis")

		End Get
		Set(ByVal NewValue As Double)
			SetDoubleFeld(db, "preis", NewValue)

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
	Public Property FeldBelegPos() As Integer
	' CHISVerkaufXXX.Platz
		Get
			' Guarded so that a table without a pos column yields 0 instead of reading a field
			' that does not exist. Only the getter is guarded; the setter writes pos directly.
			If GibtEsFeld("pos") = True Then
				Return GetIntFeld(db, "pos")
			Else
				Return 0
			End If

		End Get
		Set(ByVal NewValue As Integer)
			SetIntFeld(db, "pos", NewValue)

		End Set
	End Property
	Public Property FeldRueckGrund() As Integer
		Get
			Return GetIntFeld(db, "rueckgrund")

		End Get
		Set(ByVal NewValue As Integer)
			SetIntFeld(db, "rueckgrund", NewValue)

		End Set
	End Property
	Public Property FeldVerkaeufer() As String
	' CHISVerkaufXXX.VerkäuferNummer
		Get
			Return GetStringFeld(db, "verkaufer")

		End Get
		Set(ByVal NewValue As String)
			SetStringFeld(db, "verkaufer", NewValue)

		End Set
	End Property
	Public Property FeldVersion() As Integer
		Get
			Return GetIntFeld(db, "version")

		End Get
		Set(ByVal NewValue As Integer)
			SetIntFeld(db, "version", NewValue)

		End Set
	End Property
	Public Property FeldAuswahlNummer() As String
	' CHISVerkaufXXX.AuswahlNummer
		Get
			' Assigning to the property name returns that value on exit, just as Return does. A
			' missing auswahlnr column gives an empty string.
			If GibtEsFeld("auswahlnr") = True Then
				FeldAuswahlNummer = GetStringFeld(db, "auswahlnr")
			Else
				FeldAuswahlNummer = ""
			End If
		End Get
		Set(ByVal NewValue As String)
			SetStringFeld(db, "auswahlnr", NewValue)

		End Set
	End Property
	Public Property FeldAuswahlPos() As String
	' CHISVerkaufXXX.AuswahlPos
		Get
			If GibtEsFeld("auswahlpos") = True Then
				FeldAuswahlPos = GetStringFeld(db, "auswahlpos")
			Else
				FeldAuswahlPos = ""
			End If
		End Get
		Set(ByVal NewValue As String)
			SetStringFeld(db, "auswahlpos", NewValue)

		End Set
	End Property

	''' <summary>
	''' Has no setter, so this class only reads egs_ref_nr. A table without the column gives an
	''' empty string.
	''' </summary>
	Public ReadOnly Property FeldEGutscheinReferenzNummer() As String
	' FeldEGutscheinReferenzNummer
		Get
			If GibtEsFeld("egs_ref_nr") = True Then
				Return GetStringFeld(db, "egs_ref_nr")
			Else
				Return ""
			End If
		End Get
	End Property
	#Region "ProzentCoupon"
	''' <summary>
	''' The percent-coupon columns are optional and read-only. Each getter returns an empty string
	''' or 0 when its column is absent, so a missing column cannot be told apart from an empty
	''' stored value.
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
	''' <summary>
	''' Returns 0 when prozc_wert is absent, which is the same result as a stored zero.
	''' </summary>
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
