' Caches signal texts by signal number string, reading each through AI_Signal on first request and
' serving later requests from the sorted list.
Imports MiroRo.Basisdaten

Namespace Basisdaten_Infos
Public Class CSignalInfos

    Public Class CSignalInfo

#Region "Eigenschaften"
        Private m_strNummer As String = ""
        Public Property Nummer() As String
            Get
                Return Me.m_strNummer
            End Get
            Set(ByVal value As String)
                Me.m_strNummer = value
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

        Public Sub New(ByVal strNummer As String)
            Me.m_strNummer = strNummer
        End Sub     'New

    End Class     'CSignalInfo

    ''' <summary>
    ''' Entries are never removed, so each key is read at most once per instance.
    ''' </summary>
    Private m_slistSignalInfos As SortedList(Of String, CSignalInfo) = Nothing

    Public Sub New()
        Me.m_slistSignalInfos = New SortedList(Of String, CSignalInfo)
    End Sub     'New

    ''' <summary>
    ''' Keys are used exactly as given, with no trimming or padding, so "1" and "01" are separate
    ''' entries with separate reads; a Nothing key makes ContainsKey throw ArgumentNullException.
    ''' </summary>
    Public Function holeSignalText(ByVal strSignalNr As String) As String
        If (Not Me.m_slistSignalInfos.ContainsKey(strSignalNr)) Then
            Me.holeSignalInfos(strSignalNr)
        End If
        Return Me.m_slistSignalInfos.Item(strSignalNr).Text
    End Function      'holeSignalText

    ''' <summary>
    ''' Adds the entry before reading, so an exception from AI_Signal leaves cgText_UNBEKANNT cached
    ''' and later calls do not retry.
    ''' </summary>
    Private Sub holeSignalInfos(ByVal strSignalNr As String)
        If (Not Me.m_slistSignalInfos.ContainsKey(strSignalNr)) Then
            Me.m_slistSignalInfos.Add(strSignalNr, _
                                      New CSignalInfo(strSignalNr))
        End If
        Using sig As AI_Signal = AI_Signal.getObject(strSignalNr)
            Me.m_slistSignalInfos.Item(strSignalNr).Text = sig.getText.Trim
        End Using      'sig
    End Sub      'holeSignalInfos

End Class     'CSignalInfos
End Namespace
