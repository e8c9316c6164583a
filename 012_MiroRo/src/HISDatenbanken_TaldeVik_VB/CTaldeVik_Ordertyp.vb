Imports TaldeVik
Namespace HISDatenbanken_TaldeVik_VB
    Public Class CTaldeVik_Ordertyp
        Inherits CTaldeVik_Datenbank

        Public Sub New()
            ' No index name is passed to the base class, unlike the other tables here.
            MyBase.New("ordertyp", "")
            ' Initialisierung der Struktur
        End Sub

#Region "Importfeldeigenschaften"

        ''' <summary>Text des Ordertyps interpretiert als Symbolischer Name der Resources</summary>
        ''' <returns>Text in Resource</returns>
        ''' <remarks></remarks>
        Public Property FeldText() As String
            Get
                Return GetStringFeld("text")
            End Get
            Set(value As String)
                SetStringFeld("text", value)
            End Set
        End Property

#End Region

    End Class
End Namespace
