' Caches colour texts by colour number in a sorted list and loads each one on first request.
' holeFarbeText calls holeFarbeInfos on a cache miss. holeFarbeInfos adds a CFarbeInfo that holds
' the default unknown text, then overwrites that text with the trimmed text of the matching
' AI_Farbe record.
Namespace Basisdaten_Infos
Public Class CFarbeInfos

    Private m_slistFarbeInfos As SortedList(Of Int32, CFarbeInfo) = Nothing

    Public Sub New()
        Me.m_slistFarbeInfos = New SortedList(Of Int32, CFarbeInfo)
    End Sub


    Public Function holeFarbeText(ByVal iFarbeNr As Int32) As String
        If (Not Me.m_slistFarbeInfos.ContainsKey(iFarbeNr)) Then
            holeFarbeInfos(iFarbeNr)
        End If

        Return Me.m_slistFarbeInfos(iFarbeNr).Text
    End Function


    ''' <summary>
    ''' The entry is added before the record is read. If getObject or getText throws, the exception
    ''' reaches the caller, but the entry stays in the cache with the default text. Later calls then
    ''' return that text without reading again.
    ''' </summary>
    Private Sub holeFarbeInfos(ByVal iFarbeNr As Int32)
        If (Not Me.m_slistFarbeInfos.ContainsKey(iFarbeNr)) Then
            Me.m_slistFarbeInfos.Add(iFarbeNr, New CFarbeInfo(iFarbeNr))
        End If

        ' The record is fetched by colour number plus one, so colour 0 reads AI_Farbe object 1.
        Using ai_Obj As MiroRo.Basisdaten.AI_Farbe = MiroRo.Basisdaten.AI_Farbe.getObject(iFarbeNr + 1)
            Me.m_slistFarbeInfos(iFarbeNr).Text = ai_Obj.getText().Trim()
        End Using
    End Sub


    Public Class CFarbeInfo
        Private m_iNummer As Int32 = 0
        Private m_strText As String = globaleVariablen.cgText_UNBEKANNT

        Public Sub New(ByVal iNummer As Int32)
            Me.m_iNummer = iNummer
        End Sub

        Public Property Nummer() As Int32
            Get
                Return Me.m_iNummer
            End Get
            Set(ByVal value As Int32)
                Me.m_iNummer = value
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
