' Gives typed property access to the columns of a per-register table, building the table and index
' name from the register passed to the public constructor, just as the "ENT_XXX" class does. Every
' getter and setter passes the shared db handle and a column name to the field helpers. The
' getters for pos, v_kasse, v_nummer, v_pos and grundtext first ask GibtEsFeld and fall back to 0
' or an empty string, so a table without these columns can still be read. Their setters write
' without that check.
Imports PrineRen.globale_HIS_Funktionen


Namespace Kasse

	Public Class CHISRuecknahmeXXX
		Inherits CHISDatenbank


#Region "class-globals"


#End Region


#Region "constructors, initializations, destructors"

		''' <summary>
		''' This constructor is private, so every instance goes through the public constructor below
		''' and gets its placeholder replaced.
		''' </summary>
		Private Sub New()
			cDatenbankName = "RUECKXXX"
			cIndexName(0) = "RUECKXXX"
			cIndexAusdruck(0) = "NUMMER"
		End Sub


		Public Sub New(ByVal strKasse As String)
			Me.New()
			cDatenbankName = cDatenbankName.Replace("XXX", strKasse)

			' VB treats a Nothing string as equal to String.Empty, so unset index slots are
			' skipped as well as empty ones. For register "02" the index name becomes "RUECK02".
			For i As Integer = 0 To cIndexName.Length - 1
				If cIndexName(i) <> String.Empty Then
					cIndexName(i) = cIndexName(i).Replace("XXX", strKasse)
				End If
			Next i
		End Sub

#End Region


#Region "properties"

		Public Property FeldNummer() As Integer
			Get
				Return GetLongFeld(db, "nummer")
			End Get
			Set(ByVal lngNummer As Integer)
				SetLongFeld(db, "nummer", lngNummer)
			End Set
		End Property


		Public Property FeldDatum() As Date
			Get
				Return GetDateFeld(db, "datum")
			End Get
			Set(ByVal datDatum As Date)
				SetDateFeld(db, "datum", datDatum)
			End Set
		End Property

		Public Property FeldVerkaeufer() As Integer
			Get
				' The column read and written here is spelled "verkaufer", which differs from the
				' property name.
				Return GetIntFeld(db, "verkaufer")
			End Get
			Set(ByVal intVerkaeufer As Integer)
				SetIntFeld(db, "verkaufer", intVerkaeufer)
			End Set
		End Property

		Public Property FeldKasse() As String
			Get
				Return GetStringFeld(db, "kasse")
			End Get
			Set(ByVal strKasse As String)
				SetStringFeld(db, "kasse", strKasse)
			End Set
		End Property

		Public Property FeldFiliale() As String
			Get
				Return GetStringFeld(db, "filiale")
			End Get
			Set(ByVal strFiliale As String)
				SetStringFeld(db, "filiale", strFiliale)
			End Set
		End Property

		Public Property FeldBelegPos() As Integer
			Get
				Dim intPos As Integer

				' On a table with no "pos" column, reading FeldBelegPos yields 0 and GetIntFeld is
				' never called.
				If GibtEsFeld("pos") Then
					intPos = GetIntFeld(db, "pos")
				Else
					intPos = 0
				End If

				Return intPos
			End Get
			Set(ByVal intPos As Integer)
				SetIntFeld(db, "pos", intPos)
			End Set
		End Property

		Public Property FeldVerkaufKasse() As String
			Get
				Dim strV_Kasse As String
				If GibtEsFeld("v_kasse") Then
					strV_Kasse = GetStringFeld(db, "v_kasse")
				Else
					strV_Kasse = ""
				End If
				Return strV_Kasse
			End Get
			Set(ByVal strV_Kasse As String)
				SetStringFeld(db, "v_kasse", strV_Kasse)
			End Set
		End Property

		Public Property FeldVerkaufNummer() As Integer
			Get
				Dim lngNummer As Integer
				If GibtEsFeld("v_nummer") Then
					lngNummer = GetLongFeld(db, "v_nummer")
				Else
					lngNummer = 0
				End If
				Return lngNummer
			End Get
			Set(ByVal lngV_Nummer As Integer)
				SetLongFeld(db, "v_nummer", lngV_Nummer)
			End Set
		End Property

		Public Property FeldVerkaufPos() As Integer
			Get
				Dim intV_Pos As Integer
				If GibtEsFeld("v_pos") Then
					intV_Pos = GetIntFeld(db, "v_pos")
				Else
					intV_Pos = 0
				End If
				Return intV_Pos
			End Get
			Set(ByVal intV_Pos As Integer)
				SetIntFeld(db, "v_pos", intV_Pos)
			End Set
		End Property

		Public Property FeldRueckGrundText() As String
			Get
				Dim strGrundText As String
				If GibtEsFeld("grundtext") Then
					strGrundText = GetStringFeld(db, "grundtext")
				Else
					strGrundText = ""
				End If
				Return strGrundText
			End Get
			Set(ByVal strRueckGrundText As String)
				SetStringFeld(db, "grundtext", strRueckGrundText)
			End Set
		End Property

#End Region


#Region "methods"


#End Region


	End Class

End Namespace
