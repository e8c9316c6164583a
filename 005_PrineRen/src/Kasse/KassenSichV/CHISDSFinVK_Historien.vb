Option Strict Off
Option Explicit On


Namespace Kasse.KassenSichV


#Region "Daten: Historien"


	''' <summary>
	''' Klasse zum Schreiben und Lesen von Informationen ueber Historie.
	'''    INI:      CHISPD.DSHFLXXX
	'''    ABL:      \DATA\DSHFLXXX.DBT
	'''    XSLX-Ref: DSHFLXXX.xlsm
	''' </summary>
	Public Class CHISDSFinVK_Historie_FilialenXXX
		Inherits CHISDatenbank

		''' <summary>
		''' History of branch details per till, keyed by branch number plus the closing number from
		''' which each version applies. The Z_NR_AB format and the AI_FILIALE width are shared by
		''' all instances once read.
		''' </summary>
		Private Shared m_strFormatString_Z_NR_AB As String = ""
		Private Shared m_iLaenge_AI_FILIALE As Integer = 0

		Private Sub New()
			cDatenbankName = "DSHFLXXX"
			cIndexName(0) = "DSHFLXXX"
			cIndexAusdruck(0) = "AI_FILIALE+Z_NR_AB"
		End Sub


		Private Sub holeLaengeFelder4Index()
			holeFormatString_Z_NR_AB()
			' This is also shared across instances, so all till tables are expected to have the
			' same AI_FILIALE width.
			If m_iLaenge_AI_FILIALE = 0 Then m_iLaenge_AI_FILIALE = Me.FeldFilialNr.Length
		End Sub

		Private Sub holeFormatString_Z_NR_AB()
			' The width is read once from the field value and kept in a shared member, so every
			' instance and every till uses the first width seen.
			If m_strFormatString_Z_NR_AB = String.Empty Then m_strFormatString_Z_NR_AB = "{0:D0" & Me.FeldZNrAb.Length & "}"
		End Sub

		Public Sub New(strKasse As String)
			Me.New()
			' The private constructor sets the "XXX" name templates first; here they take the till
			' identifier. For example, "07" gives DSHFL07.
			Me.cDatenbankName = Me.cDatenbankName.Replace("XXX", strKasse)
			' Only filled index slots are renamed; empty ones stay empty.
			For intIndex As Integer = 0 To Me.cIndexName.Length - 1
				If Me.cIndexName(intIndex) <> String.Empty Then
					Me.cIndexName(intIndex) = Me.cIndexName(intIndex).Replace("XXX", strKasse)
				End If
			Next intIndex
		End Sub


		''' <summary>
		''' Returns True when a version of the branch applying at closing iZNr exists, and leaves it
		''' as the current record. It returns False if no version exists or only later versions
		''' exist.
		''' </summary>
		Public Function SucheHistorieFiliale(ByVal iZNr As Integer,
											 ByVal strFilialNr As String) As Boolean
			Dim iSuche As Integer
			Dim strZNrAb As String

			Call holeLaengeFelder4Index()

			' With a six-character Z_NR_AB field the format is "{0:D06}", and closing 42 becomes
			' "000042". A number with more digits than the field gives a longer string.
			strZNrAb = String.Format(m_strFormatString_Z_NR_AB, iZNr)
			' The key follows the index expression AI_FILIALE+Z_NR_AB: the branch number is padded
			' with blanks to the field width, then the padded closing number is appended.
			iSuche = Me.SucheRC(strFilialNr.PadRight(m_iLaenge_AI_FILIALE) & strZNrAb)

			Select Case iSuche
				Case 0
					Return True
				Case 2, 3
					' Stepping back one record reaches the last version before the search key.
					' That record may belong to another branch, so the branch number is checked
					' after trimming the field's trailing blanks.
					If Me.Skip(-1) = 0 AndAlso
					   Me.FeldFilialNr.TrimEnd = strFilialNr Then
						' Both values are zero-padded to the same width, so text order matches
						' numeric order ("000009" sorts before "000010"). True means the previous
						' version already applied at this closing number.
						Return (Me.FeldZNrAb <= strZNrAb)
					End If
			End Select
			Return False
		End Function


		''' <summary>
		''' A new version starting at iZNr is appended only when no version applies yet or any
		''' stored detail differs. Unchanged details add no record, so repeating the call for the
		''' same closing writes nothing.
		''' </summary>
		Public Sub CheckAppendFiliale(ByVal iZNr As Integer,
									  ByVal strFilialNr As String,
									  ByVal strName As String,
									  ByVal strStrasse As String,
									  ByVal strPLZ As String,
									  ByVal strOrt As String,
									  ByVal strLand As String,
									  ByVal strUStID As String)
			Dim bAnhaengen As Boolean = False

			If Me.SucheHistorieFiliale(iZNr, strFilialNr) = True Then
				' Each input is padded and cut to the field width before comparing. A 60-character
				' name against a 50-character field counts as unchanged when its first 50
				' characters match. An argument of Nothing throws here once a version is found.
				bAnhaengen = (Me.FeldName <> strName.PadRight(Me.FeldName.Length).Substring(0, Me.FeldName.Length)) OrElse
							 (Me.FeldStrasse <> strStrasse.PadRight(Me.FeldStrasse.Length).Substring(0, Me.FeldStrasse.Length)) OrElse
							 (Me.FeldPLZ <> strPLZ.PadRight(Me.FeldPLZ.Length).Substring(0, Me.FeldPLZ.Length)) OrElse
							 (Me.FeldOrt <> strOrt.PadRight(Me.FeldOrt.Length).Substring(0, Me.FeldOrt.Length)) OrElse
							 (Me.FeldLand <> strLand.PadRight(Me.FeldLand.Length).Substring(0, Me.FeldLand.Length)) OrElse
							 (Me.FeldUstID <> strUStID.PadRight(Me.FeldUstID.Length).Substring(0, Me.FeldUstID.Length))
			Else
				' No version of this branch applies at this closing number, so a first one is
				' written.
				bAnhaengen = True
			End If

			If bAnhaengen = True Then
				' The setters below fill the newly appended record, so they must follow this call.
				Me.AppendBlank(True)
				' The closing number is stored through the same zero-padded format used for
				' searching, which keeps the index order numeric.
				Me.FeldZNrAbInt = iZNr
				' This is today's system date at append time as eight digits, year-month-day. It
				' is written only when the table has a Z_NR_DATUM column.
				If Me.GibtEsFeldZNrAbDatumISO = True Then Me.FeldZNrAbDatumISO = Date.Now.ToString("yyyyMMdd")
				Me.FeldFilialNr = strFilialNr
				Me.FeldName = strName
				Me.FeldStrasse = strStrasse
				Me.FeldPLZ = strPLZ
				Me.FeldOrt = strOrt
				Me.FeldLand = strLand
				Me.FeldUstID = strUStID
			End If

		End Sub


		''' <summary>
		''' Z_NR_AB -> Satz wird angelegt/gueltig ab Z-Abschlussnummer X
		''' Kardinalitaet: N
		''' Besonderheit: 
		''' Format: Zn - fortlaufende positive Ganzzahl
		''' </summary>
		Private ReadOnly Property FeldZNrAb() As String
			Get
				Return GetStringFeld(db, "Z_NR_AB")
			End Get
		End Property

		''' <summary>
		''' Z_NR_AB -> Satz wird angelegt/gueltig ab Z-Abschlussnummer X
		''' Kardinalitaet: N
		''' Besonderheit: 
		''' Format: Zn - fortlaufende positive Ganzzahl
		''' </summary>
		Public Property FeldZNrAbInt() As Integer
			Get
				Return globale_Funktionen.HISValInt(GetStringFeld(db, "Z_NR_AB"))
			End Get
			Set(ByVal value As Integer)
				' A record may be written before any search has built the format.
				Call holeFormatString_Z_NR_AB()
				SetStringFeld(db, "Z_NR_AB", String.Format(m_strFormatString_Z_NR_AB, value))
			End Set
		End Property

		''' <summary>
		''' ZNR_DATUM(Z_NR_DATUM) -> Satz gueltig ab Datum beim Z_NR_AB -> (System: nicht schreibend)
		''' Kardinalitaet: N
		''' Besonderheit: 
		''' Notiz: 
		''' Format: YYYYMMDD
		''' </summary>
		Public ReadOnly Property GibtEsFeldZNrAbDatumISO() As Boolean
			Get
				Return GibtEsFeld("Z_NR_DATUM")
			End Get
		End Property

		''' <summary>
		''' ZNR_DATUM(Z_NR_DATUM) -> Satz gueltig ab Datum beim Z_NR_AB -> (System: nicht schreibend)
		''' Kardinalitaet: N
		''' Besonderheit: 
		''' Notiz: 
		''' Format: YYYYMMDD
		''' </summary>
		Public Property FeldZNrAbDatumISO() As String
			Get
				' Tables without Z_NR_DATUM read as an empty string and ignore writes.
				If Me.GibtEsFeldZNrAbDatumISO = False Then Return ""
				Return GetStringFeld(db, "Z_NR_DATUM")
			End Get
			Set(ByVal value As String)
				If Me.GibtEsFeldZNrAbDatumISO = False Then Exit Property
				SetStringFeld(db, "Z_NR_DATUM", value)
			End Set
		End Property

		''' <summary>
		''' AI_FILIALE -> Filial-Nr.
		''' Kardinalitaet: 1
		''' Besonderheit: 
		''' Notiz: 
		''' Format: String 10
		''' </summary>
		Public Property FeldFilialNr() As String
			Get
				Return GetStringFeld(db, "AI_FILIALE")
			End Get
			Set(ByVal value As String)
				SetStringFeld(db, "AI_FILIALE", value)
			End Set
		End Property

		''' <summary>
		''' NAME -> Filialstammdaten-Name
		''' Kardinalitaet: 1
		''' Besonderheit: 
		''' Notiz:
		''' Format: String 50
		''' </summary>
		Public Property FeldName() As String
			Get
				Return GetStringFeld(db, "NAME")
			End Get
			Set(ByVal value As String)
				SetStringFeld(db, "NAME", value)
			End Set
		End Property

		''' <summary>
		''' STRASSE -> Filialstammdaten-Strasse
		''' Kardinalitaet: 1
		''' Besonderheit: 
		''' Notiz:
		''' Format: String 50
		''' </summary>
		Public Property FeldStrasse() As String
			Get
				Return GetStringFeld(db, "STRASSE")
			End Get
			Set(ByVal value As String)
				SetStringFeld(db, "STRASSE", value)
			End Set
		End Property

		''' <summary>
		''' PLZ -> Filialstammdaten-Postleitzahl
		''' Kardinalitaet: 1
		''' Besonderheit: 
		''' Notiz:
		''' Format: String 10
		''' </summary>
		Public Property FeldPLZ() As String
			Get
				Return GetStringFeld(db, "PLZ")
			End Get
			Set(ByVal value As String)
				SetStringFeld(db, "PLZ", value)
			End Set
		End Property

		''' <summary>
		''' ORT -> Filialstammdaten-Ort
		''' Kardinalitaet: 1
		''' Besonderheit: 
		''' Notiz:
		''' Format: String 50
		''' </summary>
		Public Property FeldOrt() As String
			Get
				Return GetStringFeld(db, "ORT")
			End Get
			Set(ByVal value As String)
				SetStringFeld(db, "ORT", value)
			End Set
		End Property

		''' <summary>
		''' LAND -> Filialstammdaten-Land
		''' Kardinalitaet: 1
		''' Besonderheit: 
		''' Notiz:
		''' Format: String 50
		''' </summary>
		Public Property FeldLand() As String
			Get
				Return GetStringFeld(db, "LAND")
			End Get
			Set(ByVal value As String)
				SetStringFeld(db, "LAND", value)
			End Set
		End Property

		''' <summary>
		''' USTID -> Filialstammdaten-UstId
		''' Kardinalitaet: 1
		''' Besonderheit: 
		''' Notiz:
		''' Format: String 50
		''' </summary>
		Public Property FeldUstID() As String
			Get
				Return GetStringFeld(db, "USTID")
			End Get
			Set(ByVal value As String)
				SetStringFeld(db, "USTID", value)
			End Set
		End Property

	End Class


	''' <summary>
	''' Klasse zum Schreiben und Lesen von Informationen ueber Historie.
	'''    INI:      CHISPD.DSHFRXXX
	'''    ABL:      \DATA\DSHFRXXX.DBT
	'''    XSLX-Ref: DSHFRXXX.xlsm
	''' </summary>
	Public Class CHISDSFinVK_Historie_FirmenXXX
		Inherits CHISDatenbank

		''' <summary>
		''' History of company details per till, keyed by company number plus the starting closing
		''' number. It works like the branch history, with a tax number added.
		''' </summary>
		Private Shared m_strFormatString_Z_NR_AB As String = ""
		Private Shared m_iLaenge_AI_FIRMA As Integer = 0

		Private Sub New()
			cDatenbankName = "DSHFRXXX"
			cIndexName(0) = "DSHFRXXX"
			cIndexAusdruck(0) = "AI_FIRMA+Z_NR_AB"
		End Sub


		Private Sub holeLaengeFelder4Index()
			holeFormatString_Z_NR_AB()
			' This is shared across instances, so all till tables are expected to have the same
			' AI_FIRMA width.
			If m_iLaenge_AI_FIRMA = 0 Then m_iLaenge_AI_FIRMA = Me.FeldFirmaNr.Length
		End Sub

		Private Sub holeFormatString_Z_NR_AB()
			If m_strFormatString_Z_NR_AB = String.Empty Then m_strFormatString_Z_NR_AB = "{0:D0" & Me.FeldZNrAb.Length & "}"
		End Sub

		Public Sub New(strKasse As String)
			Me.New()
			Me.cDatenbankName = Me.cDatenbankName.Replace("XXX", strKasse)
			For intIndex As Integer = 0 To Me.cIndexName.Length - 1
				If Me.cIndexName(intIndex) <> String.Empty Then
					Me.cIndexName(intIndex) = Me.cIndexName(intIndex).Replace("XXX", strKasse)
				End If
			Next intIndex
		End Sub


		Public Function SucheHistorieFirma(ByVal iZNr As Integer,
										   ByVal strFirmaNr As String) As Boolean
			Dim iSuche As Integer
			Dim strZNrAb As String

			Call holeLaengeFelder4Index()

			' This uses the same zero-padded format that FeldZNrAbInt writes, so search keys and
			' stored keys line up.
			strZNrAb = String.Format(m_strFormatString_Z_NR_AB, iZNr)
			iSuche = Me.SucheRC(strFirmaNr.PadRight(m_iLaenge_AI_FIRMA) & strZNrAb)

			Select Case iSuche
				Case 0
					Return True
				Case 2, 3
					' The previous record may belong to another company, so the trimmed company
					' number must match.
					If Me.Skip(-1) = 0 AndAlso
					   Me.FeldFirmaNr.TrimEnd = strFirmaNr Then
						' Both values are zero-padded to equal width, so this text comparison is
						' numeric.
						Return (Me.FeldZNrAb <= strZNrAb)
					End If
			End Select
			Return False
		End Function


		Public Sub CheckAppendFirma(ByVal iZNr As Integer,
									ByVal strFirmaNr As String,
									ByVal strName As String,
									ByVal strStrasse As String,
									ByVal strPLZ As String,
									ByVal strOrt As String,
									ByVal strLand As String,
									ByVal strSteuernummer As String,
									ByVal strUStID As String)
			Dim bAnhaengen As Boolean = False

			If Me.SucheHistorieFirma(iZNr, strFirmaNr) = True Then
				' The tax number is part of the comparison, so a change to it alone starts a new
				' version. Inputs are padded and cut to the field widths, and an argument of
				' Nothing throws.
				bAnhaengen = (Me.FeldName <> strName.PadRight(Me.FeldName.Length).Substring(0, Me.FeldName.Length)) OrElse
							 (Me.FeldStrasse <> strStrasse.PadRight(Me.FeldStrasse.Length).Substring(0, Me.FeldStrasse.Length)) OrElse
							 (Me.FeldPLZ <> strPLZ.PadRight(Me.FeldPLZ.Length).Substring(0, Me.FeldPLZ.Length)) OrElse
							 (Me.FeldOrt <> strOrt.PadRight(Me.FeldOrt.Length).Substring(0, Me.FeldOrt.Length)) OrElse
							 (Me.FeldLand <> strLand.PadRight(Me.FeldLand.Length).Substring(0, Me.FeldLand.Length)) OrElse
							 (Me.FeldSteuernummer <> strSteuernummer.PadRight(Me.FeldSteuernummer.Length).Substring(0, Me.FeldSteuernummer.Length)) OrElse
							 (Me.FeldUstID <> strUStID.PadRight(Me.FeldUstID.Length).Substring(0, Me.FeldUstID.Length))
			Else
				' No earlier version exists for this company, so the first one is written.
				bAnhaengen = True
			End If

			If bAnhaengen = True Then
				' The setters below fill the appended record and must follow this call.
				Me.AppendBlank(True)
				Me.FeldZNrAbInt = iZNr
				' The date is written only when the table has the optional date column.
				If Me.GibtEsFeldZNrAbDatumISO = True Then Me.FeldZNrAbDatumISO = Date.Now.ToString("yyyyMMdd")
				Me.FeldFirmaNr = strFirmaNr
				Me.FeldName = strName
				Me.FeldStrasse = strStrasse
				Me.FeldPLZ = strPLZ
				Me.FeldOrt = strOrt
				Me.FeldLand = strLand
				Me.FeldSteuernummer = strSteuernummer
				Me.FeldUstID = strUStID
			End If

		End Sub


		''' <summary>
		''' Z_NR_AB -> Satz wird angelegt/gueltig ab Z-Abschlussnummer X
		''' Kardinalitaet: N
		''' Besonderheit: 
		''' Format: Zn - fortlaufende positive Ganzzahl
		''' </summary>
		Private ReadOnly Property FeldZNrAb() As String
			Get
				Return GetStringFeld(db, "Z_NR_AB")
			End Get
		End Property

		''' <summary>
		''' Z_NR_AB -> Satz wird angelegt/gueltig ab Z-Abschlussnummer X
		''' Kardinalitaet: N
		''' Besonderheit: 
		''' Format: Zn - fortlaufende positive Ganzzahl
		''' </summary>
		Public Property FeldZNrAbInt() As Integer
			Get
				Return globale_Funktionen.HISValInt(GetStringFeld(db, "Z_NR_AB"))
			End Get
			Set(ByVal value As Integer)
				Call holeFormatString_Z_NR_AB()
				SetStringFeld(db, "Z_NR_AB", String.Format(m_strFormatString_Z_NR_AB, value))
			End Set
		End Property

		''' <summary>
		''' ZNR_DATUM(Z_NR_DATUM) -> Satz gueltig ab Datum beim Z_NR_AB -> (System: nicht schreibend)
		''' Kardinalitaet: N
		''' Besonderheit: 
		''' Notiz: 
		''' Format: YYYYMMDD
		''' </summary>
		Public ReadOnly Property GibtEsFeldZNrAbDatumISO() As Boolean
			Get
				Return GibtEsFeld("Z_NR_DATUM")
			End Get
		End Property

		''' <summary>
		''' ZNR_DATUM(Z_NR_DATUM) -> Satz gueltig ab Datum beim Z_NR_AB -> (System: nicht schreibend)
		''' Kardinalitaet: N
		''' Besonderheit: 
		''' Notiz: 
		''' Format: YYYYMMDD
		''' </summary>
		Public Property FeldZNrAbDatumISO() As String
			Get
				If Me.GibtEsFeldZNrAbDatumISO = False Then Return ""
				Return GetStringFeld(db, "Z_NR_DATUM")
			End Get
			Set(ByVal value As String)
				If Me.GibtEsFeldZNrAbDatumISO = False Then Exit Property
				SetStringFeld(db, "Z_NR_DATUM", value)
			End Set
		End Property

		''' <summary>
		''' AI_FIRMA -> Firmen-Nr.
		''' Kardinalitaet: 1
		''' Besonderheit: 
		''' Notiz: 
		''' Format: String 10
		''' </summary>
		Public Property FeldFirmaNr() As String
			Get
				Return GetStringFeld(db, "AI_FIRMA")
			End Get
			Set(ByVal value As String)
				SetStringFeld(db, "AI_FIRMA", value)
			End Set
		End Property

		''' <summary>
		''' NAME -> Firmastammdaten-Name
		''' Kardinalitaet: 1
		''' Besonderheit: 
		''' Notiz:
		''' Format: String 50
		''' </summary>
		Public Property FeldName() As String
			Get
				Return GetStringFeld(db, "NAME")
			End Get
			Set(ByVal value As String)
				SetStringFeld(db, "NAME", value)
			End Set
		End Property

		''' <summary>
		''' STRASSE -> Firmastammdaten-Strasse
		''' Kardinalitaet: 1
		''' Besonderheit: 
		''' Notiz:
		''' Format: String 50
		''' </summary>
		Public Property FeldStrasse() As String
			Get
				Return GetStringFeld(db, "STRASSE")
			End Get
			Set(ByVal value As String)
				SetStringFeld(db, "STRASSE", value)
			End Set
		End Property

		''' <summary>
		''' PLZ -> Firmastammdaten-Postleitzahl
		''' Kardinalitaet: 1
		''' Besonderheit: 
		''' Notiz:
		''' Format: String 10
		''' </summary>
		Public Property FeldPLZ() As String
			Get
				Return GetStringFeld(db, "PLZ")
			End Get
			Set(ByVal value As String)
				SetStringFeld(db, "PLZ", value)
			End Set
		End Property

		''' <summary>
		''' ORT -> Firmastammdaten-Ort
		''' Kardinalitaet: 1
		''' Besonderheit: 
		''' Notiz:
		''' Format: String 50
		''' </summary>
		Public Property FeldOrt() As String
			Get
				Return GetStringFeld(db, "ORT")
			End Get
			Set(ByVal value As String)
				SetStringFeld(db, "ORT", value)
			End Set
		End Property

		''' <summary>
		''' LAND -> Firmastammdaten-Land
		''' Kardinalitaet: 1
		''' Besonderheit: 
		''' Notiz:
		''' Format: String 50
		''' </summary>
		Public Property FeldLand() As String
			Get
				Return GetStringFeld(db, "LAND")
			End Get
			Set(ByVal value As String)
				SetStringFeld(db, "LAND", value)
			End Set
		End Property

		''' <summary>
		''' STNR -> Firmastammdaten-Steuernummer
		''' Kardinalitaet: 1
		''' Besonderheit: 
		''' Notiz:
		''' Format: String 50
		''' </summary>
		Public Property FeldSteuernummer() As String
			Get
				Return GetStringFeld(db, "STNR")
			End Get
			Set(ByVal value As String)
				SetStringFeld(db, "STNR", value)
			End Set
		End Property

		''' <summary>
		''' USTID -> Firmastammdaten-UstId
		''' Kardinalitaet: 1
		''' Besonderheit: 
		''' Notiz:
		''' Format: String 50
		''' </summary>
		Public Property FeldUstID() As String
			Get
				Return GetStringFeld(db, "USTID")
			End Get
			Set(ByVal value As String)
				SetStringFeld(db, "USTID", value)
			End Set
		End Property

	End Class


	''' <summary>
	''' Klasse zum Schreiben und Lesen von Informationen ueber Historie.
	'''    INI:      CHISPD.DSHKAXXX
	'''    ABL:      \DATA\DSHKAXXX.DBT
	'''    XSLX-Ref: DSHKAXXX.xlsm
	''' </summary>
	Public Class CHISDSFinVK_Historie_KassenXXX
		Inherits CHISDatenbank

		''' <summary>
		''' History of till hardware and software details, keyed by till number plus the starting
		''' closing number. It follows the same rules as the branch history.
		''' </summary>
		Private Shared m_strFormatString_Z_NR_AB As String = ""
		Private Shared m_iLaenge_AI_KASSE As Integer = 0

		Private Sub New()
			cDatenbankName = "DSHKAXXX"
			cIndexName(0) = "DSHKAXXX"
			cIndexAusdruck(0) = "AI_KASSE+Z_NR_AB"
		End Sub


		Private Sub holeLaengeFelder4Index()
			holeFormatString_Z_NR_AB()
			' This is shared across instances, so all till tables are expected to have the same
			' AI_KASSE width.
			If m_iLaenge_AI_KASSE = 0 Then m_iLaenge_AI_KASSE = Me.FeldKasseNr.Length
		End Sub

		Private Sub holeFormatString_Z_NR_AB()
			If m_strFormatString_Z_NR_AB = String.Empty Then m_strFormatString_Z_NR_AB = "{0:D0" & Me.FeldZNrAb.Length & "}"
		End Sub

		Public Sub New(strKasse As String)
			Me.New()
			Me.cDatenbankName = Me.cDatenbankName.Replace("XXX", strKasse)
			For intIndex As Integer = 0 To Me.cIndexName.Length - 1
				If Me.cIndexName(intIndex) <> String.Empty Then
					Me.cIndexName(intIndex) = Me.cIndexName(intIndex).Replace("XXX", strKasse)
				End If
			Next intIndex
		End Sub


		Public Function SucheHistorieKasse(ByVal iZNr As Integer,
										   ByVal strKasseNr As String) As Boolean
			Dim iSuche As Integer
			Dim strZNrAb As String

			Call holeLaengeFelder4Index()

			strZNrAb = String.Format(m_strFormatString_Z_NR_AB, iZNr)
			iSuche = Me.SucheRC(strKasseNr.PadRight(m_iLaenge_AI_KASSE) & strZNrAb)

			Select Case iSuche
				Case 0
					Return True
				Case 2, 3
					' The previous record may belong to another till, so the trimmed till number
					' must match.
					If Me.Skip(-1) = 0 AndAlso
					   Me.FeldKasseNr.TrimEnd = strKasseNr Then
						' Zero padding on both sides makes this text comparison numeric.
						Return (Me.FeldZNrAb <= strZNrAb)
					End If
			End Select
			Return False
		End Function


		Public Sub CheckAppendKasse(ByVal iZNr As Integer,
									ByVal strKasseNr As String,
									ByVal strBrand As String,
									ByVal strModell As String,
									ByVal strSerienNr As String,
									ByVal strSWBrand As String,
									ByVal strSWVersion As String,
									ByVal strBasisWaehrung As String)
			Dim bAnhaengen As Boolean = False

			If Me.SucheHistorieKasse(iZNr, strKasseNr) = True Then
				' A change in any single detail, such as the software version, starts a new
				' version from this closing number. Inputs are padded and cut to the field widths
				' first.
				bAnhaengen = (Me.FeldBrand <> strBrand.PadRight(Me.FeldBrand.Length).Substring(0, Me.FeldBrand.Length)) OrElse
							 (Me.FeldModell <> strModell.PadRight(Me.FeldModell.Length).Substring(0, Me.FeldModell.Length)) OrElse
							 (Me.FeldSerienNr <> strSerienNr.PadRight(Me.FeldSerienNr.Length).Substring(0, Me.FeldSerienNr.Length)) OrElse
							 (Me.FeldSWBrand <> strSWBrand.PadRight(Me.FeldSWBrand.Length).Substring(0, Me.FeldSWBrand.Length)) OrElse
							 (Me.FeldSWVersion <> strSWVersion.PadRight(Me.FeldSWVersion.Length).Substring(0, Me.FeldSWVersion.Length)) OrElse
							 (Me.FeldBasisWaehrung <> strBasisWaehrung.PadRight(Me.FeldBasisWaehrung.Length).Substring(0, Me.FeldBasisWaehrung.Length))
			Else
				' No earlier version exists for this till, so the first one is written.
				bAnhaengen = True
			End If

			If bAnhaengen = True Then
				Me.AppendBlank(True)
				Me.FeldZNrAbInt = iZNr
				' The date is written only when the table has the optional date column.
				If Me.GibtEsFeldZNrAbDatumISO = True Then Me.FeldZNrAbDatumISO = Date.Now.ToString("yyyyMMdd")
				Me.FeldKasseNr = strKasseNr
				Me.FeldBrand = strBrand
				Me.FeldModell = strModell
				Me.FeldSerienNr = strSerienNr
				Me.FeldSWBrand = strSWBrand
				Me.FeldSWVersion = strSWVersion
				Me.FeldBasisWaehrung = strBasisWaehrung
			End If

		End Sub


		''' <summary>
		''' Z_NR_AB -> Satz wird angelegt/gueltig ab Z-Abschlussnummer X
		''' Kardinalitaet: N
		''' Besonderheit: 
		''' Format: Zn - fortlaufende positive Ganzzahl
		''' </summary>
		Private ReadOnly Property FeldZNrAb() As String
			Get
				Return GetStringFeld(db, "Z_NR_AB")
			End Get
		End Property

		''' <summary>
		''' Z_NR_AB -> Satz wird angelegt/gueltig ab Z-Abschlussnummer X
		''' Kardinalitaet: N
		''' Besonderheit: 
		''' Format: Zn - fortlaufende positive Ganzzahl
		''' </summary>
		Public Property FeldZNrAbInt() As Integer
			Get
				Return globale_Funktionen.HISValInt(GetStringFeld(db, "Z_NR_AB"))
			End Get
			Set(ByVal value As Integer)
				Call holeFormatString_Z_NR_AB()
				SetStringFeld(db, "Z_NR_AB", String.Format(m_strFormatString_Z_NR_AB, value))
			End Set
		End Property

		''' <summary>
		''' ZNR_DATUM(Z_NR_DATUM) -> Satz gueltig ab Datum beim Z_NR_AB -> (System: nicht schreibend)
		''' Kardinalitaet: N
		''' Besonderheit: 
		''' Notiz: 
		''' Format: YYYYMMDD
		''' </summary>
		Public ReadOnly Property GibtEsFeldZNrAbDatumISO() As Boolean
			Get
				Return GibtEsFeld("Z_NR_DATUM")
			End Get
		End Property

		''' <summary>
		''' ZNR_DATUM(Z_NR_DATUM) -> Satz gueltig ab Datum beim Z_NR_AB -> (System: nicht schreibend)
		''' Kardinalitaet: N
		''' Besonderheit: 
		''' Notiz: 
		''' Format: YYYYMMDD
		''' </summary>
		Public Property FeldZNrAbDatumISO() As String
			Get
				If Me.GibtEsFeldZNrAbDatumISO = False Then Return ""
				Return GetStringFeld(db, "Z_NR_DATUM")
			End Get
			Set(ByVal value As String)
				If Me.GibtEsFeldZNrAbDatumISO = False Then Exit Property
				SetStringFeld(db, "Z_NR_DATUM", value)
			End Set
		End Property

		''' <summary>
		''' AI_KASSE -> Kassen-Nr.
		''' Kardinalitaet: 1
		''' Besonderheit: 
		''' Notiz: 
		''' Format: String 10
		''' </summary>
		Public Property FeldKasseNr() As String
			Get
				Return GetStringFeld(db, "AI_KASSE")
			End Get
			Set(ByVal value As String)
				SetStringFeld(db, "AI_KASSE", value)
			End Set
		End Property

		''' <summary>
		''' BRAND -> Kassenstammdaten-Brand
		''' Kardinalitaet: 1
		''' Besonderheit: 
		''' Notiz:
		''' Format: String 50
		''' </summary>
		Public Property FeldBrand() As String
			Get
				Return GetStringFeld(db, "BRAND")
			End Get
			Set(ByVal value As String)
				SetStringFeld(db, "BRAND", value)
			End Set
		End Property

		''' <summary>
		''' MODELL -> Kassenstammdaten-Modell
		''' Kardinalitaet: 1
		''' Besonderheit: 
		''' Notiz:
		''' Format: String 50
		''' </summary>
		Public Property FeldModell() As String
			Get
				Return GetStringFeld(db, "MODELL")
			End Get
			Set(ByVal value As String)
				SetStringFeld(db, "MODELL", value)
			End Set
		End Property

		''' <summary>
		''' SERIENNR -> Kassenstammdaten-Seriennummer
		''' Kardinalitaet: 1
		''' Besonderheit: 
		''' Notiz:
		''' Format: String 50
		''' </summary>
		Public Property FeldSerienNr() As String
			Get
				Return GetStringFeld(db, "SERIENNR")
			End Get
			Set(ByVal value As String)
				SetStringFeld(db, "SERIENNR", value)
			End Set
		End Property

		''' <summary>
		''' SW_BRAND -> Kassenstammdaten-Softwarebrand
		''' Kardinalitaet: 1
		''' Besonderheit: 
		''' Notiz:
		''' Format: String 50
		''' </summary>
		Public Property FeldSWBrand() As String
			Get
				Return GetStringFeld(db, "SW_BRAND")
			End Get
			Set(ByVal value As String)
				SetStringFeld(db, "SW_BRAND", value)
			End Set
		End Property

		''' <summary>
		''' SW_VERSION -> Kassenstammdaten-Softwareversion
		''' Kardinalitaet: 1
		''' Besonderheit: 
		''' Notiz:
		''' Format: String 50
		''' </summary>
		Public Property FeldSWVersion() As String
			Get
				Return GetStringFeld(db, "SW_VERSION")
			End Get
			Set(ByVal value As String)
				SetStringFeld(db, "SW_VERSION", value)
			End Set
		End Property

		''' <summary>
		''' BASISWAEH -> Kassenstammdaten-Basiswaehrung
		''' Kardinalitaet: 1
		''' Besonderheit: 
		''' Notiz:
		''' Format: String 50
		''' </summary>
		Public Property FeldBasisWaehrung() As String
			Get
				Return GetStringFeld(db, "BASISWAEH")
			End Get
			Set(ByVal value As String)
				SetStringFeld(db, "BASISWAEH", value)
			End Set
		End Property

	End Class


	''' <summary>
	''' Klasse zum Schreiben und Lesen von Informationen ueber Historie.
	'''    INI:      CHISPD.DSHKUXXX
	'''    ABL:      \DATA\DSHKUXXX.DBT
	'''    XSLX-Ref: DSHKUXXX.xlsm
	''' </summary>
	Public Class CHISDSFinVK_Historie_KundenXXX
		Inherits CHISDatenbank

		''' <summary>
		''' History of customer details, keyed by customer number plus the receipt ID from which
		''' each version applies. Unlike the other tables, it has no closing number or date.
		''' </summary>
		Private Shared m_iLaenge_BON_ID_AB As Integer = 0
		Private Shared m_iLaenge_KUNDNR As Integer = 0

		Private Sub New()
			cDatenbankName = "DSHKUXXX"
			cIndexName(0) = "DSHKUXXX"
			cIndexAusdruck(0) = "KUNDNR+BON_ID_AB"
		End Sub


		Private Sub holeLaengeFelder4Index()
			' Both widths are read once and shared by all instances and tills.
			If m_iLaenge_BON_ID_AB = 0 Then m_iLaenge_BON_ID_AB = Me.FeldBonIDAb.Length
			Call holeLaengeFeld_KUNDNR()
		End Sub

		Private Sub holeLaengeFeld_KUNDNR()
			If m_iLaenge_KUNDNR = 0 Then m_iLaenge_KUNDNR = Me.FeldKundeNr.Length
		End Sub

		Public Sub New(strKasse As String)
			Me.New()
			Me.cDatenbankName = Me.cDatenbankName.Replace("XXX", strKasse)
			For intIndex As Integer = 0 To Me.cIndexName.Length - 1
				If Me.cIndexName(intIndex) <> String.Empty Then
					Me.cIndexName(intIndex) = Me.cIndexName(intIndex).Replace("XXX", strKasse)
				End If
			Next intIndex
		End Sub


		Public Function SucheHistorieKunde(ByVal strBonID As String,
										   ByVal strKundNr As String) As Boolean
			Dim iSuche As Integer

			Call holeLaengeFelder4Index()

			' Both key parts are padded with blanks, not zeros, to their field widths, following
			' the index expression KUNDNR+BON_ID_AB.
			iSuche = Me.SucheRC(strKundNr.PadRight(m_iLaenge_KUNDNR) & strBonID.PadRight(m_iLaenge_BON_ID_AB))

			Select Case iSuche
				Case 0
					Return True
				Case 2, 3
					' The previous record may belong to another customer, so the trimmed customer
					' number must match.
					If Me.Skip(-1) = 0 AndAlso
					   Me.FeldKundeNr.TrimEnd = strKundNr Then
						' Receipt IDs are compared as plain text after trimming, so they order
						' only by their characters: "10" sorts before "9". Callers must supply IDs
						' whose text order follows their issue order.
						Return (Me.FeldBonIDAb.TrimEnd <= strBonID)
					End If
			End Select
			Return False
		End Function


		Public Sub CheckAppendKunde(ByVal strBonID As String,
									ByVal strKundNr As String,
									ByVal strName As String,
									ByVal strTyp As String,
									ByVal strStrasse As String,
									ByVal strPLZ As String,
									ByVal strOrt As String,
									ByVal strLand As String,
									ByVal strUstId As String)
			Dim bAnhaengen As Boolean = False

			If Me.SucheHistorieKunde(strBonID, strKundNr) = True Then
				' The customer type is part of the comparison. Inputs are padded and cut to the
				' field widths, and an argument of Nothing throws once a version is found.
				bAnhaengen = (Me.FeldName <> strName.PadRight(Me.FeldName.Length).Substring(0, Me.FeldName.Length)) OrElse
							 (Me.FeldTyp <> strTyp.PadRight(Me.FeldTyp.Length).Substring(0, Me.FeldTyp.Length)) OrElse
							 (Me.FeldStrasse <> strStrasse.PadRight(Me.FeldStrasse.Length).Substring(0, Me.FeldStrasse.Length)) OrElse
							 (Me.FeldPLZ <> strPLZ.PadRight(Me.FeldPLZ.Length).Substring(0, Me.FeldPLZ.Length)) OrElse
							 (Me.FeldOrt <> strOrt.PadRight(Me.FeldOrt.Length).Substring(0, Me.FeldOrt.Length)) OrElse
							 (Me.FeldLand <> strLand.PadRight(Me.FeldLand.Length).Substring(0, Me.FeldLand.Length)) OrElse
							 (Me.FeldUstId <> strUstId.PadRight(Me.FeldUstId.Length).Substring(0, Me.FeldUstId.Length))
			Else
				' No earlier version exists for this customer, so the first one is written.
				bAnhaengen = True
			End If

			If bAnhaengen = True Then
				Me.AppendBlank(True)
				' The receipt ID is stored as given, without padding. The search pads only its own
				' key to the field width.
				Me.FeldBonIDAb = strBonID
				Me.FeldKundeNr = strKundNr
				Me.FeldName = strName
				Me.FeldTyp = strTyp
				Me.FeldStrasse = strStrasse
				Me.FeldPLZ = strPLZ
				Me.FeldOrt = strOrt
				Me.FeldLand = strLand
				Me.FeldUstId = strUstId
			End If

		End Sub


		''' <summary>
		''' BON_ID_AB -> IDString lt. DSFinV 2.1
		''' Kardinalitaet: 1
		''' Besonderheit: 
		''' Notiz:
		''' Format: String 36
		''' </summary>
		Public Property FeldBonIDAb() As String
			Get
				Return GetStringFeld(db, "BON_ID_AB")
			End Get
			Set(ByVal value As String)
				SetStringFeld(db, "BON_ID_AB", value)
			End Set
		End Property

		''' <summary>
		''' KUNDNR -> Kunden-Nr.
		''' Kardinalitaet: 1
		''' Besonderheit: 
		''' Notiz: 
		''' Format: String 10
		''' </summary>
		Public Property FeldKundeNr() As String
			Get
				Return GetStringFeld(db, "KUNDNR")
			End Get
			Set(ByVal value As String)
				SetStringFeld(db, "KUNDNR", value)
			End Set
		End Property

		''' <summary>
		''' NAME -> Kunden-Name
		''' Kardinalitaet: 1
		''' Besonderheit: 
		''' Notiz:
		''' Format: String 50
		''' </summary>
		Public Property FeldName() As String
			Get
				Return GetStringFeld(db, "NAME")
			End Get
			Set(ByVal value As String)
				SetStringFeld(db, "NAME", value)
			End Set
		End Property

		''' <summary>
		''' KUNDE_TYP -> Kunden-Typ lt. DSFinV 2.1
		''' Kardinalitaet: 1
		''' Besonderheit: 
		''' Notiz:
		''' Format: String 50
		''' </summary>
		Public Property FeldTyp() As String
			Get
				Return GetStringFeld(db, "KUNDE_TYP")
			End Get
			Set(ByVal value As String)
				SetStringFeld(db, "KUNDE_TYP", value)
			End Set
		End Property

		''' <summary>
		''' STRASSE -> Kunden-Strasse
		''' Kardinalitaet: 1
		''' Besonderheit: 
		''' Notiz:
		''' Format: String 50
		''' </summary>
		Public Property FeldStrasse() As String
			Get
				Return GetStringFeld(db, "STRASSE")
			End Get
			Set(ByVal value As String)
				SetStringFeld(db, "STRASSE", value)
			End Set
		End Property

		''' <summary>
		''' PLZ -> Kunden-PLZ (Postleitzahl)
		''' Kardinalitaet: 1
		''' Besonderheit: 
		''' Notiz:
		''' Format: String 10
		''' </summary>
		Public Property FeldPLZ() As String
			Get
				Return GetStringFeld(db, "PLZ")
			End Get
			Set(ByVal value As String)
				SetStringFeld(db, "PLZ", value)
			End Set
		End Property

		''' <summary>
		''' ORT -> Kunden-Ort
		''' Kardinalitaet: 1
		''' Besonderheit: 
		''' Notiz:
		''' Format: String 50
		''' </summary>
		Public Property FeldOrt() As String
			Get
				Return GetStringFeld(db, "ORT")
			End Get
			Set(ByVal value As String)
				SetStringFeld(db, "ORT", value)
			End Set
		End Property

		''' <summary>
		''' LAND -> Kunden-Land
		''' Kardinalitaet: 1
		''' Besonderheit: 
		''' Notiz:
		''' Format: String 50
		''' </summary>
		Public Property FeldLand() As String
			Get
				Return GetStringFeld(db, "LAND")
			End Get
			Set(ByVal value As String)
				SetStringFeld(db, "LAND", value)
			End Set
		End Property

		''' <summary>
		''' USTID -> Kunden-UStId
		''' Kardinalitaet: 1
		''' Besonderheit: 
		''' Notiz:
		''' Format: String 50
		''' </summary>
		Public Property FeldUstId() As String
			Get
				Return GetStringFeld(db, "USTID")
			End Get
			Set(ByVal value As String)
				SetStringFeld(db, "USTID", value)
			End Set
		End Property

	End Class


#End Region


End Namespace
