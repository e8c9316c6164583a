' Wraps two tables keyed by reklam_nr. CTaldeVik_RVFil reads and writes numbered size quantities
' gr1, gr2 and so on of rv_fil records. CTaldeVik_RVRekla exposes the columns of rv_rekla records
' and computes the next reclamation number for a station. Both inherit the cursor model of
' CTaldeVik_Datenbank, where a seek positions the current record and the Feld members act on it.
' Quantities use the same stored form as in the artbest wrapper: right-aligned text of fixed
' width, empty for zero.
Namespace CalteLin_TaldeVik_VB
Public Class CTaldeVik_RVFil
    Inherits CTaldeVik_Datenbank
    ''' <summary>
    ''' Count of gr size columns cached by OeffneDatei. FeldGR checks sizes against it, so before
    ''' opening every size reads 0 and writes are ignored.
    ''' </summary>
    Private m_iMaxGr As Short

    Public Sub New()
        MyBase.New("rv_fil", "rv_fil")
    End Sub
    Public Overloads Function OeffneDatei(Optional ByVal bOpenMode As Boolean = False, Optional ByVal strDateiPfad As String = "", Optional ByVal bExclusive As Boolean = False, Optional ByVal strIndexName As String = "", Optional ByVal bNurLesen As Boolean = False) As Integer
        OeffneDatei = MyBase.OeffneDatei(bOpenMode, strDateiPfad, bExclusive, strIndexName, bNurLesen)
        m_iMaxGr = getMaxGr("gr")
    End Function

    ''Suchen eines Wareneingangsatz per Reklamations-Nummer
    ''Input: Allgemeine Eingabeliste, Reklamations-Nummer
    ''Output: gefundener Satz
    Public Function SucheReklamNr(ByVal strReklamNr As String) As Boolean
        ' No index is chosen here, so the seek runs on whichever index is currently active.
        SucheReklamNr = (HISSeek(strReklamNr) = TaldeVik.DBCode.__r4success)
    End Function

    Public Property FeldReklamNr() As String
        Get
            Return GetStringFeld("reklam_nr")
        End Get
        Set(ByVal value As String)
            SetStringFeld("reklam_nr", value)
        End Set
    End Property
    Public Property FeldFiliale() As String
        Get
            Return GetStringFeld("filiale")
        End Get
        Set(ByVal value As String)
            SetStringFeld("filiale", value)
        End Set
    End Property
    ''' <summary>
    ''' Reading and writing a size quantity are an overloaded function and sub rather than a
    ''' property. The write keeps the field's text width and stores 0 as an empty string, so "  3"
    ''' set to 10 becomes " 10".
    ''' </summary>
    Public Function FeldGR(ByVal iGroesse As Short) As Integer
        If iGroesse <= m_iMaxGr Then
            Return GetIntFeld("gr" & iGroesse)
        Else
            Return 0
        End If
    End Function
    Public Sub FeldGR(ByVal iGroesse As Short, ByVal iMenge As Integer)
        Dim iLen As Integer
        If iGroesse <= m_iMaxGr Then
            iLen = GetStringFeld("gr" & iGroesse).Length
            If iMenge = 0 Then
                SetStringFeld("gr" & iGroesse, "")
            Else
                SetStringFeld("gr" & iGroesse, CStr(iMenge).PadLeft(iLen))
            End If
        End If
    End Sub

End Class
Public Class CTaldeVik_RVRekla
    Inherits CTaldeVik_Datenbank
    Public Sub New()
        MyBase.New("rv_rekla", "rv_rekla")
    End Sub

    ''Neue Reklamationsnummer generieren
    ''Input: Allgemeine Eingabeliste
    ''Output: neue Reklamationsnummer
    ''Reihenfolge 3stellige Stationsnummer, 4 stellige Reklamationsnummer
    Public Function HoleNaechsteReklamNr(ByVal iStationsNr As Short) As String
        Dim iReklamNr As Integer

        SetzeIndex("rv_rekla") 'jetzt habe ich Reklamationsnummer vorliegen

        If HISSeek(StrZero(iStationsNr, 3)) <> TaldeVik.DBCode.__r4success Then
            'kein Eintrag auf Station mit Stationsnummer
            iReklamNr = 1
        Else
            ' When the seek on the next station's prefix returns __r4bof, the counter becomes 0
            ' without a step back.
            If HISSeek(StrZero(iStationsNr + 1, 3)) <> TaldeVik.DBCode.__r4bof Then
                Skip(-1)
                'vom aktuellen Satz die Reklamationsnummer incrementieren
                If FeldRaklamNr.Substring(0, 3) = StrZero(iStationsNr, 3) Then
                    ' Everything after the three-digit prefix is parsed with CInt, so that part
                    ' must be numeric.
                    iReklamNr = CInt(FeldRaklamNr.Substring(3)) + 1
                Else
                    iReklamNr = 0
                End If
            Else
                'letzte Station oder keine Station mehr
                iReklamNr = 0
            End If

        End If
        ' The counter width comes from the length of reklam_nr on the current record, so the
        ' result matches the stored field width.
        Return StrZero(iStationsNr, 3) & StrZero(iReklamNr, FeldRaklamNr.Length - 3)
    End Function

    Public Property FeldIArtNr() As String
        Get
            Return GetStringFeld("iartnr")
        End Get
        Set(ByVal strIartNr As String)
            SetStringFeld("iartnr", strIartNr)
        End Set
    End Property
    Public Property FeldLieferant() As String
        Get
            Return GetStringFeld("lieferant")
        End Get
        Set(ByVal strLieferant As String)
            SetStringFeld("lieferant", strLieferant)
        End Set
    End Property
    Public Property FeldFirma() As String
        Get
            Return GetStringFeld("firma")
        End Get
        Set(ByVal strFirma As String)
            SetStringFeld("firma", strFirma)
        End Set
    End Property
    Public Property FeldRaklamNr() As String
        Get
            Return GetStringFeld("reklam_nr")
        End Get
        Set(ByVal strReklamnr As String)
            SetStringFeld("reklam_nr", strReklamnr)
        End Set
    End Property
    Public Property FeldTermin() As Date
        Get
            Return GetDateFeld("termin")
        End Get
        Set(ByVal wert As Date)
            SetDateFeld("termin", wert)
        End Set
    End Property
    Public Property FeldEigeneNr() As String
        Get
            Return GetStringFeld("eig_nr")
        End Get
        Set(ByVal strEigeneNr As String)
            SetStringFeld("eig_nr", strEigeneNr)
        End Set
    End Property
    Public Property FeldKundenNr() As String
        Get
            Return GetStringFeld("kund_nr")
        End Get
        Set(ByVal strKundenNr As String)
            SetStringFeld("kund_nr", strKundenNr)
        End Set
    End Property
    Public Property FeldTextIntern() As String
        Get
            Return GetMemoFeld("intern_txt")
        End Get
        Set(ByVal wert As String)
            SetMemoFeld("intern_txt", wert)
        End Set
    End Property
    '-- Reklamation an Mindestbestand gekoppelt
    Public Property FeldBestandMin() As Boolean
        Get
            ' Stored as a boolean column and read through GetBoolFeld, unlike the text-based
            ' fields around it.
            Return GetBoolFeld("bestandmin")
        End Get
        Set(ByVal value As Boolean)
            SetBoolFeld("bestandmin", value)
        End Set
    End Property
    Public Property FeldStatus() As String
        Get
            Return GetStringFeld("status")
        End Get
        Set(ByVal value As String)
            SetStringFeld("status", value)
        End Set
    End Property
    '-- Erfassungsdaten
    Public Property FeldFirstUser() As String
        Get
            Return GetStringFeld("firstuser")
        End Get
        Set(ByVal wert As String)
            SetStringFeld("firstuser", wert)
        End Set
    End Property
    Public Property FeldLastUser() As String
        Get
            Return GetStringFeld("lastuser")
        End Get
        Set(ByVal wert As String)
            SetStringFeld("lastuser", wert)
        End Set
    End Property
    'Datum  
    Public Property FeldErfDat() As Date
        Get
            Return GetDateFeld("erfdat")
        End Get
        Set(ByVal wert As Date)
            SetDateFeld("erfdat", wert)
        End Set
    End Property
    'Zeit
    Public Property FeldErfZeit() As String
        Get
            Return GetStringFeld("erfzeit")
        End Get
        Set(ByVal wert As String)
            SetStringFeld("erfzeit", wert)
        End Set
    End Property
    'Reklamationstyp
    Public Property FeldTyp() As String
        Get
            ' When GibtEsFeld reports no typ column, reads return an empty string and writes are
            ' dropped without error.
            If GibtEsFeld("typ") Then
                Return GetStringFeld("typ")
            Else
                Return ""
            End If
        End Get
        Set(ByVal wert As String)
            If GibtEsFeld("typ") Then
                SetStringFeld("typ", wert)
            End If
        End Set
    End Property
End Class

End Namespace
