' Holds a fixed table of date filter fields, where each pair of entries forms a from/to range.
' ErweiterterFilter fills its list with ErweiterterFilterDatumswert entries in its constructor.
' Callers read or replace that list through DatumsWerte.
Option Strict Off
Namespace LANVONO
''' <summary>
''' One end of a date range. InfoTyp groups the two ends of a range, Kennung tells the start from
''' the end, and Filter is the text that both ends share.
''' </summary>
Public Class ErweiterterFilterDatumswert

    Private _InfoTyp As Int32
    Private _Kennung As Int32
    Private _LfdNr As Int32
    Private _Bezeichnung As String
    Private _Filter As String

    Public Property InfoTyp As Int32
        Get
            Return _InfoTyp
        End Get
        Set(Value As Int32)
            _InfoTyp = Value
        End Set
    End Property

    Public Property Kennung As Int32
        Get
            Return _Kennung
        End Get
        Set(Value As Int32)
            _Kennung = Value
        End Set
    End Property

    Public Property LfdNr As Int32
        Get
            Return _LfdNr
        End Get
        Set(Value As Int32)
            _LfdNr = Value
        End Set
    End Property

    Public Property Bezeichnung As String
        Get
            Return _Bezeichnung
        End Get
        Set(Value As String)
            _Bezeichnung = Value
        End Set
    End Property

    Public Property Filter As String
        Get
            Return _Filter
        End Get
        Set(Value As String)
            _Filter = Value
        End Set
    End Property

    ''' <summary>
    ''' The parameters carry leading underscores and shadow the fields inside this constructor, so
    ''' each assignment goes through the property.
    ''' </summary>
    Public Sub New(ByVal _InfoTyp As Int32, ByVal _Kennung As Int32, ByVal _LfdNr As Int32, ByVal _Bezeichnung As String, ByVal _Filter As String)
        InfoTyp = _InfoTyp
        Kennung = _Kennung
        LfdNr = _LfdNr
        Bezeichnung = _Bezeichnung
        Filter = _Filter
    End Sub

End Class

Public Class ErweiterterFilter


    Private _DatumsWerte As List(Of ErweiterterFilterDatumswert)
    ''' <summary>
    ''' The setter is public, so a caller can swap in another list, or Nothing, after construction.
    ''' </summary>
    Public Property DatumsWerte As List(Of ErweiterterFilterDatumswert)
        Get
            Return _DatumsWerte
        End Get
        Set(Value As List(Of ErweiterterFilterDatumswert))
            _DatumsWerte = Value
        End Set
    End Property


    ''' <summary>
    ''' Creates ten entries forming five ranges. Within each pair, InfoTyp and Filter match, Kennung
    ''' 1 is the "von" end and Kennung 2 the "bis" end, and LfdNr is 1 for every entry. For example,
    ''' the two 302 entries together form the "Verkaufszeitraum" range.
    ''' </summary>
    Public Sub New()


        DatumsWerte = New List(Of ErweiterterFilterDatumswert)

        DatumsWerte.Add(New ErweiterterFilterDatumswert(302, 1, 1, "Verkaufszeitraum von", "Verkaufszeitraum"))
        DatumsWerte.Add(New ErweiterterFilterDatumswert(302, 2, 1, "Verkaufszeitraum bis", "Verkaufszeitraum"))

        DatumsWerte.Add(New ErweiterterFilterDatumswert(304, 1, 1, "Wareneingang von", "Wareneingang"))
        DatumsWerte.Add(New ErweiterterFilterDatumswert(304, 2, 1, "Wareneingang bis", "Wareneingang"))

        DatumsWerte.Add(New ErweiterterFilterDatumswert(305, 1, 1, "offene Bestellungen von", "offene Bestellungen"))
        DatumsWerte.Add(New ErweiterterFilterDatumswert(305, 2, 1, "offene Bestellungen bis", "offene Bestellungen"))

        DatumsWerte.Add(New ErweiterterFilterDatumswert(308, 1, 1, "Erfassungsdatum von", "Erfassungsdatum"))
        DatumsWerte.Add(New ErweiterterFilterDatumswert(308, 2, 1, "Erfassungsdatum bis", "Erfassungsdatum"))

        DatumsWerte.Add(New ErweiterterFilterDatumswert(311, 1, 1, "Vergleich AQ von", "Vergleich AQ"))
        DatumsWerte.Add(New ErweiterterFilterDatumswert(311, 2, 1, "Vergleich AQ bis", "Vergleich AQ"))

    End Sub

End Class
End Namespace
