' Represents a registered worker process (machine, user, running number, name, current task and
' heartbeat time) and the shared calls that manage its life cycle. Each call goes through a new
' SQL_AuswertungsWorker on BL_Module.HIS_SQL. A worker entry is created with ErzeugeWorkerEintrag,
' is given tasks with StarteAufgabe and releases them with BeendeAufgabe, and refreshes its time
' with Setze_Heartbeat. WorkerAufraeumen moves workers that the SQL helper finds past a timeout
' into a forced-end status and puts the tasks of busy ones back into the waiting state.
Imports MiroRo.LANVONO

Namespace LANVONO
<CLSCompliant(False)>
Public Class AuswertungsWorker
    Public Property WorkerID As Long
    Public Property AufgabeID As Long
    Public Property MachineName As String
    Public Property UserName As String
    Public Property LfdNr As Integer
    Public Property WorkerName As String
    Public Property Heartbeat As Date

#Region "Methoden"

    Public Enum WorkerStatus
        WarteAufAufgabe = 0 'Default Wert
        BearbeiteAufgabe = 1
        NormalBeendet = 2 'Von WorkerCtrl beendet, wenns letzter Worker ist
        ErzwungenBeendetBeimWarten = 3 'War Hardcrash, wird von WorkerCtrl beim Wartestart aufgeräumt
        ErzwungenBeendetBeimAusfuehren = 4 'Hardcrash, wird von WorkerCtrl beim Wartestart aufgeräumt
    End Enum

    Public Shared Sub StarteAufgabe(ByVal WorkerID As Long, ByVal AufgabeID As Long)
        Dim SQL_AufgabenZuWorkerZuweisen As New SQL_AuswertungsWorker(BL_Module.HIS_SQL)
        SQL_AufgabenZuWorkerZuweisen.StarteAufgabe(WorkerID, AufgabeID)
    End Sub

    Public Shared Sub BeendeAufgabe(ByVal WorkerID As Long)
        Dim SQL_AufgabeBeenden As New SQL_AuswertungsWorker(BL_Module.HIS_SQL)
        SQL_AufgabeBeenden.BeendeAufgabe(WorkerID)
    End Sub

    Public Shared Function ErzeugeWorkerEintrag(ByVal Worker As AuswertungsWorker) As Long
        Dim SQL_WorkerErzeugen As New SQL_AuswertungsWorker(BL_Module.HIS_SQL)
        Return SQL_WorkerErzeugen.ErzeugeWorkerEintrag(Worker)
    End Function

    ''' <summary>
    ''' Both timeouts are raised to a minimum before use: calling with (2, 30) uses 5 for waiting
    ''' workers and 30 for busy workers, in whatever unit the SQL helper applies.
    ''' </summary>
    Public Shared Sub WorkerAufraeumen(Optional ByVal Timeout1 As Integer = 5, Optional ByVal Timeout2 As Integer = 15)

        If Timeout1 < 5 Then Timeout1 = 5 'Für den Ausnahmefall, dass Worker ihn nicht aktualisieren können, da die Datenbank zu langsam ist
        If Timeout2 < 15 Then Timeout2 = 15

        Dim AbgestuerzteWorker As New SQL_AuswertungsWorker(BL_Module.HIS_SQL)
        ' Waiting workers are handled first, with the shorter Timeout1; the list of IDs this call
        ' returns is discarded because they have no task to hand back.
        AbgestuerzteWorker.AbgestuerzteWorkerImWartemodusBeenden(WorkerStatus.WarteAufAufgabe, WorkerStatus.ErzwungenBeendetBeimWarten, Timeout1)
        ' The same helper method is reused for busy workers with Timeout2 and
        ' ErzwungenBeendetBeimAusfuehren, and its result holds the IDs of the workers it ended.
        Dim AbgestuerzteWorkerImAusfuehren As List(Of Long) = AbgestuerzteWorker.AbgestuerzteWorkerImWartemodusBeenden(WorkerStatus.BearbeiteAufgabe, WorkerStatus.ErzwungenBeendetBeimAusfuehren, Timeout2)
        If AbgestuerzteWorkerImAusfuehren.Count > 0 Then
            For Each WorkerID As Long In AbgestuerzteWorkerImAusfuehren
                ' For each of these workers, one more query fetches its task ID, and the task is
                ' set back to WartetAufWorker so that another worker can pick it up. This runs
                ' after the status change, so Hole_AufgabeID has to return the task of a worker
                ' that is already ended.
                AuswertungsAufgabe.Setze_Status(Hole_AufgabeID(WorkerID), AuswertungsAufgabe.AufgabenStatus.WartetAufWorker)
            Next
        End If
    End Sub

    Public Shared Sub BeendeWorker(ByVal WorkerID As Long)
        Dim SQL_WorkerBeenden As New SQL_AuswertungsWorker(BL_Module.HIS_SQL)
        SQL_WorkerBeenden.BeendeWorker(WorkerID)
    End Sub

    Public Shared Function HoleAnzahlWorker() As Integer
        Dim SQL_AnzahlHolen As New SQL_AuswertungsWorker(BL_Module.HIS_SQL)
        Return SQL_AnzahlHolen.HoleAnzahlWorker()
    End Function

    Public Shared Function Hole_LaufendeNummer(ByVal WorkerID As Long) As Integer
        Dim SQL_LaufendeNummerHolen As New SQL_AuswertungsWorker(BL_Module.HIS_SQL)
        Return SQL_LaufendeNummerHolen.Hole_LaufendeNummer(WorkerID)
    End Function

    Public Shared Function Hole_WorkerName(ByVal WorkerID As Long) As String
        Dim SQL_WorkerNameHolen As New SQL_AuswertungsWorker(BL_Module.HIS_SQL)
        Return SQL_WorkerNameHolen.Hole_WorkerName(WorkerID)
    End Function

    Public Shared Function Hole_AufgabeID(ByVal WorkerID As Long) As Long
        Dim SQL_AufgabeID As New SQL_AuswertungsWorker(BL_Module.HIS_SQL)
        Return SQL_AufgabeID.Hole_AufgabeID(WorkerID)
    End Function

    Public Shared Sub Setze_Heartbeat(ByVal WorkerID As Long)
        Dim SQL_HeartbeatSetzen As New SQL_AuswertungsWorker(BL_Module.HIS_SQL)
        SQL_HeartbeatSetzen.Setze_Heartbeat(WorkerID)
    End Sub

#End Region

End Class
End Namespace
