' Caches FEDAS texts in a sorted list keyed by the FEDAS number string. holeFedasText creates a
' missing entry through holeFedasInfos and returns its Text. holeFedasInfos only adds a CFedasInfo
' and nothing in this class sets Text, so every number yields the default unknown text.
Namespace Basisdaten_Infos
Public Class CFedasInfos

    Private m_slistFedasInfos As SortedList(Of String, CFedasInfo) = Nothing

    Public Sub New()
        Me.m_slistFedasInfos = New SortedList(Of String, CFedasInfo)
    End Sub


    ''' <summary>
    ''' SortedList rejects null keys, so passing Nothing here makes ContainsKey throw
    ''' ArgumentNullException.
    ''' </summary>
    Public Function holeFedasText(ByVal strFedasNr As String) As String
        If (Not Me.m_slistFedasInfos.ContainsKey(strFedasNr)) Then
            holeFedasInfos(strFedasNr)
        End If

        Return Me.m_slistFedasInfos(strFedasNr).Text
    End Function


    Private Sub holeFedasInfos(ByVal strFedasNr As String)
        If (Not Me.m_slistFedasInfos.ContainsKey(strFedasNr)) Then
            Me.m_slistFedasInfos.Add(strFedasNr, New CFedasInfo(strFedasNr))
        End If
    End Sub


    Public Class CFedasInfo
        Private m_strNummer As String = ""
        Private m_strText As String = globaleVariablen.cgText_UNBEKANNT

        Public Sub New(ByVal strNummer As String)
            Me.m_strNummer = strNummer
        End Sub

        Public Property Nummer() As String
            Get
                Return Me.m_strNummer
            End Get
            Set(ByVal value As String)
                Me.m_strNummer = value
            End Set
        End Property

        Public Property Text() As String
            Get
                Return Me.m_strText
            End Get
            Set(ByVal value As String)
                Me.m_strText = value
            End Set
        End Property
    End Class

End Class
End Namespace
