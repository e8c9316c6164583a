' Caches staff names by staff number, loading each record through AI_Personal once and serving
' surname, first name or both from the cached CPersonalInfo. Each getter loads on a cache miss,
' then reads the entry.
Imports MiroRo.Basisdaten

Namespace Basisdaten_Infos
Public Class CPersonalInfos

    Public Class CPersonalInfo

#Region "Eigenschaften"
        Private m_iNummer As Integer = 0
        Public Property Nummer() As Integer
            Get
                Return Me.m_iNummer
            End Get
            Set(ByVal value As Integer)
                Me.m_iNummer = value
            End Set
        End Property     'Nummer

        ''' <summary>
        ''' Keeps cgText_UNBEKANNT when the record is not valid, while Vorname stays empty in that
        ''' case.
        ''' </summary>
        Private m_strNachname As String = MiroRo.cgText_UNBEKANNT
        Public Property Nachname() As String
            Get
                Return Me.m_strNachname
            End Get
            Set(ByVal value As String)
                Me.m_strNachname = value
            End Set
        End Property     'Nachname

        Private m_strVorname As String = ""
        Public Property Vorname() As String
            Get
                Return Me.m_strVorname
            End Get
            Set(ByVal value As String)
                Me.m_strVorname = value
            End Set
        End Property     'Vorname

#End Region     'Eigenschaften

        Public Sub New(ByVal iNummer As Integer)
            Me.m_iNummer = iNummer
        End Sub

    End Class     'CPersonalInfo

    ''' <summary>
    ''' Entries are never removed, so a name changed in the data after the first read is not seen by
    ''' this instance.
    ''' </summary>
    Private m_slistPersonalInfos As SortedList(Of Integer, CPersonalInfo) = Nothing

    Public Sub New()
        Me.m_slistPersonalInfos = New SortedList(Of Integer, CPersonalInfo)
    End Sub     'New

    Public Function holePersonalNachname(iPersonalNr As Integer) As String
        If (Not Me.m_slistPersonalInfos.ContainsKey(iPersonalNr)) Then
            Me.holePersonalInfos(iPersonalNr)
        End If
        Return Me.m_slistPersonalInfos.Item(iPersonalNr).Nachname
    End Function      'holePersonalNachname

    Public Function holePersonalVorname(iPersonalNr As Integer) As String
        If (Not Me.m_slistPersonalInfos.ContainsKey(iPersonalNr)) Then
            Me.holePersonalInfos(iPersonalNr)
        End If
        Return Me.m_slistPersonalInfos.Item(iPersonalNr).Vorname
    End Function      'holePersonalVorname

    ''' <summary>
    ''' Joins surname and first name with ", "; for a number without a valid record the result is
    ''' the cgText_UNBEKANNT text followed by ", " and nothing more.
    ''' </summary>
    Public Function holePersonalNachUndVorname(iPersonalNr As Integer) As String
        If (Not Me.m_slistPersonalInfos.ContainsKey(iPersonalNr)) Then
            Me.holePersonalInfos(iPersonalNr)
        End If
        Return Me.m_slistPersonalInfos.Item(iPersonalNr).Nachname & ", " & Me.m_slistPersonalInfos.Item(iPersonalNr).Vorname
    End Function      'holePersonalNachUndVorname

    ''' <summary>
    ''' Adds the entry before reading, so a record that fails istGueltig, or a read that throws,
    ''' leaves the defaults cached, and they are returned on every later call.
    ''' </summary>
    Private Sub holePersonalInfos(ByVal iPersonalNr As Integer)
        If (Not Me.m_slistPersonalInfos.ContainsKey(iPersonalNr)) Then
            Me.m_slistPersonalInfos.Add(iPersonalNr, _
                                        New CPersonalInfo(iPersonalNr))
        End If
        Using pers As AI_Personal = AI_Personal.getObject(iPersonalNr)
            ' Only a valid record overwrites the names; both values are trimmed.
            If (pers.istGueltig) Then
                Me.m_slistPersonalInfos.Item(iPersonalNr).Nachname = pers.getNachname.Trim
                Me.m_slistPersonalInfos.Item(iPersonalNr).Vorname = pers.getVorname.Trim
            End If
        End Using      'pers
    End Sub      'holePersonalInfos

End Class     'CPersonalInfos
End Namespace
