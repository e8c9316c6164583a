' Models a saved filter: a header with an id, a second integer id HISFilterID, name and
' description, plus a list of FilterElement rows, each carrying an info type code, identifiers, an
' attribute with its text and an adjustment kind. Shared methods build a fresh
' SQL_AuswertungsFilter over HIS_SQL on each call to load, delete and save filters. Saving can
' happen in one step with SpeichereFilterMitElementen, or in two by saving the header with
' SpeichereFilterOhneElemente and then the elements under Filter.FilterID. nurFilialen inspects
' only the element list in memory.
Namespace LANVONO

<CLSCompliant(False)>
Public Class AuswertungsFilter

#Region "Members"

    Private _FilterID As Long
    Private _HISFilterID As Integer
    Private _Bezeichnung As String
    Private _Beschreibung As String
    Private _FilterElemente As List(Of FilterElement)
#End Region

#Region "Properties"

    Public Property FilterID As Long
        Get
            Return _FilterID
        End Get
        Set(value As Long)
            _FilterID = value
        End Set
    End Property

    Public Property HISFilterID As Integer
        Get
            Return _HISFilterID
        End Get
        Set(value As Integer)
            _HISFilterID = value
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

    Public Property FilterElemente As List(Of FilterElement)
        Get
            Return _FilterElemente
        End Get
        Set(value As List(Of FilterElement))
            _FilterElemente = value
        End Set
    End Property

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Creating the list here lets nurFilialen and SpeichereFilterElemente iterate a new filter
    ''' that has no elements; assigning Nothing through the setter would make their For Each throw a
    ''' NullReferenceException.
    ''' </summary>
    Public Sub New()
        Me.FilterElemente = New List(Of FilterElement)
    End Sub

#End Region

    ''' <summary>
    ''' The branch kinds of FilterElement.InfoTyp, numbered as 010's AI_Filter.INFO_TYP (FIL_FILIALE,
    ''' FIL_FILIALE_FILIALEN, FIL_FILIALE_FIRMA, FIL_FILIALE_FGRUPPEN), the codes nurFilialen accepts.
    ''' </summary>
    Public Enum FilterInfoTyp
        Filiale_Nummer = 115
        Filiale_Gruppe_Filiale = 133
        Filiale_Gruppe_Firma = 134
        Filiale_Gruppe_Filigroup = 135
    End Enum

#Region "Functions"
    ''' <summary>
    ''' One row of a filter; it holds no reference back to its filter, so the FilterID is passed
    ''' separately when it is saved.
    ''' </summary>
    Public Class FilterElement

#Region "Members"

        Private _ElementID As Long
        ''' <summary>
        ''' Plain integer code that nurFilialen compares against 115, 116, 133, 134 and 135;
        ''' FilterInfoTyp names four of these.
        ''' </summary>
        Private _InfoTyp As Integer
        Private _Kennung As Integer
        Private _LfdNr As Integer
        Private _Attribut As String
        Private _AttributText As String
        Private _CustPropID As Integer
        Private _Anpassungsart As AuswertungsParameter.AnpassungsartTyp

#End Region

#Region "Constructor"

        ''' <summary>
        ''' ElementID starts at -1 rather than 0 until an id is assigned.
        ''' </summary>
        Public Sub New()
            Me.ElementID = -1
        End Sub

#End Region

#Region "Properties"

        Public Property ElementID As Long
            Get
                Return _ElementID
            End Get

            Set(value As Long)
                _ElementID = value
            End Set
        End Property

        Public Property InfoTyp As Integer
            Get
                Return _InfoTyp
            End Get

            Set(value As Integer)
                _InfoTyp = value
            End Set
        End Property

        Public Property Kennung As Integer
            Get
                Return _Kennung
            End Get

            Set(value As Integer)
                _Kennung = value
            End Set
        End Property

        Public Property LfdNr As Integer
            Get
                Return _LfdNr
            End Get

            Set(value As Integer)
                _LfdNr = value
            End Set
        End Property

        Public Property Attribut As String
            Get
                Return _Attribut
            End Get

            Set(value As String)
                _Attribut = value
            End Set
        End Property

        Public Property AttributText As String
            Get
                Return _AttributText
            End Get

            Set(value As String)
                _AttributText = value
            End Set
        End Property

        Public Property CustPropID As Integer
            Get
                Return _CustPropID
            End Get

            Set(value As Integer)
                _CustPropID = value
            End Set
        End Property

        Public Property Anpassungsart As AuswertungsParameter.AnpassungsartTyp
            Get
                Return _Anpassungsart
            End Get

            Set(value As AuswertungsParameter.AnpassungsartTyp)
                _Anpassungsart = value
            End Set
        End Property
