' Provides four per-register table wrappers on top of CHISDatenbank: receipt notes keyed by
' BON_ID, and closing totals by VAT type, by currency and by payment type, each keyed by Z_NR. The
' public constructor turns a "XXX" template table and index name into the register's own names.
' Lookups bring the key to the stored column width before calling SucheRC, and the typed
' properties read and write columns of the current record. Key widths and format strings are
' cached in Shared fields on first use, so one value serves every instance of a class, whatever
' its register.
Namespace Kasse.KassenSichV

    ''' <summary>
    ''' Wrapper for the receipt note table, with one note text per BON_ID.
    ''' </summary>
    Public Class CHISDSFinVK_Bonkopf_BonNotizXXX : Inherits CHISDatenbank
#Region "Klassenvariablen"
        ' Feldindizes gibt es nicht

        ' Feldlängen und Formatierungszeichenketten
        Private Shared m_iLaenge_BON_ID As Integer = 0
#End Region
        ''' <summary>
        ''' Sets up the template names with the "XXX" placeholder and index 0 on BON_ID. It is
        ''' reached only through the public constructor, which fills in the register.
        ''' </summary>
        Private Sub New()
            cDatenbankName = "DSKNOXXX"
            cIndexName(0) = "DSKNOXXX"
            cIndexAusdruck(0) = "BON_ID"

        End Sub
        ''' <summary>
        ''' Learns the key width from the length of the BON_ID string of the current record. If that
        ''' string is empty, the width stays 0 and the next call tries again.
        ''' </summary>
        Private Sub holeLaengeFelder4Index()
            If m_iLaenge_BON_ID = 0 Then
                m_iLaenge_BON_ID = FeldBonID.Length
            End If
        End Sub
#Region "Öffentliche Funktionen"
        ''' <summary>
        ''' Me.New() must run first so the template names exist before "XXX" is replaced. For
        ''' example, strKasse "01" gives table and index "DSKNO01".
        ''' </summary>
        Public Sub New(ByVal strKasse As String)
            Me.New()
            cDatenbankName = cDatenbankName.Replace("XXX", strKasse)
            For i As Integer = 0 To cIndexName.Length - 1
                ' Index slots that were never set stay empty and are skipped, so only real index
                ' names are renamed.
                If cIndexName(i) <> String.Empty Then
                    cIndexName(i) = cIndexName(i).Replace("XXX", strKasse)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Pads the key with spaces on the right to the stored width, so "A7" at width 10 becomes
        ''' "A7" plus 8 spaces. A key longer than the width is passed unchanged. The result is True
        ''' only when SucheRC returns 0.
        ''' </summary>
        Public Function SucheBonID(ByVal strBonID As String) As Boolean
            Call holeLaengeFelder4Index()
            Return (SucheRC(strBonID.PadRight(m_iLaenge_BON_ID)) = 0)
        End Function
#End Region
#Region "Felder"
        Public Property FeldBonID() As String
            Get
                Return GetStringFeld(db, "BON_ID")
            End Get
            Set(value As String)
                SetStringFeld(db, "BON_ID", value)
            End Set
        End Property
        Public Property FeldBonNotiz() As String
            Get
                Return GetStringFeld(db, "BON_NOTIZ")
            End Get
            Set(value As String)
                SetStringFeld(db, "BON_NOTIZ", value)
            End Set
        End Property
#End Region
    End Class

    ''' <summary>
    ''' Wrapper for per-closing totals split by business transaction type and VAT key, found by
    ''' closing number Z_NR.
    ''' </summary>
    Public Class CHISDSFinVK_Abschluss_GVTypen_UmsatzsteuerXXX : Inherits CHISDatenbank
#Region "Klassenvariablen"
        ' Feldindizes gibt es nicht

        ' Feldlängen und Formatierungszeichenketten
        Private Shared m_strFormatString_Z_NR As String = ""
        ''' <summary>
        ''' Cached composite format for UST_SCHLUE, built the same way as the Z_NR one. An empty
        ''' string means it has not been built yet.
        ''' </summary>
        Private Shared m_strFormatString_UST_SCHLUE As String = ""
