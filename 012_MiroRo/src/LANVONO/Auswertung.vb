' Holds one evaluation record (id, name, description, path and a type from AuswertungsTyp) as a
' plain property bag, with shared methods that read, save and delete such records. Each shared
' method builds a fresh SQL_Auswertungen around HIS_SQL and hands the work to it, so nothing is
' kept between calls. The read methods pass on a language id that defaults to 1.
Namespace LANVONO

<CLSCompliant(False)>
Public Class Auswertung

#Region "Members"

    Private _AuswertungID As Long
    Private _Bezeichnung As String
    Private _Beschreibung As String
    Private _Pfad As String
    Private _Typ As AuswertungsTyp
#End Region

#Region "Properties"

    Public Property AuswertungID As Long
        Get
            Return _AuswertungID
        End Get
        Set(value As Long)
            _AuswertungID = value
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

    Public Property Pfad As String
        Get
            Return _Pfad
        End Get
        Set(value As String)
            _Pfad = value
        End Set
    End Property

    Public Property Typ As AuswertungsTyp
        Get
            Return _Typ
        End Get
        Set(value As AuswertungsTyp)
            _Typ = value
        End Set
    End Property

#End Region

#Region "Enumerationen"

    ''' <summary>
    ''' Members have implicit values 0 to 4 in declaration order, so Allgemein is 0 and is also what
    ''' Typ holds on a new object; inserting a member in the middle shifts the numbers of all later
    ''' ones.
    ''' </summary>
    Public Enum AuswertungsTyp
        Allgemein
        DOS
        Windows
        SQL
        Report
    End Enum

#End Region

#Region "Functions"

    Public Shared Function HoleAlleAuswertungen(Optional SpracheID As Integer = 1) As List(Of Auswertung)
        Dim sql As SQL_Auswertungen
        sql = New SQL_Auswertungen(HIS_SQL)
        Return sql.HoleAlleAuswertungen(SpracheID)
    End Function

    Public Shared Function HoleAuswertung(AuswertungsID As Long, Optional SpracheID As Integer = 1) As Auswertung
        Dim sql As SQL_Auswertungen
        sql = New SQL_Auswertungen(HIS_SQL)
        Return sql.HoleAuswertung(AuswertungsID, SpracheID)
    End Function

    Public Shared Sub Speichern(Auswertung As Auswertung)
        Dim sql As SQL_Auswertungen
        sql = New SQL_Auswertungen(HIS_SQL)
        ' No language id is exposed here; the literal 1 is always passed as the second argument.
        sql.SpeichereAuswertung(Auswertung, 1)
    End Sub

    ''' <summary>
    ''' The parameter HIS_SQL shadows the outer HIS_SQL used by the other methods, so the deletion
    ''' runs on the object the caller supplies.
    ''' </summary>
    Public Shared Sub LoescheAlleAuswertungen(ByRef HIS_SQL As HISSQL)
        Dim sql As SQL_Auswertungen
        sql = New SQL_Auswertungen(HIS_SQL)
        sql.LoescheAlleAuswertungen()
    End Sub

    Public Shared Function Hole_Typ(AuswertungID As Long) As AuswertungsTyp
        Dim sql As New SQL_Auswertungen(HIS_SQL)
        Return sql.Hole_Typ(AuswertungID)
    End Function

#End Region

End Class
End Namespace
