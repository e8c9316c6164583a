' Accesses stock-correction records in bkorrprt: article, branch, type, date and time, user,
' station, reason, value sums, and one quantity per size column begr1..begrN. N comes from
' getMaxGr("begr"), which runs when the file is opened through this class's OeffneDatei, and is
' cached in m_iMaxGr. The size accessors, SumMenge and LadeMenge all use m_iMaxGr as their upper
' bound. Until that open has run, m_iMaxGr is 0, so size reads return 0 or "", writes are dropped,
' the sum is 0 and LadeMenge copies nothing.
Namespace HISDatenbanken_TaldeVik_VB

Public Class CTaldeVik_BestandsKorrekturen
    Inherits CTaldeVik_Datenbank

    ''' <summary>
    ''' Highest size index that has a begr column, cached from getMaxGr; it stays 0 until
    ''' OeffneDatei below runs.
    ''' </summary>
    Private m_iMaxGr As Short

    Public Sub New()
        ' Table and index are both bkorrprt; the constructor does not set m_iMaxGr.
        MyBase.New("bkorrprt", "bkorrprt")

    End Sub

    ''' <summary>
    ''' Overloads with the base signature hides the base method only for calls made through this
    ''' type. A call through a CTaldeVik_Datenbank reference runs the base version and leaves
    ''' m_iMaxGr at 0.
    ''' </summary>
    Public Overloads Function OeffneDatei(Optional ByVal bOpenMode As Boolean = False, _
                                          Optional ByVal strDateiPfad As String = "", _
                                          Optional ByVal bExclusive As Boolean = False, _
                                          Optional ByVal strIndexName As String = "", _
                                          Optional ByVal bNurLesen As Boolean = False) As Integer


        OeffneDatei = MyBase.OeffneDatei(bOpenMode, strDateiPfad, bExclusive, strIndexName, bNurLesen)
        ' getMaxGr runs whatever the open returned, and the open's result is passed back unchanged
        ' as this function's value.
        m_iMaxGr = Me.getMaxGr("begr")

    End Function

    ''' <summary>
    ''' Adds begr1 through begrN of the current record through FeldBEGR. With N = 3 and quantities
    ''' 2, 0 and 5 the sum is 7; with N = 0 the loop never runs and the result is 0.
    ''' </summary>
    ReadOnly Property SumMenge() As Integer
        Get
            Dim iSum As Integer
            Dim i As Short

            For i = 1 To m_iMaxGr
                iSum = iSum + Me.FeldBEGR(i)
            Next i

            SumMenge = iSum

        End Get
    End Property

    Public Property FeldIArtNr() As String
        Get
            Return GetStringFeld("iartnr")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("iartnr", Value)
        End Set
    End Property

    Public Property FeldFiliale() As String
        Get
            Return GetStringFeld("filiale")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("filiale", Value)
        End Set

    End Property

    ''' <summary>
    ''' The correction type is an Integer column, read and written without any range check.
    ''' </summary>
    Public Property FeldArt() As Integer
        Get
            Return GetIntFeld("art")
        End Get
        Set(ByVal Value As Integer)
            SetIntFeld("art", Value)
        End Set
    End Property

    ''' <summary>
    ''' Date and time are stored in separate columns: datum as a Date and uhrzeit as a string.
    ''' </summary>
    Public Property FeldDatum() As Date
        Get
            Return GetDateFeld("datum")
        End Get
        Set(ByVal Value As Date)
            SetDateFeld("datum", Value)
        End Set
    End Property

    Public Property FeldUhrzeit() As String
        Get
            Return GetStringFeld("uhrzeit")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("uhrzeit", Value)
        End Set
    End Property

    Public Property FeldBenutzer() As String
        Get
            Return GetStringFeld("benutzer")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("benutzer", Value)
        End Set
    End Property

    Public Property FeldStationsNr() As String
        Get
            Return GetStringFeld("station")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("station", Value)
        End Set
    End Property

    Public Property FeldGrund() As String
        Get
            Return GetStringFeld("grund")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("grund", Value)
        End Set
    End Property

    ''' <summary>
    ''' Each value sum has a separate fm_* counterpart for the mandant. The plain and fm_ columns
    ''' are independent, and neither is derived from the other here.
    ''' </summary>
    Public Property FeldEKBruttoSum() As Double
        Get
            Return GetDoubleFeld("ekb_sum")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("ekb_sum", Value)
        End Set
    End Property

    Public Property FeldEKBruttoSumMandant() As Double
        Get
            Return GetDoubleFeld("fm_ekb_sum")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("fm_ekb_sum", Value)
        End Set
    End Property

    Public Property FeldEKNettoSum() As Double
        Get
            Return GetDoubleFeld("ekn_sum")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("ekn_sum", Value)
        End Set
    End Property

    Public Property FeldEKNettoSumMandant() As Double
        Get
            Return GetDoubleFeld("fm_ekn_sum")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("fm_ekn_sum", Value)
        End Set
    End Property

    Public Property FeldVK1Sum() As Double
        Get
            Return GetDoubleFeld("vk1_sum")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("vk1_sum", Value)
        End Set
    End Property

    Public Property FeldVK1SumMandant() As Double
        Get
            Return GetDoubleFeld("fm_vk1_sum")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("fm_vk1_sum", Value)
        End Set
    End Property

    Public Property FeldVKAktSum() As Double
        Get
            Return GetDoubleFeld("vk_akt_sum")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("vk_akt_sum", Value)
        End Set
    End Property

    Public Property FeldVKAktSumMandant() As Double
        Get
            Return GetDoubleFeld("fm_vka_sum")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("fm_vka_sum", Value)
        End Set
    End Property

    ''' <summary>
    ''' Default indexed property, so obj(i) returns the text of column "begr" &amp; i, for example
    ''' begr3 for i = 3. An index above m_iMaxGr returns "" without reading the record.
    ''' </summary>
    Default Public ReadOnly Property FeldBEGRStr(ByVal iGroesse As Short) As String
        Get
            If (iGroesse <= m_iMaxGr) Then
                Return GetStringFeld("begr" & iGroesse)
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Integer view of the same begr columns. With m_iMaxGr = 4, FeldBEGR(5) reads as 0 and
    ''' assigning to it does nothing.
    ''' </summary>
    Public Property FeldBEGR(ByVal iGroesse As Integer) As Integer
        Get
            If (iGroesse <= m_iMaxGr) Then
                Return GetIntFeld("begr" & iGroesse)
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Integer)
            If (iGroesse <= m_iMaxGr) Then
                SetIntFeld("begr" & iGroesse, Value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Copies begr1..begrN into viBestand(1..N) and leaves element 0 and any higher elements
    ''' untouched. The array must already have an upper bound of at least m_iMaxGr, because it is
    ''' not resized here.
    ''' </summary>
    Public Sub LadeMenge(ByRef viBestand() As Integer)
        Dim i As Short

        For i = 1 To m_iMaxGr
            viBestand(i) = GetIntFeld("begr" & i)
        Next i
    End Sub
    
End Class
End Namespace
