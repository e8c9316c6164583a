' Holds a saved evaluation selection (owner, type, name, description) together with its filters.
' Each shared method builds a new SQL_AuswertungsSelektionen on BL_Module.HIS_SQL and passes the
' call through to it. Reading and saving a whole selection take a language ID that defaults to 1.
' Filters can be deleted for a whole selection ID or saved one at a time against a selection ID.
Imports MiroRo.LANVONO
Namespace LANVONO
<CLSCompliant(False)>
Public Class AuswertungsSelektion
    Public Property SelektionID As Long
    Public Property BenutzerID As Integer
    Public Property Typ As SelektionTyp
    Public Property Bezeichnung As String
    Public Property Beschreibung As String
    ''' <summary>
    ''' Starts as an empty list on every new instance, so callers can add filters without creating
    ''' the list first.
    ''' </summary>
    Public Property FilterListe As New List(Of SelektionsFilter)

    Public Shared Function HoleSelektion(ByVal SelektionID As Long, Optional ByVal SpracheID As Integer = 1) As AuswertungsSelektion
        Dim SQL_SelektionHolen As New SQL_AuswertungsSelektionen(BL_Module.HIS_SQL)
        Return SQL_SelektionHolen.HoleSelektion(SelektionID, SpracheID)
    End Function

    ''' <summary>
    ''' Passes the language ID on with the selection and returns the Long that the SQL helper gives
    ''' back for the saved selection.
    ''' </summary>
    Public Shared Function SpeichereSelektion(ByVal Selektion As AuswertungsSelektion, Optional ByVal SpracheID As Integer = 1) As Long
        Dim SQLSelektion As New SQL_AuswertungsSelektionen(BL_Module.HIS_SQL)
        Return SQLSelektion.SpeichereSelektion(Selektion, SpracheID)
    End Function

    Public Shared Sub LoescheSelektionFilter(ByVal SelektionID As Long)
        Dim SQLSelektion As New SQL_AuswertungsSelektionen(BL_Module.HIS_SQL)
        SQLSelektion.LoescheSelektionFilter(SelektionID)
    End Sub

    Public Shared Sub SpeichereSelektionsFilter(ByVal SelektionsFilter As SelektionsFilter, ByVal SelektionID As Long)
        Dim SQLSelektion As New SQL_AuswertungsSelektionen(BL_Module.HIS_SQL)
        SQLSelektion.SpeichereSelektionsFilter(SelektionsFilter, SelektionID)
    End Sub

    Public Enum SelektionTyp
        GespeicherteSelektion = 1
        LetzteEinstellungStatistik = 2
        LetzteEinstellungWarenwirtschaft = 3
        AuswertungsPlan = 4
    End Enum

    Public Enum VerknuepfungsArt
        KeineVerknuepfung = 0 ' nur für die UI, um eine Verknüpfung als leer zu identifizieren
        Schnittmenge = 1 ' AND
        Vereinigungsmenge = 2 ' OR
    End Enum

    Public Class SelektionsFilter
        Public Property ID As Long
        Public Property Filter As AuswertungsFilter
        Public Property FilterPosition As Integer
        Public Property VerknuepfungsArt As VerknuepfungsArt
    End Class


End Class
End Namespace