#End Region

    End Class

    ''' <summary>
    ''' Loads the filter for FilterID in the given language, which defaults to 1.
    ''' </summary>
    Public Shared Function HoleFilter(FilterID As Long, Optional SpracheID As Integer = 1) As AuswertungsFilter
        Dim sql As SQL_AuswertungsFilter
        sql = New SQL_AuswertungsFilter(HIS_SQL)
        Return sql.HoleFilter(FilterID, SpracheID)
    End Function

    ''' <summary>
    ''' Both delete methods call the same SQL method and differ only in the Boolean they pass: False
    ''' here, True in LoescheFilterElemente.
    ''' </summary>
    Public Shared Sub LoescheFilter(FilterID As Long)
        Dim sql As SQL_AuswertungsFilter
        sql = New SQL_AuswertungsFilter(HIS_SQL)
        sql.LoescheFilter(FilterID, False)
    End Sub

    Public Shared Sub LoescheFilterElemente(FilterID As Long)
        Dim sql As SQL_AuswertungsFilter
        sql = New SQL_AuswertungsFilter(HIS_SQL)
        sql.LoescheFilter(FilterID, True)
    End Sub

    Public Shared Function SpeichereFilterMitElementen(Filter As AuswertungsFilter) As Long
        Dim sql As SQL_AuswertungsFilter
        sql = New SQL_AuswertungsFilter(HIS_SQL)
        Return sql.SpeichereFilterMitElementen(Filter, 1)
    End Function

    Public Shared Function SpeichereFilterOhneElemente(Filter As AuswertungsFilter) As Long
        Dim sql As SQL_AuswertungsFilter
        sql = New SQL_AuswertungsFilter(HIS_SQL)
        Return sql.SpeichereFilterOhneElemente(Filter, 1)
    End Function

    ''' <summary>
    ''' Elements are stored under Filter.FilterID as it stands at call time, so FilterID must
    ''' already hold the id of the saved header. Each element goes through SpeichereFilterElement,
    ''' which opens its own SQL_AuswertungsFilter, and this loop drops the Long each call returns.
    ''' </summary>
    Public Shared Sub SpeichereFilterElemente(Filter As AuswertungsFilter)
        Dim sql As SQL_AuswertungsFilter
        sql = New SQL_AuswertungsFilter(HIS_SQL)
        For Each element In Filter.FilterElemente
            SpeichereFilterElement(element, Filter.FilterID)
        Next
    End Sub

    Public Shared Function SpeichereFilterElement(Element As FilterElement, FilterID As Long) As Long
        Dim sql As SQL_AuswertungsFilter
        sql = New SQL_AuswertungsFilter(HIS_SQL)
        Return sql.SpeichereFilterElement(Element, FilterID)
    End Function

    Public Shared Sub Speichere_FilterElement_Anpassungsart(FilterElementID As Long, Anpassungsart As AuswertungsParameter.AnpassungsartTyp)
        Dim sql As New SQL_AuswertungsFilter(HIS_SQL)
        sql.Speichere_FilterElement_Anpassungsart(FilterElementID, Anpassungsart)
    End Sub

    ''' <summary>
    ''' Returns True when every element's InfoTyp is 115, 116, 133, 134 or 135, and False at the
    ''' first other code; an empty list yields True. Example: codes 115 and 133 give True, while
    ''' codes 115 and 200 give False, with the loop stopping at 200.
    ''' </summary>
    Public Function nurFilialen() As Boolean
        Dim bNurFilialen As Boolean = True

        For Each filter As FilterElement In Me.FilterElemente
            ' The literals equal FilterInfoTyp's values plus 116, which has no enum member.
            If filter.InfoTyp <> 115 _
                AndAlso filter.InfoTyp <> 116 _
                AndAlso filter.InfoTyp <> 133 _
                AndAlso filter.InfoTyp <> 134 _
                AndAlso filter.InfoTyp <> 135 Then
                bNurFilialen = False
                Exit For
            End If
        Next

        Return bNurFilialen
    End Function


#End Region

End Class
End Namespace
