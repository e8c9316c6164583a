Imports MiroRo.Basisdaten

Namespace Basisdaten_Infos
''' <summary>
''' Caches season texts by number; numbers 0, -1 and -2 receive fixed labels without any lookup, and
''' all others are read through AI_Saison once and then served from the sorted list.
''' </summary>
Public Class CSaisonInfos

    ''' <summary>
    ''' Private, so entries are reachable only through holeSaisonText.
    ''' </summary>
    Private Class CSaisonInfo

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

    End Class     'CSaisonInfo

    Private m_slistSaisonInfos As SortedList(Of Integer, CSaisonInfo) = Nothing

    Public Sub New()
        Me.m_slistSaisonInfos = New SortedList(Of Integer, CSaisonInfo)
    End Sub     'New

    Public Function holeSaisonText(iSaisonNr As Integer) As String
        If (Not Me.m_slistSaisonInfos.ContainsKey(iSaisonNr)) Then
            Me.holeSaisonInfos(iSaisonNr)
        End If
        Return Me.m_slistSaisonInfos.Item(iSaisonNr).Text
    End Function      'holeSaisonText

    Private Sub holeSaisonInfos(ByVal iSaisonNr As Integer)
        If (Not Me.m_slistSaisonInfos.ContainsKey(iSaisonNr)) Then
            ' The entry exists before the text is set, so a failing AI_Saison read leaves
            ' cgText_UNBEKANNT cached.
            Me.m_slistSaisonInfos.Add(iSaisonNr, _
                                      New CSaisonInfo(iSaisonNr))
        End If
        ' The three fixed numbers never reach AI_Saison; for example holeSaisonText(-1) returns
        ' "Standard H/W" on every call, while 7 calls AI_Saison.getObject(7) once.
        Select Case iSaisonNr
            Case 0
                Me.m_slistSaisonInfos.Item(iSaisonNr).Text = "Standard F/S"
            Case -1
                Me.m_slistSaisonInfos.Item(iSaisonNr).Text = "Standard H/W"
            Case -2
                Me.m_slistSaisonInfos.Item(iSaisonNr).Text = "Standard o.B."
            Case Else
                ' Negative numbers below -2 are also passed to getObject as they are.
                Using sais As AI_Saison = AI_Saison.getObject(iSaisonNr)
                    Me.m_slistSaisonInfos.Item(iSaisonNr).Text = sais.getText.Trim
                End Using      'sais
        End Select
    End Sub      'holeSaisonInfos

End Class     'CSaisonInfos
End Namespace
