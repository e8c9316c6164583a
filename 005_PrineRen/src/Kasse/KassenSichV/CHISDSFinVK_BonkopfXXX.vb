Namespace Kasse.KassenSichV
    ''' <summary>
    ''' Receipt header, looked up by BON_ID in one table per register.
    ''' </summary>
    Public Class CHISDSFinVK_BonkopfXXX : Inherits CHISDatenbank
#Region "Klassenvariablen"
        ' Feldindizes gibt es nicht

        ' Feldlängen und Formatierungszeichenketten
        Private Shared m_iLaenge_BON_ID As Integer = 0
        ''' <summary>
        ''' Provides access to one register's receipt header table, which is found by a BON_ID key.
        ''' The constructor turns the template table and index names into that register's names. The
        ''' two searches pad the key to a width taken from the current record's BON_ID. The
        ''' properties read and write single columns. The integer setters for PERSNR and TSE_ID
        ''' zero-pad their values with format strings built from the current field lengths. The key
        ''' width and both formats are cached in shared fields on first use and are never
        ''' recomputed.
        ''' </summary>
        Private Shared m_strFormatString_PERSNR As String = ""
        Private Shared m_strFormatString_TSE_ID As String = ""
#End Region
        ''' <summary>
        ''' Sets the template names that contain the placeholder "XXX". It is private, so it runs
        ''' only through the chained call in the public constructor.
        ''' </summary>
        Private Sub New()
            cDatenbankName = "DSKKOXXX"
            cIndexName(0) = "DSKKOXXX"
            cIndexAusdruck(0) = "BON_ID"
        End Sub

        ''' <summary>
        ''' As in the note table, the width comes from the current BON_ID value and is shared by all
        ''' instances.
        ''' </summary>
        Private Sub holeLaengeFelder4Index()
            ' Zero means the width is not yet known. The value is read from whatever record is
            ' current on the first search.
            If m_iLaenge_BON_ID = 0 Then
                m_iLaenge_BON_ID = FeldBonID.Length
            End If
        End Sub

        Private Sub holeFormatString_PERSNR()
            If m_strFormatString_PERSNR = "" Then
                ' The PERSNR width fixes the zero padding. For example, width 4 turns 7 into
                ' "0007". Once set, the format is kept for all instances.
                m_strFormatString_PERSNR = String.Format("{{0:D0{0}}}", FeldPersonalNr.Length)
            End If
        End Sub
        ''' <summary>
        ''' Works like the PERSNR version. For example, a TSE_ID length of 3 gives the format string
        ''' "{0:D03}".
        ''' </summary>
        Private Sub holeFormatString_TSE_ID()
            If m_strFormatString_TSE_ID = "" Then
                m_strFormatString_TSE_ID = String.Format("{{0:D0{0}}}", FeldTSEID.Length)
            End If
        End Sub
#Region "Öffentliche Funktionen"
        Public Sub New(ByVal strKasse As String)
            Me.New()
            ' For example, strKasse "012" turns "DSKKOXXX" into "DSKKO012".
            cDatenbankName = cDatenbankName.Replace("XXX", strKasse)
            For i As Integer = 0 To cIndexName.Length - 1
                ' Empty index name slots are skipped, so only named indexes get the register code.
                If cIndexName(i) <> String.Empty Then
                    cIndexName(i) = cIndexName(i).Replace("XXX", strKasse)
                End If
            Next
        End Sub
        Public Function SucheBonID(ByVal strBonID As String) As Boolean
            ' The width must be known before padding. Until then, PadRight(0) would leave the key
            ' unchanged.
            Call holeLaengeFelder4Index()
            ' PadRight fills the key with spaces up to the field width. For example, with width
            ' 10, "A1" gets 8 trailing spaces. A key that is already longer is left as it is. Only
            ' return code 0 counts as found.
            Return (SucheRC(strBonID.PadRight(m_iLaenge_BON_ID)) = 0)
        End Function
        ''' <summary>
        ''' Returns True when strBonIDStart is found, or when SucheRC returns 2 and the current
        ''' record's BON_ID is not above strBonIDEnde. Any other return code gives False.
        ''' </summary>
        Public Function SucheBonID(ByVal strBonIDStart As String, ByVal strBonIDEnde As String) As Boolean
            Call holeLaengeFelder4Index()
            ' The start key is padded the same way as in the single-key search, so both overloads
            ' match the stored key format.
            Dim iRC As Integer = SucheRC(strBonIDStart.PadRight(m_iLaenge_BON_ID))
            If iRC = 0 OrElse _
               (iRC = 2 AndAlso _
                FeldBonID.TrimEnd() <= strBonIDEnde) Then
                Return (True)
            Else
                Return (False)
            End If
        End Function
