' Holds a folder record with id, name and description, with shared methods that load, save and
' delete folders and fetch a folder's description. Each method builds its own
' SQL_AuswertungsOrdner over HIS_SQL and delegates to it, so nothing is cached between calls.
' Unlike the save methods of the other classes, SpeichereOrdner passes on the caller's language id
' (default 1) and returns the Boolean result of the SQL layer.
Namespace LANVONO

<CLSCompliant(False)>
Public Class AuswertungsOrdner

#Region "Members"

    Private _OrdnerID As Long
    Private _Bezeichnung As String
    Private _Beschreibung As String
#End Region

#Region "Properties"

    Public Property OrdnerID As Long
        Get
            Return _OrdnerID
        End Get
        Set(value As Long)
            _OrdnerID = value
        End Set
    End Property

    Public Property Bezeichnung As String
        Get
            Return _Bezeichnung
        End Get
        Set(value As String)
            _Bezeichnung = value
        End Set
    End Property

    Public Property Beschreibung As String
        Get
            Return _Beschreibung
        End Get
        Set(value As String)
            _Beschreibung = value
        End Set
    End Property

#End Region

#Region "Functions"

    Public Shared Function HoleAlleOrdner(Optional SpracheID As Integer = 1) As List(Of AuswertungsOrdner)
        Dim sql As SQL_AuswertungsOrdner
        sql = New SQL_AuswertungsOrdner(HIS_SQL)
        Return sql.HoleAlleOrdner(SpracheID)
    End Function

    ''' <summary>
    ''' Takes the id as Integer while the OrdnerID property is a Long, so a stored id must be
    ''' narrowed to call this; the same holds for Hole_Beschreibung and LoescheOrdner.
    ''' </summary>
    Public Shared Function HoleOrdner(OrdnerID As Integer, Optional SpracheID As Integer = 1) As AuswertungsOrdner
        Dim sql As SQL_AuswertungsOrdner
        sql = New SQL_AuswertungsOrdner(HIS_SQL)
        Return sql.HoleOrdner(OrdnerID, SpracheID)
    End Function

    Public Shared Function SpeichereOrdner(Ordner As AuswertungsOrdner, Optional SpracheID As Integer = 1) As Boolean
        Dim sql As SQL_AuswertungsOrdner
        sql = New SQL_AuswertungsOrdner(HIS_SQL)
        Return sql.SpeichereOrdner(Ordner, SpracheID)
    End Function

    Public Shared Function Hole_Beschreibung(OrdnerID As Integer, Optional SpracheID As Integer = 1) As String
        Dim sql As New SQL_AuswertungsOrdner(HIS_SQL)
        Return sql.Hole_Beschreibung(OrdnerID, SpracheID)
    End Function

    Public Shared Sub LoescheOrdner(OrdnerID As Integer)
        Dim sql As New SQL_AuswertungsOrdner(HIS_SQL)
        sql.LoescheOrdner(OrdnerID)
    End Sub
#End Region

End Class
End Namespace
