

' Gives typed access to one register's table of receipt positions, keyed by BON_ID+POS_ZEILE. It
' covers text, business-case type, quantity, unit gross price, article and size. The public
' constructor replaces "XXX" with the register identifier. Each search first caches field widths
' in Shared fields, so keys are padded to the stored width. Unlike POS_ZEILE, the size field
' AI_GROEPOS is written with StrZero, and it is left empty for sizes of zero or below.
Namespace Kasse.KassenSichV
Public Class CHISDSFinVK_BonposXXX
    Inherits CHISDatenbank

    ''' <summary>
    ''' Shared caches for every instance and register in the process. A value of 0 or an empty
    ''' string means not yet read from a record.
    ''' </summary>
    Private Shared m_iLaenge_BON_ID As Integer = 0
    Private Shared m_strFormatString_POS_ZEILE As String = ""
    Private Shared m_iLaenge_AI_GROEPOS As Integer = 0


#Region " Konstruktor "
    Private Sub New()
        cDatenbankName = "DSPPOXXX"

        ' Index Name+Index Typ, Index Ausdruck mehrere möglich
        cIndexName(0) = "DSPPOXXX"
        cIndexAusdruck(0) = "BON_ID+POS_ZEILE"
    End Sub


    ''' <summary>
    ''' Fills the BON_ID width and the POS_ZEILE format from the loaded record's field values. Every
    ''' search calls it before building a key.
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
            ' For a field width of 5 this produces "{0:D05}", which formats 12 as "00012".
            m_strFormatString_POS_ZEILE = String.Format("{{0:D0{0}}}", FeldPosZeile.Length)
        End If
    End Sub


    ''' <summary>
    ''' Reads the width of AI_GROEPOS once from the loaded record. Only the FeldGroessePosInt setter
    ''' uses it.
    ''' </summary>
    Private Sub holeLaengeFeld_AI_GROEPOS()
        ' Nur beim ersten Mal holen
        If m_iLaenge_AI_GROEPOS = 0 Then
            m_iLaenge_AI_GROEPOS = FeldGroessePos.Length
        End If
    End Sub


    Public Sub New(ByVal strKasse As String)
        Me.New()

        ' Example: "DSPPOXXX" becomes "DSPPO001" for strKasse "001". Index names get the same
        ' replacement below.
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
        ' The BON ID is padded with spaces to the field width. Only an exact Gefunden result
        ' returns True.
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
        ' Range variant: GefundenFast is also accepted when the then-current record's trimmed
        ' BON_ID does not exceed strBonIDEnde by string comparison.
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
            ' HISValInt converts the stored digit text. The setter below pads it back to the field
            ' width.
            Return HISValInt(GetStringFeld(db, "POS_ZEILE"))
        End Get
        Set(ByVal value As Integer)
            holeFormatString_POS_ZEILE()
            SetStringFeld(db, "POS_ZEILE", String.Format(m_strFormatString_POS_ZEILE, value))
        End Set
    End Property
    Public Property FeldGutscheinNr() As String
        Get
            Return GetStringFeld(db, "GUTSCHEINR")
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "GUTSCHEINR", value)
        End Set
    End Property
    Public Property FeldArtikelText() As String
        Get
            Return GetStringFeld(db, "ARTIKELTEX")
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "ARTIKELTEX", value)
        End Set
    End Property
    Public Property FeldGeschaeftsvorfallTyp() As String
        Get
            Return GetStringFeld(db, "GV_TYP")
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "GV_TYP", value)
        End Set
    End Property
    ''' <summary>
    ''' CByte throws OverflowException when the stored integer is outside 0 to 255.
    ''' </summary>
    Public Property FeldGeschaeftsvorfallTypAI() As Byte
        Get
            Return CByte(GetIntFeld(db, "AI_GV_TYP"))
        End Get
        Set(value As Byte)
            SetIntFeld(db, "AI_GV_TYP", value)
        End Set
    End Property
    Public Property FeldGeschaeftsvorfallName() As String
        Get
            Return GetStringFeld(db, "GV_NAME")
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "GV_NAME", value)
        End Set
    End Property
    Public Property FeldMenge() As Integer
        Get
            Return GetIntFeld(db, "MENGE")
        End Get
        Set(ByVal value As Integer)
            SetIntFeld(db, "MENGE", value)
        End Set
    End Property
    Public Property FeldStueckBrutto() As Double
        Get
            Return GetDoubleFeld(db, "STK_BR")
        End Get
        Set(ByVal value As Double)
            SetDoubleFeld(db, "STK_BR", value)
        End Set
    End Property
    Public Property FeldIArtNr() As String
        Get
            Return GetStringFeld(db, "AI_IARTNR")
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "AI_IARTNR", value)
        End Set
    End Property
    ''' <summary>
    ''' Private raw text of the size field. It is used only to measure the field width.
    ''' </summary>
    Private ReadOnly Property FeldGroessePos() As String
        Get
            Return GetStringFeld(db, "AI_GROEPOS")
        End Get
    End Property
    Public Property FeldGroessePosInt() As Integer
        Get
            Return HISValInt(GetStringFeld(db, "AI_GROEPOS"))
        End Get
        Set(ByVal value As Integer)
            ' Sizes of 0 or less store an empty field rather than digits. Positive sizes go
            ' through StrZero with the cached field width.
            If value > 0 Then
                holeLaengeFeld_AI_GROEPOS()
                SetStringFeld(db, "AI_GROEPOS", StrZero(value, m_iLaenge_AI_GROEPOS))
            Else
                SetStringFeld(db, "AI_GROEPOS", "")
            End If
        End Set
    End Property
    Public Property FeldSubTypAI() As Short
        Get
            ' CShort throws OverflowException when the stored integer is outside the Short range.
            Return CShort(GetIntFeld(db, "AI_SUB_TYP"))
        End Get
        Set(value As Short)
            SetIntFeld(db, "AI_SUB_TYP", value)
        End Set
    End Property

#End Region

End Class
End Namespace
