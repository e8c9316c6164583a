

' Records one register's article data (article number, GTIN, product group number and name)
' together with the receipt ID from which each entry applies (BON_ID_AB). The key is
' AI_IARTNR+AI_GROEPOS+BON_ID_AB. SucheHistorieArtikel finds the entry in force for a receipt by
' searching the composite key. When the hit is not exact, it steps back one record, and it retries
' with size 0 if the size-specific search fails. CheckAppendArtikel uses that search and appends a
' new record only when no entry is found or a stored value differs. Key widths and the size format
' are read once from a loaded record and cached in Shared fields.
Namespace Kasse.KassenSichV
Public Class CHISDSFinVK_Historie_ArtikelXXX
    Inherits CHISDatenbank

    ''' <summary>
    ''' Shared caches for every instance and register. A value of 0 or an empty string means not yet
    ''' read.
    ''' </summary>
    Private Shared m_iLaenge_BON_ID_AB As Integer = 0
    Private Shared m_iLaenge_AI_IARTNR As Integer = 0
    Private Shared m_strFormatString_AI_GROEPOS As String = ""
    Private Shared m_iLaenge_AI_GROETXT As Integer = 0


#Region " Konstruktor "
    Private Sub New()
        cDatenbankName = "DSHARXXX"

        ' Index Name+Index Typ, Index Ausdruck mehrere möglich
        cIndexName(0) = "DSHARXXX"
        cIndexAusdruck(0) = "AI_IARTNR+AI_GROEPOS+BON_ID_AB"
    End Sub


    ''' <summary>
    ''' Fills the BON_ID_AB width, the article-number width and the size format before keys are
    ''' built. All three come from the loaded record's field values.
    ''' </summary>
    Private Sub holeLaengeFelder4Index()
        ' Nur beim ersten Mal holen
        If m_iLaenge_BON_ID_AB = 0 Then
            m_iLaenge_BON_ID_AB = FeldBonIDAb.Length
        End If

        holeLaengeFeld_AI_IARTNR()
        holeFormatString_AI_GROEPOS()
    End Sub


    Private Sub holeLaengeFeld_AI_IARTNR()
        ' Nur beim ersten Mal holen
        If m_iLaenge_AI_IARTNR = 0 Then
            m_iLaenge_AI_IARTNR = FeldIArtNr.Length
        End If
    End Sub


    Private Sub holeFormatString_AI_GROEPOS()
        ' Nur beim ersten Mal holen
        If m_strFormatString_AI_GROEPOS = "" Then
            ' For a 3-character field this gives "{0:D03}", so size 2 becomes "002" and size 0
            ' becomes "000".
            m_strFormatString_AI_GROEPOS = String.Format("{{0:D0{0}}}", FeldGroessePos.Length)
        End If
    End Sub


    Public Sub New(ByVal strKasse As String)
        Me.New()

        ' Example: "DSHARXXX" becomes "DSHAR001" for strKasse "001".
        cDatenbankName = cDatenbankName.Replace("XXX", strKasse)

        For i As Integer = 0 To cIndexName.Length - 1
            If cIndexName(i) <> String.Empty Then
                cIndexName(i) = cIndexName(i).Replace("XXX", strKasse)
            End If
        Next
    End Sub
#End Region

