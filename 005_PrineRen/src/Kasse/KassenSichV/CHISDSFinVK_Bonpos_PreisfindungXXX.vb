

' Gives typed access to one register's table of price-finding entries per receipt position, keyed
' by BON_ID+POS_ZEILE. It holds the type, tax key and gross amount. The public constructor inserts
' the register identifier in place of "XXX". The lookups and integer setters depend on field
' widths that are read once from a loaded record and cached in Shared fields.
Namespace Kasse.KassenSichV
Public Class CHISDSFinVK_Bonpos_PreisfindungXXX
    Inherits CHISDatenbank

    ''' <summary>
    ''' Shared across all instances and registers. A value of 0 or an empty string marks "not yet
    ''' read".
    ''' </summary>
    Private Shared m_iLaenge_BON_ID As Integer = 0
    Private Shared m_strFormatString_POS_ZEILE As String = ""
    Private Shared m_strFormatString_UST_SCHLUE As String = ""


#Region " Konstruktor "
    Private Sub New()
        cDatenbankName = "DSPPFXXX"

        ' Index Name+Index Typ, Index Ausdruck mehrere möglich
        cIndexName(0) = "DSPPFXXX"
        cIndexAusdruck(0) = "BON_ID+POS_ZEILE"
    End Sub


    ''' <summary>
    ''' Must run before a key is built, because the padding widths come from the loaded record's
    ''' field values.
    ''' </summary>
    Private Sub holeLaengeFelder4Index()
        ' Nur beim ersten Mal holen
        If m_iLaenge_BON_ID = 0 Then
            m_iLaenge_BON_ID = FeldBonID.Length
        End If

        holeFormatString_POS_ZEILE()
    End Sub


    Private Sub holeFormatString_POS_ZEILE()
        ' Nur beim ersten Mal holen
        If m_strFormatString_POS_ZEILE = "" Then
            m_strFormatString_POS_ZEILE = String.Format("{{0:D0{0}}}", FeldPosZeile.Length)
        End If
    End Sub


    Private Sub holeFormatString_UST_SCHLUE()
        ' Nur beim ersten Mal holen
        If m_strFormatString_UST_SCHLUE = "" Then
            ' Same scheme for UST_SCHLUE. With a 2-character field, key 1 is stored as "01".
            m_strFormatString_UST_SCHLUE = String.Format("{{0:D0{0}}}", FeldUStSchluessel.Length)
        End If
    End Sub


    Public Sub New(ByVal strKasse As String)
        Me.New()

        ' Example: "DSPPFXXX" becomes "DSPPF001" for strKasse "001".
        cDatenbankName = cDatenbankName.Replace("XXX", strKasse)

        For i As Integer = 0 To cIndexName.Length - 1
            If cIndexName(i) <> String.Empty Then
                cIndexName(i) = cIndexName(i).Replace("XXX", strKasse)
            End If
        Next
    End Sub
#End Region

#Region "Indizierter Zugriff"
    Public Function SucheBonID(ByVal strBonID As String) As Boolean
        holeLaengeFelder4Index()
        ' Only an exact Gefunden result counts. The BON ID is space-padded to the field width
        ' first.
        Return (Me.SucheRC(strBonID.PadRight(m_iLaenge_BON_ID)) = HIS.DatenbankRC.Gefunden)
    End Function


    Public Function SuchePosZeile(ByVal strBonID As String, _
                                  ByVal iPosZeile As Integer) As Boolean
        holeLaengeFelder4Index()
        Dim strBonPosZeile As String = String.Format(m_strFormatString_POS_ZEILE, iPosZeile)
        ' The key is the padded BON ID plus the zero-padded line number, matching the index
        ' expression BON_ID+POS_ZEILE.
        Return (Me.SucheRC(strBonID.PadRight(m_iLaenge_BON_ID) & strBonPosZeile) = HIS.DatenbankRC.Gefunden)
    End Function


    Public Function SucheBonID(ByVal strBonIDStart As String, _
                               ByVal strBonIDEnde As String) As Boolean
        holeLaengeFelder4Index()
        ' A non-exact GefundenFast result is accepted only if the then-current record's trimmed
        ' BON_ID is not greater than strBonIDEnde.
        Dim iRC As Integer = Me.SucheRC(strBonIDStart.PadRight(m_iLaenge_BON_ID))
        Return (iRC = HIS.DatenbankRC.Gefunden OrElse
                (iRC = HIS.DatenbankRC.GefundenFast AndAlso
                 FeldBonID.TrimEnd() <= strBonIDEnde))
    End Function
#End Region

#Region "Properties lesen"
    Public Property FeldBonID() As String
        Get
            Return GetStringFeld(db, "BON_ID")
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "BON_ID", value)
        End Set
    End Property
    Public ReadOnly Property FeldPosZeile() As String
        Get
            Return GetStringFeld(db, "POS_ZEILE")
        End Get
    End Property
    Public Property FeldPosZeileInt() As Integer
        Get
            Return HISValInt(GetStringFeld(db, "POS_ZEILE"))
        End Get
        Set(ByVal value As Integer)
            holeFormatString_POS_ZEILE()
            SetStringFeld(db, "POS_ZEILE", String.Format(m_strFormatString_POS_ZEILE, value))
        End Set
    End Property
    Public Property FeldPreisfindungTyp() As String
        Get
            Return GetStringFeld(db, "PF_TYP")
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "PF_TYP", value)
        End Set
    End Property
    Public Property FeldPreisfindungTypAI() As Byte
        Get
            ' CByte throws OverflowException for stored values outside 0 to 255.
            Return CByte(GetIntFeld(db, "AI_PF_TYP"))
        End Get
        Set(value As Byte)
            SetIntFeld(db, "AI_PF_TYP", value)
        End Set
    End Property
    ''' <summary>
    ''' Private raw text of the tax key. It serves only to measure the field width for the format.
    ''' </summary>
    Private ReadOnly Property FeldUStSchluessel() As String
        Get
            Return GetStringFeld(db, "UST_SCHLUE")
        End Get
    End Property
    ''' <summary>
    ''' The getter converts the stored digits with HISValInt. The setter writes them back
    ''' zero-padded to the field width.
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
    ''' <summary>
    ''' Mapped to PF_BRUTTO in this table.
    ''' </summary>
    Public Property FeldUmsatzBrutto() As Double
        Get
            Return GetDoubleFeld(db, "PF_BRUTTO")
        End Get
        Set(ByVal value As Double)
            SetDoubleFeld(db, "PF_BRUTTO", value)
        End Set
    End Property
#End Region

End Class
End Namespace
