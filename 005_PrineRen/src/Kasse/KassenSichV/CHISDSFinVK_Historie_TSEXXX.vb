' Keeps a per-register history of TSE settings, in which each row applies from a given BON ID
' onwards and is keyed on TSE_ID followed by BON_ID_AB. SucheHistorieTSE positions the table on
' the row in force for a TSE at a given BON ID. That row is either an exact key hit or the row
' just before where the key would sort, provided it belongs to the same TSE. CheckAppendTSE uses
' that search and appends a new row when no row is in force or a stored value differs. Key widths
' and the TSE_ID format are measured once and shared by all instances, and the TSE_ID setter uses
' the same format.
Imports System
Imports PrineRen.globale_HIS_Funktionen
Imports PrineRen.globale_Funktionen

Namespace Kasse.KassenSichV

Public Class CHISDSFinVK_Historie_TSEXXX
    Inherits CHISDatenbank
    ''' <summary>
    ''' Width of BON_ID_AB as read from a record, 0 until measured; shared by all instances
    ''' regardless of register.
    ''' </summary>
    Private Shared m_iLaenge_BON_ID_AB As Integer = 0
    ''' <summary>
    ''' Cached format such as {0:D05} for TSE_ID, built from that field's width; empty until first
    ''' needed.
    ''' </summary>
    Private Shared m_strFormatString_TSE_ID As String = ""
    '
    ' Konstructer
    '
    Private Sub New()
        cDatenbankName = "DSHTSXXX"
        cIndexName(0) = "DSHTSXXX"
        ' Because TSE_ID comes first, the rows of one TSE sort together in BON ID order, which the
        ' backward step in SucheHistorieTSE depends on.
        cIndexAusdruck(0) = "TSE_ID+BON_ID_AB"
    End Sub
    '
    ' Hole Laenge der Felder fuer die Suche
    '
    Private Sub holeLaengeFelder4Index()
        holeLaengeFeld_BON_ID_AB()
        holeFormatString_TSE_ID()
    End Sub
    Private Sub holeLaengeFeld_BON_ID_AB()
        If m_iLaenge_BON_ID_AB = 0 Then
            m_iLaenge_BON_ID_AB = FeldBonIDAb.Length
        End If
    End Sub
    ''
    '' Hole Formatstring fuer das Feld TSE_ID anhand dessen Laenge
    ''
    Private Sub holeFormatString_TSE_ID()
        If m_strFormatString_TSE_ID = "" Then
            ' A TSE_ID width of 5 gives {0:D05}, so TSE 7 is both searched and stored as 00007.
            m_strFormatString_TSE_ID = String.Format("{{0:D0{0}}}", FeldTSEID.Length)
        End If
    End Sub
    '
    ' Konstructer mit Aufruf Kasse
    '
    Public Sub New(ByVal strKasse As String)
        ' The private constructor must run first to set the XXX templates replaced below.
        Me.New()
        ' setze Kasse
        cDatenbankName = cDatenbankName.Replace("XXX", strKasse)
        ' setze Kasse in allen Index-Namen
        For i As Integer = 0 To cIndexName.Length - 1
            ' Empty index slots are left unchanged.
            If cIndexName(i) <> String.Empty Then
                cIndexName(i) = cIndexName(i).Replace("XXX", strKasse)
            End If
        Next
    End Sub
    '
    ' Suchen nach Historie einer TSE anhand der BON-ID und TSE-ID
    '
    Public Function SucheHistorieTSE(ByVal strBonID As String, ByVal iTSEID As UInt16) As Boolean
        Dim rc As Integer
        Dim strTSEID0 As String

        ' hole Laenge der Felder fuer den Index
        holeLaengeFelder4Index()

        ' erzeuge Suchwert fuer TSE-ID
        strTSEID0 = String.Format(m_strFormatString_TSE_ID, iTSEID)

        ' Example: TSE 7 with TSE_ID width 5 and BON ID "123" with BON_ID_AB width 10 gives the
        ' key "00007123       ", as wide as a stored key.
        rc = SucheRC(strTSEID0 & strBonID.PadRight(m_iLaenge_BON_ID_AB))
        Select Case rc
            ' Codes 2 and 3 both fall through to the backward step after the Select.
            Case 2
                ' waehle vorherigen Datensatz
            Case 0
                ' Wert gefunden
                Return True
            Case 3
                ' der zuletzt bekannte Datensatz ist der groesste, welcher in der Datenbank ist
            Case Else
                ' Any other return code ends the search with False without stepping back.
                Return False
        End Select
        ' nimm letzten korrekten Datensatz
        If Skip(-1) = 0 Then
            ' lese die Werte aus
            If FeldTSEID = strTSEID0 Then
                ' The row one step back counts only if its TSE_ID equals the formatted search
                ' value and its trimmed BON_ID_AB does not sort after the requested BON ID. The
                ' BON IDs are compared as strings.
                Return (FeldBonIDAb.TrimEnd() <= strBonID)
            End If
        End If
        ' es ging etwas schief oder die TSE-ID war nicht die richtige
        Return False
    End Function
    '
    ' Pruefe, ob sich ein Eintrag in der Historie geaendert hat.
    ' Ab einer BON-ID kann eine TSE lediglich "weitergefuehrt" werden.
    ' Falls eine Aenderung erfolgt ist, wird ein neuer Eintrag in die Historie geschrieben.
    '
    Public Sub CheckAppendTSE(ByVal strBonID As String, ByVal iTSEID As UInt16, ByVal strSerienNrTSE_Base64 As String, ByVal strSerienNrTSE_Octet As String, _
                                ByVal strSignaturAlgorithmus As String, ByVal strZeitformat As String, ByVal strProccessDataEncoding As String, ByVal strPublicKey As String, _
                                ByVal strZertifikat_Base64 As String, ByVal strZertifizierungsID As String, ByVal strQRCodeVersion As String)
        ' Each new value is padded or cut to the stored field's width before comparing. Trailing
        ' spaces therefore never count as a change, and characters beyond the width are ignored;
        ' with width 10, "ABC" is compared as "ABC" plus seven spaces.
        Dim bHatSichGeaendert As Boolean = False
        ' A hit leaves the table on the row in force, so the field getters in the comparison read
        ' that row.
        If SucheHistorieTSE(strBonID, iTSEID) Then
            ' Eintrag in der Datenbank vorhanden
            ' Editiere den aktuellen Datensatz, falls sich die Daten geaendert haben!
            bHatSichGeaendert = _
                (FeldSerienNrTSE_Base64 <> strSerienNrTSE_Base64.PadRight(FeldSerienNrTSE_Base64.Length).Substring(0, FeldSerienNrTSE_Base64.Length)) OrElse _
                (FeldSerienNrTSE_Octet <> strSerienNrTSE_Octet.PadRight(FeldSerienNrTSE_Octet.Length).Substring(0, FeldSerienNrTSE_Octet.Length)) OrElse _
                (FeldSignaturAlgorithmus <> strSignaturAlgorithmus.PadRight(FeldSignaturAlgorithmus.Length).Substring(0, FeldSignaturAlgorithmus.Length)) OrElse _
                (FeldZeitformat <> strZeitformat.PadRight(FeldZeitformat.Length).Substring(0, FeldZeitformat.Length)) OrElse _
                (FeldProccessDataEncoding <> strProccessDataEncoding.PadRight(FeldProccessDataEncoding.Length).Substring(0, FeldProccessDataEncoding.Length)) OrElse _
                (FeldPublicKey <> strPublicKey.PadRight(FeldPublicKey.Length).Substring(0, FeldPublicKey.Length)) OrElse _
                (FeldZertifikat_Base64 <> strZertifikat_Base64.PadRight(FeldZertifikat_Base64.Length).Substring(0, FeldZertifikat_Base64.Length)) OrElse _
                (FeldZertifizierungsID <> strZertifizierungsID.PadRight(FeldZertifizierungsID.Length).Substring(0, FeldZertifizierungsID.Length)) OrElse _
                (FeldQRCodeVersion <> strQRCodeVersion.PadRight(FeldQRCodeVersion.Length).Substring(0, FeldQRCodeVersion.Length))
        Else
            ' Eintrag fehlt
            ' Schreibe ihn!
            bHatSichGeaendert = True
        End If
        ' A change never edits the found row; a new row is appended, so lookups for earlier BON
        ' IDs still resolve to the older settings.
        If bHatSichGeaendert Then
            AppendBlank(True)
            Me.FeldBonIDAb = strBonID
            ' BON_ID_DAT is optional and gets today's date as yyyyMMdd only where the table has
            ' that column.
            If GibtEsFeldBonIDAbDatumISO Then
                Me.FeldBonIDAbDatumISO = Now.ToString("yyyyMMdd")
            End If
            ' Written through the integer setter so the TSE ID gets the same zero-padding the
            ' search uses.
            Me.FeldTSEIDInt = iTSEID
            Me.FeldSerienNrTSE_Base64 = strSerienNrTSE_Base64
            Me.FeldSerienNrTSE_Octet = strSerienNrTSE_Octet
            Me.FeldSignaturAlgorithmus = strSignaturAlgorithmus
            Me.FeldZeitformat = strZeitformat
            Me.FeldProccessDataEncoding = strProccessDataEncoding
            Me.FeldPublicKey = strPublicKey
            Me.FeldZertifikat_Base64 = strZertifikat_Base64
            Me.FeldZertifizierungsID = strZertifizierungsID
            Me.FeldQRCodeVersion = strQRCodeVersion
        End If
    End Sub
    '
    ' Datenbankfelder
    '
    Public Property FeldBonIDAb() As String
        Get
            Return GetStringFeld(Me.db, "BON_ID_AB")
        End Get
        Set(ByVal value As String)
            SetStringFeld(Me.db, "BON_ID_AB", value)
        End Set
    End Property
    Public ReadOnly Property GibtEsFeldBonIDAbDatumISO() As Boolean
        Get
            ' Checks the table layout, so code can run against tables with or without BON_ID_DAT.
            Return GibtEsFeld("BON_ID_DAT")
        End Get
    End Property
    Public Property FeldBonIDAbDatumISO() As String
        Get
            ' Without the column the getter returns an empty string and the setter ignores the
            ' value.
            If GibtEsFeldBonIDAbDatumISO Then
                Return GetStringFeld(Me.db, "BON_ID_DAT")
            Else
                Return ""
            End If
        End Get
        Set(ByVal value As String)
            If GibtEsFeldBonIDAbDatumISO() Then
                SetStringFeld(Me.db, "BON_ID_DAT", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Raw zero-padded text, compared directly with the formatted search value in SucheHistorieTSE.
    ''' </summary>
    Private ReadOnly Property FeldTSEID() As String
        Get
            Return GetStringFeld(Me.db, "TSE_ID")
        End Get
    End Property
    Public Property FeldTSEIDInt() As UInt16
        Get
            ' CUShort throws an OverflowException if the stored number lies outside 0 to 65535.
            Return CUShort(HISValInt(GetStringFeldTrim(Me.db, "TSE_ID")))
        End Get
        Set(ByVal value As UInt16)
            ' Ensures the format string exists; while it is still empty, String.Format would
            ' return an empty string and TSE_ID would be written blank.
            holeFormatString_TSE_ID()
            SetStringFeld(Me.db, "TSE_ID", String.Format(m_strFormatString_TSE_ID, value))
        End Set
    End Property
    Public Property FeldSerienNrTSE_Base64() As String
        Get
            Return GetStringFeld(Me.db, "SERIAL")
        End Get
        Set(ByVal value As String)
            SetStringFeld(Me.db, "SERIAL", value)
        End Set
    End Property
    Public Property FeldSerienNrTSE_Octet() As String
        Get
            Return GetStringFeld(Me.db, "SERIAL_OCT")
        End Get
        Set(ByVal value As String)
            SetStringFeld(Me.db, "SERIAL_OCT", value)
        End Set
    End Property
    Public Property FeldSignaturAlgorithmus() As String
        Get
            Return GetStringFeld(Me.db, "SIG_ALGO")
        End Get
        Set(ByVal value As String)
            SetStringFeld(Me.db, "SIG_ALGO", value)
        End Set
    End Property
    Public Property FeldZeitformat() As String
        Get
            Return GetStringFeld(Me.db, "ZEITFORMAT")
        End Get
        Set(ByVal value As String)
            SetStringFeld(Me.db, "ZEITFORMAT", value)
        End Set
    End Property
    Public Property FeldProccessDataEncoding() As String
        Get
            Return GetStringFeld(Me.db, "PDENCODING")
        End Get
        Set(ByVal value As String)
            SetStringFeld(Me.db, "PDENCODING", value)
        End Set
    End Property
    Public Property FeldPublicKey() As String
        Get
            Return GetStringFeld(Me.db, "PUBLIC_KEY")
        End Get
        Set(ByVal value As String)
            SetStringFeld(Me.db, "PUBLIC_KEY", value)
        End Set
    End Property
    Public Property FeldZertifikat_Base64() As String
        Get
            ' The certificate spans two columns and is read back by joining them, so its width in
            ' the change check is the combined width.
            Return GetStringFeld(Me.db, "ZERTI_I") + GetStringFeld(Me.db, "ZERTI_II")
        End Get
        Set(ByVal value As String)
            ' Values of up to 1000 characters go into ZERTI_I alone, and ZERTI_II is cleared so no
            ' earlier tail remains; a 1500-character value is split into 1000 and 500.
            If value.Length <= 1000 Then
                SetStringFeld(Me.db, "ZERTI_I", value)
                SetStringFeld(Me.db, "ZERTI_II", "")
            Else
                SetStringFeld(Me.db, "ZERTI_I", value.Substring(0, 1000))
                SetStringFeld(Me.db, "ZERTI_II", value.Substring(1000))
            End If
        End Set
    End Property
    Public ReadOnly Property FeldZertifikat1() As String
        Get
            Return GetStringFeld(Me.db, "ZERTI_I")
        End Get
    End Property
    Public ReadOnly Property FeldZertifikat2() As String
        Get
            Return GetStringFeld(Me.db, "ZERTI_II")
        End Get
    End Property
    Public Property FeldZertifizierungsID() As String
        Get
            Return GetStringFeld(Me.db, "ZERTID_BSI")
        End Get
        Set(ByVal value As String)
            SetStringFeld(Me.db, "ZERTID_BSI", value)
        End Set
    End Property
    Public Property FeldQRCodeVersion() As String
        Get
            Return GetStringFeld(Me.db, "QRCODEVERS")
        End Get
        Set(ByVal value As String)
            SetStringFeld(Me.db, "QRCODEVERS", value)
        End Set
    End Property
End Class
End Namespace
