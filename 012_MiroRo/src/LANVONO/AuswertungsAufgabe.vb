Namespace LANVONO

''' <summary>
''' One scheduled run of a report appointment (TerminID), with its status, worker and start and end
''' times.
''' </summary>
<CLSCompliant(False)>
Public Class AuswertungsAufgabe

#Region "Member"

    ''' <summary>
    ''' Key of the task; the shared functions below take this ID or a TerminID as a plain argument
    ''' and never read an instance's fields.
    ''' </summary>
    Private _AufgabeID As Long
    ''' <summary>
    ''' Links the task to its appointment; BeendeAufgabe reads this value back from the database to
    ''' update that appointment's last execution.
    ''' </summary>
    Private _TerminID As Long
    ''' <summary>
    ''' Date and DateTime are the same type in VB, so field and property match. Unset dates hold
    ''' Date.MinValue, 1/1/0001 00:00.
    ''' </summary>
    Private _NaechsterTermin As Date
    Private _Prioritaet As Integer
    ''' <summary>
    ''' Uses the same enum type that AufgabenFreigeben takes, so tasks can be released by their
    ''' start type.
    ''' </summary>
    Private _StartzeitpunktTyp As AuswertungsTermin.TerminStartzeitpunkt
    ''' <summary>
    ''' This in-memory value is separate from the stored status: Setze_Status and BeendeAufgabe
    ''' change the database row by ID and do not touch this field.
    ''' </summary>
    Private _Status As AufgabenStatus
    ''' <summary>
    ''' WartendeAufgabeHolen takes a worker ID as its argument, and this field holds such an ID for
    ''' the task.
    ''' </summary>
    Private _WorkerID As Long
    Private _FehlerCode As Integer
    ''' <summary>
    ''' Setze_GestartetUm receives no time value, so the start time stored for a task is chosen by
    ''' the data layer, not by the caller.
    ''' </summary>
    Private _GestartetUm As Date
    Private _BeendetUm As Date
#End Region

#Region "Properties"

    Public Property AufgabeID As Long
        Get
            Return _AufgabeID
        End Get
        Set(value As Long)
            _AufgabeID = value
        End Set
    End Property

    Public Property TerminID As Long
        Get
            Return _TerminID
        End Get
        Set(value As Long)
            _TerminID = value
        End Set
    End Property

    Public Property NaechsterTermin As DateTime
        Get
            Return _NaechsterTermin
        End Get
        Set(value As DateTime)
            _NaechsterTermin = value
        End Set
    End Property

    Public Property Prioritaet As Integer
        Get
            Return _Prioritaet
        End Get
        Set(value As Integer)
            _Prioritaet = value
        End Set
    End Property

    Public Property StartzeitpunktTyp As AuswertungsTermin.TerminStartzeitpunkt
        Get
            Return _StartzeitpunktTyp
        End Get
        Set(value As AuswertungsTermin.TerminStartzeitpunkt)
            _StartzeitpunktTyp = value
        End Set
    End Property

    Public Property Status As AufgabenStatus
        Get
            Return _Status
        End Get
        Set(value As AufgabenStatus)
            _Status = value
        End Set
    End Property

    Public Property WorkerID As Long
        Get
            Return _WorkerID
        End Get
        Set(value As Long)
            _WorkerID = value
        End Set
    End Property

    Public Property FehlerCode As Integer
        Get
            Return _FehlerCode
        End Get
        Set(value As Integer)
            _FehlerCode = value
        End Set
    End Property

    Public Property GestartetUm As DateTime
        Get
            Return _GestartetUm
        End Get
        Set(value As DateTime)
            _GestartetUm = value
        End Set
    End Property

    Public Property BeendetUm As DateTime
        Get
            Return _BeendetUm
        End Get
        Set(value As DateTime)
            _BeendetUm = value
        End Set
    End Property

#End Region

#Region "Enumerationen"

    ''' <summary>
    ''' Explicit values from 0 to 5 in the order of a run, from waiting to finished; keep them
    ''' fixed.
    ''' </summary>
    Public Enum AufgabenStatus
        ''' <summary>
        ''' Zero is the enum default, so a newly constructed AuswertungsAufgabe has this status
        ''' until one is assigned.
        ''' </summary>
        Undefiniert = 0
        WartetAufStartzeitpunkt = 1
        WartetAufWorker = 2
        Laeuft = 3
        ErfolgreichBeendet = 4
        MitFehlerBeendet = 5
    End Enum

#End Region