#End Region
        Private Sub New()
            cDatenbankName = "DSZGUXXX"
            cIndexName(0) = "DSZGUXXX"
            cIndexAusdruck(0) = "Z_NR"

        End Sub
        ''' <summary>
        ''' Only Z_NR is needed here, because index 0 is built on Z_NR alone.
        ''' </summary>
        Private Sub holeLaengeFelder4Index()
            Call holeFormatString_Z_NR()
        End Sub
        ''' <summary>
        ''' Builds "{0:D0n}", where n is the length of the Z_NR string. For a length of 6 this gives
        ''' "{0:D06}", which formats 42 as "000042". A length of 0 gives "{0:D00}", which adds no
        ''' padding. That string is not empty, so it stays cached.
        ''' </summary>
        Private Sub holeFormatString_Z_NR()
            If m_strFormatString_Z_NR = String.Empty Then
                m_strFormatString_Z_NR = String.Format("{{0:D0{0}}}", FeldZNr.Length)
            End If
        End Sub
        ''' <summary>
        ''' Uses the private FeldUStSchluessel only to measure the column width.
        ''' </summary>
        Private Sub holeFormatString_UST_SCHLUE()
            If m_strFormatString_UST_SCHLUE = "" Then
                m_strFormatString_UST_SCHLUE = String.Format("{{0:D0{0}}}", FeldUStSchluessel.Length)
            End If
        End Sub
#Region "Öffentliche Funktionen"
        Public Sub New(ByVal strKasse As String)
            Me.New()
            cDatenbankName = cDatenbankName.Replace("XXX", strKasse)
            For i As Integer = 0 To cIndexName.Length - 1
                If cIndexName(i) <> String.Empty Then
                    cIndexName(i) = cIndexName(i).Replace("XXX", strKasse)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Zero-pads iZNr to the Z_NR width, so the search key matches the form in which FeldZNrInt
        ''' stores the value. It returns True only when SucheRC returns 0.
        ''' </summary>
        Public Function SucheAbschluss(ByVal iZNr As Integer) As Boolean
            Call holeLaengeFelder4Index()
            Dim strSuch As String = String.Format(m_strFormatString_Z_NR, iZNr)
            Return (SucheRC(strSuch) = 0)
        End Function
#End Region
#Region "Felder"
        Public ReadOnly Property FeldZNr() As String
            Get
                Return GetStringFeld(db, "Z_NR")
            End Get
        End Property
        ''' <summary>
        ''' The getter parses the stored text with HISValInt. The setter zero-pads through the same
        ''' cached format, so written values can later be found by SucheAbschluss.
        ''' </summary>
        Public Property FeldZNrInt() As Integer
            Get
                Return HISValInt(GetStringFeld(db, "Z_NR"))
            End Get
            Set(value As Integer)
                Call holeFormatString_Z_NR()
                SetStringFeld(db, "Z_NR", String.Format(m_strFormatString_Z_NR, value))
            End Set
        End Property
        Public Property FeldGeschaeftsvorfallTyp() As String
            Get
                Return GetStringFeld(db, "GV_TYP")
            End Get
            Set(value As String)
                SetStringFeld(db, "GV_TYP", value)
            End Set
        End Property
        Public Property FeldGeschaeftsvorfallTypAI() As Byte
            Get
                Return GetIntFeld(db, "AI_GV_TYP")
            End Get
            Set(value As Byte)
                SetIntFeld(db, "AI_GV_TYP", value)
            End Set
        End Property
        Public Property FeldGeschaeftsvorfallName() As String
            Get
                Return GetStringFeld(db, "GV_NAME")
            End Get
            Set(value As String)
                SetStringFeld(db, "GV_NAME", value)
            End Set
        End Property
        ''' <summary>
        ''' Kept private because callers work with the integer form. It is used only to size the
        ''' format string.
        ''' </summary>
        Private ReadOnly Property FeldUStSchluessel() As String
            Get
                Return GetStringFeld(db, "UST_SCHLUE")
            End Get
        End Property
        ''' <summary>
        ''' Stores the VAT key zero-padded to the column width, the same way as FeldZNrInt. For a
        ''' width of 2, a value of 7 is written as "07".
        ''' </summary>
        Public Property FeldUStSchluesselInt() As Integer
            Get
                Return HISValInt(GetStringFeld(db, "UST_SCHLUE"))
            End Get
            Set(value As Integer)
                Call holeFormatString_UST_SCHLUE()
                SetStringFeld(db, "UST_SCHLUE", String.Format(m_strFormatString_UST_SCHLUE, value))
            End Set
        End Property
        ''' <summary>
        ''' Gross, net and tax amounts are stored as separate Double columns, and none is computed
        ''' from the others here.
        ''' </summary>
        Public Property FeldUmsatzBrutto() As Double
            Get
                Return GetDoubleFeld(db, "UMS_BRUTTO")
            End Get
            Set(value As Double)
                SetDoubleFeld(db, "UMS_BRUTTO", value)
            End Set
        End Property
        Public Property FeldUmsatzNetto() As Double
            Get
                Return GetDoubleFeld(db, "UMS_NETTO")
            End Get
            Set(value As Double)
                SetDoubleFeld(db, "UMS_NETTO", value)
            End Set
        End Property
        Public Property FeldUmsatzsteuer() As Double
            Get
                Return GetDoubleFeld(db, "Z_UST")
            End Get
            Set(value As Double)
                SetDoubleFeld(db, "Z_UST", value)
            End Set
        End Property
#End Region
    End Class

    ''' <summary>
    ''' Wrapper for per-closing amounts per currency, found by closing number Z_NR.
    ''' </summary>
    Public Class CHISDSFinVK_Abschluss_WaehrungenXXX : Inherits CHISDatenbank
