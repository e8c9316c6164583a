
' Stores the transaction data of a receipt header in a per-Kasse table that can be searched by
' receipt ID or by TSE ID plus transaction number. Two helper tables hold the signature and
' process-data text that does not fit its field. Each class turns its template names ending in XXX
' into table and index names for one Kasse in its public constructor, then seeks through SucheRC
' with keys padded to the field widths. Those widths and the matching format strings are read from
' a record once and kept in Shared fields, so the first call in each class sets them for every
' later instance. Writing FeldSignatur or FeldProcessData first removes the old helper records of
' the receipt. It then splits the new text across the main field and numbered helper records and
' stores their count in the main record, which the getters check before joining the pieces again.
Namespace Kasse.KassenSichV
    ''' <summary>
    ''' One open transaction table; its properties read and write fields of the current record
    ''' through db.
    ''' </summary>
    Public Class CHISDSFinVK_Bonkopf_TransaktionXXX
        Inherits CHISDatenbank
        ''' <summary>
        ''' Kasse that replaces XXX when an index is set by template name. It stays "XXX" until the
        ''' public constructor stores the real value, and a replace then changes nothing.
        ''' </summary>
        Private m_strKasse As String = "XXX"
        ''' <summary>
        ''' Widths and format strings are shared by all instances of this class, whatever their
        ''' Kasse. A value of 0 or an empty string means not yet measured, and each hole helper
        ''' fills its value only on the first call.
        ''' </summary>
        Shared m_iLaenge_BON_ID As Integer = 0
        Shared m_strFormatString_TSE_ID As String = ""
        Shared m_strFormatString_TANR As String = ""

        Shared m_iLaenge_TA_SIG As Integer = 0
        Shared m_iLaenge_TA_SIG_Zusatz As Integer = 0
        ''' <summary>
        ''' Starts at 0 like the other widths, which marks it as not yet measured.
        ''' </summary>
        Shared m_iLaenge_TSE_VDATEN As Integer
        Shared m_iLaenge_TSE_VDATEN_Zusatz As Integer = 0

        ''' <summary>
        ''' Sets the template table name and both index definitions: index 0 is keyed by BON_ID,
        ''' index 1 by TSE_ID followed by TANR. Only the public constructor calls this, and it then
        ''' resolves XXX.
        ''' </summary>
        Private Sub New()
            cDatenbankName = "DSKTRXXX"
            cIndexName(0) = "DSKTRXXX"
            cIndexAusdruck(0) = "BON_ID"
            cIndexName(1) = "DSKT2XXX"
            cIndexAusdruck(1) = "TSE_ID+TANR"
        End Sub

        ''' <summary>
        ''' Lets callers pass template names such as "DSKT2XXX": XXX is replaced by this object's
        ''' Kasse before the base class activates the index. A blank Kasse leaves the name as
        ''' passed.
        ''' </summary>
        Public Overloads Function SetzeIndex(ByVal strIndexName As String) As Boolean
            ' Kasse als Name der Datenbank festlegen
            If m_strKasse.Trim() <> String.Empty Then
                strIndexName = strIndexName.Replace("XXX", m_strKasse)
            End If

            Return MyBase.SetzeIndex(strIndexName)
        End Function

        ''' <summary>
        ''' Every seek of this class calls this first, because its key has to be padded or
        ''' zero-filled to widths that are only known once measured here.
        ''' </summary>
        Private Sub holeLaengeFelder4Index()
            ' Laenge BON_ID ermitteln
            If m_iLaenge_BON_ID = 0 Then
                m_iLaenge_BON_ID = FeldBonID.Length
            End If

            holeFormatString_TSE_ID()
            holeFormatString_TANR()
        End Sub

        Private Sub holeFormatString_TSE_ID()
            ' Laenge TSE_ID ermitteln und Formatstring daraus erstellen
            If m_strFormatString_TSE_ID = "" Then
                ' The doubled braces stay as literal braces. A TSE_ID width of 3 gives "{0:D03}",
                ' which formats 7 as "007". The D format only pads, so a number with more digits
                ' than the width is written with all of them.
                m_strFormatString_TSE_ID = String.Format("{{0:D0{0}}}", FeldTSEID.Length)
            End If
        End Sub

        Private Sub holeFormatString_TANR()
            ' Laenge TA_NR ermitteln und Formatstring daraus erstellen
            If m_strFormatString_TANR = String.Empty Then
                ' Same scheme for TANR: a width of 10 gives "{0:D010}", so 45 becomes
                ' "0000000045".
                m_strFormatString_TANR = String.Format("{{0:D0{0}}}", FeldTransaktionNr.Length)
            End If
        End Sub

        Private Sub holeLaengeFeld_TA_SIG()
            ' Laenge Feld TA_SIG
            If m_iLaenge_TA_SIG = 0 Then
                ' The width is the length of the string read from TA_SIG of the current record,
                ' and it is the limit at which the FeldSignatur setter splits.
                m_iLaenge_TA_SIG = GetStringFeld(db, "TA_SIG").Length
            End If
        End Sub

        Private Sub holeLaengeFeld_TSE_VDATEN()
            ' Laenge Feld TSE_VDATEN
            If m_iLaenge_TSE_VDATEN = 0 Then
                m_iLaenge_TSE_VDATEN = GetStringFeld(db, "TSE_VDATEN").Length
            End If
        End Sub

        Private Sub holeLaengeFeld_TA_SIG_Zusatz(ByRef DSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX As CHISDSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX)
            ' aktuelle Laenge Feld Signatur-"Zusatz" ermitteln
            If m_iLaenge_TA_SIG_Zusatz = 0 Then
                ' Measured on the helper table object passed in and then kept for all later writes
                ' of any instance.
                m_iLaenge_TA_SIG_Zusatz = DSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX.FeldSignatur.Length
            End If
        End Sub

        Private Sub holeLaengeFeld_TSE_VDATEN_Zusatz(ByRef DSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX As CHISDSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX)
            ' aktuelle Laenge Feld TSE_VDATEN-"Zusatz" ermitteln
            If m_iLaenge_TSE_VDATEN_Zusatz = 0 Then
                m_iLaenge_TSE_VDATEN_Zusatz = DSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX.FeldVorgangsdaten.Length
            End If
        End Sub

        ''' <summary>
        ''' Me.New() sets the templates first. Then XXX in the table name and in each non-empty
        ''' index name is replaced; for example, Kasse "01" turns "DSKTRXXX" into "DSKTR01". Empty
        ''' slots of cIndexName are left alone.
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

            m_strKasse = strKasse
        End Sub

        ''' <summary>
        ''' Exact seek on index 0. The ID is padded with blanks to the BON_ID width so it has the
        ''' length of the stored key, and only a SucheRC result of 0 counts as found.
        ''' </summary>
        Public Overloads Function SucheBonID(ByVal strBonID As String) As Boolean
            ' besetzen Variablen und Laenge der Felder fuer Indizes
            holeLaengeFelder4Index()


            ' richtigen Index aktivieren
            If Me.IndexAktiv.ToUpper <> "DSKTRXXX".Replace("XXX", m_strKasse) Then
                ' Switches only when another index is active. The check compares against the
                ' resolved name in upper case, while the call passes the template that SetzeIndex
                ' resolves.
                SetzeIndex("DSKTRXXX")
            End If

            ' suchen Kassenbon
            Dim DB_RC As Integer = SucheRC(strBonID.PadRight(m_iLaenge_BON_ID))
            Return (DB_RC = 0)
        End Function

        ''' <summary>
        ''' Range form of the seek: an exact hit on the start ID counts, as does a result of 2 when
        ''' the record the table then stands on lies within the range.
        ''' </summary>
        Public Overloads Function SucheBonID(ByVal strBonIDStart As String, ByVal strBonIDEnde As String) As Boolean
            ' besetzen Variablen und Laenge der Felder fuer Indizes
            holeLaengeFelder4Index()


            ' richtigen Index aktivieren
            If Me.IndexAktiv.ToUpper <> "DSKTRXXX".Replace("XXX", m_strKasse) Then
                SetzeIndex("DSKTRXXX")
            End If

            ' suchen Kassenbon
            Dim DB_RC As Integer = SucheRC(strBonIDStart.PadRight(m_iLaenge_BON_ID))
            ' With a start of "B100", an end of "B199" and a current record "B150", the result is
            ' true; with "B200" it is false. The check is a string comparison, not a number
            ' comparison, so "B20" sorts above "B199".
            Return (DB_RC = 0) OrElse ((DB_RC = 2) AndAlso (FeldBonID.TrimEnd() <= strBonIDEnde))
        End Function

        ''' <summary>
        ''' Seek on index 1. Both numbers are zero-filled to their field widths and joined; for
        ''' example, widths 3 and 10 with TSE 2 and number 45 give the key "0020000000045".
        ''' </summary>
        Public Overloads Function SucheTransaktionNr(iTSEID As UInt16, iTransaktionNr As UInt64) As Boolean
            ' besetzen Variablen und Laenge der Felder fuer Indizes
            holeLaengeFelder4Index()
            ' The format strings used here are built by the call above on first use.
            Dim strTSEID As String = String.Format(m_strFormatString_TSE_ID, iTSEID)
            Dim strTransaktionNr As String = String.Format(m_strFormatString_TANR, iTransaktionNr)

            ' richtigen Index aktivieren
            If Me.IndexAktiv.ToUpper <> "DSKT2XXX".Replace("XXX", m_strKasse) Then
                SetzeIndex("DSKT2XXX")
            End If

            ' suchen Transaktion
            Dim DB_RC As Integer = SucheRC(strTSEID & strTransaktionNr)
            Return (DB_RC = 0)
        End Function


        ' Ueberordnungsfelder
        Public Property FeldBonID() As String
            Get
                Return GetStringFeld(db, "BON_ID")
            End Get
            Set(ByVal value As String)
                SetStringFeld(db, "BON_ID", value)
            End Set
        End Property


        ' transaction data fields
        Public ReadOnly Property FeldTSEID() As String
            Get
                Return GetStringFeld(db, "TSE_ID")
            End Get
        End Property
        ''' <summary>
        ''' Numeric view of TSE_ID. The getter parses the trimmed text. The setter writes the number
        ''' zero-filled to the field width and builds the format string itself in case no seek has
        ''' run yet.
        ''' </summary>
        Public Property FeldTSEIDInt() As UInt16
            Get
                Return HISValInt(GetStringFeldTrim(db, "TSE_ID"))
            End Get
            Set(ByVal value As UInt16)
                holeFormatString_TSE_ID()
                SetStringFeld(db, "TSE_ID", String.Format(m_strFormatString_TSE_ID, value))
            End Set
        End Property


        Public ReadOnly Property FeldTransaktionNr() As String
            Get
                Return GetStringFeld(db, "TANR")
            End Get
        End Property
        ''' <summary>
        ''' Numeric view of TANR, written zero-filled like TSE_ID.
        ''' </summary>
        Public Property FeldTransaktionNrInt() As UInt64
            Get
                Dim iTransaktionNr As UInt64 = 0
                ' If UInt64.TryParse rejects the text, for example blanks, the result is 0.
                UInt64.TryParse(GetStringFeldTrim(db, "TANR"), iTransaktionNr)
                Return iTransaktionNr
            End Get
            Set(ByVal value As UInt64)
                holeFormatString_TANR()
                SetStringFeld(db, "TANR", String.Format(m_strFormatString_TANR, value))
            End Set
        End Property

        Public Property FeldLogTimeStart() As UInt64
            Get
                Return GetUInt64Feld(db, "TA_START")
            End Get
            Set(ByVal value As ULong)
                SetUInt64Feld(db, "TA_START", value)
            End Set
        End Property
        Public Property FeldLogTimeStartUTC() As String
            Get
                Return GetStringFeld(db, "START_UTC")
            End Get
            Set(ByVal value As String)
                SetStringFeld(db, "START_UTC", value)
            End Set
        End Property

        Public Property FeldLogTimeEnde() As UInt64
            Get
                Return GetUInt64Feld(db, "TA_ENDE")
            End Get
            Set(ByVal value As ULong)
                SetUInt64Feld(db, "TA_ENDE", value)
            End Set
        End Property
        Public Property FeldLogTimeEndeUTC() As String
            Get
                Return GetStringFeld(db, "ENDE_UTC")
            End Get
            Set(ByVal value As String)
                SetStringFeld(db, "ENDE_UTC", value)
            End Set
        End Property

        Public Property FeldProcessType() As String
            Get
                Return GetStringFeld(db, "TA_VART")
            End Get
            Set(ByVal value As String)
                SetStringFeld(db, "TA_VART", value)
            End Set
        End Property

        Public Property FeldSignaturzaehlerStart() As UInt64
            Get
                Return GetUInt64Feld(db, "SIGZ_START")
            End Get
            Set(ByVal value As ULong)
                SetUInt64Feld(db, "SIGZ_START", value)
            End Set
        End Property
        Public Property FeldSignaturzaehlerEnde() As UInt64
            Get
                Return GetUInt64Feld(db, "SIGZ_ENDE")
            End Get
            Set(ByVal value As ULong)
                SetUInt64Feld(db, "SIGZ_ENDE", value)
            End Set
        End Property

        ''' <summary>
        ''' The getter returns TA_SIG. When the stored count of helper records is above 0, it also
        ''' appends the Signatur of each helper record with this receipt's BON_ID. The helper table
        ''' is opened and closed on every such read.
        ''' </summary>
        Public Property FeldSignatur() As String
            Get
                Dim strTSE_Signatur_Zusatz As String
                strTSE_Signatur_Zusatz = GetStringFeld(db, "TA_SIG")
                If FeldSignaturZusatz > 0 Then
                    Dim DSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX As CHISDSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX = New CHISDSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX(m_strKasse)
                    DSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX.OeffneDatei(True, cDateiPfad, False, "", False)
                    ' The seek places the helper table on the first record of the receipt. Because
                    ' that table is keyed by BON_ID+LFD_NR, the loop then meets chunk 1, 2, 3 and
                    ' so on in order.
                    If DSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX.SucheBonID(FeldBonID.TrimEnd()) Then
                        ' strKasseID holds the BON_ID exactly as stored, padding included, so the
                        ' loop stops at end of file or at the first record of another receipt.
                        Dim strKasseID As String = DSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX.FeldBonID
                        While Not DSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX.EOF AndAlso (DSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX.FeldBonID = strKasseID)
                            strTSE_Signatur_Zusatz &= DSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX.FeldSignatur()
                            DSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX.Skip(1)
                        End While
                    End If
                    DSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX.SchliesseDatei(True)
                End If
                Return strTSE_Signatur_Zusatz
            End Get
            Set(ByVal value As String)
                ' The TA_SIG width must be known before the length check below.
                holeLaengeFeld_TA_SIG()
                ' Overflow records of an earlier signature of this receipt are deleted first, so
                ' the getter does not append them to the new value.
                If FeldSignaturZusatz > 0 Then
                    Dim DSFinVK_Bonkopf_Transaktion_SignaturZusatzAltXXX As New CHISDSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX(m_strKasse)
                    DSFinVK_Bonkopf_Transaktion_SignaturZusatzAltXXX.OeffneDatei(True, cDateiPfad, False, "", False)
                    ' Each pass seeks the first remaining helper record of this receipt and
                    ' deletes it, until the seek finds none.
                    While DSFinVK_Bonkopf_Transaktion_SignaturZusatzAltXXX.SucheBonID(FeldBonID.TrimEnd())
                        DSFinVK_Bonkopf_Transaktion_SignaturZusatzAltXXX.SatzLoesch()
                    End While
                    DSFinVK_Bonkopf_Transaktion_SignaturZusatzAltXXX.SchliesseDatei(True)
                    FeldSignaturZusatz = 0
                End If
                ' Text up to the TA_SIG width goes into the main field alone. Example with a
                ' TA_SIG width of 100 and a helper width of 250: 620 characters put 100 into
                ' TA_SIG, then 250, 250 and 20 into helper records 1 to 3, and the count becomes
                ' 3.
                If value.Length <= m_iLaenge_TA_SIG Then
                    SetStringFeld(db, "TA_SIG", value)
                Else
                    ' The receipt ID is read once and written to each helper record; it links the
                    ' chunks to this record.
                    Dim strBonID As String = FeldBonID
                    SetStringFeld(db, "TA_SIG", value.Substring(0, m_iLaenge_TA_SIG))
                    value = value.Substring(m_iLaenge_TA_SIG)

                    Dim DSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX As CHISDSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX = New CHISDSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX(m_strKasse)
                    DSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX.OeffneDatei(True, cDateiPfad, False, "", False)
                    ' Laenge Feld Signatur-Zusatz ermitteln
                    holeLaengeFeld_TA_SIG_Zusatz(DSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX)

                    Dim iAnzahlZusatz As Integer = 0
                    While (value <> String.Empty)
                        iAnzahlZusatz += 1
                        ' One new blank record for each chunk; its fields are filled below.
                        DSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX.AppendBlank(True)
                        DSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX.FeldBonID = strBonID
                        ' Chunk numbers start at 1 and, zero-filled to the field width (the blank new
                        ' record's), give the read order together with BON_ID.
                        DSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX.FeldLaufendeNr = globale_Funktionen.StrZero(iAnzahlZusatz, DSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX.FeldLaufendeNr.Length)
                        ' The last chunk takes whatever remains; every earlier chunk is exactly
                        ' the helper width long.
                        If value.Length <= m_iLaenge_TA_SIG_Zusatz Then
                            DSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX.FeldSignatur = value
                            value = ""
                        Else
                            DSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX.FeldSignatur = value.Substring(0, m_iLaenge_TA_SIG_Zusatz)
                            value = value.Substring(m_iLaenge_TA_SIG_Zusatz)
                        End If
                    End While
                    DSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX.SchliesseDatei(True)

                    ' The count was set to 0 above for a value that fits. The getter reads the
                    ' overflow file only when the count is above zero.
                    FeldSignaturZusatz = iAnzahlZusatz
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same split-and-join scheme as FeldSignatur, with TSE_VDATEN in this table, the
        ''' process-data helper table, its field Vorgangsdaten and the count in DSTVDXXX.
        ''' </summary>
        Public Property FeldProcessData() As String
            Get
                Dim strTSE_VDATEN_Zusatz As String
                strTSE_VDATEN_Zusatz = GetStringFeld(db, "TSE_VDATEN")
                If FeldProcessDataZusatz > 0 Then
                    Dim DSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX As CHISDSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX = New CHISDSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX(m_strKasse)
                    DSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX.OeffneDatei(True, cDateiPfad, False, "", False)
                    If DSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX.SucheBonID(FeldBonID.TrimEnd()) Then
                        Dim strKasseID As String = DSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX.FeldBonID
                        While Not DSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX.EOF AndAlso (DSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX.FeldBonID = strKasseID)
                            strTSE_VDATEN_Zusatz &= DSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX.FeldVorgangsdaten
                            DSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX.Skip(1)
                        End While
                    End If
                    DSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX.SchliesseDatei(True)
                End If
                Return strTSE_VDATEN_Zusatz
            End Get
            Set(ByVal value As String)
                ' The TSE_VDATEN width must be known before the length check below.
                holeLaengeFeld_TSE_VDATEN()
                If FeldProcessDataZusatz > 0 Then
                    Dim DSFinVK_Bonkopf_Transaktion_ProcessDataZusatzAltXXX As New CHISDSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX(m_strKasse)
                    DSFinVK_Bonkopf_Transaktion_ProcessDataZusatzAltXXX.OeffneDatei(True, cDateiPfad, False, "", False)
                    While DSFinVK_Bonkopf_Transaktion_ProcessDataZusatzAltXXX.SucheBonID(FeldBonID.TrimEnd())
                        DSFinVK_Bonkopf_Transaktion_ProcessDataZusatzAltXXX.SatzLoesch()
                    End While
                    DSFinVK_Bonkopf_Transaktion_ProcessDataZusatzAltXXX.SchliesseDatei(True)
                    FeldProcessDataZusatz = 0
                End If
                ' Example with a TSE_VDATEN width of 512 and a helper width of 300: 1000
                ' characters put 512 into the main field and 300 and 188 into helper records 1 and
                ' 2.
                If value.Length <= m_iLaenge_TSE_VDATEN Then
                    SetStringFeld(db, "TSE_VDATEN", value)
                Else
                    Dim strBonID As String = FeldBonID
                    SetStringFeld(db, "TSE_VDATEN", value.Substring(0, m_iLaenge_TSE_VDATEN))
                    value = value.Substring(m_iLaenge_TSE_VDATEN)

                    Dim DSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX As CHISDSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX = New CHISDSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX(m_strKasse)
                    DSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX.OeffneDatei(True, cDateiPfad, False, "", False)
                    ' Laenge Feld TSE_VDATEN-"Zusatz" ermitteln
                    holeLaengeFeld_TSE_VDATEN_Zusatz(DSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX)

                    Dim iAnzahlZusatz As Integer = 0
                    While (value <> String.Empty)
                        iAnzahlZusatz += 1
                        DSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX.AppendBlank(True)
                        DSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX.FeldBonID = strBonID
                        DSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX.FeldLaufendeNr = globale_Funktionen.StrZero(iAnzahlZusatz, DSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX.FeldLaufendeNr.Length)
                        If value.Length <= m_iLaenge_TSE_VDATEN_Zusatz Then
                            DSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX.FeldVorgangsdaten = value
                            value = ""
                        Else
                            DSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX.FeldVorgangsdaten = value.Substring(0, m_iLaenge_TSE_VDATEN_Zusatz)
                            value = value.Substring(m_iLaenge_TSE_VDATEN_Zusatz)
                        End If

                    End While
                    DSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX.SchliesseDatei(True)

                    ' Set as with FeldSignaturZusatz; a value that fits leaves it at 0.
                    FeldProcessDataZusatz = iAnzahlZusatz
                End If
            End Set
        End Property

        ''' <summary>
        ''' Stored in an integer field and returned as a Byte.
        ''' </summary>
        Public Property FeldSignaturstatus() As Byte
            Get
                Return GetIntFeld(db, "AI_SIGSTAT")
            End Get
            Set(ByVal value As Byte)
                SetIntFeld(db, "AI_SIGSTAT", value)
            End Set
        End Property

        ''' <summary>
        ''' Number of signature helper records of this receipt, kept in the main record. At 0,
        ''' TA_SIG holds the whole text and the getter does not open the helper table.
        ''' </summary>
        Private Property FeldSignaturZusatz() As Integer
            Get
                Return GetIntFeld(db, "DSTSIXXX")
            End Get
            Set(ByVal value As Integer)
                SetIntFeld(db, "DSTSIXXX", value)
            End Set
        End Property

        ''' <summary>
        ''' Number of process-data helper records of this receipt, used in the same way as
        ''' FeldSignaturZusatz.
        ''' </summary>
        Private Property FeldProcessDataZusatz() As Integer
            Get
                Return GetIntFeld(db, "DSTVDXXX")
            End Get
            Set(ByVal value As Integer)
                SetIntFeld(db, "DSTVDXXX", value)
            End Set
        End Property

    End Class


    ''' <summary>
    ''' Helper table for signature text beyond TA_SIG. It holds one record per chunk and is keyed by
    ''' BON_ID+LFD_NR, so a seek on a BON_ID reaches the chunks of one receipt in order.
    ''' </summary>
    Public Class CHISDSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX
        Inherits CHISDatenbank
        Shared m_iLaenge_BON_ID As Integer = 0
        Shared m_iLaenge_LFD_NR As Integer = 0

        ''' <summary>
        ''' Single index, so no index switching or Kasse-aware SetzeIndex is needed here.
        ''' </summary>
        Private Sub New()
            cDatenbankName = "DSKTSXXX"
            cIndexName(0) = "DSKTSXXX"
            cIndexAusdruck(0) = "BON_ID+LFD_NR"
        End Sub

        ''' <summary>
        ''' Caches both key widths in Shared fields; the seek below uses only the BON_ID width.
        ''' </summary>
        Private Sub holeLaengeFelder4Index()
            ' Laenge BON_ID ermitteln
            If m_iLaenge_BON_ID = 0 Then
                m_iLaenge_BON_ID = FeldBonID.Length
            End If
            ' Laenge LFD_NR ermitteln
            If m_iLaenge_LFD_NR = 0 Then
                m_iLaenge_LFD_NR = FeldLaufendeNr.Length
            End If
        End Sub

        ''' <summary>
        ''' Resolves XXX in the table and index names to the Kasse, as the transaction table does.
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
        ''' Pads the ID to the BON_ID width, which forms the leading part of the BON_ID+LFD_NR key;
        ''' only a SucheRC result of 0 counts as found.
        ''' </summary>
        Public Overloads Function SucheBonID(ByVal strBonID As String) As Boolean
            ' besetzen Variablen und Laenge der Felder fuer Indizes
            holeLaengeFelder4Index()

            ' suchen Kassenbon
            Dim DB_RC As Integer = SucheRC(strBonID.PadRight(m_iLaenge_BON_ID))
            Return (DB_RC = 0)
        End Function

        Public Property FeldBonID() As String
            Get
                Return GetStringFeld(db, "BON_ID")
            End Get
            Set(ByVal value As String)
                SetStringFeld(db, "BON_ID", value)
            End Set
        End Property

        ''' <summary>
        ''' Kept as text; the transaction table fills it with the chunk number, zero-filled to this
        ''' field's width.
        ''' </summary>
        Public Property FeldLaufendeNr() As String
            Get
                Return GetStringFeld(db, "LFD_NR")
            End Get
            Set(ByVal value As String)
                SetStringFeld(db, "LFD_NR", value)
            End Set
        End Property

        Public Property FeldSignatur() As String
            Get
                Return GetStringFeld(db, "TA_SIG")
            End Get
            Set(ByVal value As String)
                SetStringFeld(db, "TA_SIG", value)
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Helper table for TSE_VDATEN text beyond the main field, with the same key and chunk layout
    ''' as the signature helper.
    ''' </summary>
    Public Class CHISDSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX
        Inherits CHISDatenbank
        Shared m_iLaenge_BON_ID As Integer = 0
        Shared m_iLaenge_LFD_NR As Integer = 0

        Private Sub New()
            cDatenbankName = "DSKTVXXX"
            cIndexName(0) = "DSKTVXXX"
            cIndexAusdruck(0) = "BON_ID+LFD_NR"
        End Sub

        ''' <summary>
        ''' Caches both key widths for all instances; the seek uses the BON_ID width.
        ''' </summary>
        Private Sub holeLaengeFelder4Index()
            ' Laenge BON_ID ermitteln
            If m_iLaenge_BON_ID = 0 Then
                m_iLaenge_BON_ID = FeldBonID.Length
            End If
            ' Laenge LFD_NR ermitteln
            If m_iLaenge_LFD_NR = 0 Then
                m_iLaenge_LFD_NR = FeldLaufendeNr.Length
            End If
        End Sub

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
        ''' Seeks with the BON_ID padded to its width, as the leading part of the BON_ID+LFD_NR key.
        ''' </summary>
        Public Overloads Function SucheBonID(ByVal strBonID As String) As Boolean
            ' besetzen Variablen und Laenge der Felder fuer Indizes
            holeLaengeFelder4Index()

            ' suchen Kassenbon
            Dim DB_RC As Integer = SucheRC(strBonID.PadRight(m_iLaenge_BON_ID))
            Return (DB_RC = 0)
        End Function

        Public Property FeldBonID() As String
            Get
                Return GetStringFeld(db, "BON_ID")
            End Get
            Set(ByVal value As String)
                SetStringFeld(db, "BON_ID", value)
            End Set
        End Property

        Public Property FeldLaufendeNr() As String
            Get
                Return GetStringFeld(db, "LFD_NR")
            End Get
            Set(ByVal value As String)
                SetStringFeld(db, "LFD_NR", value)
            End Set
        End Property

        Public Property FeldVorgangsdaten() As String
            Get
                Return GetStringFeld(db, "TSE_VDATEN")
            End Get
            Set(ByVal value As String)
                SetStringFeld(db, "TSE_VDATEN", value)
            End Set
        End Property
    End Class
End Namespace
