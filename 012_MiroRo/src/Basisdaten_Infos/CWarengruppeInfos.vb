' Caches Warengruppe texts by number string, reading each through AI_Warengruppe on first request
' and serving later requests from the sorted list.
Imports MiroRo.Basisdaten

Namespace Basisdaten_Infos
Public Class CWarengruppeInfos

    Public Class CWarengruppeInfo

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

    End Class     'CWarengruppeInfo

    ''' <summary>
    ''' Entries are added and never removed, so each key is read at most once per instance.
    ''' </summary>
    Private m_slistWarengruppeInfos As SortedList(Of String, CWarengruppeInfo) = Nothing

    Public Sub New()
        Me.m_slistWarengruppeInfos = New SortedList(Of String, CWarengruppeInfo)
    End Sub     'New

    ''' <summary>
    ''' The key is used exactly as given, with no trimming or padding, so "1" and "01" become
    ''' separate entries with separate reads; a Nothing key makes ContainsKey throw
    ''' ArgumentNullException.
    ''' </summary>
    Public Function holeWarengruppeText(ByVal strWarengruppeNr As String) As String
        If (Not Me.m_slistWarengruppeInfos.ContainsKey(strWarengruppeNr)) Then
            Me.holeWarengruppeInfos(strWarengruppeNr)
        End If
        Return Me.m_slistWarengruppeInfos.Item(strWarengruppeNr).Text
    End Function      'holeWarengruppeText

    ''' <summary>
    ''' Adds the entry before reading, so an exception from AI_Warengruppe leaves cgText_UNBEKANNT
    ''' cached and later calls return it without retrying.
    ''' </summary>
    Private Sub holeWarengruppeInfos(ByVal strWarengruppeNr As String)
        If (Not Me.m_slistWarengruppeInfos.ContainsKey(strWarengruppeNr)) Then
            Me.m_slistWarengruppeInfos.Add(strWarengruppeNr, _
                                           New CWarengruppeInfo(strWarengruppeNr))
        End If
        Using warg As AI_Warengruppe = AI_Warengruppe.getObject(strWarengruppeNr)
            Me.m_slistWarengruppeInfos.Item(strWarengruppeNr).Text = warg.getText.Trim
        End Using      'warg
    End Sub      'holeWarengruppeInfos

End Class     'CWarengruppeInfos
End Namespace
