
' Holds the VAT amounts of receipts in a per-Kasse table with one index on BON_ID. The public
' constructor turns XXX in the template names into the Kasse. Each seek first measures the BON_ID
' width and builds the format string for UST_SCHLUE, both kept in Shared fields, and then pads the
' key. The VAT key is stored as zero-filled text and offered as an integer.
Namespace Kasse.KassenSichV
    Public Class CHISDSFinVK_Bonkopf_UmsatzsteuerXXX
        Inherits CHISDatenbank
        Shared m_iLaenge_BON_ID As Integer = 0
        Shared m_strFormatString_UST_SCHLUE As String = ""

        ''' <summary>
        ''' Template names; the public constructor replaces XXX with the Kasse.
        ''' </summary>
        Private Sub New()
            cDatenbankName = "DSKUSXXX"
            cIndexName(0) = "DSKUSXXX"
            cIndexAusdruck(0) = "BON_ID"
        End Sub

        Private Sub holeLaengeFelder4Index()
            ' Laenge BON_ID ermitteln
            If m_iLaenge_BON_ID = 0 Then
                m_iLaenge_BON_ID = FeldBonID.Length
            End If

            holeFormatString_UST_SCHLUE()
        End Sub

        Private Sub holeFormatString_UST_SCHLUE()
            ' Laenge UST_SCHLUE ermitteln und Formatstring daraus erstellen
            If m_strFormatString_UST_SCHLUE = "" Then
                ' The doubled braces stay literal: a width of 2 gives "{0:D02}", so key 1 is
                ' stored as "01".
                m_strFormatString_UST_SCHLUE = String.Format("{{0:D0{0}}}", FeldUStSchluessel.Length)
            End If
        End Sub

        ''' <summary>
        ''' Example: Kasse "01" makes the table and index "DSKUS01". Empty index slots are skipped.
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
        ''' Exact seek on the receipt ID padded with blanks to the BON_ID width; only a result of 0
        ''' counts as found.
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
            ' Example: end "B199" with current record "B150" gives true, "B200" gives false. The
            ' check is a string comparison, so "B20" sorts above "B199".
            Return (DB_RC = 0) OrElse ((DB_RC = 2) AndAlso (FeldBonID.TrimEnd() <= strBonIDEnde))
        End Function

        'Ueberordnungsfelder
        Public Property FeldBonID() As String
            Get
                Return GetStringFeld(db, "BON_ID")
            End Get
            Set(ByVal value As String)
                SetStringFeld(db, "BON_ID", value)
            End Set
        End Property

        'VatFields
        Private ReadOnly Property FeldUStSchluessel() As String
            Get
                Return GetStringFeld(db, "UST_SCHLUE")
            End Get
        End Property
        ''' <summary>
        ''' The setter zero-fills to the field width and builds the format string itself, so it
        ''' works before any seek.
        ''' </summary>
        Public Property FeldUStSchluesselInt() As Integer
            Get
                Return HISValInt(GetStringFeld(db, "UST_SCHLUE"))
            End Get
            Set(ByVal value As Integer)
                holeFormatString_UST_SCHLUE()
                SetStringFeld(db, "UST_SCHLUE", String.Format(m_strFormatString_UST_SCHLUE, value))
            End Set
        End Property

        Public Property FeldUmsatzBrutto() As Double
            Get
                Return GetDoubleFeld(db, "BON_BRUTTO")
            End Get
            Set(ByVal value As Double)
                SetDoubleFeld(db, "BON_BRUTTO", value)
            End Set
        End Property
        Public Property FeldUmsatzNetto() As Double
            Get
                Return GetDoubleFeld(db, "BON_NETTO")
            End Get
            Set(ByVal value As Double)
                SetDoubleFeld(db, "BON_NETTO", value)
            End Set
        End Property
        Public Property FeldUmsatzsteuer() As Double
            Get
                Return GetDoubleFeld(db, "BON_UST")
            End Get
            Set(ByVal value As Double)
                SetDoubleFeld(db, "BON_UST", value)
            End Set
        End Property

    End Class
End Namespace
