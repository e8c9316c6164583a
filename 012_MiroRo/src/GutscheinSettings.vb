' Loads and saves the voucher settings of one client through the user's INI file. The constructor
' only stores the client. leseINI fills the fields from the file, callers change them through the
' properties, and schreibeINI writes them back. The e-mail PDF fields are read and written only
' after leseINI has enabled e-mail PDF dispatch for the client. For those settings to be saved,
' leseINI must therefore run before schreibeINI.
Imports TaldeVik.DBDatei
Imports TaldeVik.DBCode

''' <summary>
''' Settings for one client (Mandant), kept in ZENBERO.INI. Nummer and GueltigkeitJahre in section
''' Konfig are shared by all clients; MaxBetrag and the Einzweck flags carry the client as key
''' suffix; e-mail settings live in section "EMail_" &amp; client.
''' </summary>
Public Class GutscheinSettings

#Region "Properties ------------------------------------------------------------------------------"

    ''' <summary>
    ''' These are the fixed customer identifiers for which e-mail PDF dispatch is enabled. leseINI
    ''' compares the client's trimmed identifier against them, case-sensitively.
    ''' </summary>
    Private m_listEMailPDF_AIKundenKennung As List(Of String) =
        New List(Of String)(New String() {"VALMEVEL10", "FENSATEC10", "FENSATEC11", "FENSATEC12", "FENSATEC13"})

    ''' <summary>
    ''' The file name is appended directly to the directory returned by GetUSER with no separator
    ''' inserted. The result is only a valid path if that value already ends in one.
    ''' </summary>
    Private m_strIniDatei As String = TaldeVik.DBCode.GetUSER() + "ZENBERO.INI"
    Private m_strMandant As String

    ''' <summary>
    ''' This is the voucher numbering mode. leseINI reads and schreibeINI writes its integer value
    ''' under Konfig/Nummer.
    ''' </summary>
    Public Enum Nummer
        Keine = 0
        Manuell = 1
        Automatisch = 2
    End Enum

    ''' <summary>
    ''' Defaults to Automatisch, which matches the fallback value 2 in leseINI.
    ''' </summary>
    Private m_iNummerVergabe As Nummer = Nummer.Automatisch


#End Region

#Region "New und Dispose -------------------------------------------------------------------------"

    Public Sub New(strMandant As String)
        m_strMandant = strMandant
    End Sub

#End Region

