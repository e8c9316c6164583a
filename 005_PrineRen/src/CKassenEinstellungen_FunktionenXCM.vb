' Keeps one set of till settings in memory and moves them between private fields and an INI file
' whose name is built from the register identifier passed to the constructor. The constructor
' fixes the file path and, when the file already exists, fills the fields through LeseIni;
' otherwise the declared initializers stay in force. Callers read and change values only through
' the public properties, which touch nothing but the fields, so no change reaches disk until
' SchreibeIni or SchreibeIni_KassenSichVTARExport_HIS is called. Both writers first make sure the
' file exists, then store each value under the same section and key names that LeseIni reads.
Imports System.IO

Public Class CKassenEinstellungen_FunktionenXCM

    ''' <summary>
    ''' Register identifier given to the constructor; here it is used only to build the INI file
    ''' name, so it is neither exposed nor changeable after construction.
    ''' </summary>
    Private m_strKasse As String

#Region "Settings, die in HISKasseXCM_1.ini hinterlegt werden"

    ''' <summary>
    ''' Full path of the INI file, fixed once in the constructor; every read and write in this class
    ''' goes through it.
    ''' </summary>
    Private m_strIniDatei As String
    ''' <summary>
    ''' The three DSGVO integer settings start at -1, whereas every other integer setting starts at
    ''' 0 or 1; these initial values are what callers see when no INI file exists.
    ''' </summary>
    Private m_iDSGVO_Pruefung As Integer = -1

    ''' <summary>
    ''' Comma-separated text kept exactly as read or set; the *_Liste properties turn it into a
    ''' normalized list on demand. These must not be set to Nothing, because those properties call
    ''' Split on them.
    ''' </summary>
    Private m_strDSGVO_Pruefung_Whitelist As String = ""
    Private m_strDSGVO_Pruefung_Blacklist As String = ""
    Private m_iDSGVO_Druck As Integer = -1
    Private m_iDSGVO_Erfassung As Integer = -1

    ''' <summary>
    ''' Comma-separated favourites kept and returned as one string; unlike the DSGVO lists, no
    ''' property splits it into entries.
    ''' </summary>
    Private m_strKunden_LaenderAuswahl_Favoriten As String = "D,A,CH,NL,L,B,DK,F,FL"

    ''' <summary>
    ''' Three parallel groups of eight settings follow, for the sections Geschenkgutschein,
    ''' Warengutschrift and TGutschein, with identical key names in each. Only some defaults differ:
    ''' Barauszahlung starts at 1 in the first two groups but at 0 for TGutschein, and
    ''' Teileinloesung starts at 1 only for TGutschein.
    ''' </summary>
    Private m_iGeschenkgutschein_Umsatzsteuer As Integer = 0
    ''' <summary>
    ''' Holds the number of a Gutschein_Gueltigkeit_Modus member, but the field is typed Integer, so
    ''' any number read from the file or set through the property is accepted without being checked
    ''' against the enum.
    ''' </summary>
    Private m_iGeschenkgutschein_Gueltigkeit_Modus As Integer = 0
    Private m_iGeschenkgutschein_Gueltigkeit_Dauer As Integer = 0
    Private m_iGeschenkgutschein_Barauszahlung As Integer = 1
    Private m_iGeschenkgutschein_Teileinloesung As Integer = 0
    Private m_iGeschenkgutschein_Aufladung As Integer = 0
    Private m_iGeschenkgutschein_NummerExtern As Integer = 0
    Private m_iGeschenkgutschein_NummerExternLaenge As Integer = 0

    Private m_iWarengutschrift_Umsatzsteuer As Integer = 0
    Private m_iWarengutschrift_Gueltigkeit_Modus As Integer = 0
    Private m_iWarengutschrift_Gueltigkeit_Dauer As Integer = 0
    Private m_iWarengutschrift_Barauszahlung As Integer = 1
    Private m_iWarengutschrift_Teileinloesung As Integer = 0
    Private m_iWarengutschrift_Aufladung As Integer = 0
    Private m_iWarengutschrift_NummerExtern As Integer = 0
    Private m_iWarengutschrift_NummerExternLaenge As Integer = 0

    ''' <summary>
    ''' TGutschein values are loaded like the other two groups, but six of the eight are exposed
    ''' read-only and SchreibeIni writes back only Gueltigkeit_Modus and Gueltigkeit_Dauer, so the
    ''' other six can change only by editing the file.
    ''' </summary>
    Private m_iTGutschein_Umsatzsteuer As Integer = 0
    Private m_iTGutschein_Gueltigkeit_Modus As Integer = 0
    Private m_iTGutschein_Gueltigkeit_Dauer As Integer = 0
    Private m_iTGutschein_Barauszahlung As Integer = 0
    Private m_iTGutschein_Teileinloesung As Integer = 1
    Private m_iTGutschein_Aufladung As Integer = 0
    Private m_iTGutschein_NummerExtern As Integer = 0
    Private m_iTGutschein_NummerExternLaenge As Integer = 0

    ''' <summary>
    ''' Default 1 equals EGutschein_PruefungBuchungen_Modus.NurTeileinloesbarAufladbar; the field is
    ''' a plain Integer rather than the enum type.
    ''' </summary>
    Private m_iGutschein_PruefungBuchungen_Modus As Integer = 1

    ''' <summary>
    ''' Its default of 0 is what callers get when no INI file exists; the value is stored as a plain
    ''' integer like the others.
    ''' </summary>
    Private m_iReduzierung_NachlassProzent_Dezimalstellen As Integer = 0

#End Region

    ''' <summary>
    ''' Builds the INI path from a directory and the register identifier, then loads the file if it
    ''' is present. Example: strPfadIniDatei "D:\Kasse" with strKasse "1" gives
    ''' "D:\Kasse\HISKasseXCM_1.ini", and "D:\Kasse\" gives the same path. The directory must not be
    ''' Nothing, since EndsWith is called on it.
    ''' </summary>
    Public Sub New(strKasse As String, strPfadIniDatei As String)
        m_strKasse = strKasse
        ' Appending the backslash only when it is missing keeps the separator before the file name
        ' single, whichever form the caller passes.
        If strPfadIniDatei.EndsWith("\") = False Then strPfadIniDatei &= "\"
        m_strIniDatei = strPfadIniDatei & String.Format("HISKasseXCM_{0}.ini", m_strKasse)
        ' When the file is absent nothing is created here; the fields keep their initializers
        ' until SchreibeIni creates the file and fills it.
        If File.Exists(m_strIniDatei) Then
            Me.LeseIni()
        End If
    End Sub

#Region "Public-Zugriff"

    ''' <summary>
    ''' Read-only because the path is fixed in the constructor; it lets callers see which file the
    ''' settings are loaded from and saved to.
    ''' </summary>
    Public ReadOnly Property IniDatei() As String
        Get
            Return m_strIniDatei
        End Get
    End Property

    ''' <summary>
    ''' Like the other setters in this region, this one changes only the in-memory field; the value
    ''' persists only once SchreibeIni runs.
    ''' </summary>
    Public Property DSGVO_Pruefung() As Integer
        Get
            Return m_iDSGVO_Pruefung
        End Get
        Set(ByVal value As Integer)
            m_iDSGVO_Pruefung = value
        End Set
    End Property

    Public Property DSGVO_Pruefung_Whitelist() As String
        Get
            Return m_strDSGVO_Pruefung_Whitelist
        End Get
        Set(ByVal value As String)
            m_strDSGVO_Pruefung_Whitelist = value
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds a new list on every call from the raw string: split on commas, empty pieces
    ''' dropped, each piece trimmed and upper-cased, and duplicates skipped while the first
    ''' occurrence keeps its place. Example: "de, AT,,De" gives ["DE", "AT"]. Editing the returned
    ''' list does not change the setting; assign the string property instead.
    ''' </summary>
    Public ReadOnly Property DSGVO_Pruefung_Whitelist_Liste() As List(Of String)
        Get
            Dim erg As New List(Of String)
            ' RemoveEmptyEntries drops only zero-length pieces; a piece made of blanks, as in "AT,
            ' ,DE", survives the split and after Trim adds an empty string to the result.
            Dim cols() As String = m_strDSGVO_Pruefung_Whitelist.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
            For Each strCol In cols
                ' Checking the trimmed, upper-cased form makes duplicate detection ignore case and
                ' surrounding blanks, even though Contains itself compares strings exactly.
                If erg.Contains(strCol.Trim.ToUpper) = False Then
                    erg.Add(strCol.Trim.ToUpper)
                End If
            Next
            Return erg
        End Get
    End Property

    Public Property DSGVO_Pruefung_Blacklist() As String
        Get
            Return m_strDSGVO_Pruefung_Blacklist
        End Get
        Set(ByVal value As String)
            m_strDSGVO_Pruefung_Blacklist = value
        End Set
    End Property

    ''' <summary>
    ''' Same normalization as DSGVO_Pruefung_Whitelist_Liste, applied to the blacklist string; the
    ''' two lists are built independently, so one entry may appear in both.
    ''' </summary>
    Public ReadOnly Property DSGVO_Pruefung_Blacklist_Liste() As List(Of String)
        Get
            Dim erg As New List(Of String)
            Dim cols() As String = m_strDSGVO_Pruefung_Blacklist.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
            For Each strCol In cols
                If erg.Contains(strCol.Trim.ToUpper) = False Then
                    erg.Add(strCol.Trim.ToUpper)
                End If
            Next
            Return erg
        End Get
    End Property

    Public Property DSGVO_Druck() As Integer
        Get
            Return m_iDSGVO_Druck
        End Get
        Set(ByVal value As Integer)
            m_iDSGVO_Druck = value
        End Set
    End Property

    Public Property DSGVO_Erfassung() As Integer
        Get
            Return m_iDSGVO_Erfassung
        End Get
        Set(ByVal value As Integer)
            m_iDSGVO_Erfassung = value
        End Set
    End Property

    Public Property Kunden_LaenderAuswahl_Favoriten() As String
        Get
            Return m_strKunden_LaenderAuswahl_Favoriten
        End Get
        Set(ByVal value As String)
            ' Stored as given: LeseIni trims this value on load, but the setter does not, so
            ' blanks set here stay until the file is read again.
            m_strKunden_LaenderAuswahl_Favoriten = value
        End Set
    End Property

    ''' <summary>
    ''' Each Geschenkgutschein and Warengutschrift property passes the value straight through
    ''' without a range check, so SchreibeIni stores exactly what was last set.
    ''' </summary>
    Public Property Geschenkgutschein_Umsatzsteuer() As Integer
        Get
            Return m_iGeschenkgutschein_Umsatzsteuer
        End Get
        Set(ByVal value As Integer)
            m_iGeschenkgutschein_Umsatzsteuer = value
        End Set
    End Property

    Public Property Geschenkgutschein_Gueltigkeit_Modus() As Integer
        Get
            Return m_iGeschenkgutschein_Gueltigkeit_Modus
        End Get
        Set(ByVal value As Integer)
            m_iGeschenkgutschein_Gueltigkeit_Modus = value
        End Set
    End Property

    Public Property Geschenkgutschein_Gueltigkeit_Dauer() As Integer
        Get
            Return m_iGeschenkgutschein_Gueltigkeit_Dauer
        End Get
        Set(ByVal value As Integer)
            m_iGeschenkgutschein_Gueltigkeit_Dauer = value
        End Set
    End Property

    Public Property Geschenkgutschein_Barauszahlung() As Integer
        Get
            Return m_iGeschenkgutschein_Barauszahlung
        End Get
        Set(ByVal value As Integer)
            m_iGeschenkgutschein_Barauszahlung = value
        End Set
    End Property

    Public Property Geschenkgutschein_Teileinloesung() As Integer
        Get
            Return m_iGeschenkgutschein_Teileinloesung
        End Get
        Set(ByVal value As Integer)
            m_iGeschenkgutschein_Teileinloesung = value
        End Set
    End Property

    Public Property Geschenkgutschein_Aufladung() As Integer
        Get
            Return m_iGeschenkgutschein_Aufladung
        End Get
        Set(ByVal value As Integer)
            m_iGeschenkgutschein_Aufladung = value
        End Set
    End Property

    Public Property Geschenkgutschein_NummerExtern() As Integer
        Get
            Return m_iGeschenkgutschein_NummerExtern
        End Get
        Set(ByVal value As Integer)
            m_iGeschenkgutschein_NummerExtern = value
        End Set
    End Property

    Public Property Geschenkgutschein_NummerExternLaenge() As Integer
        Get
            Return m_iGeschenkgutschein_NummerExternLaenge
        End Get
        Set(ByVal value As Integer)
            m_iGeschenkgutschein_NummerExternLaenge = value
        End Set
    End Property


    Public Property Warengutschrift_Umsatzsteuer() As Integer
        Get
            Return m_iWarengutschrift_Umsatzsteuer
        End Get
        Set(ByVal value As Integer)
            m_iWarengutschrift_Umsatzsteuer = value
        End Set
    End Property

    Public Property Warengutschrift_Gueltigkeit_Modus() As Integer
        Get
            Return m_iWarengutschrift_Gueltigkeit_Modus
        End Get
        Set(ByVal value As Integer)
            m_iWarengutschrift_Gueltigkeit_Modus = value
        End Set
    End Property

    Public Property Warengutschrift_Gueltigkeit_Dauer() As Integer
        Get
            Return m_iWarengutschrift_Gueltigkeit_Dauer
        End Get
        Set(ByVal value As Integer)
            m_iWarengutschrift_Gueltigkeit_Dauer = value
        End Set
    End Property

    Public Property Warengutschrift_Barauszahlung() As Integer
        Get
            Return m_iWarengutschrift_Barauszahlung
        End Get
        Set(ByVal value As Integer)
            m_iWarengutschrift_Barauszahlung = value
        End Set
    End Property

    Public Property Warengutschrift_Teileinloesung() As Integer
        Get
            Return m_iWarengutschrift_Teileinloesung
        End Get
        Set(ByVal value As Integer)
            m_iWarengutschrift_Teileinloesung = value
        End Set
    End Property

    Public Property Warengutschrift_Aufladung() As Integer
        Get
            Return m_iWarengutschrift_Aufladung
        End Get
        Set(ByVal value As Integer)
            m_iWarengutschrift_Aufladung = value
        End Set
    End Property

    Public Property Warengutschrift_NummerExtern() As Integer
        Get
            Return m_iWarengutschrift_NummerExtern
        End Get
        Set(ByVal value As Integer)
            m_iWarengutschrift_NummerExtern = value
        End Set
    End Property


    Public Property Warengutschrift_NummerExternLaenge() As Integer
        Get
            Return m_iWarengutschrift_NummerExternLaenge
        End Get
        Set(ByVal value As Integer)
            m_iWarengutschrift_NummerExternLaenge = value
        End Set
    End Property


    ''' <summary>
    ''' No setter, so code cannot change this value; it comes only from the initializer or from the
    ''' TGutschein section of the file.
    ''' </summary>
    Public ReadOnly Property TGutschein_Umsatzsteuer() As Integer
        Get
            Return m_iTGutschein_Umsatzsteuer
        End Get
    End Property

    Public Property TGutschein_Gueltigkeit_Modus() As Integer
        Get
            Return m_iTGutschein_Gueltigkeit_Modus
        End Get
        Set(ByVal value As Integer)
            m_iTGutschein_Gueltigkeit_Modus = value
        End Set
    End Property

    Public Property TGutschein_Gueltigkeit_Dauer() As Integer
        Get
            Return m_iTGutschein_Gueltigkeit_Dauer
        End Get
        Set(ByVal value As Integer)
            m_iTGutschein_Gueltigkeit_Dauer = value
        End Set
    End Property

    Public ReadOnly Property TGutschein_Barauszahlung() As Integer
        Get
            Return m_iTGutschein_Barauszahlung
        End Get
    End Property

    Public ReadOnly Property TGutschein_Teileinloesung() As Integer
        Get
            Return m_iTGutschein_Teileinloesung
        End Get
    End Property

    Public ReadOnly Property TGutschein_Aufladung() As Integer
        Get
            Return m_iTGutschein_Aufladung
        End Get
    End Property

    Public ReadOnly Property TGutschein_NummerExtern() As Integer
        Get
            Return m_iTGutschein_NummerExtern
        End Get
    End Property

    Public ReadOnly Property TGutschein_NummerExternLaenge() As Integer
        Get
            Return m_iTGutschein_NummerExternLaenge
        End Get
    End Property

    ''' <summary>
    ''' Values other than the two EGutschein_PruefungBuchungen_Modus members, 0 and 1, are not
    ''' rejected here.
    ''' </summary>
    Public Property Gutschein_PruefungBuchungen_Modus() As Integer
        Get
            Return m_iGutschein_PruefungBuchungen_Modus
        End Get
        Set(ByVal value As Integer)
            m_iGutschein_PruefungBuchungen_Modus = value
        End Set
    End Property

    ''' <summary>
    ''' The property stores whatever count it is given; no limit is applied here or when the value
    ''' is read from the file.
    ''' </summary>
    Public Property Reduzierung_NachlassProzent_Dezimalstellen() As Integer
        Get
            Return m_iReduzierung_NachlassProzent_Dezimalstellen
        End Get
        Set(ByVal value As Integer)
            m_iReduzierung_NachlassProzent_Dezimalstellen = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Overwrites every field from the file, section by section. For the sections up to
    ''' Reduzierung, each call hands HoleIniWert the section, the key and the field's present value;
    ''' integer results go through HISValInt, and string results through Trim$. Being private, it
    ''' runs only from the constructor, so those present values are still the initializers.
    ''' </summary>
    Private Sub LeseIni()
        ' Repeats the existence test so the method does nothing when the file is missing, even
        ' though its only caller has already checked.
        If File.Exists(m_strIniDatei) Then
            m_iDSGVO_Pruefung = HISValInt(HoleIniWert("DSGVO", "Pruefung", m_iDSGVO_Pruefung, 3, m_strIniDatei))
            ' String settings are trimmed after loading, so leading or trailing blanks in the file
            ' are dropped; the *_Liste properties additionally trim each entry.
            m_strDSGVO_Pruefung_Whitelist = Trim$(HoleIniWert("DSGVO", "Pruefung_Whitelist", m_strDSGVO_Pruefung_Whitelist, 255, m_strIniDatei))
            m_strDSGVO_Pruefung_Blacklist = Trim$(HoleIniWert("DSGVO", "Pruefung_Blacklist", m_strDSGVO_Pruefung_Blacklist, 255, m_strIniDatei))
            m_iDSGVO_Druck = HISValInt(HoleIniWert("DSGVO", "Druck", m_iDSGVO_Druck, 3, m_strIniDatei))
            m_iDSGVO_Erfassung = HISValInt(HoleIniWert("DSGVO", "Erfassung", m_iDSGVO_Erfassung, 3, m_strIniDatei))

            m_strKunden_LaenderAuswahl_Favoriten = Trim$(HoleIniWert("Kunden", "LaenderAuswahl_Favoriten", m_strKunden_LaenderAuswahl_Favoriten, 255, m_strIniDatei))

            m_iGeschenkgutschein_Umsatzsteuer = HISValInt(HoleIniWert("Geschenkgutschein", "Umsatzsteuer", m_iGeschenkgutschein_Umsatzsteuer, 3, m_strIniDatei))
            m_iGeschenkgutschein_Gueltigkeit_Modus = HISValInt(HoleIniWert("Geschenkgutschein", "Gueltigkeit_Modus", m_iGeschenkgutschein_Gueltigkeit_Modus, 3, m_strIniDatei))
            ' Gueltigkeit_Dauer is passed 4 as the fourth argument where the other integer keys
            ' use 3; the same holds in all three groups.
            m_iGeschenkgutschein_Gueltigkeit_Dauer = HISValInt(HoleIniWert("Geschenkgutschein", "Gueltigkeit_Dauer", m_iGeschenkgutschein_Gueltigkeit_Dauer, 4, m_strIniDatei))
            m_iGeschenkgutschein_Barauszahlung = HISValInt(HoleIniWert("Geschenkgutschein", "Barauszahlung", m_iGeschenkgutschein_Barauszahlung, 3, m_strIniDatei))
            m_iGeschenkgutschein_Teileinloesung = HISValInt(HoleIniWert("Geschenkgutschein", "Teileinloesung", m_iGeschenkgutschein_Teileinloesung, 3, m_strIniDatei))
            m_iGeschenkgutschein_Aufladung = HISValInt(HoleIniWert("Geschenkgutschein", "Aufladung", m_iGeschenkgutschein_Aufladung, 3, m_strIniDatei))
            m_iGeschenkgutschein_NummerExtern = HISValInt(HoleIniWert("Geschenkgutschein", "NummerExtern", m_iGeschenkgutschein_NummerExtern, 3, m_strIniDatei))
            m_iGeschenkgutschein_NummerExternLaenge = HISValInt(HoleIniWert("Geschenkgutschein", "NummerExternLaenge", m_iGeschenkgutschein_NummerExternLaenge, 3, m_strIniDatei))

            m_iWarengutschrift_Umsatzsteuer = HISValInt(HoleIniWert("Warengutschrift", "Umsatzsteuer", m_iWarengutschrift_Umsatzsteuer, 3, m_strIniDatei))
            m_iWarengutschrift_Gueltigkeit_Modus = HISValInt(HoleIniWert("Warengutschrift", "Gueltigkeit_Modus", m_iWarengutschrift_Gueltigkeit_Modus, 3, m_strIniDatei))
            m_iWarengutschrift_Gueltigkeit_Dauer = HISValInt(HoleIniWert("Warengutschrift", "Gueltigkeit_Dauer", m_iWarengutschrift_Gueltigkeit_Dauer, 4, m_strIniDatei))
            m_iWarengutschrift_Barauszahlung = HISValInt(HoleIniWert("Warengutschrift", "Barauszahlung", m_iWarengutschrift_Barauszahlung, 3, m_strIniDatei))
            m_iWarengutschrift_Teileinloesung = HISValInt(HoleIniWert("Warengutschrift", "Teileinloesung", m_iWarengutschrift_Teileinloesung, 3, m_strIniDatei))
            m_iWarengutschrift_Aufladung = HISValInt(HoleIniWert("Warengutschrift", "Aufladung", m_iWarengutschrift_Aufladung, 3, m_strIniDatei))
            m_iWarengutschrift_NummerExtern = HISValInt(HoleIniWert("Warengutschrift", "NummerExtern", m_iWarengutschrift_NummerExtern, 3, m_strIniDatei))
            m_iWarengutschrift_NummerExternLaenge = HISValInt(HoleIniWert("Warengutschrift", "NummerExternLaenge", m_iWarengutschrift_NummerExternLaenge, 3, m_strIniDatei))

            m_iTGutschein_Umsatzsteuer = HISValInt(HoleIniWert("TGutschein", "Umsatzsteuer", m_iTGutschein_Umsatzsteuer, 3, m_strIniDatei))
            m_iTGutschein_Gueltigkeit_Modus = HISValInt(HoleIniWert("TGutschein", "Gueltigkeit_Modus", m_iTGutschein_Gueltigkeit_Modus, 3, m_strIniDatei))
            m_iTGutschein_Gueltigkeit_Dauer = HISValInt(HoleIniWert("TGutschein", "Gueltigkeit_Dauer", m_iTGutschein_Gueltigkeit_Dauer, 4, m_strIniDatei))
            m_iTGutschein_Barauszahlung = HISValInt(HoleIniWert("TGutschein", "Barauszahlung", m_iTGutschein_Barauszahlung, 3, m_strIniDatei))
            m_iTGutschein_Teileinloesung = HISValInt(HoleIniWert("TGutschein", "Teileinloesung", m_iTGutschein_Teileinloesung, 3, m_strIniDatei))
            m_iTGutschein_Aufladung = HISValInt(HoleIniWert("TGutschein", "Aufladung", m_iTGutschein_Aufladung, 3, m_strIniDatei))
            m_iTGutschein_NummerExtern = HISValInt(HoleIniWert("TGutschein", "NummerExtern", m_iTGutschein_NummerExtern, 3, m_strIniDatei))
            m_iTGutschein_NummerExternLaenge = HISValInt(HoleIniWert("TGutschein", "NummerExternLaenge", m_iTGutschein_NummerExternLaenge, 3, m_strIniDatei))

            m_iGutschein_PruefungBuchungen_Modus = HISValInt(HoleIniWert("Gutschein", "PruefungBuchungen_Modus", m_iGutschein_PruefungBuchungen_Modus, 3, m_strIniDatei))

            m_iReduzierung_NachlassProzent_Dezimalstellen = HISValInt(HoleIniWert("Reduzierung", "NachlassProzent_Dezimalstellen", m_iReduzierung_NachlassProzent_Dezimalstellen, 3, m_strIniDatei))

            ' The KassenSichV keys pass fixed literals ("0", "21", "1" or an empty string) instead
            ' of the field values, so the initializers are not consulted here; each literal
            ' matches its field's initializer. The two on/off flags go through HISValShort into
            ' Short fields, which the Boolean properties then read.
            m_iKassenSichV_BackupTARExport_BackupHIS = HISValShort(HoleIniWert("KassenSichV", "TARExport_BackupHIS", "0", 2, m_strIniDatei))
            m_iKassenSichV_BackupTARExport_FTP = HISValShort(HoleIniWert("KassenSichV", "TARExport_FTP", "0", 2, m_strIniDatei))
            m_iKassenSichV_BackupTARExport_FTPArt = HISValInt(HoleIniWert("KassenSichV", "TARExport_FTPArt", "0", 2, m_strIniDatei))
            m_strKassenSichV_BackupTARExport_FTPServer = HoleIniWert("KassenSichV", "TARExport_FTPServer", "", 255, m_strIniDatei)
            m_strKassenSichV_BackupTARExport_FTPAnmeldename = HoleIniWert("KassenSichV", "TARExport_FTPAnmeldename", "", 100, m_strIniDatei)
            m_strKassenSichV_BackupTARExport_FTPPasswort = HoleIniWert("KassenSichV", "TARExport_FTPPasswort", "", 100, m_strIniDatei)
            m_iKassenSichV_BackupTARExport_FTPPort = HISValInt(HoleIniWert("KassenSichV", "TARExport_FTPPort", "21", 7, m_strIniDatei))
            ' FTPPassiv is converted with Val and CShort instead of HISValShort: Val reads the
            ' leading number and returns 0 when there is none, so "1" gives 1 and "x" gives 0,
            ' which the property then reports as False.
            m_iKassenSichV_BackupTARExport_FTPPassiv = CShort(Val(HoleIniWert("KassenSichV", "TARExport_FTPPassiv", "1", 2, m_strIniDatei)))
            m_strKassenSichV_BackupTARExport_FTPVerzeichnis = HoleIniWert("KassenSichV", "TARExport_FTPVerzeichnis", "", 255, m_strIniDatei)
            m_strKassenSichV_BackupTARExport_FTPFingerprint = HoleIniWert("KassenSichV", "TARExport_FTPFingerprint", "", 255, m_strIniDatei)

            '' Die Properties FTPTimeOut sind zur Zeit fix und werden nicht gelesen:
            m_iKassenSichV_BackupTARExport_FTPTimeOut = 60000
            m_iKassenSichV_BackupTARExport_FTPTimeOut_LoginTest = 10000
        End If
    End Sub

    ''' <summary>
    ''' Creates an empty file when none exists, so later writes have a target. File.Create returns
    ''' an open FileStream; closing it at once releases the handle rather than leaving the file held
    ''' open while the writes follow.
    ''' </summary>
    Private Sub CheckIniDatei()
        If Not (File.Exists(m_strIniDatei)) Then
            File.Create(m_strIniDatei).Close()
        End If
    End Sub

    ''' <summary>
    ''' Saves the current fields key by key into the same sections LeseIni reads, after making sure
    ''' the file exists. The TGutschein keys other than Gueltigkeit_Modus and Gueltigkeit_Dauer, and
    ''' the two FTPTimeOut values, are not written, so whatever the file holds for them is left as
    ''' it was.
    ''' </summary>
    Public Sub SchreibeIni()
        CheckIniDatei()
        ' Integer fields are passed as they are; string fields are passed untrimmed, so blanks
        ' added through a setter are removed only by the next LeseIni.
        Call SchreibeIniWert("DSGVO", "Pruefung", m_iDSGVO_Pruefung, m_strIniDatei)
        Call SchreibeIniWert("DSGVO", "Pruefung_Whitelist", m_strDSGVO_Pruefung_Whitelist, m_strIniDatei)
        Call SchreibeIniWert("DSGVO", "Pruefung_Blacklist", m_strDSGVO_Pruefung_Blacklist, m_strIniDatei)
        Call SchreibeIniWert("DSGVO", "Druck", m_iDSGVO_Druck, m_strIniDatei)
        Call SchreibeIniWert("DSGVO", "Erfassung", m_iDSGVO_Erfassung, m_strIniDatei)

        Call SchreibeIniWert("Kunden", "LaenderAuswahl_Favoriten", m_strKunden_LaenderAuswahl_Favoriten, m_strIniDatei)

        Call SchreibeIniWert("Geschenkgutschein", "Umsatzsteuer", m_iGeschenkgutschein_Umsatzsteuer, m_strIniDatei)
        Call SchreibeIniWert("Geschenkgutschein", "Gueltigkeit_Modus", m_iGeschenkgutschein_Gueltigkeit_Modus, m_strIniDatei)
        Call SchreibeIniWert("Geschenkgutschein", "Gueltigkeit_Dauer", m_iGeschenkgutschein_Gueltigkeit_Dauer, m_strIniDatei)
        Call SchreibeIniWert("Geschenkgutschein", "Barauszahlung", m_iGeschenkgutschein_Barauszahlung, m_strIniDatei)
        Call SchreibeIniWert("Geschenkgutschein", "Teileinloesung", m_iGeschenkgutschein_Teileinloesung, m_strIniDatei)
        Call SchreibeIniWert("Geschenkgutschein", "Aufladung", m_iGeschenkgutschein_Aufladung, m_strIniDatei)
        Call SchreibeIniWert("Geschenkgutschein", "NummerExtern", m_iGeschenkgutschein_NummerExtern, m_strIniDatei)
        Call SchreibeIniWert("Geschenkgutschein", "NummerExternLaenge", m_iGeschenkgutschein_NummerExternLaenge, m_strIniDatei)

        Call SchreibeIniWert("Warengutschrift", "Umsatzsteuer", m_iWarengutschrift_Umsatzsteuer, m_strIniDatei)
        Call SchreibeIniWert("Warengutschrift", "Gueltigkeit_Modus", m_iWarengutschrift_Gueltigkeit_Modus, m_strIniDatei)
        Call SchreibeIniWert("Warengutschrift", "Gueltigkeit_Dauer", m_iWarengutschrift_Gueltigkeit_Dauer, m_strIniDatei)
        Call SchreibeIniWert("Warengutschrift", "Barauszahlung", m_iWarengutschrift_Barauszahlung, m_strIniDatei)
        Call SchreibeIniWert("Warengutschrift", "Teileinloesung", m_iWarengutschrift_Teileinloesung, m_strIniDatei)
        Call SchreibeIniWert("Warengutschrift", "Aufladung", m_iWarengutschrift_Aufladung, m_strIniDatei)
        Call SchreibeIniWert("Warengutschrift", "NummerExtern", m_iWarengutschrift_NummerExtern, m_strIniDatei)
        Call SchreibeIniWert("Warengutschrift", "NummerExternLaenge", m_iWarengutschrift_NummerExternLaenge, m_strIniDatei)

        Call SchreibeIniWert("TGutschein", "Gueltigkeit_Modus", m_iTGutschein_Gueltigkeit_Modus, m_strIniDatei)
        Call SchreibeIniWert("TGutschein", "Gueltigkeit_Dauer", m_iTGutschein_Gueltigkeit_Dauer, m_strIniDatei)

        Call SchreibeIniWert("Gutschein", "PruefungBuchungen_Modus", m_iGutschein_PruefungBuchungen_Modus, m_strIniDatei)

        Call SchreibeIniWert("Reduzierung", "NachlassProzent_Dezimalstellen", m_iReduzierung_NachlassProzent_Dezimalstellen, m_strIniDatei)

        ' The BackupHIS flag is saved through the public helper, so this key follows the same path
        ' as saving that flag alone; the helper's extra CheckIniDatei call finds the file present
        ' and creates nothing.
        SchreibeIni_KassenSichVTARExport_HIS()
        ' Flags backed by Short fields are stored as their 0 or 1 field values, the same numbers
        ' LeseIni converts back.
        Call SchreibeIniWert("KassenSichV", "TARExport_FTP", m_iKassenSichV_BackupTARExport_FTP, m_strIniDatei)
        Call SchreibeIniWert("KassenSichV", "TARExport_FTPArt", m_iKassenSichV_BackupTARExport_FTPArt, m_strIniDatei)
        Call SchreibeIniWert("KassenSichV", "TARExport_FTPServer", m_strKassenSichV_BackupTARExport_FTPServer, m_strIniDatei)
        Call SchreibeIniWert("KassenSichV", "TARExport_FTPAnmeldename", m_strKassenSichV_BackupTARExport_FTPAnmeldename, m_strIniDatei)
        Call SchreibeIniWert("KassenSichV", "TARExport_FTPPasswort", m_strKassenSichV_BackupTARExport_FTPPasswort, m_strIniDatei)
        Call SchreibeIniWert("KassenSichV", "TARExport_FTPPort", m_iKassenSichV_BackupTARExport_FTPPort, m_strIniDatei)
        Call SchreibeIniWert("KassenSichV", "TARExport_FTPPassiv", m_iKassenSichV_BackupTARExport_FTPPassiv, m_strIniDatei)
        Call SchreibeIniWert("KassenSichV", "TARExport_FTPVerzeichnis", m_strKassenSichV_BackupTARExport_FTPVerzeichnis, m_strIniDatei)
        Call SchreibeIniWert("KassenSichV", "TARExport_FTPFingerprint", m_strKassenSichV_BackupTARExport_FTPFingerprint, m_strIniDatei)

    End Sub

