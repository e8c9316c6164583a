

' Gives typed access to one register's table of receipt references, keyed by BON_ID+POS_ZEILE, and
' offers three lookups on that key. The public constructor replaces the "XXX" placeholder in the
' table and index names with the register identifier. Each lookup first calls
' holeLaengeFelder4Index, which caches the BON_ID width and the POS_ZEILE format string in Shared
' fields. This makes search keys match the stored field widths. The integer setters reuse the same
' lazily built format strings.
Namespace Kasse.KassenSichV
Public Class CHISDSFinVK_Bon_ReferenzenXXX
    Inherits CHISDatenbank

    ''' <summary>
    ''' Shared caches for all instances and registers in the process. A value of 0 or an empty
    ''' string means not read yet. Once set, a value is never refreshed.
    ''' </summary>
    Private Shared m_iLaenge_BON_ID As Integer = 0
    Private Shared m_strFormatString_POS_ZEILE As String = ""
    Private Shared m_strFormatString_REF_Z_NR As String = ""


#Region " Konstruktor "
    ''' <summary>
    ''' Sets the base names with the "XXX" placeholder. Being private, it is reached only through
    ''' New(strKasse), which fills in the register.
    ''' </summary>
    Private Sub New()
        cDatenbankName = "DSBREXXX"

        ' Index Name+Index Typ, Index Ausdruck mehrere möglich
        cIndexName(0) = "DSBREXXX"
        cIndexAusdruck(0) = "BON_ID+POS_ZEILE"
    End Sub


    ''' <summary>
    ''' Must run before any key is built, because the widths come from the field values of the
    ''' loaded record. With an unfilled cache of 0, PadRight would leave the BON ID unpadded.
    ''' </summary>
    Private Sub holeLaengeFelder4Index()
        ' Nur beim ersten Mal holen
        If m_iLaenge_BON_ID = 0 Then
            m_iLaenge_BON_ID = FeldBonID.Length
        End If

        holeFormatString_POS_ZEILE()
    End Sub


#Region "Formatstrings holen (nur beim ersten Mal)"
    Private Sub holeFormatString_POS_ZEILE()
        ' Nur beim ersten Mal holen
        If m_strFormatString_POS_ZEILE = "" Then
            ' The doubled braces yield a composite format. For a 3-character field this is
            ' "{0:D03}", which writes 7 as "007", matching the stored key text.
            m_strFormatString_POS_ZEILE = String.Format("{{0:D0{0}}}", FeldPosZeile.Length)
        End If
    End Sub


    Private Sub holeFormatString_REF_Z_NR()
        ' Nur beim ersten Mal holen
        If m_strFormatString_REF_Z_NR = String.Empty Then
            ' Same scheme for REF_Z_NR, used only by the FeldReferenzZNrInt setter.
            m_strFormatString_REF_Z_NR = String.Format("{{0:D0{0}}}", FeldReferenzZNr.Length)
        End If
    End Sub
#End Region


    Public Sub New(ByVal strKasse As String)
        Me.New()

        ' Example: strKasse "001" turns "DSBREXXX" into "DSBRE001". The index expression keeps its
        ' field names.
        cDatenbankName = cDatenbankName.Replace("XXX", strKasse)

        For i As Integer = 0 To cIndexName.Length - 1
            ' Empty index slots are skipped, so only filled names get the register text.
            If cIndexName(i) <> String.Empty Then
                cIndexName(i) = cIndexName(i).Replace("XXX", strKasse)
            End If
        Next
    End Sub
#End Region

#Region "Indizierter Zugriff"
    ''' <summary>
    ''' Exact lookup on the BON_ID part of the key. The ID is right-padded with spaces to the field
    ''' width, and only a Gefunden return code counts as a hit.
    ''' </summary>
    Public Function SucheBonID(ByVal strBonID As String) As Boolean
        holeLaengeFelder4Index()
        Return (Me.SucheRC(strBonID.PadRight(m_iLaenge_BON_ID)) = HIS.DatenbankRC.Gefunden)
    End Function


    Public Function SuchePosZeile(ByVal strBonID As String, _
                                  ByVal iPosZeile As Integer) As Boolean
        holeLaengeFelder4Index()
        Dim strBonPosZeile As String = String.Format(m_strFormatString_POS_ZEILE, iPosZeile)
        Return (Me.SucheRC(strBonID.PadRight(m_iLaenge_BON_ID) & strBonPosZeile) = HIS.DatenbankRC.Gefunden)
    End Function


    Public Function SucheBonID(ByVal strBonIDStart As String, _
                               ByVal strBonIDEnde As String) As Boolean
        holeLaengeFelder4Index()
        ' A start ID without an exact hit still succeeds on GefundenFast, but only if the
        ' then-current record's BON_ID, with trailing spaces removed, is not greater than
        ' strBonIDEnde by VB string comparison.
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
    ''' <summary>
    ''' The getter reads POS_ZEILE as an integer. The setter writes it zero-padded to the field
    ''' width with the cached format.
    ''' </summary>
    Public Property FeldPosZeileInt() As Integer
        Get
            Return HISValInt(GetStringFeld(db, "POS_ZEILE"))
        End Get
        Set(ByVal value As Integer)
            holeFormatString_POS_ZEILE()
            SetStringFeld(db, "POS_ZEILE", String.Format(m_strFormatString_POS_ZEILE, value))
        End Set
    End Property
    Public Property FeldReferenzTyp() As String
        Get
            Return GetStringFeld(db, "REF_TYP")
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "REF_TYP", value)
        End Set
    End Property
    ''' <summary>
    ''' Stored as an integer column. CByte throws OverflowException for values outside 0 to 255.
    ''' </summary>
    Public Property FeldReferenzTypAI() As Byte
        Get
            Return CByte(GetIntFeld(db, "AI_REF_TYP"))
        End Get
        Set(value As Byte)
            SetIntFeld(db, "AI_REF_TYP", value)
        End Set
    End Property
    Public Property FeldReferenzName() As String
        Get
            Return GetStringFeld(db, "REF_NAME")
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "REF_NAME", value)
        End Set
    End Property
    Public Property FeldReferenzDatum() As String
        Get
            Return GetStringFeld(db, "REF_DATUM")
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "REF_DATUM", value)
        End Set
    End Property
    Public Property FeldReferenzZKasseID() As String
        Get
            Return GetStringFeld(db, "REF_ZKASID")
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "REF_ZKASID", value)
        End Set
    End Property
    ''' <summary>
    ''' This is the raw padded text, read-only here. Writes go through FeldReferenzZNrInt.
    ''' </summary>
    Public ReadOnly Property FeldReferenzZNr() As String
        Get
            Return GetStringFeld(db, "REF_Z_NR")
        End Get
    End Property
    Public Property FeldReferenzZNrInt() As Integer
        Get
            Return HISValInt(GetStringFeld(db, "REF_Z_NR"))
        End Get
        Set(ByVal value As Integer)
            holeFormatString_REF_Z_NR()
            SetStringFeld(db, "REF_Z_NR", String.Format(m_strFormatString_REF_Z_NR, value))
        End Set
    End Property
    Public Property FeldReferenzBonID() As String
        Get
            Return GetStringFeld(db, "REF_BON_ID")
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "REF_BON_ID", value)
        End Set
    End Property
#End Region

End Class
End Namespace
