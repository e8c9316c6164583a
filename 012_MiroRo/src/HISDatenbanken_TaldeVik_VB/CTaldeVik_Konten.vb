' Holds account data in the konten table, which is opened with an empty index name. It also hands
' out consecutive direct-debit disk numbers from a counter in the top row. NeueLSDiskettenNr moves
' to that row, raises its disk_nr by one and returns the raised value. The account and bank code
' setters trim their input and bring it to a fixed width through padl.
Namespace HISDatenbanken_TaldeVik_VB
Public Class CTaldeVik_Konten
    Inherits CTaldeVik_Datenbank

    Public Sub New()
        MyBase.New("konten", "")
    End Sub

    Public Function NeueLSDiskettenNr() As Integer

        ' The counter lives in whichever row GoTop reaches, and the row the cursor was on before
        ' is left. With a stored value of 41 the method returns 42.
        GoTop()
        FeldDiskettenNr = FeldDiskettenNr + 1

        Return FeldDiskettenNr

    End Function

    Public Property FeldKontoNr() As String
        Get
            Return (GetStringFeld("akto"))
        End Get
        Set
            ' Trimming first means " 123 " and "123" are stored identically at width 10.
            SetStringFeld("akto", globale_Funktionen.padl(Value.Trim, 10))
        End Set
    End Property

    Public Property FeldBLZ() As String
        Get
            Return (GetStringFeld("ablz"))
        End Get
        Set
            ' Applies the same trimming rule to the bank code, at width 8.
            SetStringFeld("ablz", globale_Funktionen.padl(Value.Trim, 8))
        End Set
    End Property

    Public Property FeldBestand() As String
        Get
            Return (GetStringFeld("bestand"))
        End Get
        Set
            SetStringFeld("bestand", Value)
        End Set
    End Property

    Public Property FeldText() As String
        Get
            Return (GetStringFeld("text"))
        End Get
        Set
            SetStringFeld("text", Value)
        End Set
    End Property

    Public Property FeldLastText() As String
        Get
            Return (GetStringFeld("last_text"))
        End Get
        Set
            SetStringFeld("last_text", Value)
        End Set
    End Property

    Public Property FeldBank() As String
        Get
            Return (GetStringFeld("abank"))
        End Get
        Set
            SetStringFeld("abank", Value)
        End Set
    End Property

    Public Property FeldOrt() As String
        Get
            Return (GetStringFeld("aort"))
        End Get
        Set
            SetStringFeld("aort", Value)
        End Set
    End Property

    Public Property FeldName0() As String
        Get
            Return (GetStringFeld("aname0"))
        End Get
        Set
            SetStringFeld("aname0", Value)
        End Set
    End Property

    Public Property FeldName1() As String
        Get
            Return (GetStringFeld("aname1"))
        End Get
        Set
            SetStringFeld("aname1", Value)
        End Set
    End Property

    ''' <summary>
    ''' This is the counter advanced by NeueLSDiskettenNr.
    ''' </summary>
    Public Property FeldDiskettenNr() As Integer
        Get
            Return (GetIntFeld("disk_nr"))
        End Get
        Set
            SetIntFeld("disk_nr", Value)
        End Set
    End Property

End Class
End Namespace
