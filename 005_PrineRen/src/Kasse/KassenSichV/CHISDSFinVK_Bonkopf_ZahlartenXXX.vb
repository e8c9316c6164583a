
' Holds the payment lines of receipts, with type, name, currency and amounts, in a per-Kasse table
' with one index on BON_ID. The public constructor replaces XXX in the template names with the
' Kasse. Each seek measures the BON_ID width once into a Shared field and pads the key to it
' before calling SucheRC. The properties read and write fields of the current record through db.
Namespace Kasse.KassenSichV

    Public Class CHISDSFinVK_Bonkopf_ZahlartenXXX
        Inherits CHISDatenbank
        Shared m_iLaenge_BON_ID As Integer = 0

        ''' <summary>
        ''' Template names; XXX is resolved by the public constructor.
        ''' </summary>
        Private Sub New()
            cDatenbankName = "DSKZAXXX"
            cIndexName(0) = "DSKZAXXX"
            cIndexAusdruck(0) = "BON_ID"
        End Sub

        ''' <summary>
        ''' The width is read from the current record once and then shared by all instances of this
        ''' class.
        ''' </summary>
        Private Sub holeLaengeFelder4Index()
            ' Laenge BON_ID ermitteln
            If m_iLaenge_BON_ID = 0 Then
                m_iLaenge_BON_ID = FeldBonID.Length
            End If
        End Sub

        ''' <summary>
        ''' Example: Kasse "01" makes the table and index "DSKZA01". Empty index slots are left
        ''' alone.
        ''' </summary>
        Public Sub New(ByVal strKasse As String)
            Me.New()

            ' Kasse als Name der Datenbank festlegen
            cDatenbankName = cDatenbankName.Replace("XXX", strKasse)
            For i As Integer = 0 To cIndexName.Length - 1
                If cIndexName(i) <> String.Empty Then
                    cIndexName(i) = cIndexName(i).Replace("XXX", strKasse)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Pads the ID with blanks to the BON_ID width, for example "A7" with width 10 becomes "A7"
        ''' followed by eight blanks; only a result of 0 counts as found.
        ''' </summary>
        Public Overloads Function SucheBonID(ByVal strBonID As String) As Boolean
            ' besetzen Variablen und Laenge der Felder fuer Indizes
            holeLaengeFelder4Index()

            ' suchen Kassenbon
            Dim DB_RC As Integer = SucheRC(strBonID.PadRight(m_iLaenge_BON_ID))
            Return (DB_RC = 0)
        End Function

        ''' <summary>
        ''' Range seek: an exact hit on the start ID counts, as does a result of 2 when the record
        ''' then current lies within the range.
        ''' </summary>
        Public Overloads Function SucheBonID(ByVal strBonIDStart As String, ByVal strBonIDEnde As String) As Boolean
            ' besetzen Variablen und Laenge der Felder fuer Indizes
            holeLaengeFelder4Index()

            ' suchen Kassenbon
            Dim DB_RC As Integer = SucheRC(strBonIDStart.PadRight(m_iLaenge_BON_ID))
            ' The trimmed BON_ID is compared with the end as a string, so "B150" is within the
            ' range from "B100" to "B199", while "B20" is not.
            Return (DB_RC = 0) OrElse ((DB_RC = 2) AndAlso (FeldBonID.TrimEnd() <= strBonIDEnde))
        End Function

        Public Property FeldBonID() As String
            Get
                Return GetStringFeld(db, "BON_ID")
            End Get
            Set(ByVal value As String)
                SetStringFeld(db, "BON_ID", value)
            End Set
        End Property

        Public Property FeldZahlartTyp() As String
            Get
                Return GetStringFeld(db, "ZART_TYP")
            End Get
            Set(ByVal value As String)
                SetStringFeld(db, "ZART_TYP", value)
            End Set
        End Property

        ''' <summary>
        ''' Stored in an integer field and returned as a Byte.
        ''' </summary>
        Public Property FeldZahlartTypAI() As Byte
            Get
                Return GetIntFeld(db, "AI_ZARTTYP")
            End Get
            Set(ByVal value As Byte)
                SetIntFeld(db, "AI_ZARTTYP", value)
            End Set
        End Property

        Public Property FeldZahlartName() As String
            Get
                Return GetStringFeld(db, "ZART_NAME")
            End Get
            Set(ByVal value As String)
                SetStringFeld(db, "ZART_NAME", value)
            End Set
        End Property

        Public Property FeldWaehrung() As String
            Get
                Return GetStringFeld(db, "WAEHRUNG")
            End Get
            Set(ByVal value As String)
                SetStringFeld(db, "WAEHRUNG", value)
            End Set
        End Property

        Public Property FeldBetragWaehrung() As Double
            Get
                Return GetDoubleFeld(db, "BETRAGWAEH")
            End Get
            Set(ByVal value As Double)
                SetDoubleFeld(db, "BETRAGWAEH", value)
            End Set
        End Property

        Public Property FeldBetrag() As Double
            Get
                Return GetDoubleFeld(db, "BETRAG")
            End Get
            Set(ByVal value As Double)
                SetDoubleFeld(db, "BETRAG", value)
            End Set
        End Property

        ''' <summary>
        ''' Stored in an integer field and returned as a Short.
        ''' </summary>
        Public Property FeldZahlartKasse() As Short
            Get
                Return GetIntFeld(db, "KASSE_ZART")
            End Get
            Set(ByVal value As Short)
                SetIntFeld(db, "KASSE_ZART", value)
            End Set
        End Property
    End Class
End Namespace
