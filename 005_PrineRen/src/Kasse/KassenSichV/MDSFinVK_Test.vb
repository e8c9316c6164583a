' Fills the seven DSFinVK history tables of one register with fixed test records. TestHistorie can
' first delete local *.ntx files. It then reindexes the register database and runs one helper per
' table in a fixed order. Each helper creates the table object for the register, opens it, issues
' a scripted series of CheckAppend calls and closes it again. Most scripts follow one pattern: a
' baseline record, then for each column one call that changes it under a new key, followed by a
' call that repeats the same data under another new key. Outside the tax-rate script, a changed
' value is not reset, so it carries into every later call of that script.
Namespace Kasse.KassenSichV

''' <summary>
''' The module holds no fields, so every routine works only on its parameters and the table objects
''' it creates itself.
''' </summary>
Public Module MDSFinVK_TEST


#Region "Hilfsroutinen"


#End Region


#Region "Historie-Daten_Erstellung"

	''' <summary>
	''' strQuellVerzeichnis is joined to the file pattern by plain concatenation, so it must end
	''' with a path separator. Passing True for bAufrufAusKasse skips the deletion step. Each of the
	''' seven append routines opens and closes its own table before the next one starts.
	''' </summary>
	Public Sub TestHistorie(ByVal strKasse As String, _
						ByVal strQuellVerzeichnis As String, _
						ByVal bAufrufAusKasse As Boolean)

		' When the call does not come from the register, every *.ntx file in the source directory
		' is removed before reindexing. When it comes from the register, existing files stay in
		' place.
		If bAufrufAusKasse = False Then
			' muss nach Daten-Import geschehen!

			' Lokal erstellte Dateien löschen, noch nicht importierte!
			globale_Funktionen.LoescheDatei(strQuellVerzeichnis & "*.ntx")
		End If
		' The reindex sits after the optional deletion and before the first append, so all appends
		' below work on the reindexed database. The third argument is passed as False.
		DSFinVK.ReindexKassenDB_DSFinVK(strKasse, strQuellVerzeichnis, False)

		TestHistorie_Personal_Append(strKasse, strQuellVerzeichnis)
		TestHistorie_Filialen_Append(strKasse, strQuellVerzeichnis)
		TestHistorie_Firmen_Append(strKasse, strQuellVerzeichnis)
		TestHistorie_Kassen_Append(strKasse, strQuellVerzeichnis)
		TestHistorie_Kunden_Append(strKasse, strQuellVerzeichnis)
		TestHistorie_Umsatzsteuer_Append(strKasse, strQuellVerzeichnis)
		TestHistorie_Artikel_Append(strKasse, strQuellVerzeichnis)
	End Sub

	''' <summary>
	''' Exercises staff records keyed by a Kennung string. First the same Kennung is written with a
	''' changed ID and name, then three new Kennungen follow. lngID is assigned only twice, so the
	''' last four calls all pass ID 20.
	''' </summary>
	Public Sub TestHistorie_Personal_Append(ByVal strKasse As String, _
									ByVal strQuellVerzeichnis As String)
		Dim obPersonal As New CHISDSFinVK_Historie_PersonalXXX(strKasse)
		' Every helper in this module opens its table with this same argument list. Between
		' tables, only strQuellVerzeichnis and the register chosen in the constructor differ.
		obPersonal.OeffneDatei(True, strQuellVerzeichnis, False, "", False)

		Dim strKennung As String
		Dim lngID As Integer
		Dim strName As String

		' Baseline record: Kennung "101/11111", ID 10, name "Test 10".
		strKennung = "101/11111"
		lngID = 10
		strName = "Test 10"
		obPersonal.CheckAppendPersonal(strKennung, lngID, strName)
		' The Kennung repeats the baseline, but the ID and name become 20 and "Test 20", so both
		' values change under an existing key.
		strKennung = "101/11111"
		lngID = 20 ' GEÄNDERT
		strName = "Test 20" ' GEÄNDERT
		obPersonal.CheckAppendPersonal(strKennung, lngID, strName)
		' A new Kennung whose ID and name are unchanged from the previous call: 20 and "Test 20".
		strKennung = "101/11112" ' "101/11111" -> NEUER S_AccOwnerId
		obPersonal.CheckAppendPersonal(strKennung, lngID, strName)
		' A new Kennung together with a new name "Test 21"; lngID still holds 20.
		strKennung = "101/11113" ' NEUER lngID
		strName = "Test 21" ' GEÄNDERT
		obPersonal.CheckAppendPersonal(strKennung, lngID, strName)
		' Another new Kennung that repeats ID 20 and "Test 21" exactly, making it the no-change
		' counterpart of the call before.
		strKennung = "101/11115" ' NEUER lngID
		obPersonal.CheckAppendPersonal(strKennung, lngID, strName)

		' No Try/Finally surrounds the calls above, so an exception from any CheckAppend call
		' leaves this close unreached. The same holds in every helper of this module.
		obPersonal.SchliesseDatei(True)
	End Sub

	''' <summary>
	''' Writes 14 Filiale records with IDs 1 to 14 and a constant customer number "101". From ID 3
	''' on, each odd ID changes one more field to its "102" variant: name, street, postcode, city,
	''' country, then VAT id. The following even ID repeats that data unchanged. By ID 14, every one
	''' of these six fields holds its "102" value.
	''' </summary>
	Public Sub TestHistorie_Filialen_Append(ByVal strKasse As String, _
		ByVal strQuellVerzeichnis As String)
		Dim obFilialen As New CHISDSFinVK_Historie_FilialenXXX(strKasse)
		obFilialen.OeffneDatei(True, strQuellVerzeichnis, False, "", False)

		Dim lngID As Integer
		Dim strKundenNummer As String
		Dim strName As String
		Dim strStrasse As String
		Dim strPostleitzahl As String
		Dim strOrt As String
		Dim strLand As String
		Dim strUmsatzsteuerId As String

		' Baseline ID 1 carries a "101" suffix in every field. The argument order of
		' CheckAppendFiliale matches the order of the declarations above.
		lngID = 1
		strKundenNummer = "101"
		strName = "Name 101"
		strStrasse = "Strasse 101"
		strPostleitzahl = "PLZ101"
		strOrt = "Ort 101"
		strLand = "Land 101"
		strUmsatzsteuerId = "UStId 101"
		obFilialen.CheckAppendFiliale(lngID, strKundenNummer, strName, strStrasse, strPostleitzahl, strOrt, strLand, strUmsatzsteuerId)
		' The data is identical to ID 1; only the ID is new.
		lngID = 2 ' NEUER lngID
		obFilialen.CheckAppendFiliale(lngID, strKundenNummer, strName, strStrasse, strPostleitzahl, strOrt, strLand, strUmsatzsteuerId)
		' First change: only the name moves to "Name 102", while strKundenNummer stays "101" for
		' the whole script.
		lngID = 3 ' NEUER lngID
		strName = "Name 102" ' GEÄNDERT
		obFilialen.CheckAppendFiliale(lngID, strKundenNummer, strName, strStrasse, strPostleitzahl, strOrt, strLand, strUmsatzsteuerId)
		lngID = 4 ' NEUER lngID
		obFilialen.CheckAppendFiliale(lngID, strKundenNummer, strName, strStrasse, strPostleitzahl, strOrt, strLand, strUmsatzsteuerId)
		lngID = 5 ' NEUER lngID
		' Street changes at ID 5, and the name change from ID 3 is kept.
		strStrasse = "Strasse 102" ' GEÄNDERT
		obFilialen.CheckAppendFiliale(lngID, strKundenNummer, strName, strStrasse, strPostleitzahl, strOrt, strLand, strUmsatzsteuerId)
		lngID = 6 ' NEUER lngID
		obFilialen.CheckAppendFiliale(lngID, strKundenNummer, strName, strStrasse, strPostleitzahl, strOrt, strLand, strUmsatzsteuerId)
		lngID = 7 ' NEUER lngID
		strPostleitzahl = "PLZ102" ' GEÄNDERT
		obFilialen.CheckAppendFiliale(lngID, strKundenNummer, strName, strStrasse, strPostleitzahl, strOrt, strLand, strUmsatzsteuerId)
		lngID = 8 ' NEUER lngID
		obFilialen.CheckAppendFiliale(lngID, strKundenNummer, strName, strStrasse, strPostleitzahl, strOrt, strLand, strUmsatzsteuerId)
		lngID = 9 ' NEUER lngID
		strOrt = "Ort 102" ' GEÄNDERT
		obFilialen.CheckAppendFiliale(lngID, strKundenNummer, strName, strStrasse, strPostleitzahl, strOrt, strLand, strUmsatzsteuerId)
		lngID = 10 ' NEUER lngID
		obFilialen.CheckAppendFiliale(lngID, strKundenNummer, strName, strStrasse, strPostleitzahl, strOrt, strLand, strUmsatzsteuerId)
		lngID = 11 ' NEUER lngID
		strLand = "Land 102" ' GEÄNDERT
		obFilialen.CheckAppendFiliale(lngID, strKundenNummer, strName, strStrasse, strPostleitzahl, strOrt, strLand, strUmsatzsteuerId)
		lngID = 12 ' NEUER lngID
		obFilialen.CheckAppendFiliale(lngID, strKundenNummer, strName, strStrasse, strPostleitzahl, strOrt, strLand, strUmsatzsteuerId)
		' Last change: the VAT id becomes "UStId 102", so IDs 13 and 14 carry all six changed
		' values.
		lngID = 13 ' NEUER lngID
		strUmsatzsteuerId = "UStId 102" ' GEÄNDERT
		obFilialen.CheckAppendFiliale(lngID, strKundenNummer, strName, strStrasse, strPostleitzahl, strOrt, strLand, strUmsatzsteuerId)
		lngID = 14 ' NEUER lngID
		obFilialen.CheckAppendFiliale(lngID, strKundenNummer, strName, strStrasse, strPostleitzahl, strOrt, strLand, strUmsatzsteuerId)

		obFilialen.SchliesseDatei(True)
	End Sub

	''' <summary>
	''' Writes 16 Firma records with IDs 1 to 16; the customer number stays fixed at "10" and values
	''' move from a "10" to an "11" suffix. The script works like the Filiale one but adds a tax
	''' number. Seven fields change in turn at IDs 3, 5, 7, 9, 11, 13 and 15, each change followed
	''' by an unchanged repeat under the next even ID.
	''' </summary>
	Public Sub TestHistorie_Firmen_Append(ByVal strKasse As String, _
		ByVal strQuellVerzeichnis As String)
		Dim obFirmen As New CHISDSFinVK_Historie_FirmenXXX(strKasse)
		obFirmen.OeffneDatei(True, strQuellVerzeichnis, False, "", False)

		Dim lngID As Integer
		Dim strKundenNummer As String
		Dim strName As String
		Dim strStrasse As String
		Dim strPostleitzahl As String
		Dim strOrt As String
		Dim strLand As String
		Dim strSteuerNummer As String
		Dim strUmsatzsteuerId As String

		' Baseline ID 1; the argument order of CheckAppendFirma places the tax number between
		' country and VAT id.
		lngID = 1
		strKundenNummer = "10"
		strName = "Name 10"
		strStrasse = "Strasse 10"
		strPostleitzahl = "PLZ10"
		strOrt = "Ort 10"
		strLand = "L10"
		strSteuerNummer = "Steuer 10"
		strUmsatzsteuerId = "UStId 10"
		obFirmen.CheckAppendFirma(lngID, strKundenNummer, strName, strStrasse, strPostleitzahl, strOrt, strLand, strSteuerNummer, strUmsatzsteuerId)
		lngID = 2 ' NEUER lngID
		obFirmen.CheckAppendFirma(lngID, strKundenNummer, strName, strStrasse, strPostleitzahl, strOrt, strLand, strSteuerNummer, strUmsatzsteuerId)
		lngID = 3 ' NEUER lngID
		strName = "Name 11" ' GEÄNDERT
		obFirmen.CheckAppendFirma(lngID, strKundenNummer, strName, strStrasse, strPostleitzahl, strOrt, strLand, strSteuerNummer, strUmsatzsteuerId)
		lngID = 4 ' NEUER lngID
		obFirmen.CheckAppendFirma(lngID, strKundenNummer, strName, strStrasse, strPostleitzahl, strOrt, strLand, strSteuerNummer, strUmsatzsteuerId)
		lngID = 5 ' NEUER lngID
		strStrasse = "Strasse 11" 'GEÄNDERT
		obFirmen.CheckAppendFirma(lngID, strKundenNummer, strName, strStrasse, strPostleitzahl, strOrt, strLand, strSteuerNummer, strUmsatzsteuerId)
		lngID = 6 ' NEUER lngID
		obFirmen.CheckAppendFirma(lngID, strKundenNummer, strName, strStrasse, strPostleitzahl, strOrt, strLand, strSteuerNummer, strUmsatzsteuerId)
		lngID = 7 ' NEUER lngID
		' The postcode change carries no marker comment, and neither do the later city and
		' tax-number changes. They take effect the same way as the marked ones.
		strPostleitzahl = "PLZ11"
		obFirmen.CheckAppendFirma(lngID, strKundenNummer, strName, strStrasse, strPostleitzahl, strOrt, strLand, strSteuerNummer, strUmsatzsteuerId)
		lngID = 8 ' NEUER lngID
		obFirmen.CheckAppendFirma(lngID, strKundenNummer, strName, strStrasse, strPostleitzahl, strOrt, strLand, strSteuerNummer, strUmsatzsteuerId)
		lngID = 9 ' NEUER lngID
		strOrt = "Ort 11"
		obFirmen.CheckAppendFirma(lngID, strKundenNummer, strName, strStrasse, strPostleitzahl, strOrt, strLand, strSteuerNummer, strUmsatzsteuerId)
		lngID = 10 ' NEUER lngID
		obFirmen.CheckAppendFirma(lngID, strKundenNummer, strName, strStrasse, strPostleitzahl, strOrt, strLand, strSteuerNummer, strUmsatzsteuerId)
		lngID = 11 ' NEUER lngID
		strLand = "L11" 'GEÄNDERT
		obFirmen.CheckAppendFirma(lngID, strKundenNummer, strName, strStrasse, strPostleitzahl, strOrt, strLand, strSteuerNummer, strUmsatzsteuerId)
		lngID = 12 ' NEUER lngID
		obFirmen.CheckAppendFirma(lngID, strKundenNummer, strName, strStrasse, strPostleitzahl, strOrt, strLand, strSteuerNummer, strUmsatzsteuerId)
		lngID = 13 ' NEUER lngID
		strSteuerNummer = "Steuer 11"
		obFirmen.CheckAppendFirma(lngID, strKundenNummer, strName, strStrasse, strPostleitzahl, strOrt, strLand, strSteuerNummer, strUmsatzsteuerId)
		lngID = 14 ' NEUER lngID
		obFirmen.CheckAppendFirma(lngID, strKundenNummer, strName, strStrasse, strPostleitzahl, strOrt, strLand, strSteuerNummer, strUmsatzsteuerId)
		lngID = 15 ' NEUER lngID
		strUmsatzsteuerId = "UStId 11" ' GEÄNDERT
		obFirmen.CheckAppendFirma(lngID, strKundenNummer, strName, strStrasse, strPostleitzahl, strOrt, strLand, strSteuerNummer, strUmsatzsteuerId)
		' ID 16 repeats the data of ID 15, which by now holds every "11" value.
		lngID = 16 ' NEUER lngID
		obFirmen.CheckAppendFirma(lngID, strKundenNummer, strName, strStrasse, strPostleitzahl, strOrt, strLand, strSteuerNummer, strUmsatzsteuerId)

		obFirmen.SchliesseDatei(True)
	End Sub

	''' <summary>
	''' Writes 14 Kasse records with IDs 1 to 14 and the customer number fixed at "101". Brand,
	''' model, serial number, software brand, software version and register number change in turn at
	''' IDs 3, 5, 7, 9, 11 and 13. Each change is followed by an unchanged repeat under the next ID.
	''' </summary>
	Public Sub TestHistorie_Kassen_Append(ByVal strKasse As String, _
		ByVal strQuellVerzeichnis As String)
		Dim obKassen As New CHISDSFinVK_Historie_KassenXXX(strKasse)
		obKassen.OeffneDatei(True, strQuellVerzeichnis, False, "", False)

		Dim lngID As Integer
		Dim strKundenNummer As String
		Dim strBrand As String
		Dim strSoftwareBrand As String
		Dim strSoftwareVersion As String
		Dim strModell As String
		Dim strSerienNummer As String
		Dim strKassenNummer As String

		' strKassenNummer is the literal "101" and does not depend on strKasse, which only selects
		' the table in the constructor.
		lngID = 1
		strKundenNummer = "101"
		strBrand = "Brand 101"
		strModell = "Modell 101"
		strSerienNummer = "SerienNr 101"
		strSoftwareBrand = "SW-Brand 101"
		strSoftwareVersion = "SW-Version 101"
		strKassenNummer = "101"
		' CheckAppendKasse takes model and serial number before the software fields, while the
		' declarations list software brand and version before model. Any new call must follow the
		' parameter order, not the declaration order.
		obKassen.CheckAppendKasse(lngID, strKundenNummer, strBrand, strModell, strSerienNummer, strSoftwareBrand, strSoftwareVersion, strKassenNummer)
		lngID = 2 ' NEUER lngID
		obKassen.CheckAppendKasse(lngID, strKundenNummer, strBrand, strModell, strSerienNummer, strSoftwareBrand, strSoftwareVersion, strKassenNummer)
		lngID = 3 ' NEUER lngID
		strBrand = "Brand 102" ' GEÄNDERT
		obKassen.CheckAppendKasse(lngID, strKundenNummer, strBrand, strModell, strSerienNummer, strSoftwareBrand, strSoftwareVersion, strKassenNummer)
		lngID = 4 ' NEUER lngID
		obKassen.CheckAppendKasse(lngID, strKundenNummer, strBrand, strModell, strSerienNummer, strSoftwareBrand, strSoftwareVersion, strKassenNummer)
		lngID = 5 ' NEUER lngID
		strModell = "Modell 102" ' GEÄNDERT
		obKassen.CheckAppendKasse(lngID, strKundenNummer, strBrand, strModell, strSerienNummer, strSoftwareBrand, strSoftwareVersion, strKassenNummer)
		lngID = 6 ' NEUER lngID
		obKassen.CheckAppendKasse(lngID, strKundenNummer, strBrand, strModell, strSerienNummer, strSoftwareBrand, strSoftwareVersion, strKassenNummer)
		lngID = 7 ' NEUER lngID
		strSerienNummer = "SerienNr 102" ' GEÄNDERT
		obKassen.CheckAppendKasse(lngID, strKundenNummer, strBrand, strModell, strSerienNummer, strSoftwareBrand, strSoftwareVersion, strKassenNummer)
		lngID = 8 ' NEUER lngID
		obKassen.CheckAppendKasse(lngID, strKundenNummer, strBrand, strModell, strSerienNummer, strSoftwareBrand, strSoftwareVersion, strKassenNummer)
		lngID = 9 ' NEUER lngID
		strSoftwareBrand = "SW-Brand 102" ' GEÄNDERT
		obKassen.CheckAppendKasse(lngID, strKundenNummer, strBrand, strModell, strSerienNummer, strSoftwareBrand, strSoftwareVersion, strKassenNummer)
		lngID = 10 ' NEUER lngID
		obKassen.CheckAppendKasse(lngID, strKundenNummer, strBrand, strModell, strSerienNummer, strSoftwareBrand, strSoftwareVersion, strKassenNummer)
		lngID = 11 ' NEUER lngID
		strSoftwareVersion = "SW-Version 102" ' GEÄNDERT
		obKassen.CheckAppendKasse(lngID, strKundenNummer, strBrand, strModell, strSerienNummer, strSoftwareBrand, strSoftwareVersion, strKassenNummer)
		lngID = 12 ' NEUER lngID
		obKassen.CheckAppendKasse(lngID, strKundenNummer, strBrand, strModell, strSerienNummer, strSoftwareBrand, strSoftwareVersion, strKassenNummer)
		lngID = 13 ' NEUER lngID
		' The register number changes at ID 13 as the final step, so IDs 13 and 14 carry all six
		' "102" values.
		strKassenNummer = "102" ' GEÄNDERT
		obKassen.CheckAppendKasse(lngID, strKundenNummer, strBrand, strModell, strSerienNummer, strSoftwareBrand, strSoftwareVersion, strKassenNummer)
		lngID = 14 ' NEUER lngID
		obKassen.CheckAppendKasse(lngID, strKundenNummer, strBrand, strModell, strSerienNummer, strSoftwareBrand, strSoftwareVersion, strKassenNummer)

		obKassen.SchliesseDatei(True)
	End Sub

	''' <summary>
	''' Writes 16 Kunde records keyed by string ids "101/111111" to "101/111126" instead of numeric
	''' IDs; the customer number stays "101". Name, type, street, postcode, city, country and VAT id
	''' change in turn on the 3rd, 5th, 7th, 9th, 11th, 13th and 15th call. Each change is followed
	''' by one unchanged repeat.
	''' </summary>
	Public Sub TestHistorie_Kunden_Append(ByVal strKasse As String, _
		ByVal strQuellVerzeichnis As String)
		Dim obKunden As New CHISDSFinVK_Historie_KundenXXX(strKasse)
		obKunden.OeffneDatei(True, strQuellVerzeichnis, False, "", False)

		Dim strKundenId As String
		Dim strKundenNummer As String
		Dim strName As String
		Dim strTyp As String
		Dim strStrasse As String
		Dim strPostleitzahl As String
		Dim strOrt As String
		Dim strLand As String
		Dim strUmsatzsteuerId As String

		' In every id of this script the part before the slash equals strKundenNummer "101"; only
		' the part after the slash counts up.
		strKundenId = "101/111111"
		strKundenNummer = "101"
		strName = "Name 101"
		strTyp = "Typ 101"
		strStrasse = "Strasse 101"
		strPostleitzahl = "PLZ101"
		strOrt = "Ort 101"
		strLand = "Land 101"
		strUmsatzsteuerId = "UStId 101"
		obKunden.CheckAppendKunde(strKundenId, strKundenNummer, strName, strTyp, strStrasse, strPostleitzahl, strOrt, strLand, strUmsatzsteuerId)
		strKundenId = "101/111112" ' NEUER strKundenId
		obKunden.CheckAppendKunde(strKundenId, strKundenNummer, strName, strTyp, strStrasse, strPostleitzahl, strOrt, strLand, strUmsatzsteuerId)
		strKundenId = "101/111113" ' NEUER strKundenId
		strName = "Name 102" ' GEÄNDERT
		obKunden.CheckAppendKunde(strKundenId, strKundenNummer, strName, strTyp, strStrasse, strPostleitzahl, strOrt, strLand, strUmsatzsteuerId)
		strKundenId = "101/111114" ' NEUER strKundenId
		obKunden.CheckAppendKunde(strKundenId, strKundenNummer, strName, strTyp, strStrasse, strPostleitzahl, strOrt, strLand, strUmsatzsteuerId)
		strKundenId = "101/111115" ' NEUER strKundenId
		' Type is the field that changes only in this script; it moves to "Typ 102" on the fifth
		' call.
		strTyp = "Typ 102" ' GEÄNDERT
		obKunden.CheckAppendKunde(strKundenId, strKundenNummer, strName, strTyp, strStrasse, strPostleitzahl, strOrt, strLand, strUmsatzsteuerId)
		strKundenId = "101/111116" ' NEUER strKundenId
		obKunden.CheckAppendKunde(strKundenId, strKundenNummer, strName, strTyp, strStrasse, strPostleitzahl, strOrt, strLand, strUmsatzsteuerId)
		strKundenId = "101/111117" ' NEUER strKundenId
		strStrasse = "Strasse 102" ' GEÄNDERT
		obKunden.CheckAppendKunde(strKundenId, strKundenNummer, strName, strTyp, strStrasse, strPostleitzahl, strOrt, strLand, strUmsatzsteuerId)
		strKundenId = "101/111118" ' NEUER strKundenId
		obKunden.CheckAppendKunde(strKundenId, strKundenNummer, strName, strTyp, strStrasse, strPostleitzahl, strOrt, strLand, strUmsatzsteuerId)
		strKundenId = "101/111119" ' NEUER strKundenId
		strPostleitzahl = "PLZ102" ' GEÄNDERT
		obKunden.CheckAppendKunde(strKundenId, strKundenNummer, strName, strTyp, strStrasse, strPostleitzahl, strOrt, strLand, strUmsatzsteuerId)
		strKundenId = "101/111120" ' NEUER strKundenId
		obKunden.CheckAppendKunde(strKundenId, strKundenNummer, strName, strTyp, strStrasse, strPostleitzahl, strOrt, strLand, strUmsatzsteuerId)
		strKundenId = "101/111121" ' NEUER strKundenId
		strOrt = "Ort 102" ' GEÄNDERT
		obKunden.CheckAppendKunde(strKundenId, strKundenNummer, strName, strTyp, strStrasse, strPostleitzahl, strOrt, strLand, strUmsatzsteuerId)
		strKundenId = "101/111122" ' NEUER strKundenId
		obKunden.CheckAppendKunde(strKundenId, strKundenNummer, strName, strTyp, strStrasse, strPostleitzahl, strOrt, strLand, strUmsatzsteuerId)
		strKundenId = "101/111123" ' NEUER strKundenId
		strLand = "Land 102" ' GEÄNDERT
		obKunden.CheckAppendKunde(strKundenId, strKundenNummer, strName, strTyp, strStrasse, strPostleitzahl, strOrt, strLand, strUmsatzsteuerId)
		strKundenId = "101/111124" ' NEUER strKundenId
		obKunden.CheckAppendKunde(strKundenId, strKundenNummer, strName, strTyp, strStrasse, strPostleitzahl, strOrt, strLand, strUmsatzsteuerId)
		strKundenId = "101/111125" ' NEUER strKundenId
		strUmsatzsteuerId = "UStId 102" ' GEÄNDERT
		obKunden.CheckAppendKunde(strKundenId, strKundenNummer, strName, strTyp, strStrasse, strPostleitzahl, strOrt, strLand, strUmsatzsteuerId)
		' The last call repeats the fully changed data of the call before under a new id.
		strKundenId = "101/111126" ' NEUER strKundenId
		obKunden.CheckAppendKunde(strKundenId, strKundenNummer, strName, strTyp, strStrasse, strPostleitzahl, strOrt, strLand, strUmsatzsteuerId)

		obKunden.SchliesseDatei(True)
	End Sub

	''' <summary>
	''' Writes four blocks of tax-rate records, one per lngUmsatzsteuerKennung from 1 to 4, with 48
	''' calls in all. lngID restarts at 1 in each block, so records across blocks are told apart
	''' only by the pair of Kennung and ID. Blocks 1 and 2 are identical, with 11 IDs: 1 to 7, 11,
	''' 12, 21 and 22. Blocks 3 and 4 are identical to each other; they add IDs 31 and 32 and use 20
	''' and 7.5 instead of 19 and 7 for IDs 1 and 2.
	''' </summary>
	Public Sub TestHistorie_Umsatzsteuer_Append(ByVal strKasse As String, _
		ByVal strQuellVerzeichnis As String)
		Dim obUmsatzsteuer As New CHISDSFinVK_Historie_UmsatzsteuerXXX(strKasse)
		obUmsatzsteuer.OeffneDatei(True, strQuellVerzeichnis, False, "", False)

		Dim lngUmsatzsteuerKennung As Integer
		Dim lngID As Integer
		Dim dblUmsteuersatz As Double
		Dim strBeschreibung As String

		lngUmsatzsteuerKennung = 1
		lngID = 1
		' The rate is a Double, so fractional values such as 10.7 and 5.5 below are stored as
		' binary approximations. Any equality comparison of stored rates works on those
		' approximations.
		dblUmsteuersatz = 19
		strBeschreibung = "Geltender allgemeiner Steuersatz (§ 12 Abs. 1 UStG)"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 2 ' NEUER lngID
		dblUmsteuersatz = 7
		strBeschreibung = "Geltender ermäßigter Steuersatz (§ 12 Abs. 2 UStG)"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 3 ' NEUER lngID
		dblUmsteuersatz = 10.7
		strBeschreibung = "Durchschnittsatz (§ 24 Abs. 1 Nr. 3 UStG) übrige Fälle"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 4 ' NEUER lngID
		dblUmsteuersatz = 5.5
		strBeschreibung = "Durchschnittsatz (§ 24 Abs. 1 Nr. 1 UStG)"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		' IDs 5, 6 and 7 all carry rate 0 and differ only in their description.
		lngID = 5 ' NEUER lngID
		dblUmsteuersatz = 0
		strBeschreibung = "Nicht Steuerbar"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 6 ' NEUER lngID
		dblUmsteuersatz = 0
		strBeschreibung = "Umsatzsteuerfrei"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 7 ' NEUER lngID
		dblUmsteuersatz = 0
		strBeschreibung = "UmsatzsteuerNichtErmittelbar"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		' The IDs jump from 7 to 11 and then to 21. The pairs 11/12 and 21/22 each hold a general
		' and a reduced rate under matching descriptions, with values 19/7 and 16/5.
		lngID = 11 ' NEUER lngID
		dblUmsteuersatz = 19
		strBeschreibung = "Historischer allgemeiner Steuersatz (§ 12 Abs. 1 UStG)"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 12 ' NEUER lngID
		dblUmsteuersatz = 7
		strBeschreibung = "Historischer ermäßigter Steuersatz (§ 12 Abs. 2 UStG)"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 21 ' NEUER lngID
		dblUmsteuersatz = 16
		strBeschreibung = "Historischer allgemeiner Steuersatz (§ 12 Abs. 1 UStG)"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 22 ' NEUER lngID
		dblUmsteuersatz = 5
		strBeschreibung = "Historischer ermäßigter Steuersatz (§ 12 Abs. 2 UStG)"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)

		' Block 2 repeats block 1 value for value under Kennung 2, so each record differs from its
		' block-1 twin only in the Kennung.
		lngUmsatzsteuerKennung = 2 ' NEUER lngUmsatzsteuerKennung
		lngID = 1
		dblUmsteuersatz = 19
		strBeschreibung = "Geltender allgemeiner Steuersatz (§ 12 Abs. 1 UStG)"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 2 ' NEUER lngID
		dblUmsteuersatz = 7
		strBeschreibung = "Geltender ermäßigter Steuersatz (§ 12 Abs. 2 UStG)"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 3 ' NEUER lngID
		dblUmsteuersatz = 10.7
		strBeschreibung = "Durchschnittsatz (§ 24 Abs. 1 Nr. 3 UStG) übrige Fälle"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 4 ' NEUER lngID
		dblUmsteuersatz = 5.5
		strBeschreibung = "Durchschnittsatz (§ 24 Abs. 1 Nr. 1 UStG)"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 5 ' NEUER lngID
		dblUmsteuersatz = 0
		strBeschreibung = "Nicht Steuerbar"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 6 ' NEUER lngID
		dblUmsteuersatz = 0
		strBeschreibung = "Umsatzsteuerfrei"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 7 ' NEUER lngID
		dblUmsteuersatz = 0
		strBeschreibung = "UmsatzsteuerNichtErmittelbar"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 11 ' NEUER lngID
		dblUmsteuersatz = 19
		strBeschreibung = "Historischer allgemeiner Steuersatz (§ 12 Abs. 1 UStG)"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 12 ' NEUER lngID
		dblUmsteuersatz = 7
		strBeschreibung = "Historischer ermäßigter Steuersatz (§ 12 Abs. 2 UStG)"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 21 ' NEUER lngID
		dblUmsteuersatz = 16
		strBeschreibung = "Historischer allgemeiner Steuersatz (§ 12 Abs. 1 UStG)"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 22 ' NEUER lngID
		dblUmsteuersatz = 5
		strBeschreibung = "Historischer ermäßigter Steuersatz (§ 12 Abs. 2 UStG)"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)

		' Block 3: IDs 1 and 2 now carry 20 and 7.5, while IDs 3 through 22 keep the values of
		' blocks 1 and 2.
		lngUmsatzsteuerKennung = 3 ' NEUER lngUmsatzsteuerKennung
		lngID = 1
		dblUmsteuersatz = 20
		strBeschreibung = "Geltender allgemeiner Steuersatz (§ 12 Abs. 1 UStG)"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 2 ' NEUER lngID
		dblUmsteuersatz = 7.5
		strBeschreibung = "Geltender ermäßigter Steuersatz (§ 12 Abs. 2 UStG)"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 3 ' NEUER lngID
		dblUmsteuersatz = 10.7
		strBeschreibung = "Durchschnittsatz (§ 24 Abs. 1 Nr. 3 UStG) übrige Fälle"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 4 ' NEUER lngID
		dblUmsteuersatz = 5.5
		strBeschreibung = "Durchschnittsatz (§ 24 Abs. 1 Nr. 1 UStG)"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 5 ' NEUER lngID
		dblUmsteuersatz = 0
		strBeschreibung = "Nicht Steuerbar"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 6 ' NEUER lngID
		dblUmsteuersatz = 0
		strBeschreibung = "Umsatzsteuerfrei"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 7 ' NEUER lngID
		dblUmsteuersatz = 0
		strBeschreibung = "UmsatzsteuerNichtErmittelbar"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 11 ' NEUER lngID
		dblUmsteuersatz = 19
		strBeschreibung = "Historischer allgemeiner Steuersatz (§ 12 Abs. 1 UStG)"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 12 ' NEUER lngID
		dblUmsteuersatz = 7
		strBeschreibung = "Historischer ermäßigter Steuersatz (§ 12 Abs. 2 UStG)"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 21 ' NEUER lngID
		dblUmsteuersatz = 16
		strBeschreibung = "Historischer allgemeiner Steuersatz (§ 12 Abs. 1 UStG)"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 22 ' NEUER lngID
		dblUmsteuersatz = 5
		strBeschreibung = "Historischer ermäßigter Steuersatz (§ 12 Abs. 2 UStG)"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		' IDs 31 and 32 appear only in blocks 3 and 4. They hold 19 and 7, the values IDs 1 and 2
		' had in blocks 1 and 2.
		lngID = 31 ' NEUER lngID
		dblUmsteuersatz = 19
		strBeschreibung = "Historischer allgemeiner Steuersatz (§ 12 Abs. 1 UStG)"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 32 ' NEUER lngID
		dblUmsteuersatz = 7
		strBeschreibung = "Historischer ermäßigter Steuersatz (§ 12 Abs. 2 UStG)"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)

		' Block 4 copies block 3 value for value under Kennung 4, ending with the same 13 IDs.
		lngUmsatzsteuerKennung = 4 ' NEUER lngUmsatzsteuerKennung
		lngID = 1
		dblUmsteuersatz = 20
		strBeschreibung = "Geltender allgemeiner Steuersatz (§ 12 Abs. 1 UStG)"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 2 ' NEUER lngID
		dblUmsteuersatz = 7.5
		strBeschreibung = "Geltender ermäßigter Steuersatz (§ 12 Abs. 2 UStG)"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 3 ' NEUER lngID
		dblUmsteuersatz = 10.7
		strBeschreibung = "Durchschnittsatz (§ 24 Abs. 1 Nr. 3 UStG) übrige Fälle"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 4 ' NEUER lngID
		dblUmsteuersatz = 5.5
		strBeschreibung = "Durchschnittsatz (§ 24 Abs. 1 Nr. 1 UStG)"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 5 ' NEUER lngID
		dblUmsteuersatz = 0
		strBeschreibung = "Nicht Steuerbar"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 6 ' NEUER lngID
		dblUmsteuersatz = 0
		strBeschreibung = "Umsatzsteuerfrei"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 7 ' NEUER lngID
		dblUmsteuersatz = 0
		strBeschreibung = "UmsatzsteuerNichtErmittelbar"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 11 ' NEUER lngID
		dblUmsteuersatz = 19
		strBeschreibung = "Historischer allgemeiner Steuersatz (§ 12 Abs. 1 UStG)"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 12 ' NEUER lngID
		dblUmsteuersatz = 7
		strBeschreibung = "Historischer ermäßigter Steuersatz (§ 12 Abs. 2 UStG)"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 21 ' NEUER lngID
		dblUmsteuersatz = 16
		strBeschreibung = "Historischer allgemeiner Steuersatz (§ 12 Abs. 1 UStG)"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 22 ' NEUER lngID
		dblUmsteuersatz = 5
		strBeschreibung = "Historischer ermäßigter Steuersatz (§ 12 Abs. 2 UStG)"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 31 ' NEUER lngID
		dblUmsteuersatz = 19
		strBeschreibung = "Historischer allgemeiner Steuersatz (§ 12 Abs. 1 UStG)"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)
		lngID = 32 ' NEUER lngID
		dblUmsteuersatz = 7
		strBeschreibung = "Historischer ermäßigter Steuersatz (§ 12 Abs. 2 UStG)"
		obUmsatzsteuer.CheckAppendUmsatzsteuer(lngUmsatzsteuerKennung, lngID, dblUmsteuersatz, strBeschreibung)

		obUmsatzsteuer.SchliesseDatei(True)
	End Sub

	''' <summary>
	''' Writes 12 Artikel records keyed by string ids "101/111111" to "101/111122". strGuId "123456"
	''' and article number 5 are set once and never change, so every record shares them. EAN code,
	''' supplier code, group number and group text change on the 3rd, 7th, 9th and 11th call.
	''' </summary>
	Public Sub TestHistorie_Artikel_Append(ByVal strKasse As String, _
		ByVal strQuellVerzeichnis As String)
		Dim obArtikel As New CHISDSFinVK_Historie_ArtikelXXX(strKasse)
		obArtikel.OeffneDatei(True, strQuellVerzeichnis, False, "", False)

		Dim strArtikelId As String
		Dim strGuId As String
		Dim lngArtikelNummer As Integer
		Dim strArtikelEanCode As String
		Dim strArtikelCodeSupplierAData As String
		Dim strWarengruppenNummer As String
		Dim strWarengruppenText As String

		strArtikelId = "101/111111"
		strGuId = "123456"
		lngArtikelNummer = 5
		strArtikelEanCode = "111-1111-11"
		' The supplier code starts empty and gets a value only from the seventh record on, so the
		' first six records carry no supplier code.
		strArtikelCodeSupplierAData = ""
		strWarengruppenNummer = "111111"
		strWarengruppenText = "Warengruppe 111111"
		obArtikel.CheckAppendArtikel(strArtikelId, strGuId, lngArtikelNummer, strArtikelEanCode, strArtikelCodeSupplierAData, strWarengruppenNummer, strWarengruppenText)
		strArtikelId = "101/111112" ' NEUER strArtikelId
		obArtikel.CheckAppendArtikel(strArtikelId, strGuId, lngArtikelNummer, strArtikelEanCode, strArtikelCodeSupplierAData, strWarengruppenNummer, strWarengruppenText)
		' After this EAN change, three unchanged repeats follow, for the ids ending in 114 to 116,
		' before the supplier code changes.
		strArtikelId = "101/111113" ' NEUER strArtikelId
		strArtikelEanCode = "111-1111-12" ' GEÄNDERT
		obArtikel.CheckAppendArtikel(strArtikelId, strGuId, lngArtikelNummer, strArtikelEanCode, strArtikelCodeSupplierAData, strWarengruppenNummer, strWarengruppenText)
		strArtikelId = "101/111114" ' NEUER strArtikelId
		obArtikel.CheckAppendArtikel(strArtikelId, strGuId, lngArtikelNummer, strArtikelEanCode, strArtikelCodeSupplierAData, strWarengruppenNummer, strWarengruppenText)
		strArtikelId = "101/111115" ' NEUER strArtikelId
		obArtikel.CheckAppendArtikel(strArtikelId, strGuId, lngArtikelNummer, strArtikelEanCode, strArtikelCodeSupplierAData, strWarengruppenNummer, strWarengruppenText)
		strArtikelId = "101/111116" ' NEUER strArtikelId
		obArtikel.CheckAppendArtikel(strArtikelId, strGuId, lngArtikelNummer, strArtikelEanCode, strArtikelCodeSupplierAData, strWarengruppenNummer, strWarengruppenText)
		strArtikelId = "101/111117" ' NEUER strArtikelId
		strArtikelCodeSupplierAData = "2222222222222" ' GEÄNDERT
		obArtikel.CheckAppendArtikel(strArtikelId, strGuId, lngArtikelNummer, strArtikelEanCode, strArtikelCodeSupplierAData, strWarengruppenNummer, strWarengruppenText)
		strArtikelId = "101/111118" ' NEUER strArtikelId
		obArtikel.CheckAppendArtikel(strArtikelId, strGuId, lngArtikelNummer, strArtikelEanCode, strArtikelCodeSupplierAData, strWarengruppenNummer, strWarengruppenText)
		strArtikelId = "101/111119" ' NEUER strArtikelId
		' The group number changes on the ninth call, and the tenth call repeats it unchanged.
		strWarengruppenNummer = "222222" ' GEÄNDERT
		obArtikel.CheckAppendArtikel(strArtikelId, strGuId, lngArtikelNummer, strArtikelEanCode, strArtikelCodeSupplierAData, strWarengruppenNummer, strWarengruppenText)
		strArtikelId = "101/111120" ' NEUER strArtikelId
		obArtikel.CheckAppendArtikel(strArtikelId, strGuId, lngArtikelNummer, strArtikelEanCode, strArtikelCodeSupplierAData, strWarengruppenNummer, strWarengruppenText)
		strArtikelId = "101/111121" ' NEUER strArtikelId
		strWarengruppenText = "Warengruppe 22222" ' GEÄNDERT
		obArtikel.CheckAppendArtikel(strArtikelId, strGuId, lngArtikelNummer, strArtikelEanCode, strArtikelCodeSupplierAData, strWarengruppenNummer, strWarengruppenText)
		' The last call repeats the fully changed data under a new id before the table is closed.
		strArtikelId = "101/111122" ' NEUER strArtikelId
		obArtikel.CheckAppendArtikel(strArtikelId, strGuId, lngArtikelNummer, strArtikelEanCode, strArtikelCodeSupplierAData, strWarengruppenNummer, strWarengruppenText)

		obArtikel.SchliesseDatei(True)
	End Sub

#End Region

End Module

End Namespace
