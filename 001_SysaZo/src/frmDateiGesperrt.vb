''' <summary>
''' Shows a countdown dialog: first activation beeps, resets bAbbruch and starts Timer1, which
''' counts nCountdown down and closes the form at zero; double-clicking LabelDateiname closes it
''' early with bAbbruch True.
''' </summary>
Friend Class frmDateiGesperrt
	Inherits System.Windows.Forms.Form
	
	Dim nCountdown As Short = 10 'sekunden
	Public bAbbruch As Boolean 'false beim aufruf
    Dim lGeladen As Boolean = False
	
    Private Sub frmDateiGesperrt_Activated(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
		
        ' Activated fires on every refocus, and this guard keeps the countdown from restarting.
        If lGeladen = True Then Exit Sub
        lGeladen = True

		Beep()
		bAbbruch = False
		
		'countdown starten
		nCountdown = 10
        Timer1.Enabled = True
    End Sub
	
	Private Sub LabelDateiname_DoubleClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles LabelDateiname.DoubleClick
		bAbbruch = True
		Close()
	End Sub
	
	
	Private Sub Timer1_Tick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
		
		nCountdown = nCountdown - 1
		LabelSekunden.Text = CStr(nCountdown)
        If nCountdown <= 0 Then Close()
	End Sub
	
End Class
