' Caches form texts by form number and loads each one on first request. holeFormText calls
' holeFormInfos on a cache miss. holeFormInfos adds a CFormInfo that holds the default unknown
' text, then replaces that text with the trimmed text of the matching AI_Form record.
Namespace Basisdaten_Infos
Public Class CFormInfos

    Private m_slistFormInfos As SortedList(Of Int32, CFormInfo) = Nothing

    Public Sub New()
        Me.m_slistFormInfos = New SortedList(Of Int32, CFormInfo)
    End Sub


    Public Function holeFormText(ByVal iFormNr As Int32) As String
        If (Not Me.m_slistFormInfos.ContainsKey(iFormNr)) Then
            holeFormInfos(iFormNr)
        End If

        Return Me.m_slistFormInfos(iFormNr).Text
    End Function


    ''' <summary>
    ''' The entry exists before the read. A failing getObject or getText therefore leaves it at the
    ''' default text, and later lookups return that text without trying again.
    ''' </summary>
    Private Sub holeFormInfos(ByVal iFormNr As Int32)
        If (Not Me.m_slistFormInfos.ContainsKey(iFormNr)) Then
            Me.m_slistFormInfos.Add(iFormNr, New CFormInfo(iFormNr))
        End If

        ' Form numbers map to records shifted by one, so form 4 reads AI_Form object 5.
        Using ai_Obj As MiroRo.Basisdaten.AI_Form = MiroRo.Basisdaten.AI_Form.getObject(iFormNr + 1)
            Me.m_slistFormInfos(iFormNr).Text = ai_Obj.getText().Trim()
        End Using
    End Sub


    Public Class CFormInfo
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
