' Caches material texts by material number, reading each through AI_Material on the first request
' and answering later requests from the sorted list.
Imports MiroRo.Basisdaten

Namespace Basisdaten_Infos
Public Class CMaterialInfos

    Public Class CMaterialInfo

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

    End Class     'CMaterialInfo

    Private m_slistMaterialInfos As SortedList(Of Integer, CMaterialInfo) = Nothing

    Public Sub New()
        Me.m_slistMaterialInfos = New SortedList(Of Integer, CMaterialInfo)
    End Sub     'New

    Public Function holeMaterialText(iMaterialNr As Integer) As String
        If (Not Me.m_slistMaterialInfos.ContainsKey(iMaterialNr)) Then
            Me.holeMaterialInfos(iMaterialNr)
        End If
        Return Me.m_slistMaterialInfos.Item(iMaterialNr).Text
    End Function      'holeMaterialText

    ''' <summary>
    ''' The entry is added before the read, so if getObject or getText throws, the cgText_UNBEKANNT
    ''' default stays cached and is returned later without a retry.
    ''' </summary>
    Private Sub holeMaterialInfos(ByVal iMaterialNr As Integer)
        If (Not Me.m_slistMaterialInfos.ContainsKey(iMaterialNr)) Then
            Me.m_slistMaterialInfos.Add(iMaterialNr, _
                                        New CMaterialInfo(iMaterialNr))
        End If
        ' The record number is the cache key plus one: material 0 reads record 1 and material 5
        ' reads record 6, while the cache keeps the unshifted number.
        Using mat As AI_Material = AI_Material.getObject(iMaterialNr + 1)
            Me.m_slistMaterialInfos.Item(iMaterialNr).Text = mat.getText.Trim
        End Using      'mat
    End Sub      'holeMaterialInfos

End Class     'CMaterialInfos
End Namespace
