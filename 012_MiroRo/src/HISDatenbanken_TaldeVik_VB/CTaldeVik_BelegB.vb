' Wraps the belegb table as a record cursor inherited from CTaldeVik_Datenbank, with one typed
' property per column and a lookup that finds or creates the row for a Kasse. SucheKasse moves the
' shared record position of the base class. The Feld properties then read and write whichever row
' it leaves current: the matching row on success, or a freshly appended one otherwise. Date and
' time columns are exposed as plain strings, and counters and flags as integers.
Imports MiroRo.globale_Funktionen

Namespace HISDatenbanken_TaldeVik_VB
    Public Class CTaldeVik_BelegB
        Inherits CTaldeVik_Datenbank
        ''' <summary>
        ''' Unlike the other tables here, the second base constructor argument is an empty string.
        ''' The only lookup in this class walks the rows one by one instead of seeking by a key.
        ''' </summary>
        Public Sub New()
            MyBase.New("belegb", "")
        End Sub

        ''' <summary>
        ''' Scans from the first row with Skip(1) until EOF and stops at the first row whose filiale
        ''' equals strKasse exactly. The cost therefore grows with table size, and only the first of
        ''' several rows with the same Kasse is ever found. Returns True when found and leaves that
        ''' row current.
        ''' </summary>
        Public Function SucheKasse(ByVal strKasse As String) As Boolean
            Dim bResult As Boolean = False

            GoTop()
            While (Not EOF())
                If (FeldKasse = strKasse) Then
                    bResult = True
                    Exit While
                Else
                    Skip(1)
                End If
            End While

            ' On a miss the scan has run to EOF. A blank row is appended and given the Kasse and
            ' verbucht -1, so the caller gets False but still has a current row to fill in.
            If (Not bResult) Then
                AppendBlank()
                FeldKasse = strKasse
                FeldVerbucht = -1
            End If

            Return bResult
        End Function

        ''' <summary>
        ''' These date and time values are string columns; nothing here parses or checks their
        ''' format, and the value is written exactly as given.
        ''' </summary>
        Public Property FeldKUmlDat() As String
            Get
                Return GetStringFeld("kumldat")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("kumldat", Value)
            End Set
        End Property
        Public Property FeldKUmlZeit() As String
            Get
                Return GetStringFeld("kumlzeit")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("kumlzeit", Value)
            End Set
        End Property
        Public Property FeldLAufBuch() As String
            Get
                Return GetStringFeld("laufbuch")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("laufbuch", Value)
            End Set
        End Property
        ''' <summary>
        ''' The Kasse lives in the column named filiale, and SucheKasse compares against this
        ''' property.
        ''' </summary>
        Public Property FeldKasse() As String
            Get
                Return GetStringFeld("filiale")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("filiale", Value)
            End Set
        End Property
        ''' <summary>
        ''' Integer column; SucheKasse writes -1 into it on every row it creates.
        ''' </summary>
        Public Property FeldVerbucht() As Integer
            Get
                Return GetIntFeld("verbucht")
            End Get
            Set(ByVal Value As Integer)
                SetIntFeld("verbucht", Value)
            End Set
        End Property
        Public Property FeldEingBuch() As Integer
            Get
                Return GetIntFeld("eing_buch")
            End Get
            Set(ByVal Value As Integer)
                SetIntFeld("eing_buch", Value)
            End Set
        End Property
        Public Property FeldKundDat() As String
            Get
                Return GetStringFeld("kunddat")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("kunddat", Value)
            End Set
        End Property
        Public Property FeldKundZeit() As String
            Get
                Return GetStringFeld("kundzeit")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("kundzeit", Value)
            End Set
        End Property
        Public Property FeldWVBuch() As Integer
            Get
                Return GetIntFeld("wv_buch")
            End Get
            Set(ByVal Value As Integer)
                SetIntFeld("wv_buch", Value)
            End Set
        End Property
        Public Property FeldEtikBuch() As Integer
            Get
                Return GetIntFeld("etikbuch")
            End Get
            Set(ByVal Value As Integer)
                SetIntFeld("etikbuch", Value)
            End Set
        End Property
        Public Property FeldWEingBuch() As Integer
            Get
                Return GetIntFeld("weingbuch")
            End Get
            Set(ByVal Value As Integer)
                SetIntFeld("weingbuch", Value)
            End Set
        End Property
        Public Property FeldLReklaBuch() As Integer
            Get
                Return GetIntFeld("lreklabuch")
            End Get
            Set(ByVal Value As Integer)
                SetIntFeld("lreklabuch", Value)
            End Set
        End Property
        Public Property FeldStempDat() As String
            Get
                Return GetStringFeld("stempdat")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("stempdat", Value)
            End Set
        End Property
        Public Property FeldStempZeit() As String
            Get
                Return GetStringFeld("stempzeit")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("stempzeit", Value)
            End Set
        End Property
        ''' <summary>
        ''' Column names in this pair are shortened (kundsamdat, kundsamzei), so they differ in
        ''' spelling from the property names.
        ''' </summary>
        Public Property FeldKundSammDat() As String
            Get
                Return GetStringFeld("kundsamdat")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("kundsamdat", Value)
            End Set
        End Property
        Public Property FeldKundSammZeit() As String
            Get
                Return GetStringFeld("kundsamzei")
            End Get
            Set(ByVal Value As String)
                SetStringFeld("kundsamzei", Value)
            End Set
        End Property
    End Class
End Namespace