#Region "Functions"

    ''' <summary>
    ''' Each shared method builds a fresh SQL_AuswertungsAufgaben over HIS_SQL and forwards its
    ''' arguments, so no connection object or state is kept between calls; the returned Long comes
    ''' straight from the data layer.
    ''' </summary>
    Public Shared Function ErzeugeAktuelleAufgabe(Aufgabe As AuswertungsAufgabe) As Long
        Dim sql As SQL_AuswertungsAufgaben
        sql = New SQL_AuswertungsAufgaben(HIS_SQL)
        Return sql.ErzeugeAktuelleAufgabe(Aufgabe)
    End Function

    ''' <summary>
    ''' Takes a start type rather than a task ID, so the data layer picks the tasks to release by
    ''' that type.
    ''' </summary>
    Public Shared Sub AufgabenFreigeben(AufgabenArt As AuswertungsTermin.TerminStartzeitpunkt)
        Dim sql As SQL_AuswertungsAufgaben
        sql = New SQL_AuswertungsAufgaben(HIS_SQL)
        sql.AufgabenFreigeben(AufgabenArt)
    End Sub

    ''' <summary>
    ''' The worker's ID is the only input; which waiting task is chosen, and what comes back when
    ''' none waits, is decided by the data layer.
    ''' </summary>
    Public Shared Function WartendeAufgabeHolen(WorkerID As Long) As Long
        Dim sql As SQL_AuswertungsAufgaben
        sql = New SQL_AuswertungsAufgaben(HIS_SQL)
        Return sql.WartendeAufgabeHolen(WorkerID)
    End Function

    Public Shared Function PlanVonAufgabeHolen(AufgabeID As Long) As Long
        Dim sql As SQL_AuswertungsAufgaben
        sql = New SQL_AuswertungsAufgaben(HIS_SQL)
        Return sql.PlanVonAufgabeHolen(AufgabeID)
    End Function

    Public Shared Function ErstesStartDatumVonAufgabeHolen(AufgabeID As Long) As Date
        Dim sql As SQL_AuswertungsAufgaben
        sql = New SQL_AuswertungsAufgaben(HIS_SQL)
        Return sql.ErstesStartDatumVonAufgabeHolen(AufgabeID)
    End Function

    ''' <summary>
    ''' Only the ID is passed, so calling this again simply issues the same update again for that
    ''' task.
    ''' </summary>
    Public Shared Sub Setze_GestartetUm(AufgabeID As Long)
        Dim sql As SQL_AuswertungsAufgaben
        sql = New SQL_AuswertungsAufgaben(HIS_SQL)
        sql.Setze_GestartetUm(AufgabeID)
    End Sub

    ''' <summary>
    ''' The reads, the status change and the appointment update are separate database calls, each on
    ''' its own SQL object, and nothing here groups them; if a later call throws, the earlier ones
    ''' have already run.
    ''' </summary>
    Public Shared Sub BeendeAufgabe(AufgabeID As Long, NeuerStatus As AufgabenStatus)
        Dim sql As SQL_AuswertungsAufgaben
        Dim naechsterTermin As Date
        Dim terminID As Long
        sql = New SQL_AuswertungsAufgaben(HIS_SQL)
        ' Both values are read before the task is ended, so the appointment is updated with what
        ' the task held while it ran. Moving these reads below BeendeAufgabe would read whatever
        ' that call leaves behind.
        naechsterTermin = Hole_NaechsterTermin(AufgabeID)
        terminID = Hole_TerminID(AufgabeID)
        ' Goes through the sql object created above, while the two reads before it each create
        ' their own object.
        sql.BeendeAufgabe(AufgabeID, NeuerStatus)
        ' The last execution is recorded as the planned NaechsterTermin, not the time the task
        ' actually ended.
        AuswertungsTermin.Setze_LetzteAusfuehrung(terminID, naechsterTermin)
    End Sub

    ''' <summary>
    ''' Takes an appointment ID rather than a task ID, so it acts on the tasks tied to that
    ''' appointment.
    ''' </summary>
    Public Shared Sub AufgabeVonTerminDeaktivieren(TerminID As Long)
        Dim sql As SQL_AuswertungsAufgaben
        sql = New SQL_AuswertungsAufgaben(HIS_SQL)
        sql.AufgabeVonTerminDeaktivieren(TerminID)
    End Sub

    ''' <summary>
    ''' Keyed by appointment ID like the deactivate call above; here the tasks are deleted rather
    ''' than deactivated.
    ''' </summary>
    Public Shared Sub AufgabeVonTerminLoeschen(TerminID As Long)
        Dim sql As SQL_AuswertungsAufgaben
        sql = New SQL_AuswertungsAufgaben(HIS_SQL)
        sql.AufgabeVonTerminLoeschen(TerminID)
    End Sub

    ''' <summary>
    ''' The text and the flag are passed through unchanged, and how they are combined with the
    ''' existing notes is decided by the data layer.
    ''' </summary>
    Public Shared Sub Setze_Hinweise(AufgabeID As Long, Hinweistext As String, bAddText As Boolean)
        Dim sql As SQL_AuswertungsAufgaben
        sql = New SQL_AuswertungsAufgaben(HIS_SQL)
        sql.Setze_Hinweise(AufgabeID, Hinweistext, bAddText)
    End Sub

    ''' <summary>
    ''' Changes only the status; unlike BeendeAufgabe, it leaves the appointment's last execution as
    ''' it is.
    ''' </summary>
    Public Shared Sub Setze_Status(AufgabeID As Long, Status As AufgabenStatus)
        Dim sql As SQL_AuswertungsAufgaben
        sql = New SQL_AuswertungsAufgaben(HIS_SQL)
        sql.Setze_Status(AufgabeID, Status)
    End Sub

    ''' <summary>
    ''' BeendeAufgabe calls this before ending the task, so the value it returns is the one stored
    ''' while the task ran.
    ''' </summary>
    Public Shared Function Hole_NaechsterTermin(AufgabeID As Long) As Date
        Dim sql As New SQL_AuswertungsAufgaben(HIS_SQL)
        Return sql.Hole_NaechsterTermin(AufgabeID)
    End Function

    ''' <summary>
    ''' Also read by BeendeAufgabe to find which appointment gets the last execution date.
    ''' </summary>
    Public Shared Function Hole_TerminID(AufgabeID As Long) As Long
        Dim sql As New SQL_AuswertungsAufgaben(HIS_SQL)
        Return sql.Hole_TerminID(AufgabeID)
    End Function

#End Region
End Class
End Namespace
