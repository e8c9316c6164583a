Imports System
Imports PrineRen.globale_Funktionen
Imports PrineRen.globale_HIS_Funktionen

Namespace Kasse.KassenSichV

''' <summary>
''' History of VAT rates per VAT key. Each record is valid from closing number Z_NR_AB until the
''' next record with the same key.
''' </summary>
Public Class CHISDSFinVK_Historie_UmsatzsteuerXXX
    Inherits CHISDatenbank
    ''' <summary>
    ''' Shared across all instances, so the formats come from the first table read and are assumed
    ''' equal for every till.
    ''' </summary>
    Private Shared m_strFormatString_Z_NR_AB As String = ""
    Private Shared m_strFormatString_UST_SCHLUE As String = ""
    '
    ' Konstructer
    '
    Private Sub New()
        cDatenbankName = "DSHUSXXX"
        cIndexName(0) = "DSHUSXXX"
        cIndexAusdruck(0) = "UST_SCHLUE+Z_NR_AB"
    End Sub
    '
    ' Hole Laenge der Felder fuer die Suche
    '
    Private Sub holeLaengeFelder4Index()
        holeFormatString_Z_NR_AB()
        holeFormatString_UST_SCHLUE()
    End Sub
    ''
    '' Hole Formatstring fuer das Feld UST_SCHLUE anhand dessen Laenge
    ''
    Private Sub holeFormatString_UST_SCHLUE()
        If m_strFormatString_UST_SCHLUE = "" Then
            m_strFormatString_UST_SCHLUE = String.Format("{{0:D0{0}}}", FeldUStSchluessel.Length)
        End If
    End Sub
    ''
    '' Hole Formatstring fuer das Feld Z_NR_AB anhand dessen Laenge
    ''
    Private Sub holeFormatString_Z_NR_AB()
        If m_strFormatString_Z_NR_AB = String.Empty Then
            ' Unlike the bon IDs in the other histories, Z_NR_AB is zero-padded, so text order
            ' matches numeric order.
            m_strFormatString_Z_NR_AB = String.Format("{{0:D0{0}}}", FeldZNrAb.Length)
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
    ' Suchen nach Historie einer Umsatzsteuer anhand der Z-Nummer und des USt-Schluessels
    '
    Public Function SucheHistorieUmsatzsteuer(ByVal iZNr As Integer, ByVal iUStSchluessel As Integer) As Boolean
        Dim rc As Integer
        Dim strUStSchluessel0 As String
        Dim strZNr0 As String

        ' hole Laenge der Felder fuer den Index
        holeLaengeFelder4Index()

        ' erzeuge Suchwerte fuer USt-Schluessel und Z-Nummer
        strUStSchluessel0 = String.Format(m_strFormatString_UST_SCHLUE, iUStSchluessel)
        strZNr0 = String.Format(m_strFormatString_Z_NR_AB, iZNr)

        ' Both parts are zero-padded. With widths 2 and 6, key 1 and closing 17 give "01000017",
        ' which matches the index UST_SCHLUE+Z_NR_AB.
        rc = SucheRC(strUStSchluessel0 & strZNr0)

        ' Codes 2 and 3 step back one record to the last entry below the key. Other non-zero codes
        ' fail.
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
            If FeldUStSchluessel = strUStSchluessel0 Then
                ' Both sides are zero-padded to the same width, so this text comparison orders
                ' numerically and needs no trim.
                Return (FeldZNrAb <= strZNr0)
            End If
        End If
        ' es ging etwas schief oder der USt-Schluessel war nicht der richtige
        Return False
    End Function
    '
    ' Pruefe, ob sich ein Eintrag in der Historie geaendert hat.
    ' Ab einer Z-Nummer kann ein Steuersatz lediglich "weitergefuehrt" werden.
    ' Falls eine Aenderung erfolgt ist, wird ein neuer Eintrag in die Historie geschrieben.
    '
    Public Sub CheckAppendUmsatzsteuer(ByVal iZNr As Integer, ByVal iUStSchluessel As Integer, ByVal dSatz As Double, ByVal strBeschreibung As String)
        Dim bHatSichGeaendert As Boolean = False
        Dim bGleicheZNr As Boolean = False
        If SucheHistorieUmsatzsteuer(iZNr, iUStSchluessel) Then
            bGleicheZNr = (FeldZNrAbInt = iZNr)
            ' Eintrag in der Datenbank vorhanden
            ' Editiere den aktuellen Datensatz, falls sich die Daten geaendert haben!
            bHatSichGeaendert = (FeldSatz() <> dSatz) OrElse (FeldBeschreibung <> strBeschreibung.PadRight(FeldBeschreibung.Length).Substring(0, FeldBeschreibung.Length))
        Else
            ' Eintrag fehlt
            ' Schreibe ihn!
            bHatSichGeaendert = True
        End If
        If bHatSichGeaendert Then
            If Not bGleicheZNr Then
                AppendBlank(True)
            End If
            Me.FeldZNrAbInt = iZNr
            Me.FeldUStSchluesselInt = iUStSchluessel
            Me.FeldSatz = dSatz
            Me.FeldBeschreibung = strBeschreibung
        End If
    End Sub

    '
    ' Datenbankfelder
    '
    Private ReadOnly Property FeldZNrAb() As String
        Get
            Return GetStringFeld(Me.db, "Z_NR_AB")
        End Get
    End Property
    Public Property FeldZNrAbInt() As Integer
        Get
            Return HISValInt(GetStringFeld(Me.db, "Z_NR_AB"))
        End Get
        Set(ByVal value As Integer)
            ' This may run before any search, so the format string is ensured here too.
            holeFormatString_Z_NR_AB()
            SetStringFeld(Me.db, "Z_NR_AB", String.Format(m_strFormatString_Z_NR_AB, value))
        End Set
    End Property
    Private ReadOnly Property FeldUStSchluessel() As String
        Get
            Return GetStringFeld(Me.db, "UST_SCHLUE")
        End Get
    End Property
    Public Property FeldUStSchluesselInt() As Integer
        Get
            Return HISValInt(GetStringFeldTrim(Me.db, "UST_SCHLUE"))
        End Get
        Set(ByVal value As Integer)
            holeFormatString_UST_SCHLUE()
            SetStringFeld(Me.db, "UST_SCHLUE", String.Format(m_strFormatString_UST_SCHLUE, value))
        End Set
    End Property
    Public Property FeldSatz() As Double
        Get
            Return GetDoubleFeld(Me.db, "SATZ")
        End Get
        Set(ByVal value As Double)
            SetDoubleFeld(Me.db, "SATZ", value)
        End Set
    End Property
    Public Property FeldBeschreibung() As String
        Get
            Return GetStringFeld(Me.db, "BESCHREIB")
        End Get
        Set(ByVal value As String)
            SetStringFeld(Me.db, "BESCHREIB", value)
        End Set
    End Property
End Class
End Namespace
