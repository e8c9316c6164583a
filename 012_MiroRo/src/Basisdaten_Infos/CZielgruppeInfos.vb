' Caches Zielgruppe texts by number string; a blank number caches an empty text without any
' lookup, and any other number is read through AI_Zielgrp once and then served from the sorted
' list.
Imports MiroRo.Basisdaten

Namespace Basisdaten_Infos
Public Class CZielgruppeInfos

    Public Class CZielgruppeInfo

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

    End Class     'CZielgruppeInfo

    Private m_slistZielgruppeInfos As SortedList(Of String, CZielgruppeInfo) = Nothing

    Public Sub New()
        Me.m_slistZielgruppeInfos = New SortedList(Of String, CZielgruppeInfo)
    End Sub     'New

    Public Function holeZielgruppeText(ByVal strZielgruppeNr As String) As String
        If (Not Me.m_slistZielgruppeInfos.ContainsKey(strZielgruppeNr)) Then
            Me.holeZielgruppeInfos(strZielgruppeNr)
        End If
        Return Me.m_slistZielgruppeInfos.Item(strZielgruppeNr).Text
    End Function      'holeZielgruppeText

    Private Sub holeZielgruppeInfos(ByVal strZielgruppeNr As String)
        ' The key is stored untrimmed, so "" and " " are separate entries, though both end up with
        ' an empty text; a Nothing key already fails in ContainsKey in the caller.
        If (Not Me.m_slistZielgruppeInfos.ContainsKey(strZielgruppeNr)) Then
            Me.m_slistZielgruppeInfos.Add(strZielgruppeNr, _
                                          New CZielgruppeInfo(strZielgruppeNr))
        End If
        ' The trimmed test sends only numbers with visible characters to AI_Zielgrp; a failing
        ' read there leaves cgText_UNBEKANNT cached because the entry was added first.
        If (strZielgruppeNr.Trim <> String.Empty) Then
            Using zlg As AI_Zielgrp = AI_Zielgrp.getObject(strZielgruppeNr)
                Me.m_slistZielgruppeInfos.Item(strZielgruppeNr).Text = zlg.getText.Trim
            End Using
        Else
            Me.m_slistZielgruppeInfos.Item(strZielgruppeNr).Text = ""
        End If
    End Sub      'holeZielgruppeInfos

End Class     'CZielgruppeInfos
End Namespace