#Region "Methods    ------------------------------------------------------------------------------"

    Public ReadOnly Property Mandant As String
        Get
            Return m_strMandant
        End Get
    End Property

    Public Property NummerVergabe() As Nummer
        Get
            Return m_iNummerVergabe
        End Get
        Set(value As Nummer)
            m_iNummerVergabe = value
        End Set
    End Property

    Private m_iMaxBetrag As Integer

    Public Property MaxBetrag() As Integer
        Get
            Return m_iMaxBetrag
        End Get
        Set(value As Integer)
            m_iMaxBetrag = value
        End Set
    End Property

    Private m_iGueltigJahre As Integer

    Public Property GueltigJahre() As Integer
        Get
            Return m_iGueltigJahre
        End Get
        Set(value As Integer)
            m_iGueltigJahre = value
        End Set
    End Property

    Private m_bEinzweckGeschenkgutscheine As Boolean

    Public Property EinzweckGeschenkgutscheine() As Boolean
        Get
            Return m_bEinzweckGeschenkgutscheine
        End Get
        Set(value As Boolean)
            m_bEinzweckGeschenkgutscheine = value
        End Set
    End Property

    Private m_bEinzweckWarengutschriften As Boolean

    Public Property EinzweckWarengutschriften() As Boolean
        Get
            Return m_bEinzweckWarengutschriften
        End Get
        Set(value As Boolean)
            m_bEinzweckWarengutschriften = value
        End Set
    End Property

    ''' <summary>
    ''' Only leseINI sets this flag, from the client check. It decides whether the e-mail fields are
    ''' read and saved at all.
    ''' </summary>
    Private m_bEMailPDF As Boolean = False
    Public ReadOnly Property VersandEMailPDF() As Boolean
        Get
            Return m_bEMailPDF
        End Get
    End Property

    ''' <summary>
    ''' A file name template with placeholders in braces. It also serves as the fallback when the
    ''' INI file has no EMailDateinamePDF entry.
    ''' </summary>
    Private m_strEMailDateinamePDF As String = "Gutschein{_gutscheinnr}{_kundnachname}{_kundvorname}.pdf"

    Public Property EMailDateinamePDF() As String
        Get
            Return m_strEMailDateinamePDF
        End Get
        Set(value As String)
            m_strEMailDateinamePDF = value
        End Set
    End Property

    Private m_strEMailAbsender As String = ""

    Public Property EMailAbsender() As String
        Get
            Return m_strEMailAbsender
        End Get
        Set(value As String)
            m_strEMailAbsender = value
        End Set
    End Property

    Private m_iEMailSMTPVariante As Integer

    Public Property EMailSMTPVariante() As Integer
        Get
            Return m_iEMailSMTPVariante
        End Get
        Set(value As Integer)
            m_iEMailSMTPVariante = value
        End Set
    End Property

    Private m_strEMailSMTPServer As String = ""

    Public Property EMailSMTPServer() As String
        Get
            Return m_strEMailSMTPServer
        End Get
        Set(value As String)
            m_strEMailSMTPServer = value
        End Set
    End Property

    Private m_strEMailAnmeldename As String = ""

    Public Property EMailAnmeldename() As String
        Get
            Return m_strEMailAnmeldename
        End Get
        Set(value As String)
            m_strEMailAnmeldename = value
        End Set
    End Property

    Private m_strEMailPasswort As String = ""

    Public Property EMailPasswort() As String
        Get
            Return m_strEMailPasswort
        End Get
        Set(value As String)
            m_strEMailPasswort = value
        End Set
    End Property

    Private m_iEMailSMTPPort As Integer

    Public Property EMailSMTPPort() As Integer
        Get
            Return m_iEMailSMTPPort
        End Get
        Set(value As Integer)
            m_iEMailSMTPPort = value
        End Set
    End Property

    Private m_bEMailSMTPSSL As Boolean

    Public Property EMailSMTPSSL() As Boolean
        Get
            Return m_bEMailSMTPSSL
        End Get
        Set(value As Boolean)
            m_bEMailSMTPSSL = value
        End Set
    End Property

    Private m_strEMailKopie As String = ""

    Public Property EMailKopie() As String
        Get
            Return m_strEMailKopie
        End Get
        Set(value As String)
            m_strEMailKopie = value
        End Set
    End Property

    Private m_strEMailBlindkopie As String = ""

    Public Property EMailBlindkopie() As String
        Get
            Return m_strEMailBlindkopie
        End Get
        Set(value As String)
            m_strEMailBlindkopie = value
        End Set
    End Property

    Private m_strEMailEmpfaengerTest As String = ""

    Public Property EMailEmpfaengerTest() As String
        Get
            Return m_strEMailEmpfaengerTest
        End Get
        Set(value As String)
            m_strEMailEmpfaengerTest = value
        End Set
    End Property

    ''' <summary>
    ''' schreibeINI never writes this value back, so it can only come from the INI file.
    ''' </summary>
    Private m_bEMailKonvertierungPDF As Boolean
    Public ReadOnly Property EMailKonvertierungPDF() As Boolean
        Get
            Return m_bEMailKonvertierungPDF
        End Get
    End Property

    ''' <summary>
    ''' Missing keys fall back to the defaults passed to GetIni. A non-numeric Nummer value makes
    ''' Convert.ToInt32 throw before the Try is reached.
    ''' </summary>
    Public Sub leseINI()
        Dim iNummer As Integer = Convert.ToInt32(MiroRoNET.GetIni("Konfig", "Nummer", Convert.ToString(2), m_strIniDatei))
        Try
            m_iNummerVergabe = CType(iNummer, Nummer)
        Catch
        End Try

        ' MandantenUnabhaengiger Wert fuer MaxBetrag
        Dim iWertAlt As Integer = Convert.ToInt32(MiroRoNET.GetIni("Konfig", "MaxBetrag", "200", m_strIniDatei))
        ' The client key takes precedence over the shared one. For client 01 the key is
        ' MaxBetrag01; if it is missing, the shared Konfig/MaxBetrag value is used, and if that is
        ' missing too, 200.
        m_iMaxBetrag = Convert.ToInt32(MiroRoNET.GetIni("Konfig", String.Format("MaxBetrag{0}", m_strMandant), iWertAlt, m_strIniDatei))
        m_iGueltigJahre = Convert.ToInt32(MiroRoNET.GetIni("Konfig", "GueltigkeitJahre", 3, m_strIniDatei))
        ' Each flag is True only when the stored value equals 1. Any other value, or a missing
        ' key, gives False.
        m_bEinzweckGeschenkgutscheine = (MiroRoNET.GetIni("Konfig", String.Format("EinzweckGeschenkgutscheine{0}", m_strMandant), 0, m_strIniDatei) = 1)
        m_bEinzweckWarengutschriften = (MiroRoNET.GetIni("Konfig", String.Format("EinzweckWarengutschriften{0}", m_strMandant), 0, m_strIniDatei) = 1)

        ' Dispatch is enabled only when three things hold: the client record is valid, its
        ' customer identifier is not empty, and the trimmed identifier is in the fixed list.
        Using ai_mand As MiroRo.Basisdaten.AI_Mandant = MiroRo.Basisdaten.AI_Mandant.getObject(m_strMandant)
            m_bEMailPDF = (ai_mand.istGueltig() _
                           AndAlso ai_mand.getAIKundKenn().Trim() <> String.Empty _
                           AndAlso m_listEMailPDF_AIKundenKennung.Contains(ai_mand.getAIKundKenn().Trim()))
        End Using

        ' When dispatch is off, the e-mail fields keep their previous values. On a fresh instance
        ' these are the initial defaults.
        If m_bEMailPDF Then
            Dim strSection As String = "EMail_" & m_strMandant

            m_strEMailDateinamePDF = MiroRoNET.GetIni(strSection, "EMailDateinamePDF", m_strEMailDateinamePDF, m_strIniDatei)
            m_strEMailAbsender = MiroRoNET.GetIni(strSection, "EMailAbsender", "", m_strIniDatei)
            m_iEMailSMTPVariante = MiroRoNET.GetIni(strSection, "EMailSMTPVariante", 0, m_strIniDatei)
            m_strEMailSMTPServer = MiroRoNET.GetIni(strSection, "EMailSMTPServer", "", m_strIniDatei)
            m_strEMailAnmeldename = MiroRoNET.GetIni(strSection, "EMailAnmeldename", "", m_strIniDatei)
            m_strEMailPasswort = MiroRoNET.GetIni(strSection, "EMailPasswort", "", m_strIniDatei)
            m_iEMailSMTPPort = MiroRoNET.GetIni(strSection, "EMailSMTPPort", 0, m_strIniDatei)
            ' SSL is stored as text and counts as on only for exactly the string 1.
            m_bEMailSMTPSSL = (MiroRoNET.GetIni(strSection, "EMailSMTPSSL", "0", m_strIniDatei) = "1")
            m_strEMailKopie = MiroRoNET.GetIni(strSection, "EMailKopie", "", m_strIniDatei)
            m_strEMailBlindkopie = MiroRoNET.GetIni(strSection, "EMailBlindkopie", "", m_strIniDatei)
            m_strEMailEmpfaengerTest = MiroRoNET.GetIni(strSection, "EMailEmpfaengerTest", "", m_strIniDatei)
            m_bEMailKonvertierungPDF = (MiroRoNET.GetIni(strSection, "EMailKonvertierungPDF", 0, m_strIniDatei) = 1)
        End If
    End Sub

    ''' <summary>
    ''' Writes the shared keys and the client keys back. Every call returns True, because no write
    ''' result is checked.
    ''' </summary>
    Public Function schreibeINI() As Boolean
        MiroRoNET.SetIni(CInt(m_iNummerVergabe).ToString(), "Konfig", "Nummer", m_strIniDatei)
        ' Only the client key is written, never the shared MaxBetrag key. After a save, this
        ' client therefore no longer uses the shared fallback.
        MiroRoNET.SetIni(m_iMaxBetrag.ToString(), "Konfig", String.Format("MaxBetrag{0}", m_strMandant), m_strIniDatei)
        MiroRoNET.SetIni(m_iGueltigJahre, "Konfig", "GueltigkeitJahre", m_strIniDatei)
        MiroRoNET.SetIni(If(m_bEinzweckGeschenkgutscheine, "1", "0"), "Konfig", String.Format("EinzweckGeschenkgutscheine{0}", m_strMandant), m_strIniDatei)
        MiroRoNET.SetIni(If(m_bEinzweckWarengutschriften, "1", "0"), "Konfig", String.Format("EinzweckWarengutschriften{0}", m_strMandant), m_strIniDatei)

        ' This depends on m_bEMailPDF, which only leseINI sets. On an instance that never read the
        ' INI file, the e-mail section is not written.
        If m_bEMailPDF Then
            Dim strSection As String = "EMail_" & m_strMandant

            MiroRoNET.SetIni(m_strEMailDateinamePDF, strSection, "EMailDateinamePDF", m_strIniDatei)
            MiroRoNET.SetIni(m_strEMailAbsender, strSection, "EMailAbsender", m_strIniDatei)
            MiroRoNET.SetIni(m_iEMailSMTPVariante, strSection, "EMailSMTPVariante", m_strIniDatei)
            MiroRoNET.SetIni(m_strEMailSMTPServer, strSection, "EMailSMTPServer", m_strIniDatei)
            MiroRoNET.SetIni(m_strEMailAnmeldename, strSection, "EMailAnmeldename", m_strIniDatei)
            MiroRoNET.SetIni(m_strEMailPasswort, strSection, "EMailPasswort", m_strIniDatei)
            MiroRoNET.SetIni(m_iEMailSMTPPort, strSection, "EMailSMTPPort", m_strIniDatei)
            MiroRoNET.SetIni(If(m_bEMailSMTPSSL, "1", "0"), strSection, "EMailSMTPSSL", m_strIniDatei)
            MiroRoNET.SetIni(m_strEMailKopie, strSection, "EMailKopie", m_strIniDatei)
            MiroRoNET.SetIni(m_strEMailBlindkopie, strSection, "EMailBlindkopie", m_strIniDatei)
            MiroRoNET.SetIni(m_strEMailEmpfaengerTest, strSection, "EMailEmpfaengerTest", m_strIniDatei)
        End If

        Return True
    End Function

#End Region

End Class