#Region "Klassenvariablen"
        ' Feldindizes gibt es nicht

        ' Feldlängen und Formatierungszeichenketten
        Private Shared m_strFormatString_Z_NR As String = ""
#End Region
        Private Sub New()
            cDatenbankName = "DSZWAXXX"
            cIndexName(0) = "DSZWAXXX"
            cIndexAusdruck(0) = "Z_NR"

        End Sub
        ''' <summary>
        ''' Learns the Z_NR format, the only key the index uses.
        ''' </summary>
        Private Sub holeLaengeFelder4Index()
            Call holeFormatString_Z_NR()
        End Sub
        Private Sub holeFormatString_Z_NR()
            If m_strFormatString_Z_NR = String.Empty Then
                m_strFormatString_Z_NR = String.Format("{{0:D0{0}}}", FeldZNr.Length)
            End If
        End Sub
#Region "Öffentliche Funktionen"
        Public Sub New(ByVal strKasse As String)
            Me.New()
            cDatenbankName = cDatenbankName.Replace("XXX", strKasse)
            For i As Integer = 0 To cIndexName.Length - 1
                If cIndexName(i) <> String.Empty Then
                    cIndexName(i) = cIndexName(i).Replace("XXX", strKasse)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Works the same way as the VAT type table: the key is zero-padded through the Shared Z_NR
        ''' format of this class, and the result is True only when SucheRC returns 0.
        ''' </summary>
        Public Function SucheAbschluss(ByVal iZNr As Integer) As Boolean
            Call holeLaengeFelder4Index()
            Dim strSuch As String = String.Format(m_strFormatString_Z_NR, iZNr)
            Return (SucheRC(strSuch) = 0)
        End Function
#End Region
#Region "Felder"
        Public ReadOnly Property FeldZNr() As String
            Get
                Return GetStringFeld(db, "Z_NR")
            End Get
        End Property
        ''' <summary>
        ''' The setter pads through the cached format so that stored keys match the search form.
        ''' </summary>
        Public Property FeldZNrInt() As Integer
            Get
                Return HISValInt(GetStringFeld(db, "Z_NR"))
            End Get
            Set(value As Integer)
                Call holeFormatString_Z_NR()
                SetStringFeld(db, "Z_NR", String.Format(m_strFormatString_Z_NR, value))
            End Set
        End Property
        Public Property FeldWaehrung() As String
            Get
                Return GetStringFeld(db, "WAEHRUNG")
            End Get
            Set(value As String)
                SetStringFeld(db, "WAEHRUNG", value)
            End Set
        End Property
        Public Property FeldBetragWaehrung() As Double
            Get
                Return GetDoubleFeld(db, "BETRAGWAEH")
            End Get
            Set(value As Double)
                SetDoubleFeld(db, "BETRAGWAEH", value)
            End Set
        End Property