#Region "KassenSichV - TARExport"

    ''' <summary>
    ''' These initializers equal the literals LeseIni passes for the same keys: both flags 0, FTPArt
    ''' 0, port 21, FTPPassiv 1, and every string empty.
    ''' </summary>
    Private m_iKassenSichV_BackupTARExport_BackupHIS As Short = 0
    Private m_iKassenSichV_BackupTARExport_FTP As Short = 0
    Private m_iKassenSichV_BackupTARExport_FTPArt As Integer = 0
    Private m_strKassenSichV_BackupTARExport_FTPServer As String = ""
    Private m_strKassenSichV_BackupTARExport_FTPAnmeldename As String = ""
    Private m_strKassenSichV_BackupTARExport_FTPPasswort As String = ""
    Private m_iKassenSichV_BackupTARExport_FTPPort As Integer = 21
    Private m_iKassenSichV_BackupTARExport_FTPPassiv As Short = 1
    Private m_strKassenSichV_BackupTARExport_FTPVerzeichnis As String = ""
    Private m_strKassenSichV_BackupTARExport_FTPFingerprint As String = ""
    ''' <summary>
    ''' Not kept in the INI file: LeseIni resets both to these same numbers and SchreibeIni leaves
    ''' them out, so a value set through the property lasts only for this object.
    ''' </summary>
    Private m_iKassenSichV_BackupTARExport_FTPTimeOut As Integer = 60000
    Private m_iKassenSichV_BackupTARExport_FTPTimeOut_LoginTest As Integer = 10000

    ''' <summary>
    ''' Boolean view of a Short field: True only when the field is exactly 1, so another number from
    ''' the file, such as 2, reads as False; setting writes back 1 or 0. The same holds for the FTP
    ''' and FTPPassiv flags.
    ''' </summary>
    Public Property KassenSichV_BackupTARExport_BackupHIS() As Boolean
        Get
            Return m_iKassenSichV_BackupTARExport_BackupHIS = 1
        End Get
        Set(ByVal value As Boolean)
            m_iKassenSichV_BackupTARExport_BackupHIS = CShort(If(value, 1, 0))
        End Set
    End Property

    Public Property KassenSichV_BackupTARExport_FTP() As Boolean
        Get
            Return m_iKassenSichV_BackupTARExport_FTP = 1
        End Get
        Set(ByVal value As Boolean)
            m_iKassenSichV_BackupTARExport_FTP = CShort(If(value, 1, 0))
        End Set
    End Property

    ''' <summary>
    ''' Integer, unlike the Short-backed flags beside it, and exposed as the plain number without
    ''' conversion.
    ''' </summary>
    Public Property KassenSichV_BackupTARExport_FTPArt() As Integer
        Get
            Return m_iKassenSichV_BackupTARExport_FTPArt
        End Get
        Set(ByVal value As Integer)
            m_iKassenSichV_BackupTARExport_FTPArt = value
        End Set
    End Property

    Public Property KassenSichV_BackupTARExport_FTPServer() As String
        Get
            Return m_strKassenSichV_BackupTARExport_FTPServer
        End Get
        Set(ByVal value As String)
            m_strKassenSichV_BackupTARExport_FTPServer = value
        End Set
    End Property

    Public Property KassenSichV_BackupTARExport_FTPAnmeldename() As String
        Get
            Return m_strKassenSichV_BackupTARExport_FTPAnmeldename
        End Get
        Set(ByVal value As String)
            m_strKassenSichV_BackupTARExport_FTPAnmeldename = value
        End Set
    End Property

    Public Property KassenSichV_BackupTARExport_FTPPasswort() As String
        Get
            Return m_strKassenSichV_BackupTARExport_FTPPasswort
        End Get
        Set(ByVal value As String)
            m_strKassenSichV_BackupTARExport_FTPPasswort = value
        End Set
    End Property

    ''' <summary>
    ''' No range check; SchreibeIni writes back whatever number was set.
    ''' </summary>
    Public Property KassenSichV_BackupTARExport_FTPPort() As Integer
        Get
            Return m_iKassenSichV_BackupTARExport_FTPPort
        End Get
        Set(ByVal value As Integer)
            m_iKassenSichV_BackupTARExport_FTPPort = value
        End Set
    End Property

    Public Property KassenSichV_BackupTARExport_FTPPassiv() As Boolean
        Get
            Return m_iKassenSichV_BackupTARExport_FTPPassiv = 1
        End Get
        Set(ByVal value As Boolean)
            m_iKassenSichV_BackupTARExport_FTPPassiv = CShort(If(value, 1, 0))
        End Set
    End Property

    Public Property KassenSichV_BackupTARExport_FTPVerzeichnis() As String
        Get
            Return m_strKassenSichV_BackupTARExport_FTPVerzeichnis
        End Get
        Set(ByVal value As String)
            m_strKassenSichV_BackupTARExport_FTPVerzeichnis = value
        End Set
    End Property

    Public Property KassenSichV_BackupTARExport_FTPFingerprint() As String
        Get
            Return m_strKassenSichV_BackupTARExport_FTPFingerprint
        End Get
        Set(ByVal value As String)
            m_strKassenSichV_BackupTARExport_FTPFingerprint = value
        End Set
    End Property

    Public Property KassenSichV_BackupTARExport_FTPTimeOut() As Integer
        Get
            Return m_iKassenSichV_BackupTARExport_FTPTimeOut
        End Get
        Set(ByVal value As Integer)
            m_iKassenSichV_BackupTARExport_FTPTimeOut = value
        End Set
    End Property

    Public Property KassenSichV_BackupTARExport_FTPTimeOut_LoginTest() As Integer
        Get
            Return m_iKassenSichV_BackupTARExport_FTPTimeOut_LoginTest
        End Get
        Set(ByVal value As Integer)
            m_iKassenSichV_BackupTARExport_FTPTimeOut_LoginTest = value
        End Set
    End Property

    ''' <summary>
    ''' Writes only the TARExport_BackupHIS key, making sure the file exists first, so this flag can
    ''' be saved without rewriting the other settings; SchreibeIni calls it as well.
    ''' </summary>
    Public Sub SchreibeIni_KassenSichVTARExport_HIS()
        CheckIniDatei()
        Call SchreibeIniWert("KassenSichV", "TARExport_BackupHIS", m_iKassenSichV_BackupTARExport_BackupHIS, m_strIniDatei)
    End Sub

