
' Read-only lookup of group names in wgruppen by group number.
Namespace HISDatenbanken_TaldeVik_VB
    Public Class CTaldeVik_WGruppen
        Inherits CTaldeVik_Datenbank
        Public Sub New()
            MyBase.New("wgruppen", "wgruppen")
        End Sub
        Public Function SucheGruppe(ByVal strGruppenNr As String) As Boolean
            ' The key prefix is X repeated to the length of the current row's BENUTZER value.
            ' Example: with a 4-character value, group "12" seeks "XXXX12".
            Return (HISSeek(New String("X"c, GetStringFeld("BENUTZER").Length) & strGruppenNr) = DBCode.__r4success)
        End Function
        Public ReadOnly Property FeldGruppName() As String
            Get
                Return GetStringFeld("gruppname")
            End Get
        End Property
    End Class
End Namespace