#End Region
    End Class

    ''' <summary>
    ''' Wrapper for per-closing amounts per payment type, found by closing number Z_NR.
    ''' </summary>
    Public Class CHISDSFinVK_Abschluss_ZahlartenXXX : Inherits CHISDatenbank
#Region "Klassenvariablen"
        ' Feldindizes gibt es nicht

        ' Feldlängen und Formatierungszeichenketten
        Private Shared m_strFormatString_Z_NR As String = ""
#End Region
        Private Sub New()
            cDatenbankName = "DSZZAXXX"
            cIndexName(0) = "DSZZAXXX"
            cIndexAusdruck(0) = "Z_NR"

        End Sub
        Private Sub holeLaengeFelder4Index()
            Call holeFormatString_Z_NR()
        End Sub
        Private Sub holeFormatString_Z_NR()
            If m_strFormatString_Z_NR = String.Empty Then
                m_strFormatString_Z_NR = String.Format("{{0:D0{0}}}", FeldZNr.Length)
            End If
        End Sub
#Region "Öffentliche Funktionen"
        Public Sub New(ByVal strKasse As String)
            Me.New()
            cDatenbankName = cDatenbankName.Replace("XXX", strKasse)
            For i As Integer = 0 To cIndexName.Length - 1
                If cIndexName(i) <> String.Empty Then
                    cIndexName(i) = cIndexName(i).Replace("XXX", strKasse)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Pads iZNr with zeros to the Z_NR width before searching. The result is True only when
        ''' SucheRC returns 0.
        ''' </summary>
        Public Function SucheAbschluss(ByVal iZNr As Integer) As Boolean
            Call holeLaengeFelder4Index()
            Dim strSuch As String = String.Format(m_strFormatString_Z_NR, iZNr)
            Return (SucheRC(strSuch) = 0)
        End Function
#End Region
#Region "Felder"
        Public ReadOnly Property FeldZNr() As String
            Get
                Return GetStringFeld(db, "Z_NR")
            End Get
        End Property
        ''' <summary>
        ''' The setter uses the same format as SucheAbschluss, so written values stay findable.
        ''' </summary>
        Public Property FeldZNrInt() As Integer
            Get
                Return HISValInt(GetStringFeld(db, "Z_NR"))
            End Get
            Set(value As Integer)
                Call holeFormatString_Z_NR()
                SetStringFeld(db, "Z_NR", String.Format(m_strFormatString_Z_NR, value))
            End Set
        End Property
        Public Property FeldZahlartTyp() As String
            Get
                Return GetStringFeld(db, "ZART_TYP")
            End Get
            Set(value As String)
                SetStringFeld(db, "ZART_TYP", value)
            End Set
        End Property
        ''' <summary>
        ''' The integer column is exposed as a Byte, and its value passes through GetIntFeld and
        ''' SetIntFeld.
        ''' </summary>
        Public Property FeldZahlartTypAI() As Byte
            Get
                Return GetIntFeld(db, "AI_ZARTTYP")
            End Get
            Set(value As Byte)
                SetIntFeld(db, "AI_ZARTTYP", value)
            End Set
        End Property
        Public Property FeldZahlartName() As String
            Get
                Return GetStringFeld(db, "ZART_NAME")
            End Get
            Set(value As String)
                SetStringFeld(db, "ZART_NAME", value)
            End Set
        End Property
        ''' <summary>
        ''' The amount of this payment type within the closing.
        ''' </summary>
        Public Property FeldBetrag() As Double
            Get
                Return GetDoubleFeld(db, "BETRAG")
            End Get
            Set(value As Double)
                SetDoubleFeld(db, "BETRAG", value)
            End Set
        End Property
        ''' <summary>
        ''' The integer column is exposed as a Short, and its value passes through GetIntFeld and
        ''' SetIntFeld.
        ''' </summary>
        Public Property FeldZahlartKasse() As Short
            Get
                Return GetIntFeld(db, "KASSE_ZART")
            End Get
            Set(value As Short)
                SetIntFeld(db, "KASSE_ZART", value)
            End Set
        End Property
#End Region
    End Class

End Namespace
