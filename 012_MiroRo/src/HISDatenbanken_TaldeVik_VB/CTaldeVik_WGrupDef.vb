
' Read-only view of the wgrupdef table, pairing a group number with a list number as strings.
' Positioning is left to the inherited cursor methods.
Namespace HISDatenbanken_TaldeVik_VB
    Public Class CTaldeVik_WGrupDef
        Inherits CTaldeVik_Datenbank
        Public Sub New()
            MyBase.New("wgrupdef", "wgrupdef")
        End Sub
        Public ReadOnly Property FeldGruppNr() As String
            Get
                Return GetStringFeld("gruppnr")
            End Get
        End Property
        Public ReadOnly Property FeldListNr() As String
            Get
                Return GetStringFeld("list_nr")
            End Get
        End Property
    End Class
End Namespace
