Imports System
Imports TaldeVik

Namespace HISDatenbanken_TaldeVik_VB

Public Class CTaldeVik_Kreditkarten
    Inherits CTaldeVik_Datenbank
    Public Sub New()
        MyBase.New("kredkart", "")
    End Sub

    Public ReadOnly Property FeldBezeichnung() As String
        Get
            Return GetStringFeld("bezeich")
        End Get
    End Property
End Class
End Namespace