#Region "Datenbank: indizierter Zugriff"
    ''' <summary>
    ''' A positive iGroesse is searched first. If that fails, size 0 is tried. With iGroesse 0 or
    ''' less, only one search runs.
    ''' </summary>
    Public Function SucheHistorieArtikel(ByVal strBonID As String, _
                                         ByVal strIArtNr As String, _
                                         ByVal iGroesse As Integer) As Boolean
        Dim bErg As Boolean = SucheHistorieArtikelOhneFallback(strBonID, strIArtNr, iGroesse)
        If Not bErg AndAlso iGroesse > 0 Then
            ' Kein Eintrag für die iGroesse gefunden, suche auch mit Größe = 0
            bErg = SucheHistorieArtikelOhneFallback(strBonID, strIArtNr, 0)
        End If
        Return bErg
    End Function


    Private Function SucheHistorieArtikelOhneFallback(ByVal strBonID As String, _
                                                      ByVal strIArtNr As String, _
                                                      ByVal iGroesse As Integer) As Boolean
        holeLaengeFelder4Index()

        Dim strGroesse As String = String.Format(m_strFormatString_AI_GROEPOS, iGroesse)
        ' Example with widths 6, 3 and 4: article "A7", size 2 and BON ID "B15" give the key "A7
        ' 002B15 ".
        Dim iRC As Integer = Me.SucheRC(strIArtNr.PadRight(m_iLaenge_AI_IARTNR) &
                                        strGroesse &
                                        strBonID.PadRight(m_iLaenge_BON_ID_AB))
        Select Case iRC
            Case HIS.DatenbankRC.Gefunden
                Return True

            ' A non-exact result is tested on the previous record in key order. For example, if
            ' entries start at "B100" and "B200" and the search for "B150" stops on "B200",
            ' stepping back reaches "B100", which qualifies. A nonzero Skip result leaves the
            ' lookup False.
            Case HIS.DatenbankRC.GefundenNichtExakt, HIS.DatenbankRC.GefundenFast
                ' Den nächst niedrigeren Datensatz untersuchen
                If Me.Skip(-1) = 0 Then
                    ' The size comparison uses the raw field text, which matches strGroesse
                    ' because the format pads to the field width.
                    Return (FeldIArtNr.TrimEnd = strIArtNr) AndAlso
                        (FeldGroessePos = strGroesse) AndAlso
                        (FeldBonIDAb.TrimEnd <= strBonID)
                End If
        End Select
        Return False
    End Function


    ''' <summary>
    ''' If the search succeeds, the current record is the entry in force, and its fields are
    ''' compared with the given values. Any difference, or no entry at all, leads to a new record
    ''' starting at strBonID.
    ''' </summary>
    Public Sub CheckAppendArtikel(ByVal strBonID As String,
                                  ByVal strIArtNr As String,
                                  ByVal iGroessePos As Integer,
                                  ByVal strArtikelNr As String,
                                  ByVal strGTIN As String,
                                  ByVal strWarengruppeNr As String,
                                  ByVal strWarengruppeName As String)
        Dim bAnhaengen As Boolean = False

        If SucheHistorieArtikel(strBonID, strIArtNr, iGroessePos) Then
            ' Each given value is space-padded and cut to the stored width before comparing. At
            ' width 5, "AB" becomes "AB   " and "ABCDEFG" becomes "ABCDE", so differences beyond
            ' the field width do not trigger a new record.
            bAnhaengen = (Me.FeldArtikelNr <> strArtikelNr.PadRight(Me.FeldArtikelNr.Length).Substring(0, Me.FeldArtikelNr.Length)) OrElse
                         (Me.FeldGTIN <> strGTIN.PadRight(Me.FeldGTIN.Length).Substring(0, Me.FeldGTIN.Length)) OrElse
                         (Me.FeldWarengruppeNr <> strWarengruppeNr.PadRight(Me.FeldWarengruppeNr.Length).Substring(0, Me.FeldWarengruppeNr.Length)) OrElse
                         (Me.FeldWarengruppeName <> strWarengruppeName.PadRight(Me.FeldWarengruppeName.Length).Substring(0, Me.FeldWarengruppeName.Length))
        Else
            ' In der Datenbank ist die Größe ggf. auf 0 normiert, sicherheitshalber Erzeugung mit Größe 0 suchen
            If strGTIN = String.Empty Then
                ' Without a GTIN the size is reset to 0, so a record appended below is also stored
                ' with size 0.
                iGroessePos = 0
                If SucheHistorieArtikel(strBonID, strIArtNr, iGroessePos) Then
                    bAnhaengen = (Me.FeldArtikelNr <> strArtikelNr.PadRight(Me.FeldArtikelNr.Length).Substring(0, Me.FeldArtikelNr.Length)) OrElse
                                 (Me.FeldGTIN <> strGTIN.PadRight(Me.FeldGTIN.Length).Substring(0, Me.FeldGTIN.Length)) OrElse
                                 (Me.FeldWarengruppeNr <> strWarengruppeNr.PadRight(Me.FeldWarengruppeNr.Length).Substring(0, Me.FeldWarengruppeNr.Length)) OrElse
                                 (Me.FeldWarengruppeName <> strWarengruppeName.PadRight(Me.FeldWarengruppeName.Length).Substring(0, Me.FeldWarengruppeName.Length))
                Else
                    bAnhaengen = True
                End If
            Else
                ' With a GTIN and no existing entry, a new record is appended with the given size.
                bAnhaengen = True
            End If
        End If

        ' The original size is still used when the size-0 fallback supplied the compared record,
        ' so the new entry can carry a size that differs from the matched one.
        If bAnhaengen Then
            ' The blank record is filled through the field setters. FeldGroessePosInt writes the
            ' size with the cached zero-padded format.
            Me.AppendBlank(True)

            ' Füllen
            Me.FeldBonIDAb = strBonID
            Me.FeldIArtNr = strIArtNr
            Me.FeldGroessePosInt = iGroessePos
            Me.FeldArtikelNr = strArtikelNr
            Me.FeldGTIN = strGTIN
            Me.FeldWarengruppeNr = strWarengruppeNr
            Me.FeldWarengruppeName = strWarengruppeName
        End If
    End Sub
#End Region

#Region "Properties lesen"
    Public Property FeldBonIDAb() As String
        Get
            Return GetStringFeld(db, "BON_ID_AB")
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "BON_ID_AB", value)
        End Set
    End Property
    Public Property FeldIArtNr() As String
        Get
            Return GetStringFeld(db, "AI_IARTNR")
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "AI_IARTNR", value)
        End Set
    End Property
    ''' <summary>
    ''' Private raw size text. It is used for measuring the width and for the key comparison in the
    ''' search.
    ''' </summary>
    Private ReadOnly Property FeldGroessePos() As String
        Get
            Return GetStringFeld(db, "AI_GROEPOS")
        End Get
    End Property
    Public Property FeldGroessePosInt() As Integer
        Get
            Return HISValInt(GetStringFeld(db, "AI_GROEPOS"))
        End Get
        Set(ByVal value As Integer)
            ' Always writes digits, so size 0 is stored as zeros, for example "000", which is the
            ' text the size-0 fallback looks for.
            holeFormatString_AI_GROEPOS()
            SetStringFeld(db, "AI_GROEPOS", String.Format(m_strFormatString_AI_GROEPOS, value))
        End Set
    End Property
    Public Property FeldArtikelNr() As String
        Get
            Return GetStringFeld(db, "ART_NR")
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "ART_NR", value)
        End Set
    End Property
    Public Property FeldGTIN() As String
        Get
            Return GetStringFeld(db, "GTIN")
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "GTIN", value)
        End Set
    End Property
    Public Property FeldWarengruppeNr() As String
        Get
            Return GetStringFeld(db, "WARENGR_ID")
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "WARENGR_ID", value)
        End Set
    End Property
    Public Property FeldWarengruppeName() As String
        Get
            Return GetStringFeld(db, "WARENGR")
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "WARENGR", value)
        End Set
    End Property
#End Region

End Class
End Namespace
