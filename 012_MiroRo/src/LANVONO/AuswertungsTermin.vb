' Describes one schedule entry of an evaluation plan. It records the weekdays or days of the month
' it applies to and what starts it: manually, at a time of day, or after a transfer or closing
' run. It also holds a first date and time, repeat intervals in days, weeks, months and years, an
' end date, and the last execution. The shared methods each build a new SQL_AuswertungsTermine on
' BL_Module.HIS_SQL and forward to it. Entries are listed and saved per plan ID, and the
' last-execution date can be read or written on its own.
Imports MiroRo.LANVONO

Namespace LANVONO
<CLSCompliant(False)>
Public Class AuswertungsTermin
    Public Property TerminID As Long
    Public Property Prioritaet As Integer

    Public Property Montag As Boolean
    Public Property Dienstag As Boolean
    Public Property Mittwoch As Boolean
    Public Property Donnerstag As Boolean
    Public Property Freitag As Boolean
    Public Property Samstag As Boolean
    Public Property Sonntag As Boolean
    Public Property Monatstage As String 'Speichert All/ 1,5,12,31 etc

    ''' <summary>
    ''' New entries default to Manuell, which by the enum's comment leaves automatic execution
    ''' unaffected until another start type is chosen.
    ''' </summary>
    Public Property Startzeitpunkt As TerminStartzeitpunkt = TerminStartzeitpunkt.Manuell ' Definiert, ob der Termin Starten oder Enden soll. Also z.B. Uhrzeit oder NachRückübertragung

    Public Property Datum As Date ' Bestimmt das Datum der ersten Ausführung oder der letzten Ausführung, je nach WiederholenBis. usw...
    Public Property Uhrzeit As TimeSpan
    Public Property WiederholungTage As Integer
    Public Property WiederholungWochen As Integer
    Public Property WiederholungMonate As Integer
    Public Property WiederholungJahre As Integer
    Public Property WiederholenBis As Date

    Public Property LetzteAusfuehrung As Date

#Region "Methoden"


    Public Shared Function HoleAlleTermineVonPlan(ByVal PlanID As Long) As List(Of AuswertungsTermin)
        Dim SQL_TermineVonPlan As New SQL_AuswertungsTermine(BL_Module.HIS_SQL)
        Return SQL_TermineVonPlan.HoleAlleTermineVonPlan(PlanID)
    End Function

    Public Shared Function HoleTermin(ByVal TerminID As Long) As AuswertungsTermin
        Dim SQL_TerminHolen As New SQL_AuswertungsTermine(BL_Module.HIS_SQL)
        Return SQL_TerminHolen.HoleTermin(TerminID)
    End Function

    ''' <summary>
    ''' The entry is stored against PlanID, and the Long returned by the SQL helper is passed back
    ''' unchanged.
    ''' </summary>
    Public Shared Function SpeichereTermin(ByVal Termin As AuswertungsTermin, ByVal PlanID As Long) As Long
        Dim SQL_TerminSpeichern As New SQL_AuswertungsTermine(BL_Module.HIS_SQL)
        Return SQL_TerminSpeichern.SpeichereTermin(Termin, PlanID)
    End Function

    Public Shared Sub LoescheTermin(ByVal TerminID As Long)
        Dim SQL_TerminLoeschen As New SQL_AuswertungsTermine(BL_Module.HIS_SQL)
        SQL_TerminLoeschen.LoescheTermin(TerminID)
    End Sub

    ''' <summary>
    ''' Writes only the last-execution date, so a run can be recorded without saving the rest of the
    ''' entry.
    ''' </summary>
    Public Shared Sub Setze_LetzteAusfuehrung(ByVal TerminID As Long, ByVal LetzteAusfuehrung As Date)
        Dim SQL_TerminLAFSetzen As New SQL_AuswertungsTermine(BL_Module.HIS_SQL)
        SQL_TerminLAFSetzen.Setze_LetzteAusfuehrung(TerminID, LetzteAusfuehrung)
    End Sub

    Public Shared Function Hole_LetzteAusfuehrung(ByVal TerminID As Long) As Date
        Dim SQL_TerminLAFHolen As New SQL_AuswertungsTermine(BL_Module.HIS_SQL)
        Return SQL_TerminLAFHolen.Hole_LetzteAusfuehrung(TerminID)
    End Function

#End Region


    Public Enum TerminStartzeitpunkt
        Manuell = 0 ' Termin kann beliebig zu manuellen Ausführungen verwendet werden. Termin beeinflusst keine automatische Ausführung.
        Uhrzeit = 1 ' Termin beeinflusst den Zeitpunkt der automatischen Ausführung. Er muss als Startzeitpunkt- Uhrzeit ausgewählt werden.
        ''' <summary>
        ''' The numbering jumps from 1 to 3, so there is no member with value 2; stored values map
        ''' to members by number, not by position.
        ''' </summary>
        NachRueckuebertragung = 3
        NachMonatsabschluss = 4
        NachSaisonabschluss = 5
        NachJahresabschluss = 6
    End Enum


End Class
End Namespace
