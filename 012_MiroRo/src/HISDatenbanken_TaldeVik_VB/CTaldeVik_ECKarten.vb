
' Looks up and edits rows of the eckarten table by bank code and account number, optionally
' prefixed by a client value, or by customer number. Each search first selects a named index with
' setzeIndex. It then builds a fixed-width key from the caller's values and reports whether
' HISSeek returned __r4success, which leaves the current row ready for the Feld properties.
' Account numbers pass through CLng both when searching and when written via FeldKontoNr, so
' search keys and stored values share one form without leading zeros.
Namespace HISDatenbanken_TaldeVik_VB
Public Class CTaldeVik_ECKarten
    Inherits CTaldeVik_Datenbank

    Public Sub New()
        MyBase.New("eckarten", "ecblzkto")
    End Sub

    Public Function SucheKarte(strBLZ As String, strKontoNr As String) As Boolean

        setzeIndex("ecblzkto")
        ' Each key part's width is the length of the string the field getter returns for the
        ' current row. The account number loses its leading zeros before padding, so "0012345"
        ' becomes "12345". A non-numeric account number makes CLng throw instead of the method
        ' returning False.
        Return (HISSeek(strBLZ.PadRight(GetStringFeld("blz").Length) + CStr(CLng(strKontoNr)).PadRight(GetStringFeld("kontonr").Length)) = TaldeVik.DBCode.__r4success)

    End Function

    Public Function SucheMandantKarte(strMandant As String, strBLZ As String, strKontoNr As String) As Boolean

        setzeIndex("ecmblzkt")
        ' Builds the same key as SucheKarte with the client value prepended unpadded, so the
        ' client must already have its stored width.
        Return (HISSeek(strMandant + strBLZ.PadRight(GetStringFeld("blz").Length) + CStr(CLng(strKontoNr)).PadRight(GetStringFeld("kontonr").Length)) = TaldeVik.DBCode.__r4success)

    End Function


    Public Function SucheKontoNr(strKontoNr As String) As Boolean

        setzeIndex("ecktoblz")
        ' The key holds only the normalized account number, with no bank code part.
        Return (HISSeek(CStr(CLng(strKontoNr)).PadRight(GetStringFeld("kontonr").Length)) = TaldeVik.DBCode.__r4success)

    End Function

    Public Function SucheKunde(iKundenNr As Integer) As Boolean

        setzeIndex("eckunde")
        ' The customer number is formatted by StrZero to the width of the kundennr value read from
        ' the current row.
        Return (HISSeek(globale_Funktionen.StrZero(iKundenNr, GetStringFeld("kundennr").Length)) = TaldeVik.DBCode.__r4success)

    End Function

    Public Function SucheMandantKunde(strMandant As String, iKundenNr As Integer) As Boolean

        setzeIndex("ecmakund")
        Return (HISSeek(strMandant + globale_Funktionen.StrZero(iKundenNr, GetStringFeld("kundennr").Length)) = TaldeVik.DBCode.__r4success)

    End Function


    Public Property FeldKontoNr As String
        Get
            Return (GetStringFeld("kontonr"))
        End Get
        Set
            ' Stores the account number in the same form the search methods build, so "000987" is
            ' written as "987".
            SetStringFeld("kontonr", CStr(CLng(Value)))
        End Set
    End Property


    Public Property FeldBLZ As String
        Get
            Return (GetStringFeld("blz"))
        End Get
        Set
            SetStringFeld("blz", Value)
        End Set
    End Property

    Public Property FeldKundenNr As String
        Get
            Return (GetStringFeld("kundennr"))
        End Get
        Set
            Dim iLength As Integer = GetStringFeld("kundennr").Length
            ' The width is read from the field before the new value is written; a non-numeric
            ' value makes CLng throw.
            SetStringFeld("kundennr", StrZero(CLng(Value), iLength))
        End Set
    End Property

    Public Property FeldMandant As String
        Get
            Return (GetStringFeld("mandant"))
        End Get
        Set
            SetStringFeld("mandant", Value)
        End Set
    End Property

    Public Property FeldKaufAnzahl As Integer
        Get
            Return (GetIntFeld("kaufanzahl"))
        End Get
        Set
            SetIntFeld("kaufanzahl", Value)
        End Set
    End Property

    Public Property FeldKaufBetrag As Double
        Get
            Return (GetDoubleFeld("kaufbetrag"))
        End Get
        Set
            SetDoubleFeld("kaufbetrag", Value)
        End Set
    End Property


End Class
End Namespace
