
' Gives typed access to rows of the lastschr table, which is opened with the index of the same
' name. Most properties pass values straight to the matching Get or Set accessor for integer,
' double, date or string fields. The account number is the exception: it is stored as text and
' converted through Val and CLng when read. The class defines no search method of its own.
Namespace HISDatenbanken_TaldeVik_VB
Public Class CTaldeVik_Lastschriften
    Inherits CTaldeVik_Datenbank

    Public Sub New()
        MyBase.New("lastschr", "lastschr")

    End Sub

    Public Property FeldKonto As Long
        Get
            ' Val reads the leading numeric part and ignores blanks. So "0012345" gives 12345, an
            ' empty field gives 0, and any text ends the number at its first non-digit.
            Return (CLng(Val(GetStringFeld("konto"))))
        End Get
        Set
            ' Written as the plain decimal form of the Long, with no padding or leading zeros.
            SetStringFeld("konto", CStr(Value))
        End Set
    End Property

    ''' <summary>
    ''' An integer field, while konto in the same row is text.
    ''' </summary>
    Public Property FeldBLZ As Integer
        Get
            Return (GetIntFeld("blz"))
        End Get
        Set
            SetIntFeld("blz", Value)
        End Set
    End Property

    ''' <summary>
    ''' Same field name as the counter that CTaldeVik_Konten.NeueLSDiskettenNr advances.
    ''' </summary>
    Public Property FeldDiskNr As Integer
        Get
            Return GetIntFeld("disk_nr")
        End Get
        Set(value As Integer)
            SetIntFeld("disk_nr", value)
        End Set
    End Property

    ''' <summary>
    ''' An integer here, but a string in CTaldeVik_Kunden.
    ''' </summary>
    Public Property FeldArt As Integer
        Get
            Return GetIntFeld("art")
        End Get
        Set(value As Integer)
            SetIntFeld("art", value)
        End Set
    End Property

    Public Property FeldDatum As Date
        Get
            Return GetDateFeld("datum")
        End Get
        Set(value As Date)
            SetDateFeld("datum", value)
        End Set
    End Property

    Public Property FeldNummer As String
        Get
            Return (GetStringFeld("nummer"))
        End Get
        Set(value As String)
            SetStringFeld("nummer", value)
        End Set
    End Property

    Public Property FeldBetrag As Double
        Get
            Return GetDoubleFeld("betrag")
        End Get
        Set(value As Double)
            SetDoubleFeld("betrag", value)
        End Set
    End Property

    Public Property FeldFiliale As String
        Get
            Return (GetStringFeld("filiale"))
        End Get
        Set(value As String)
            SetStringFeld("filiale", value)
        End Set
    End Property

    Public Property FeldKarte As String
        Get
            Return (GetStringFeld("karte"))
        End Get
        Set(value As String)
            SetStringFeld("karte", value)
        End Set
    End Property

    Public Property FeldKasse As String
        Get
            Return (GetStringFeld("kasse"))
        End Get
        Set(value As String)
            SetStringFeld("kasse", value)
        End Set
    End Property

    Public Property FeldInWaehrung As String
        Get
            Return (GetStringFeld("inwaehrung"))
        End Get
        Set(value As String)
            SetStringFeld("inwaehrung", value)
        End Set
    End Property

End Class
End Namespace
