Namespace Kasse
''' <summary>
''' The closings (Z reports) of one register, the register's own table beside VERK_, ZAHL_, RUECK
''' and ENT_: "XXX" in the table and index names is the register. Laid out after the central
''' ABSCHLUS (datum yyyyMMdd, zeit hh:mm:ss, znummer); the index DATUM+ZEIT orders the closings by
''' time, as the DSFinV-K export seeks and walks them.
''' </summary>
Public Class CHISAbschlussXXX
	Inherits CHISDatenbank

	Private Sub New()
		cDatenbankName = "ABSCHXXX"
		cIndexName(0) = "ABSCHXXX"
		cIndexAusdruck(0) = "DATUM+ZEIT"
	End Sub

	''' <summary>
	''' For register "001" the table and its index become "ABSCH001".
	''' </summary>
	Public Sub New(ByVal strKasse As String)
		Me.New()
		cDatenbankName = cDatenbankName.Replace("XXX", strKasse)
		For i As Integer = 0 To cIndexName.Length - 1
			If cIndexName(i) <> String.Empty Then
				cIndexName(i) = cIndexName(i).Replace("XXX", strKasse)
			End If
		Next
	End Sub

	''' <summary>Day of the closing as yyyyMMdd.</summary>
	Public Property FeldDatum() As String
		Get
			Return GetStringFeld(db, "datum")
		End Get
		Set(ByVal Value As String)
			SetStringFeld(db, "datum", Value)
		End Set
	End Property

	''' <summary>Time of the closing as hh:mm:ss.</summary>
	Public Property FeldZeit() As String
		Get
			Return GetStringFeld(db, "zeit")
		End Get
		Set(ByVal Value As String)
			SetStringFeld(db, "zeit", Value)
		End Set
	End Property

	Public Property FeldZNr() As Integer
		Get
			Return GetIntFeld(db, "znummer")
		End Get
		Set(ByVal Value As Integer)
			SetIntFeld(db, "znummer", Value)
		End Set
	End Property

End Class
End Namespace
