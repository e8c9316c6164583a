' Caches the texts of size ranges, read through AI_Groessen and keyed by range number, so each
' range is loaded at most once per instance. Every public getter checks the sorted list, calls
' holeGroessengangInfos on a miss and then reads the cached CGroessengangInfo. The loader creates
' the entry and fills its per-size arrays for positions 1 to m_iMaxGr. The maximum passed to the
' constructor fixes the array length of every entry, so all entries of one instance share the same
' index range.
Imports MiroRo.Basisdaten

Namespace Basisdaten_Infos
Public Class CGroessengangInfos

    ''' <summary>
    ''' Holds one range's values: a heading text, a total number, and four parallel arrays indexed
    ''' by size position, all sized in the constructor.
    ''' </summary>
    Public Class CGroessengangInfo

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

        ''' <summary>
        ''' Valid indexes run from 0 to the iMaxGr given to the constructor; any other index throws
        ''' IndexOutOfRangeException in the getter and the setter alike.
        ''' </summary>
        Private m_vstrGroesseText() As String
        ''' <summary>
        ''' Declared Default, so an entry can be indexed directly, as info(3) for the text of size
        ''' position 3.
        ''' </summary>
        Default Public Property GroesseText(iGroesse As Integer) As String
            Get
                Return Me.m_vstrGroesseText(iGroesse)
            End Get
            Set(ByVal value As String)
                Me.m_vstrGroesseText(iGroesse) = value
            End Set
        End Property     'GroesseText

        Private m_vstrGroesseDruckText() As String
        Public Property GroesseDruckText(iGroesse As Integer) As String
            Get
                Return Me.m_vstrGroesseDruckText(iGroesse)
            End Get
            Set(ByVal value As String)
                Me.m_vstrGroesseDruckText(iGroesse) = value
            End Set
        End Property     'GroesseDruckText

        Private m_vstrGroesseNormText() As String
        Public Property GroesseNormText(iGroesse As Integer) As String
            Get
                Return Me.m_vstrGroesseNormText(iGroesse)
            End Get
            Set(ByVal value As String)
                Me.m_vstrGroesseNormText(iGroesse) = value
            End Set
        End Property     'GroesseNormText

        Private m_iGesamtGG As Integer = 0
        Public Property GesamtGG() As Integer
            Get
                Return Me.m_iGesamtGG
            End Get
            Set(ByVal value As Integer)
                Me.m_iGesamtGG = value
            End Set
        End Property     'GesamtGG

        ''' <summary>
        ''' Per size position, the number read through getGroesseGG; position 0 is never filled by
        ''' the loader and stays 0.
        ''' </summary>
        Private m_viGesamtGGPos() As Integer
        Public Property GesamtGGPos(iGroesse As Integer) As Integer
            Get
                Return Me.m_viGesamtGGPos(iGroesse)
            End Get
            Set(ByVal value As Integer)
                Me.m_viGesamtGGPos(iGroesse) = value
            End Set
        End Property     'GesamtGGPos

#End Region     'Eigenschaften

        ''' <summary>
        ''' ReDim with upper bound iMaxGr creates iMaxGr + 1 slots; with iMaxGr = 19 each array has
        ''' indexes 0 to 19.
        ''' </summary>
        Public Sub New(ByVal iNummer As Integer, _
                       ByVal iMaxGr As Integer)
            Me.m_iNummer = iNummer
            ReDim Me.m_vstrGroesseText(iMaxGr)
            ReDim Me.m_vstrGroesseDruckText(iMaxGr)
            ReDim Me.m_vstrGroesseNormText(iMaxGr)
            ReDim Me.m_viGesamtGGPos(iMaxGr)
            ' Sets every slot to an empty string or 0, so positions the loader never touches, such
            ' as index 0, return a defined value instead of Nothing.
            For i As Integer = 0 To iMaxGr
                Me.m_vstrGroesseText(i) = ""
                Me.m_vstrGroesseDruckText(i) = ""
                Me.m_vstrGroesseNormText(i) = ""
                Me.m_viGesamtGGPos(i) = 0
            Next i      'i
        End Sub      'New

    End Class     'CGroessengangInfo

