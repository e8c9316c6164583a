''' <summary>
''' Blocks the caller for a given number of seconds while the Windows Forms message loop keeps
''' running. A Timers.Timer calls WaitTimer once per second to raise a shared counter, and Warten
''' spins on Application.DoEvents until that counter reaches the target.
''' </summary>
Public Module WarteFunktion
    Private oWaitTimer As Timers.Timer
    Private nWaitGewartetSekunden As Int16
    Private lWaitTimerEnde As Boolean

    Public Sub Warten(ByVal Sekunden As Integer)
        oWaitTimer = New Timers.Timer
        nWaitGewartetSekunden = 0
        AddHandler oWaitTimer.Elapsed, AddressOf WaitTimer
        oWaitTimer.Interval = 1000
        oWaitTimer.Enabled = True
        Do Until nWaitGewartetSekunden >= Sekunden
            Application.DoEvents()
        Loop
        oWaitTimer.Enabled = False
        oWaitTimer.Dispose()

    End Sub

    Public Sub WaitTimer(ByVal source As Object, ByVal e As Timers.ElapsedEventArgs)
        nWaitGewartetSekunden += 1

    End Sub

End Module
