' Caches supplier values from AI_Lieferant per supplier number and per client string, so each pair
' is read at most once per instance. Every public getter first normalizes the number with
' HISValInt and MiroRo.StrZero to m_iLenLiefNr, then checks its own per-client list and calls
' holeLieferantInfos on a miss. The loader reads the Name1, Zusatz and ReklaRabatt values together
' and adds all three in one step, which keeps the three lists holding the same client keys.
Imports MiroRo.Basisdaten
Imports MiroRo.Misc

Namespace Basisdaten_Infos
Public Class CLieferantInfos

    ''' <summary>
    ''' Holds the values of one supplier as three sorted lists keyed by client string, where ""
    ''' stands for a lookup without a client.
    ''' </summary>
    Public Class CLieferantInfo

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

        Private m_slistName1 As SortedList(Of String, String) = New SortedList(Of String, String)
        Public ReadOnly Property Name1List() As SortedList(Of String, String)
            Get
                Return Me.m_slistName1
            End Get
        End Property     'Name1List

        ''' <summary>
        ''' The getter throws KeyNotFoundException for a client not yet loaded, while the setter
        ''' adds or replaces the value, as SortedList.Item does.
        ''' </summary>
        Default Public Property Name1(ByVal strMandant As String) As String
            Get
                Return Me.m_slistName1.Item(strMandant)
            End Get
            Set(ByVal value As String)
                Me.m_slistName1.Item(strMandant) = value
            End Set
        End Property     'Name1

        Private m_slistZusatz As SortedList(Of String, String) = New SortedList(Of String, String)
        Public ReadOnly Property ZusatzList() As SortedList(Of String, String)
            Get
                Return Me.m_slistZusatz
            End Get
        End Property     'ZusatzList

        Public Property Zusatz(ByVal strMandant As String) As String
            Get
                Return Me.m_slistZusatz.Item(strMandant)
            End Get
            Set(ByVal value As String)
                Me.m_slistZusatz.Item(strMandant) = value
            End Set
        End Property     'Zusatz

        Private m_slistReklaRabatt As SortedList(Of String, Double) = New SortedList(Of String, Double)
        Public ReadOnly Property ReklaRabattList() As SortedList(Of String, Double)
            Get
                Return Me.m_slistReklaRabatt
            End Get
        End Property     'ReklaRabattList

        Public Property ReklaRabatt(ByVal strMandant As String) As Double
            Get
                Return Me.m_slistReklaRabatt.Item(strMandant)
            End Get
            Set(ByVal value As Double)
                Me.m_slistReklaRabatt.Item(strMandant) = value
            End Set
        End Property     'ReklaRabatt

#End Region     'Eigenschaften

        Public Sub New(ByVal strNummer As String)
            Me.m_strNummer = strNummer
        End Sub     'New

    End Class     'CLieferantInfo

#Region "Eigenschaften"
    Private m_iLenLiefNr As Integer = 4
