Imports System
Imports PrineRen.globale_Funktionen
Imports PrineRen.globale_HIS_Funktionen
Namespace Kasse.KassenSichV

''' <summary>
''' History of staff names per personnel number. Each record is valid from its BON_ID_AB until the
''' next record with the same number. Changes are appended, never overwritten.
''' </summary>
Public Class CHISDSFinVK_Historie_PersonalXXX
    Inherits CHISDatenbank
    ''' <summary>
    ''' Shared across all instances, so the widths are taken once from the first table read and
    ''' assumed equal for every till.
    ''' </summary>
    Private Shared m_iLaenge_BON_ID_AB As Integer = 0
    Private Shared m_strFormatString_PERSNR As String = ""
    '
    ' Konstructer
    '
    Private Sub New()
        cDatenbankName = "DSHPEXXX"
        cIndexName(0) = "DSHPEXXX"
        cIndexAusdruck(0) = "PERSNR+BON_ID_AB"
    End Sub
    '
    ' Hole Laenge der Felder fuer die Suche
    '
    Private Sub holeLaengeFelder4Index()
        If m_iLaenge_BON_ID_AB = 0 Then
            m_iLaenge_BON_ID_AB = FeldBonIDAb.Length
        End If
        holeFormatString_PERSNR()
    End Sub
    ''
    '' Hole Formatstring fuer das Feld PERSNR anhand dessen Laenge
    ''
    Private Sub holeFormatString_PERSNR()
        If m_strFormatString_PERSNR = "" Then
            ' Zero-padding format from the field width, e.g. width 4 gives "{0:D04}" and 42
            ' becomes "0042".
            m_strFormatString_PERSNR = String.Format("{{0:D0{0}}}", FeldPersonalNr.Length)
        End If
    End Sub
    '
    ' Konstructer mit Aufruf Kasse
    '
    Public Sub New(ByVal strKasse As String)
        Me.New()
        ' setze Kasse
        cDatenbankName = cDatenbankName.Replace("XXX", strKasse)
        ' setze Kasse in allen Index-Namen
        For i As Integer = 0 To cIndexName.Length - 1
            If cIndexName(i) <> String.Empty Then
                cIndexName(i) = cIndexName(i).Replace("XXX", strKasse)
            End If
        Next
    End Sub
    '
    ' Suchen nach Historie eines Personals anhand der BON-ID und Personalnummer
    '
    Public Function SucheHistoriePersonal(ByVal strBonID As String, ByVal iPersNr As Integer) As Boolean
        Dim rc As Integer
        Dim strPersNr0 As String

        ' hole Laenge der Felder fuer den Index
        holeLaengeFelder4Index()

        ' erzeuge Suchwert fuer Personalnummer
        strPersNr0 = String.Format(m_strFormatString_PERSNR, iPersNr)

        ' The key must match the index PERSNR+BON_ID_AB: the number zero-padded to the field
        ' width, then the bon ID padded with spaces.
        rc = SucheRC(strPersNr0 & strBonID.PadRight(m_iLaenge_BON_ID_AB))
        ' Codes 2 and 3 fall through to a step back of one record, to the last entry below the
        ' key. Any other non-zero code is a failure.
        Select Case rc
            Case 2
                ' waehle vorherigen Datensatz
            Case 0
                ' Wert gefunden
                Return True
            Case 3
                ' der zuletzt bekannte Datensatz ist der groesste, welcher in der Datenbank ist
            Case Else
                Return False
        End Select
        ' nimm letzten korrekten Datensatz
        If Skip(-1) = 0 Then
            ' lese die Werte aus
            If FeldPersonalNr = strPersNr0 Then
                ' This is a text comparison, so bon IDs only order correctly at equal width; "9"
                ' sorts after "10".
                Return (FeldBonIDAb.TrimEnd() <= strBonID)
            End If
        End If
        ' es ging etwas schief oder die Personalnummer war nicht die richtige
        Return False
    End Function
    '
    ' Pruefe, ob sich ein Eintrag in der Historie geaendert hat.
    ' Ab einer BON-ID kann eine Person lediglich "weitergefuehrt" werden.
    ' Falls eine Aenderung erfolgt ist, wird ein neuer Eintrag in die Historie geschrieben.
    '
    Public Sub CheckAppendPersonal(ByVal strBonID As String, ByVal iPersNr As Integer, ByVal strName As String)
        Dim bHatSichGeaendert As Boolean = False
        If SucheHistoriePersonal(strBonID, iPersNr) Then
            ' Eintrag in der Datenbank vorhanden
            ' Editiere den aktuellen Datensatz, falls sich die Daten geaendert haben!
            bHatSichGeaendert = (FeldName <> strName.PadRight(FeldName.Length).Substring(0, FeldName.Length))
        Else
            ' Eintrag fehlt
            ' Schreibe ihn!
            bHatSichGeaendert = True
        End If
        If bHatSichGeaendert Then
            ' The old entry stays for earlier receipts; the new one is valid from strBonID onward.
            AppendBlank(True)
            Me.FeldBonIDAb = strBonID
            Me.FeldPersonalNrInt = iPersNr
            Me.FeldName = strName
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
    Private ReadOnly Property FeldPersonalNr() As String
        Get
            Return GetStringFeld(Me.db, "PERSNR")
        End Get
    End Property
    Public Property FeldPersonalNrInt() As Integer
        Get
            Return HISValInt(GetStringFeldTrim(Me.db, "PERSNR"))
        End Get
        Set(ByVal value As Integer)
            ' This may run before any search, so the format string is ensured here too.
            holeFormatString_PERSNR()
            SetStringFeld(Me.db, "PERSNR", String.Format(m_strFormatString_PERSNR, value))
        End Set
    End Property
    Public Property FeldName() As String
        Get
            Return GetStringFeld(Me.db, "NAME")
        End Get
        Set(ByVal value As String)
            SetStringFeld(Me.db, "NAME", value)
        End Set
    End Property
End Class
End Namespace
