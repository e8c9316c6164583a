' Wraps one register's table of closing records (Abschluesse), keyed on Z_KASSE_ID followed by
' Z_NR, and exposes its columns as typed properties of the current record. The public constructor
' turns the XXX templates set by the private one into the table and index name for the given
' register. SucheAbschluss builds a fixed-width key from the padded register ID and the
' zero-padded closing number. The widths for that key are measured once from the current record
' and cached in shared fields for all instances. FeldZNrInt writes the number with the same
' zero-padding, so stored keys and search keys line up.
Imports System
Imports PrineRen.globale_Funktionen
Imports PrineRen.globale_HIS_Funktionen


Namespace Kasse.KassenSichV

Public Class CHISDSFinVK_AbschlussXXX
    Inherits CHISDatenbank
    ''' <summary>
    ''' Width of Z_KASSE_ID as read from a record; 0 means not yet measured. Being Shared, every
    ''' instance uses the first measured width, whatever register it was built for.
    ''' </summary>
    Private Shared m_iLaenge_Z_KASSE_ID As Integer = 0
    ''' <summary>
    ''' Cached composite format for Z_NR such as {0:D06}; stays empty until holeFormatString_Z_NR
    ''' has run.
    ''' </summary>
    Private Shared m_strFormatString_Z_NR As String = ""
    ' Konstructer ohne Aufruf Kasse
    '-------------------------------
    Private Sub New()
        cDatenbankName = "DSZABXXX"
        cIndexName(0) = "DSZABXXX"
        ' The key is a plain concatenation, so SucheAbschluss must pad the register ID to its full
        ' width before appending the number.
        cIndexAusdruck(0) = "Z_KASSE_ID+Z_NR"
    End Sub
    '
    ' Hole Laenge der Felder fuer die Suche
    '
    Private Sub holeLaengeFelder4Index()
        ' Measured only while still 0, so if the field reads back empty the measurement is simply
        ' retried on the next call.
        If m_iLaenge_Z_KASSE_ID = 0 Then
            m_iLaenge_Z_KASSE_ID = FeldZKasseID.Length
        End If
        holeFormatString_Z_NR()
    End Sub
    ''
    '' Hole Formatstring fuer das Feld Z_NR anhand dessen Laenge
    ''
    Private Sub holeFormatString_Z_NR()
        If m_strFormatString_Z_NR = String.Empty Then
            ' The doubled braces survive as literal braces: a field length of 6 yields {0:D06}, so
            ' the number 42 becomes 000042.
            m_strFormatString_Z_NR = String.Format("{{0:D0{0}}}", FeldZNr.Length)
        End If
    End Sub

    ' Konstructer mit Aufruf Kasse
    '-----------------------------
    Public Sub New(ByVal strKasse As String)
        ' Runs the private constructor first so the XXX templates exist before they are replaced.
        Me.New()
        ' setze Kasse
        cDatenbankName = cDatenbankName.Replace("XXX", strKasse)
        ' setze Kasse in allen Index-Namen
        For i As Integer = 0 To cIndexName.Length - 1
            ' Unused index slots stay empty and are skipped.
            If cIndexName(i) <> String.Empty Then
                cIndexName(i) = cIndexName(i).Replace("XXX", strKasse)
            End If
        Next
    End Sub
    ' Suche nach einem Abschluss anhand der Z_KASSE_ID und der Abschlussnummer
    ' Wenn gefunden, verfuegbar als Records
    '-------------------------------
    Public Function SucheAbschluss(ByVal strZ_KASSE_ID As String, ByVal iZNr As Integer) As Boolean
        Dim strZNr As String
        ' hole Laenge der Felder fuer den Index
        holeLaengeFelder4Index()
        ' erzeuge Suchwert fuer Abschlussnummer
        strZNr = String.Format(m_strFormatString_Z_NR, iZNr)

        ' Only return code 0 counts as found. Example: register ID "K1" with width 4 and number 42
        ' with width 6 gives the key "K1  000042".
        Return (0 = SucheRC(strZ_KASSE_ID.PadRight(m_iLaenge_Z_KASSE_ID) & strZNr))

    End Function
    '
    ' Datenbankfelder
    '
    Public Property FeldZKasseID() As String
        Get
            Return GetStringFeld(Me.db, "Z_KASSE_ID")
        End Get
        Set(ByVal value As String)
            SetStringFeld(Me.db, "Z_KASSE_ID", value)
        End Set
    End Property
    Private ReadOnly Property FeldZNr() As String
        Get
            Return GetStringFeld(Me.db, "Z_NR")
        End Get
    End Property
    Public Property FeldZNrInt() As Integer
        Get
            ' Converts the zero-padded text with HISValInt, so leading zeros do not affect the
            ' integer.
            Return HISValInt(GetStringFeld(Me.db, "Z_NR"))
        End Get
        Set(ByVal value As Integer)
            ' Ensures the format string exists; while it is still empty, String.Format would
            ' return an empty string and Z_NR would be written blank.
            holeFormatString_Z_NR()
            SetStringFeld(Me.db, "Z_NR", String.Format(m_strFormatString_Z_NR, value))
        End Set
    End Property
    Public Property FeldZErstellung() As String
        Get
            Return GetStringFeld(Me.db, "Z_ERSTELLU")
        End Get
        Set(ByVal value As String)
            SetStringFeld(Me.db, "Z_ERSTELLU", value)
        End Set
    End Property
    Public ReadOnly Property FeldZErstellungDate() As DateTime
        Get
            ' Expects year at positions 0-3, month at 5-6, day at 8-9, hour at 11-12, minute at
            ' 14-15 and second at 17-18, with one separator between parts.
            Dim strErstellung As String = FeldZErstellung
            Try
                Return New DateTime _
                    (HISValInt(strErstellung.Substring(0, 4)), HISValInt(strErstellung.Substring(5, 2)), HISValInt(strErstellung.Substring(8, 2)), _
                    HISValInt(strErstellung.Substring(11, 2)), HISValInt(strErstellung.Substring(14, 2)), HISValInt(strErstellung.Substring(17, 2)))
            Catch ex As Exception
                ' Reached when the string is too short for the time part or the full date and time
                ' are out of range; retries with the date alone at midnight.
                Try
                    Return New DateTime _
                        (HISValInt(strErstellung.Substring(0, 4)), HISValInt(strErstellung.Substring(5, 2)), HISValInt(strErstellung.Substring(8, 2)))
                Catch ex0 As Exception
                    ' Falls back to DateTime's default, the minimum value, when not even the date
                    ' can be built.
                    Return New DateTime()
                End Try
            End Try
        End Get
    End Property
    Public Property FeldBuchungstag() As String
        Get
            Return GetStringFeld(Me.db, "BUCHTAG")
        End Get
        Set(ByVal value As String)
            SetStringFeld(Me.db, "BUCHTAG", value)
        End Set
    End Property
    Public Property FeldTaxonomieVersion() As String
        Get
            Return GetStringFeld(Me.db, "TAXVERSION")
        End Get
        Set(ByVal value As String)
            SetStringFeld(Me.db, "TAXVERSION", value)
        End Set
    End Property
    Public Property FeldZStartID() As String
        Get
            Return GetStringFeld(Me.db, "Z_START_ID")
        End Get
        Set(ByVal value As String)
            SetStringFeld(Me.db, "Z_START_ID", value)
        End Set
    End Property
    Public Property FeldZEndeID() As String
        Get
            Return GetStringFeld(Me.db, "Z_ENDE_ID")
        End Get
        Set(ByVal value As String)
            SetStringFeld(Me.db, "Z_ENDE_ID", value)
        End Set
    End Property
    Public Property FeldZahlungen() As Double
        Get
            Return GetDoubleFeld(Me.db, "ZAHLUNGEN")
        End Get
        Set(ByVal value As Double)
            SetDoubleFeld(Me.db, "ZAHLUNGEN", value)
        End Set
    End Property
    Public Property FeldBarzahlungen() As Double
        Get
            Return GetDoubleFeld(Me.db, "BARZAHLUNG")
        End Get
        Set(ByVal value As Double)
            SetDoubleFeld(Me.db, "BARZAHLUNG", value)
        End Set
    End Property
    Public Property FeldMandantNr() As String
        Get
            Return GetStringFeld(Me.db, "AI_MANDANT")
        End Get
        Set(ByVal value As String)
            SetStringFeld(Me.db, "AI_MANDANT", value)
        End Set
    End Property
    Public Property FeldFirmaNr() As String
        Get
            Return GetStringFeld(Me.db, "AI_FIRMA")
        End Get
        Set(ByVal value As String)
            SetStringFeld(Me.db, "AI_FIRMA", value)
        End Set
    End Property
    Public Property FeldFilialNr() As String
        Get
            Return GetStringFeld(Me.db, "AI_FILIALE")
        End Get
        Set(ByVal value As String)
            SetStringFeld(Me.db, "AI_FILIALE", value)
        End Set
    End Property
    Public Property FeldKasseNr() As String
        Get
            Return GetStringFeld(Me.db, "AI_KASSE")
        End Get
        Set(ByVal value As String)
            SetStringFeld(Me.db, "AI_KASSE", value)
        End Set
    End Property
End Class
End Namespace
