''' <summary>
''' Form whose Activated handler only records its first activation.
''' </summary>
Public Class frmIndexAnzeigen

    Dim lGeladen As Boolean = False


    Private Sub frmIndexAnzeigen_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If lGeladen = True Then Exit Sub
        lGeladen = True
    End Sub
End Class
