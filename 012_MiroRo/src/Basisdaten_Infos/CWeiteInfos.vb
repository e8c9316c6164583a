' Caches Weite texts by number, reading each through AI_Weite on first request and answering later
' requests for the same number from the sorted list.
Imports MiroRo.Basisdaten

Namespace Basisdaten_Infos
Public Class CWeiteInfos

    Public Class CWeiteInfo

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

    End Class     'CWeiteInfo

    Private m_slistWeiteInfos As SortedList(Of Integer, CWeiteInfo) = Nothing

    Public Sub New()
        Me.m_slistWeiteInfos = New SortedList(Of Integer, CWeiteInfo)
    End Sub     'New

    Public Function holeWeiteText(iWeiteNr As Integer) As String
        If (Not Me.m_slistWeiteInfos.ContainsKey(iWeiteNr)) Then
            Me.holeWeiteInfos(iWeiteNr)
        End If
        Return Me.m_slistWeiteInfos.Item(iWeiteNr).Text
    End Function      'holeWeiteText

    ''' <summary>
    ''' The entry is added before the read, so a failing read leaves cgText_UNBEKANNT cached with no
    ''' retry.
    ''' </summary>
    Private Sub holeWeiteInfos(ByVal iWeiteNr As Integer)
        If (Not Me.m_slistWeiteInfos.ContainsKey(iWeiteNr)) Then
            Me.m_slistWeiteInfos.Add(iWeiteNr, _
                                        New CWeiteInfo(iWeiteNr))
        End If
        ' The record number is the cache key plus one: Weite 0 reads record 1 and Weite 3 reads
        ' record 4, while the cache keeps the unshifted number.
        Using Wei As AI_Weite = AI_Weite.getObject(iWeiteNr + 1)
            Me.m_slistWeiteInfos.Item(iWeiteNr).Text = Wei.getText.Trim
        End Using      'wei
    End Sub      'holeWeiteInfos

End Class     'CWeiteInfos
End Namespace
