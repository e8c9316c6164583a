' Binds a per-register table, with its name and single index built from the register passed to the
' public constructor, and exposes its "nummer" column as an Integer through the shared db handle.
Imports PrineRen.globale_HIS_Funktionen


Namespace Kasse

Public Class CHISEntnahmeXXX
	Inherits CHISDatenbank


#Region "class-globals"


#End Region


#Region "constructors, initializations, destructors"

	Private Sub New()
		cDatenbankName = "ENT_XXX"
		cIndexName(0) = "ENT_XXX"
		cIndexAusdruck(0) = "NUMMER"
	End Sub


	Public Sub New(ByVal strKasse As String)
		Me.New()
		' For register "07" the template "ENT_XXX" becomes "ENT_07"; the index expression "NUMMER"
		' has no placeholder and is left as it is.
		cDatenbankName = cDatenbankName.Replace("XXX", strKasse)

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

#End Region


#Region "methods"


#End Region


End Class

End Namespace
