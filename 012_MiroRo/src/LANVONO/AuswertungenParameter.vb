' Describes one parameter of an evaluation: the evaluation it belongs to (AuswertungID), its
' number and display position, its kind through ParameterTyp and ParameterUnterTyp, and its value
' with bounds and length. The shared methods each build a new SQL_AuswertungenParameter over
' HIS_SQL and delegate reading, saving and deleting to it. Reads return single objects or lists
' and take a language id defaulting to 1, while saving always passes the literal 1 instead.
Namespace LANVONO

<CLSCompliant(False)>
Public Class AuswertungenParameter

#Region "Members"

    Private _ParameterID As Long
    Private _AuswertungID As Long
    Private _Bezeichnung As String
    Private _Beschreibung As String
    Private _Nummer As Integer
    Private _Typ As ParameterTyp
    Private _UnterTyp As ParameterUnterTyp
    ''' <summary>
    ''' Value, minimum and maximum are stored as text whatever Typ is, so a Numerisch or Datum
    ''' parameter still holds strings; this class does no parsing or range check on them.
    ''' </summary>
    Private _Wert As String
    Private _Minimum As String
    Private _Maximum As String
    Private _Laenge As Integer
    Private _FedasEAS As FedasEASTyp
    Private _Mandantenversion As Boolean
    Private _AnzeigePosition As Integer
#End Region

#Region "Constructor"

    ''' <summary>
    ''' Sets ParameterID to -1 instead of the Long default 0, while every other field keeps its
    ''' default: Typ is Logisch, UnterTyp NichtDefiniert, FedasEAS nichts, and the strings are
    ''' Nothing.
    ''' </summary>
    Public Sub New()
        Me.ParameterID = -1
    End Sub

#End Region

#Region "Properties"

    Public Property ParameterID As Long
        Get
            Return _ParameterID
        End Get

        Set(value As Long)
            _ParameterID = value
        End Set
    End Property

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

    Public Property Nummer As Integer
        Get
            Return _Nummer
        End Get

        Set(value As Integer)
            _Nummer = value
        End Set
    End Property

    Public Property Typ As ParameterTyp
        Get
            Return _Typ
        End Get

        Set(value As ParameterTyp)
            _Typ = value
        End Set
    End Property

    Public Property UnterTyp As ParameterUnterTyp
        Get
            Return _UnterTyp
        End Get

        Set(value As ParameterUnterTyp)
            _UnterTyp = value
        End Set
    End Property

    Public Property Wert As String
        Get
            Return _Wert
        End Get

        Set(value As String)
            _Wert = value
        End Set
    End Property

    Public Property Minimum As String
        Get
            Return _Minimum
        End Get

        Set(value As String)
            _Minimum = value
        End Set
    End Property

    Public Property Maximum As String
        Get
            Return _Maximum
        End Get

        Set(value As String)
            _Maximum = value
        End Set
    End Property

    Public Property Laenge As Integer
        Get
            Return _Laenge
        End Get

        Set(value As Integer)
            _Laenge = value
        End Set
    End Property

    Public Property FedasEAS As FedasEASTyp
        Get
            Return _FedasEAS
        End Get

        Set(value As FedasEASTyp)
            _FedasEAS = value
        End Set
    End Property

    Public Property Mandantenversion As Boolean
        Get
            Return _Mandantenversion
        End Get

        Set(value As Boolean)
            _Mandantenversion = value
        End Set
    End Property

    Public Property AnzeigePosition As Integer
        Get
            Return _AnzeigePosition
        End Get

        Set(value As Integer)
            _AnzeigePosition = value
        End Set
    End Property

#End Region

#Region "Enumerationen"

    ''' <summary>
    ''' Explicit numbers pin each member's value, so reordering the declarations does not change
    ''' them; Logisch = 0 is what a new object's Typ holds.
    ''' </summary>
    Public Enum ParameterTyp
        Logisch = 0
        Numerisch = 1
        Datum = 2
        Text = 3
        Auswahl = 4
    End Enum

    ''' <summary>
    ''' Explicitly numbered 0 to 12; NichtDefiniert = 0 is what UnterTyp holds until it is set.
    ''' </summary>
    Public Enum ParameterUnterTyp
        NichtDefiniert = 0
        Datum = 1
        VonDatum = 2
        BisDatum = 3
        Saison = 4
        Saison1 = 5
        Saison2 = 6
        Monat = 7
        VonMonat = 8
        BisMonat = 9
        Jahr = 10
        VonJahr = 11
        BisJahr = 12
    End Enum

    ''' <summary>
    ''' Implicitly numbered 0 to 2, so nichts is the value a new parameter carries.
    ''' </summary>
    Public Enum FedasEASTyp
        nichts
        Fedas
        EAS
    End Enum

#End Region

#Region "Functions"

    ''' <summary>
    ''' Wenn der Parameter nicht gefunden wird, dann wird ein neues Parameter-Objekt zurückgegeben.
    ''' </summary>
    Public Shared Function HoleParameterNrVonAuswertung(AuswertungID As Long, ParameterNr As Long, Optional SpracheID As Integer = 1) As AuswertungenParameter
        Dim sql As SQL_AuswertungenParameter
        sql = New SQL_AuswertungenParameter(HIS_SQL)
        Return sql.HoleParameterNrVonAuswertung(AuswertungID, ParameterNr, SpracheID)
    End Function

    ''' <summary>
    ''' Returns the parameters of all evaluations in one list; HoleAlleParameterVonAuswertung
    ''' restricts the result to one AuswertungID.
    ''' </summary>
    Public Shared Function HoleAlleParameter(Optional SpracheID As Integer = 1) As List(Of AuswertungenParameter)
        Dim sql As SQL_AuswertungenParameter
        sql = New SQL_AuswertungenParameter(HIS_SQL)
        Return sql.HoleAlleParameter(SpracheID)
    End Function

    Public Shared Function HoleAlleParameterVonAuswertung(AuswertungID As Long, Optional SpracheID As Integer = 1) As List(Of AuswertungenParameter)
        Dim sql As SQL_AuswertungenParameter
        sql = New SQL_AuswertungenParameter(HIS_SQL)
        Return sql.HoleAlleParameterVonAuswertung(AuswertungID, SpracheID)
    End Function

    Public Shared Sub Speichern(Parameter As AuswertungenParameter)
        Dim sql As SQL_AuswertungenParameter
        sql = New SQL_AuswertungenParameter(HIS_SQL)
        ' The literal 1 is passed as the second argument, regardless of the language id used when
        ' the object was read.
        sql.SpeichereParameter(Parameter, 1)
    End Sub

    ''' <summary>
    ''' Passes the whole object rather than an id, unlike the delete methods of the filter and
    ''' folder classes.
    ''' </summary>
    Public Shared Sub LöscheParameter(Parameter As AuswertungenParameter)
        Dim sql As SQL_AuswertungenParameter
        sql = New SQL_AuswertungenParameter(HIS_SQL)
        sql.LöscheParameter(Parameter)
    End Sub

#End Region

End Class
End Namespace