#End Region
#Region "Felder"
        Public Property FeldBonID() As String
            Get
                ' The length of this value fixes m_iLaenge_BON_ID on the first search.
                Return GetStringFeld(db, "BON_ID")
            End Get
            Set(value As String)
                SetStringFeld(db, "BON_ID", value)
            End Set
        End Property
        Public Property FeldBonNr() As Integer
            Get
                Return GetIntFeld(db, "BON_NR")
            End Get
            Set(value As Integer)
                SetIntFeld(db, "BON_NR", value)
            End Set
        End Property
        Public Property FeldBonTyp() As String
            Get
                Return GetStringFeld(db, "BON_TYP")
            End Get
            Set(value As String)
                SetStringFeld(db, "BON_TYP", value)
            End Set
        End Property
        Public Property FeldBonTypAI() As Byte
            Get
                Return GetIntFeld(db, "AI_BON_TYP")
            End Get
            Set(value As Byte)
                SetIntFeld(db, "AI_BON_TYP", value)
            End Set
        End Property
        Public Property FeldBonName() As String
            Get
                Return GetStringFeld(db, "BON_NAME")
            End Get
            Set(value As String)
                SetStringFeld(db, "BON_NAME", value)
            End Set
        End Property
        Public Property FeldBonStorno() As String
            Get
                Return GetStringFeld(db, "BON_STORNO")
            End Get
            Set(value As String)
                SetStringFeld(db, "BON_STORNO", value)
            End Set
        End Property
        Public Property FeldBonStart() As String
            Get
                Return GetStringFeld(db, "BON_START")
            End Get
            Set(value As String)
                SetStringFeld(db, "BON_START", value)
            End Set
        End Property
        Public Property FeldBonEnde() As String
            Get
                Return GetStringFeld(db, "BON_ENDE")
            End Get
            Set(value As String)
                SetStringFeld(db, "BON_ENDE", value)
            End Set
        End Property
        ''' <summary>
        ''' Read-only, because writes go through FeldPersonalNrInt. The length of this value sets
        ''' the PERSNR zero-pad width.
        ''' </summary>
        Public ReadOnly Property FeldPersonalNr() As String
            Get
                Return GetStringFeld(db, "PERSNR")
            End Get
        End Property
        Public Property FeldPersonalNrInt() As Integer
            Get
                ' Reads PERSNR with trailing blanks removed, so a padded value such as "0007" is
                ' converted without its padding.
                Return HISValInt(GetStringFeldTrim(db, "PERSNR"))
            End Get
            Set(value As Integer)
                ' Set before use, since an empty format would write an empty PERSNR.
                Call holeFormatString_PERSNR()
                SetStringFeld(db, "PERSNR", String.Format(m_strFormatString_PERSNR, value))
            End Set
        End Property
        Public Property FeldUmsatzBrutto() As Double
            Get
                Return GetDoubleFeld(db, "UMS_BRUTTO")
            End Get
            Set(value As Double)
                SetDoubleFeld(db, "UMS_BRUTTO", value)
            End Set
        End Property
        Public Property FeldKundNr() As String
            Get
                Return GetStringFeld(db, "KUNDNR")
            End Get
            Set(value As String)
                SetStringFeld(db, "KUNDNR", value)
            End Set
        End Property
        Public Property FeldSignaturstatus() As Integer
            Get
                Return GetIntFeld(db, "AI_SIGSTAT")
            End Get
            Set(value As Integer)
                SetIntFeld(db, "AI_SIGSTAT", value)
            End Set
        End Property
        ''' <summary>
        ''' Read-only, because writes go through FeldTSEIDInt. The length of this value sets the
        ''' TSE_ID zero-pad width.
        ''' </summary>
        Public ReadOnly Property FeldTSEID() As String
            Get
                Return GetStringFeld(db, "TSE_ID")
            End Get
        End Property
        Public Property FeldTSEIDInt() As UShort
            Get
                Return HISValInt(GetStringFeldTrim(db, "TSE_ID"))
            End Get
            Set(value As UShort)
                ' Set before use, since an empty format would write an empty TSE_ID. For example,
                ' width 3 turns 5 into "005".
                Call holeFormatString_TSE_ID()
                SetStringFeld(db, "TSE_ID", String.Format(m_strFormatString_TSE_ID, value))
            End Set
        End Property
#End Region
    End Class
End Namespace
