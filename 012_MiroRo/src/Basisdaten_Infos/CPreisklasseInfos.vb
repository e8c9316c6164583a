' Caches price class texts by number, reading each through AI_Preisklasse on first request and
' answering later requests for the same number from the sorted list.
Imports MiroRo.Basisdaten

Namespace Basisdaten_Infos
Public Class CPreisklasseInfos

    Public Class CPreisklasseInfo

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

        Private m_strText As String = MiroRo.cgText_UNBEKANNT
        Public Property Text() As String
            Get
                Return Me.m_strText
            End Get
            Set(ByVal value As String)
                Me.m_strText = value
            End Set
        End Property     'Text

#End Region     'Eigenschaften

        Public Sub New(ByVal iNummer As Integer)
            Me.m_iNummer = iNummer
        End Sub     'New

    End Class     'CPreisklasseInfo

    ''' <summary>
    ''' Entries are added and never removed, so each number is read at most once per instance.
    ''' </summary>
    Private m_slistPreisklasseInfos As SortedList(Of Integer, CPreisklasseInfo) = Nothing

    Public Sub New()
        Me.m_slistPreisklasseInfos = New SortedList(Of Integer, CPreisklasseInfo)
    End Sub     'New

    Public Function holePreisklasseText(iPreisklasseNr As Integer) As String
        If (Not Me.m_slistPreisklasseInfos.ContainsKey(iPreisklasseNr)) Then
            Me.holePreisklasseInfos(iPreisklasseNr)
        End If
        Return Me.m_slistPreisklasseInfos.Item(iPreisklasseNr).Text
    End Function      'holePreisklasseText

    ''' <summary>
    ''' Unlike CMaterialInfos and CWeiteInfos, the cache key is passed to getObject unchanged, and
    ''' no validity check is made, so the text is whatever getText returns, trimmed.
    ''' </summary>
    Private Sub holePreisklasseInfos(ByVal iPreisklasseNr As Integer)
        If (Not Me.m_slistPreisklasseInfos.ContainsKey(iPreisklasseNr)) Then
            ' Added before the read, so a failing read leaves the cgText_UNBEKANNT default cached
            ' with no retry.
            Me.m_slistPreisklasseInfos.Add(iPreisklasseNr, _
                                           New CPreisklasseInfo(iPreisklasseNr))
        End If
        Using prk As AI_Preisklasse = AI_Preisklasse.getObject(iPreisklasseNr)
            Me.m_slistPreisklasseInfos.Item(iPreisklasseNr).Text = prk.getText.Trim
        End Using      'prk
    End Sub      'holePreisklasseInfos

End Class     'CPreisklasseInfos
End Namespace
