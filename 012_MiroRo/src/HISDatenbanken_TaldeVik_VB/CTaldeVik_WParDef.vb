
' Reads parameter values from wpardef by list, user and parameter number.
Namespace HISDatenbanken_TaldeVik_VB
    Public Class CTaldeVik_WParDef
        Inherits CTaldeVik_Datenbank

        Public Sub New()
            MyBase.New("wpardef", "wpardef")
        End Sub

        ' Datenbank muss bereits offen sein !
        Public Function HoleParameter(ByVal strListenNr As String, ByVal strBenutzerNr As String, ByVal strParameterNr As String) As String
            ' The three parts are joined as given, without padding, so each must already have its
            ' stored width. On a miss a message box blocks until dismissed and "" is returned, the
            ' same result as a found empty value.
            Dim strResult As String = ""

            If (HISSeek(strListenNr & strBenutzerNr & strParameterNr) = DBCode.__r4success) Then
                strResult = FeldParWert
            Else
                MsgBox("Parameter " & strParameterNr & " wurde für Liste " & strListenNr & " nicht gefunden !")
            End If

            Return strResult
        End Function

        Public ReadOnly Property FeldParWert() As String
            Get
                Return GetStringFeld("par_wert")
            End Get
        End Property

    End Class
End Namespace