#End Region

#Region "Enumeratoren"

    ''' <summary>
    ''' Its numbers line up with Gutschein_PruefungBuchungen_Modus; the enum is not used as a field
    ''' type anywhere in this class.
    ''' </summary>
    Public Enum EGutschein_PruefungBuchungen_Modus
        Alle = 0
        NurTeileinloesbarAufladbar = 1
    End Enum

    ''' <summary>
    ''' Numbers 0 to 8 for the three *_Gueltigkeit_Modus settings, all of which default to 0
    ''' (Unbegrenzt). The file stores these as plain numbers, so renumbering members would change
    ''' the meaning of settings already saved.
    ''' </summary>
    Public Enum Gutschein_Gueltigkeit_Modus
        Unbegrenzt = 0              ' 0 = Unbegrenzt
        X_Jahre = 1                 ' 1 = x Jahre
        X_Jahre_Jahresletzter = 2   ' 2 = x Jahre, Jahresletzter
        X_Jahre_Monatsletzter = 3   ' 3 = x Jahre, Monatsletzter
        X_Monate = 4                ' 4 = x Monate
        X_Monate_Monatsletzter = 5  ' 5 = x Monate, Monatsletzter
        X_Wochen = 6                ' 6 = x Wochen
        X_Wochen_Wochenletzter = 7  ' 7 = x Wochen, Wochenletzter
        X_Tage = 8                  ' 8 = x Tage
    End Enum

#End Region

End Class
