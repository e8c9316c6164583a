' Record access to the containr dbf, with one search method per index: container ID, delivery
' note, ILN and order number. Each search first switches the current index with SetzeIndex, so the
' record pointer and the order of later Skip calls follow the index of the last search. The typed
' properties read and write the named fields of the current record.
Namespace HISDatenbanken_TaldeVik_VB
Public Class CTaldeVik_Container
    Inherits CTaldeVik_Datenbank

    Public Sub New()
        ' Opens the containr table with cont_id as its index name.
        MyBase.New("containr", "cont_id")
    End Sub

    Public Function SucheContainer(strID As String) As Boolean
        SetzeIndex("cont_id")
        ' True only when HISSeek reports __r4success; the record pointer is left wherever the seek
        ' put it.
        SucheContainer = HISSeek(strID) = TaldeVik.DBCode.__r4success
    End Function

    ''' <summary>
    ''' Scans the records that share one container ID, in cont_id order, until one has both the
    ''' article number and the size; an empty ID returns False without moving.
    ''' </summary>
    Public Function SucheContainerArtikelGroessenindex(strID As String, strIArtNr As String, strGroessenindex As String) As Boolean
        Dim bArtikelGroessengefunden As Boolean = False
        If strID <> "" Then
            ' Artikel vorhanden ?
            SetzeIndex("cont_id")
            ' The seek result is not checked; the FeldID comparison in the loop ends the scan at
            ' once if the seek landed on another container.
            HISSeek(strID)
            Do While Not bArtikelGroessengefunden AndAlso Not EOF() AndAlso FeldID = strID
                If FeldIartNr = strIArtNr AndAlso
                    FeldGroesse = strGroessenindex Then
                    bArtikelGroessengefunden = True
                Else
                    Skip(1)
                End If
            Loop
        End If
        Return bArtikelGroessengefunden
    End Function

    Public Function SucheLieferschein(strLieferscheinNr As String) As Boolean
        SetzeIndex("cont_ls")
        ' The note number is upper-cased and padded to the field width, e.g. "ab12" with a
        ' 10-character field becomes "AB12      ".
        SucheLieferschein = HISSeek(strLieferscheinNr.ToUpper.PadRight(FeldLieferscheinNr.Length)) = TaldeVik.DBCode.__r4success
    End Function

    Public Function SucheILN(strILN As String) As Boolean
        SetzeIndex("cont_iln")
        SucheILN = HISSeek(strILN) = TaldeVik.DBCode.__r4success
    End Function

    Public Function SucheILNLieferschein(strILN As String, strLieferscheinNr As String) As Boolean
        SetzeIndex("cont_iln")
        ' ILN and delivery note are concatenated without padding to form a single key on the
        ' cont_iln index.
        SucheILNLieferschein = HISSeek(strILN & strLieferscheinNr) = TaldeVik.DBCode.__r4success
    End Function

    Public Function SucheAuftragNr(strAuftragNr As String) As Boolean
        SetzeIndex("cont_auf")
        SucheAuftragNr = HISSeek(strAuftragNr) = TaldeVik.DBCode.__r4success
    End Function

    ' ************************************** Lesen ***************************************
    Public Property FeldTyp() As String
        Get
            FeldTyp = GetStringFeld("typ")
        End Get
        Set(value As String)
            SetStringFeld("typ", value)
        End Set
    End Property

    Public Property FeldIartNr() As String
        Get
            FeldIartNr = GetStringFeld("iartnr")
        End Get
        Set(value As String)
            SetStringFeld("iartnr", value)
        End Set
    End Property

    Public Property FeldGroesse() As String
        Get
            FeldGroesse = GetStringFeld("groesse")
        End Get
        Set(value As String)
            SetStringFeld("groesse", value)
        End Set
    End Property

    Public Property FeldMenge() As Integer
        Get
            FeldMenge = GetIntFeld("menge")
        End Get
        Set(value As Integer)
            SetIntFeld("menge", value)
        End Set
    End Property

    Public Property FeldID() As String
        Get
            FeldID = GetStringFeld("id")
        End Get
        Set(value As String)
            SetStringFeld("id", value)
        End Set
    End Property

    Public Property FeldLieferscheinNr() As String
        Get
            FeldLieferscheinNr = GetStringFeld("lschein")
        End Get
        Set(value As String)
            SetStringFeld("lschein", value)
        End Set
    End Property

    Public Property FeldAuftragsNummer() As String
        Get
            FeldAuftragsNummer = GetStringFeld("auftragnr")
        End Get
        Set(value As String)
            SetStringFeld("auftragnr", value)
        End Set
    End Property

    Public Property FeldAuftragsNummerKunde() As String
        Get
            FeldAuftragsNummerKunde = GetStringFeld("auftragnrk")
        End Get
        Set(value As String)
            SetStringFeld("auftragnrk", value)
        End Set
    End Property

    Public Property FeldILN() As String
        Get
            FeldILN = GetStringFeld("iln")
        End Get
        Set(value As String)
            SetStringFeld("iln", value)
        End Set
    End Property

    Public Property FeldImportID() As String
        Get
            FeldImportID = GetStringFeld("import_id")
        End Get
        Set(value As String)
            SetStringFeld("import_id", value)
        End Set
    End Property

    Public Property FeldBearbeitet() As String
        Get
            FeldBearbeitet = GetStringFeld("bearbeitet")
        End Get
        Set(value As String)
            SetStringFeld("bearbeitet", value)
        End Set
    End Property

    ''' <summary>
    ''' Read-only: the branch of a container record cannot be set through this class.
    ''' </summary>
    Public ReadOnly Property FeldFiliale() As String
        Get
            FeldFiliale = CStr(GetStringFeld("filiale"))
        End Get
    End Property

End Class
End Namespace