#Region "Eigenschaften"
    ''' <summary>
    ''' The initial 19 is always replaced, since the only constructor assigns its argument here.
    ''' </summary>
    Private m_iMaxGr As Integer = 19
#End Region     'Eigenschaften

    ''' <summary>
    ''' Entries are added and never removed, so a range read once keeps its first values for the
    ''' lifetime of the instance.
    ''' </summary>
    Private m_slistGroessengangInfos As SortedList(Of Integer, CGroessengangInfo) = Nothing

    Public Sub New(ByVal iMaxGr As Integer)
        Me.m_iMaxGr = iMaxGr
        Me.m_slistGroessengangInfos = New SortedList(Of Integer, CGroessengangInfo)
    End Sub     'New

    Public Function holeGroessengangText(iGroessengangNr As Integer) As String
        If (Not Me.m_slistGroessengangInfos.ContainsKey(iGroessengangNr)) Then
            Me.holeGroessengangInfos(iGroessengangNr)
        End If
        Return Me.m_slistGroessengangInfos.Item(iGroessengangNr).Text
    End Function      'holeGroessengangText

    ''' <summary>
    ''' iGroesse must lie between 0 and the constructor's maximum; 0 always gives an empty string
    ''' because the loader starts at 1.
    ''' </summary>
    Public Function holeGroessengangGroesseText(iGroessengangNr As Integer, _
                                                iGroesse As Integer) As String
        If (Not Me.m_slistGroessengangInfos.ContainsKey(iGroessengangNr)) Then
            Me.holeGroessengangInfos(iGroessengangNr)
        End If
        Return Me.m_slistGroessengangInfos.Item(iGroessengangNr).GroesseText(iGroesse)
    End Function      'holeGroessengangGroesseText

    Public Function holeGroessengangGroesseDrucktext(iGroessengangNr As Integer, _
                                                     iGroesse As Integer) As String
        If (Not Me.m_slistGroessengangInfos.ContainsKey(iGroessengangNr)) Then
            Me.holeGroessengangInfos(iGroessengangNr)
        End If
        Return Me.m_slistGroessengangInfos.Item(iGroessengangNr).GroesseDruckText(iGroesse)
    End Function      'holeGroessengangGroesseDrucktext

    Public Function holeGroessengangGesamtGG(iGroessengangNr As Integer) As Integer
        If (Not Me.m_slistGroessengangInfos.ContainsKey(iGroessengangNr)) Then
            Me.holeGroessengangInfos(iGroessengangNr)
        End If
        Return Me.m_slistGroessengangInfos.Item(iGroessengangNr).GesamtGG
    End Function      'holeGroessengangGesamtGG

    Public Function holeGroessengangGroesseGesamtGGPos(iGroessengangNr As Integer, _
                                                       iGroesse As Integer) As Integer
        If (Not Me.m_slistGroessengangInfos.ContainsKey(iGroessengangNr)) Then
            Me.holeGroessengangInfos(iGroessengangNr)
        End If
        Return Me.m_slistGroessengangInfos.Item(iGroessengangNr).GesamtGGPos(iGroesse)
    End Function      'holeGroessengangGroesseGesamtGGPos

    ''' <summary>
    ''' Creates the entry if needed and then fills it from AI_Groessen; calling it for a number
    ''' already cached would overwrite the cached values.
    ''' </summary>
    Private Sub holeGroessengangInfos(ByVal iGroessengangNr As Integer)
        If (Not Me.m_slistGroessengangInfos.ContainsKey(iGroessengangNr)) Then
            ' The entry is added before the record is read, so if getObject or a getter throws,
            ' the entry stays with its defaults (Text is cgText_UNBEKANNT) and later calls return
            ' those without retrying.
            Me.m_slistGroessengangInfos.Add(iGroessengangNr, _
                                            New CGroessengangInfo(iGroessengangNr, Me.m_iMaxGr))
        End If
        Using gang As AI_Groessen = AI_Groessen.getObject(iGroessengangNr)
            Me.m_slistGroessengangInfos.Item(iGroessengangNr).Text = gang.getText.Trim
            Me.m_slistGroessengangInfos.Item(iGroessengangNr).GesamtGG = gang.getGesamtGGNr()
            ' Starts at 1, leaving index 0 at its constructor value; with m_iMaxGr = 19 it reads
            ' positions 1 to 19 into each of the four arrays.
            For iGroesse As Integer = 1 To Me.m_iMaxGr
                Me.m_slistGroessengangInfos.Item(iGroessengangNr).GroesseText(iGroesse) = gang.getGroesse(iGroesse).Trim
                Me.m_slistGroessengangInfos.Item(iGroessengangNr).GroesseDruckText(iGroesse) = gang.getDruckText(iGroesse).Trim
                Me.m_slistGroessengangInfos.Item(iGroessengangNr).GroesseNormText(iGroesse) = gang.getGroesseNorm(iGroesse).Trim
                Me.m_slistGroessengangInfos.Item(iGroessengangNr).GesamtGGPos(iGroesse) = gang.getGroesseGG(iGroesse)
            Next iGroesse      'iGroesse
        End Using      'gang
    End Sub      'holeGroessengangInfos

End Class     'CGroessengangInfos
End Namespace
