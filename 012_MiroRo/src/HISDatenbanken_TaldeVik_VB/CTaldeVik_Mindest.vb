' Record access to the mindest dbf, holding a minimum stock per article and branch across numbered
' size columns bgr1, bgr2 and so on. OeffneDatei must be called first, because it stores the
' number of size columns that bounds every size-indexed member; before that the bound is 0, so
' sums are 0 and the loaders copy nothing.
Namespace HISDatenbanken_TaldeVik_VB
Public Class CTaldeVik_Mindest
    Inherits CTaldeVik_Datenbank

    Public Sub New()
        MyBase.New("mindest", "mindest")
    End Sub

    Public Overloads Function OeffneDatei(Optional bOpenMode As Boolean = False,
                                 Optional strDateiPfad As String = "",
                                 Optional bExclusive As Boolean = False,
                                 Optional strIndexName As String = "",
                                 Optional bNurLesen As Boolean = False) As Integer

        ' After the base open, getMaxGr("bgr") is stored as the highest size number used by the
        ' other members.
        OeffneDatei = MyBase.OeffneDatei(bOpenMode, strDateiPfad, bExclusive, strIndexName, bNurLesen)

        m_iMaxGr = getMaxGr("bgr")
    End Function

    ''' <summary>
    ''' holt die Summer aller Mindestbeträge
    ''' </summary>
    ''' <returns>Summe Mindest</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SumMindestBestand() As Integer
        Get
            ' Adds the size columns 1 to m_iMaxGr of the current record, e.g. bgr1 = 2, bgr2 = 0,
            ' bgr3 = 5 gives 7.
            For i As Short = 1 To m_iMaxGr
                SumMindestBestand += FeldBGR(i)
            Next
        End Get
    End Property

    ''' <summary>
    ''' sucht einen bestimmten Eintrag
    ''' </summary>
    ''' <param name="strIArtNr"></param>
    ''' <param name="strFiliale"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SucheIartNrFiliale(strIArtNr As String, strFiliale As String) As Boolean
        ' Looks up the concatenation of article number and branch on whatever index is current.
        Return HISSeek(strIArtNr & strFiliale) = TaldeVik.DBCode.__r4success
    End Function

    ''' <summary>
    ''' sucht eine erste vorhandene Filiale
    ''' </summary>
    ''' <param name="strIArtNr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SucheErsteFiliale(strIArtNr As String) As Boolean
        ' Seeks with the article number alone, so the match is the first record in index order for
        ' that article.
        Return HISSeek(strIArtNr) = TaldeVik.DBCode.__r4success
    End Function

    ''' <summary>
    ''' Mindestbestand für alle Größen muss im Array übergeben werden
    ''' </summary>
    ''' <param name="viMindestBestand"></param>
    ''' <remarks></remarks>
    Public Sub LadeMindestBestand(ByRef viMindestBestand() As Integer)
        ' Slots 1 to m_iMaxGr are filled and slot 0 is left untouched, so the array needs at least
        ' m_iMaxGr + 1 elements.
        For i As Short = 1 To m_iMaxGr
            viMindestBestand(i) = GetIntFeld("bgr" & CStr(i))
        Next
    End Sub

    ' ************************************** Lesen ***************************************
    Public Property FeldIArtNr() As String
        Get
            Return GetStringFeld("iartnr")
        End Get
        Set(value As String)
            SetStringFeld("iartnr", value)
        End Set
    End Property

    Public Property FeldFiliale() As String
        Get
            Return GetStringFeld("filiale")
        End Get
        Set(value As String)
            SetStringFeld("filiale", value)
        End Set
    End Property

    ''' <summary>
    ''' Default property, so obj(3) returns the raw text of bgr3; sizes above m_iMaxGr give "".
    ''' </summary>
    Default Public ReadOnly Property FeldBGRStr(iGroesse As Short) As String
        Get
            If iGroesse <= m_iMaxGr Then
                Return GetStringFeld("bgr" & CStr(iGroesse))
            Else
                Return ""
            End If
        End Get
    End Property

    Public ReadOnly Property FeldBGR(iGroesse As Short) As Integer
        Get
            ' Sizes above m_iMaxGr return 0 instead of reading a column that does not exist.
            If iGroesse <= m_iMaxGr Then
                Return GetIntFeld("bgr" & CStr(iGroesse))
            Else
                Return 0
            End If
        End Get
    End Property

    Private m_iMaxGr As Short
    Private nLaengeBGR As Integer

End Class
End Namespace
