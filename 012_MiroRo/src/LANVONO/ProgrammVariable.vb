' Shared front end for reading, writing and deleting named program variables. Each method builds a
' new SQL_ProgrammVariablen over HIS_SQL and forwards to the method of the same name, so no state
' is kept between calls. Readers first call GibtEsVariable and return the caller's InitialWert
' when the variable is missing, so a read never stores that default. A variable is addressed by
' name together with BenutzerID, which defaults to 0 in every method.
Option Strict Off
Namespace LANVONO
<System.CLSCompliant(False)>
Public Class ProgrammVariable

    ''' <summary>
    ''' The shared methods here take and return typed values directly and do not use this enum.
    ''' </summary>
    Public Enum VariablenTyp
        Ganzzahl = 0
        Dezimal = 1
        Text = 2
        Logisch = 3
        Datum = 4
        Zeit = 5
        DatumZeit = 6
    End Enum

    Public Property Name As Int32
    Public Property Typ As String
    Public Property BenutzerID As Int32
    Public Property Wert As String

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Forwards WorkerName unchanged and returns the storage layer's result.
    ''' </summary>
    Public Shared Function LöscheBearbeiten(ByVal WorkerName As String) As Boolean

        Dim PV As New SQL_ProgrammVariablen(HIS_SQL)
        Return PV.LöscheBearbeiten(WorkerName)

    End Function


    ''' <summary>
    ''' Makes two storage calls, an existence check and then a fetch. For example,
    ''' HoleVariableText("Pfad", "Standard") returns "Standard" while no "Pfad" exists for ID 0, and
    ''' returns the stored text once one is saved.
    ''' </summary>
    Public Shared Function HoleVariableText(ByVal VariableName As String, ByVal InitialWert As String, Optional ByVal BenutzerID As Int32 = 0) As String

        Dim PV As New SQL_ProgrammVariablen(HIS_SQL)

        If PV.GibtEsVariable(VariableName, BenutzerID) Then
            Return PV.HoleVariableText(VariableName, BenutzerID)
        Else
            Return InitialWert
        End If

    End Function

    ''' <summary>
    ''' A missing variable counts as already deleted, so True comes back without any delete call.
    ''' </summary>
    Public Shared Function LöscheVariable(ByVal VariableName As String, Optional ByVal BenutzerID As Int32 = 0) As Boolean

        Dim PV As New SQL_ProgrammVariablen(HIS_SQL)

        If PV.GibtEsVariable(VariableName, BenutzerID) Then
            Return PV.LöscheVariable(VariableName, BenutzerID)
        Else
            Return True
        End If

    End Function
    ''' <summary>
    ''' Unlike the readers, this makes no existence check before writing.
    ''' </summary>
    Public Shared Sub SpeichereVariableText(ByVal VariableName As String, ByVal Wert As String, Optional ByVal BenutzerID As Int32 = 0)

        Dim PV As New SQL_ProgrammVariablen(HIS_SQL)

        PV.SpeichereVariableText(VariableName, Wert, BenutzerID)

    End Sub


    ''' <summary>
    ''' Follows the same fallback pattern as the text reader, with an Int64 default.
    ''' </summary>
    Public Shared Function HoleVariableGanzzahl(ByVal VariableName As String, ByVal InitialWert As Int64, Optional ByVal BenutzerID As Int32 = 0) As Int64

        Dim PV As New SQL_ProgrammVariablen(HIS_SQL)

        If PV.GibtEsVariable(VariableName, BenutzerID) Then
            Return PV.HoleVariableGanzzahl(VariableName, BenutzerID)
        Else
            Return InitialWert
        End If

    End Function
    Public Shared Sub SpeichereVariableGanzzahl(ByVal VariableName As String, ByVal Wert As Int64, Optional ByVal BenutzerID As Int32 = 0)

        Dim PV As New SQL_ProgrammVariablen(HIS_SQL)

        PV.SpeichereVariableGanzzahl(VariableName, Wert, BenutzerID)

    End Sub

    Public Shared Function HoleVariableLogisch(ByVal VariableName As String, ByVal InitialWert As Boolean, Optional ByVal BenutzerID As Int32 = 0) As Boolean

        Dim PV As New SQL_ProgrammVariablen(HIS_SQL)

        If PV.GibtEsVariable(VariableName, BenutzerID) Then
            Return PV.HoleVariableLogisch(VariableName, BenutzerID)
        Else
            Return InitialWert
        End If

    End Function
    Public Shared Sub SpeichereVariableLogisch(ByVal VariableName As String, ByVal Wert As Boolean, Optional ByVal BenutzerID As Int32 = 0)

        Dim PV As New SQL_ProgrammVariablen(HIS_SQL)

        PV.SpeichereVariableLogisch(VariableName, Wert, BenutzerID)

    End Sub

    ''' <summary>
    ''' Follows the same fallback pattern, with a Date default; HoleVariableZeit below does the same
    ''' with a TimeSpan.
    ''' </summary>
    Public Shared Function HoleVariableDatumZeit(ByVal VariableName As String, ByVal InitialWert As Date, Optional ByVal BenutzerID As Int32 = 0) As Date

        Dim PV As New SQL_ProgrammVariablen(HIS_SQL)

        If PV.GibtEsVariable(VariableName, BenutzerID) Then
            Return PV.HoleVariableDatumZeit(VariableName, BenutzerID)
        Else
            Return InitialWert
        End If

    End Function
    Public Shared Function HoleVariableZeit(ByVal VariableName As String, ByVal InitialWert As TimeSpan, Optional ByVal BenutzerID As Int32 = 0) As TimeSpan

        Dim PV As New SQL_ProgrammVariablen(HIS_SQL)

        If PV.GibtEsVariable(VariableName, BenutzerID) Then
            Return PV.HoleVariableZeit(VariableName, BenutzerID)
        Else
            Return InitialWert
        End If

    End Function

    Public Shared Sub SpeichereVariableDatumZeit(ByVal VariableName As String, ByVal Wert As Date, Optional ByVal BenutzerID As Int32 = 0)

        Dim PV As New SQL_ProgrammVariablen(HIS_SQL)

        PV.SpeichereVariableDatumZeit(VariableName, Wert, BenutzerID)

    End Sub
    Public Shared Sub SpeichereVariableZeit(ByVal VariableName As String, ByVal Wert As TimeSpan, Optional ByVal BenutzerID As Int32 = 0)

        Dim PV As New SQL_ProgrammVariablen(HIS_SQL)

        PV.SpeichereVariableZeit(VariableName, Wert, BenutzerID)

    End Sub

End Class
End Namespace