#End Region     'Eigenschaften

    Private m_slistLieferantInfos As SortedList(Of String, CLieferantInfo) = Nothing

    ''' <summary>
    ''' Any value of 0 or below, including the default, takes the length from
    ''' AI_Einstellungen.LenLiefNr, so m_iLenLiefNr is always replaced here.
    ''' </summary>
    Public Sub New(Optional ByVal iLenLiefNr As Integer = 0)
        If (iLenLiefNr > 0) Then
            Me.m_iLenLiefNr = iLenLiefNr
        Else
            Me.m_iLenLiefNr = AI_Einstellungen.LenLiefNr
        End If
        Me.m_slistLieferantInfos = New SortedList(Of String, CLieferantInfo)
    End Sub     'New

    Public Function holeLieferantName1(ByVal strLieferantNr As String, _
                                       Optional ByVal strMandant As String = "") As String
        ' Normalizing makes inputs with the same HISValInt result share one cache key, so
        ' differently written forms of one number are read only once.
        strLieferantNr = MiroRo.StrZero(HISValInt(strLieferantNr), Me.m_iLenLiefNr)
        ' OrElse skips the list test when the supplier is missing; a supplier already cached for
        ' another client is still loaded again for this client.
        If (Not Me.m_slistLieferantInfos.ContainsKey(strLieferantNr) OrElse _
            Not Me.m_slistLieferantInfos(strLieferantNr).Name1List.ContainsKey(strMandant)) Then
            Me.holeLieferantInfos(strLieferantNr, strMandant)
        End If
        Return Me.m_slistLieferantInfos.Item(strLieferantNr).Name1(strMandant)
    End Function      'holeLieferantName1

    Public Function holeLieferantZusatz(ByVal strLieferantNr As String, _
                                        Optional ByVal strMandant As String = "") As String
        strLieferantNr = MiroRo.StrZero(HISValInt(strLieferantNr), Me.m_iLenLiefNr)
        If (Not Me.m_slistLieferantInfos.ContainsKey(strLieferantNr) OrElse _
            Not Me.m_slistLieferantInfos(strLieferantNr).ZusatzList.ContainsKey(strMandant)) Then
            Me.holeLieferantInfos(strLieferantNr, strMandant)
        End If
        Return Me.m_slistLieferantInfos.Item(strLieferantNr).Zusatz(strMandant)
    End Function      'holeLieferantZusatz

    Public Function holeLieferantReklaRabatt(ByVal strLieferantNr As String, _
                                             Optional ByVal strMandant As String = "") As Double
        strLieferantNr = MiroRo.StrZero(HISValInt(strLieferantNr), Me.m_iLenLiefNr)
        If (Not Me.m_slistLieferantInfos.ContainsKey(strLieferantNr) OrElse _
            Not Me.m_slistLieferantInfos(strLieferantNr).ReklaRabattList.ContainsKey(strMandant)) Then
            Me.holeLieferantInfos(strLieferantNr, strMandant)
        End If
        Return Me.m_slistLieferantInfos.Item(strLieferantNr).ReklaRabatt(strMandant)
    End Function      'holeLieferantReklaRabatt

    ''' <summary>
    ''' Reads the record first and only then adds the cache entries, so a failure while reading
    ''' leaves nothing cached and the next call tries again.
    ''' </summary>
    Private Sub holeLieferantInfos(ByVal strLieferantNr As String, _
                                   ByVal strMandant As String)
        Dim strName1 As String = MiroRo.cgText_UNBEKANNT
        Dim strZusatz As String = ""
        Dim dReklaRab As Double = 0.0
        ' A number whose HISValInt is 0 is not looked up and caches empty texts and a ReklaRabatt
        ' of 0, not cgText_UNBEKANNT.
        If (HISValInt(strLieferantNr) <> 0) Then
            '-- Lieferant finden
            If (strMandant = "") Then
                ' Without a client the record comes from AI_Lieferant.getObject; a record that
                ' fails istGueltig keeps the defaults, so Name1 is cgText_UNBEKANNT, Zusatz empty
                ' and ReklaRabatt 0.
                Using lief As AI_Lieferant = AI_Lieferant.getObject(strLieferantNr)
                    If (lief.istGueltig) Then
                        strName1 = lief.getName1.Trim
                        strZusatz = lief.getZusatz.Trim
                        dReklaRab = lief.getReklaRab
                    End If
                End Using      'lief
            Else
                ' With a client the record is built by the AI_Lieferant constructor taking client
                ' and number, with the same istGueltig fallback.
                Using lief As AI_Lieferant = New AI_Lieferant(strMandant, strLieferantNr)
                    If (lief.istGueltig) Then
                        strName1 = lief.getName1.Trim
                        strZusatz = lief.getZusatz.Trim
                        dReklaRab = lief.getReklaRab
                    End If
                End Using      'lief
            End If
        Else
            strName1 = ""
            strZusatz = ""
            dReklaRab = 0.0
        End If
        If (Not Me.m_slistLieferantInfos.ContainsKey(strLieferantNr)) Then
            Me.m_slistLieferantInfos.Add(strLieferantNr, _
                                         New CLieferantInfo(strLieferantNr))
        End If
        ' Add throws ArgumentException on a duplicate key, so this relies on being reached only
        ' when the client is missing from the list the caller checked; because all three lists are
        ' filled together here, that holds for the other two as well.
        Me.m_slistLieferantInfos.Item(strLieferantNr).Name1List.Add(strMandant, _
                                                                     strName1)
        Me.m_slistLieferantInfos.Item(strLieferantNr).ZusatzList.Add(strMandant, _
                                                                     strZusatz)
        Me.m_slistLieferantInfos.Item(strLieferantNr).ReklaRabattList.Add(strMandant, _
                                                                          dReklaRab)
    End Sub      'holeLieferantInfos

End Class     'CLieferantInfos
End Namespace
