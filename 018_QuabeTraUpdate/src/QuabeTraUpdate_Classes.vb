
''' <summary>
''' Wraps three CodeBase tables whose records describe schema changes: index definitions, new fields
''' and field-length changes. Each table is keyed by an uppercased file name followed by an
''' uppercased index or field name. Each class inherits its record handling from CHISDatenbank, sets
''' its table name and single index expression in the constructor, and exposes one property per
''' column that reads or writes the current record. Lookups uppercase each key part and pad it to
''' the stored column width, so a seek matches only when both parts line up with the fixed-width
''' key. NeuerIndex inserts or updates an index definition and reports whether anything changed,
''' while NeuesFeld only appends field entries that are not yet present.
''' </summary>
Public Class CHISDictio
    Inherits CHISDatenbank

    Public Sub New()
        cDatenbankName = "dictio"
        cIndexName(0) = "dictio"
        ' The key is the two uppercased columns joined at full width, so every seek key built
        ' below must be uppercased and padded to the same widths.
        cIndexAusdruck(0) = "upper(datei)+upper(name)"
    End Sub
    ''' <summary>
    ''' Returns True only on an exact key hit, since d4seek returns 0 for success. NeuerIndex stores
    ''' index names with ".NTX" appended, so finding an entry created there needs that suffix in
    ''' strIndexname.
    ''' </summary>
    Public Function SucheDateiIndexname(ByVal strDateiname As String, ByVal strIndexname As String) As Boolean
        strDateiname = strDateiname.ToUpper
        strIndexname = strIndexname.ToUpper
        ' The widths come from GetStringFeld directly because the properties trim their result.
        ' For example, with a datei column 8 wide and a name column 12 wide, "kunden" and
        ' "kdnr.ntx" give the key "KUNDEN  KDNR.NTX    ".
        Return (CodeBase.d4seek(Me.db, strDateiname.PadRight(GetStringFeld(db, "datei").Length, " ") + strIndexname.PadRight(GetStringFeld(db, "name").Length, " ")) = 0)
    End Function
    ''' <summary>
    ''' Makes sure the dictionary holds the given index definition. Returns 1 when the record was
    ''' created or any attribute differed and was rewritten, and 0 when the stored definition
    ''' already matched.
    ''' </summary>
    Public Function NeuerIndex(ByVal strDateiName As String, ByVal strIndexName As String, ByVal strIndexAusdruck As String, ByVal strFilterAusdruck As String, ByVal bIstUnique As Boolean, ByVal bIstDescending As Boolean, ByVal bHatRecycling As Boolean, ByVal bRecnoOptimierung As Boolean, ByVal bIstIndexMandant As Boolean, ByVal bUebergehen As Boolean) As Integer
        Dim bDateiname As Boolean
        ' The suffix is added after trimming, so " kdnr " becomes "kdnr.NTX". It is uppercased
        ' both in the seek key and in the stored name.
        strIndexName = strIndexName.Trim & ".NTX"
        ' A nonzero result means no entry exists, so a blank record is appended and named. On a
        ' hit, the found record stays current, so the comparisons and writes below act on it.
        If CodeBase.d4seek(Me.db, strDateiName.ToUpper.PadRight(GetStringFeld(db, "datei").Length, " ") + strIndexName.ToUpper.PadRight(GetStringFeld(db, "name").Length, " ")) <> 0 Then
            AppendBlank(True)
            FeldDateiname = strDateiName.ToUpper
            FeldIndexname = strIndexName.ToUpper
            bDateiname = True
        End If

        ' bDateiname short-circuits the test, so a new record always receives every attribute. For
        ' an existing record, the getters return uppercased trimmed text, so the expression and
        ' filter are compared without regard to case or outer spaces. A difference in any one
        ' attribute rewrites all eight.
        If bDateiname OrElse FeldIndexAusdruck.ToUpper.Trim <> strIndexAusdruck.ToUpper.Trim OrElse FeldFilterAusdruck <> strFilterAusdruck.ToUpper.Trim OrElse FeldIstUnique <> bIstUnique _
        OrElse FeldIstDescending <> bIstDescending OrElse FeldHatRecycling <> bHatRecycling OrElse FeldRecnoOptimierung <> bRecnoOptimierung OrElse FeldIstIndexMandant <> bIstIndexMandant OrElse FeldUerbergehen <> bUebergehen Then
            ' Values are stored as passed, not uppercased. The getters uppercase on read, which
            ' keeps later comparisons consistent.
            FeldIndexAusdruck = strIndexAusdruck
            FeldFilterAusdruck = strFilterAusdruck
            FeldIstUnique = bIstUnique
            FeldIstDescending = bIstDescending
            FeldHatRecycling = bHatRecycling
            FeldRecnoOptimierung = bRecnoOptimierung
            FeldIstIndexMandant = bIstIndexMandant
            FeldUerbergehen = bUebergehen
            Return 1
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Trimmed and uppercased on read, so its Length is not the column width. The seek code reads
    ''' the raw column for padding instead.
    ''' </summary>
    Public Property FeldDateiname() As String
        Get
            Return GetStringFeld(db, "datei").ToUpper.Trim
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "datei", value)
        End Set
    End Property
    Public Property FeldIndexname() As String
        Get
            Return GetStringFeld(db, "name").ToUpper.Trim
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "name", value)
        End Set
    End Property
    Public Property FeldIndexAusdruck() As String
        Get
            Return GetStringFeld(db, "expression").ToUpper.Trim
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "expression", value)
        End Set
    End Property
    Public Property FeldFilterAusdruck() As String
        Get
            Return GetStringFeld(db, "filter").ToUpper.Trim
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "filter", value)
        End Set
    End Property
    Public Property FeldIstUnique() As Boolean
        Get
            Return GetBoolFeld(db, "unique")
        End Get
        Set(ByVal value As Boolean)
            SetBoolFeld(db, "unique", value)
        End Set
    End Property
    Public Property FeldIstDescending() As Boolean
        Get
            Return GetBoolFeld(db, "descending")
        End Get
        Set(ByVal value As Boolean)
            SetBoolFeld(db, "descending", value)
        End Set
    End Property
    Public Property FeldHatRecycling() As Boolean
        Get
            ' This flag is kept in a numeric column. Only the value 1 reads as True and any other
            ' number reads as False. The setter writes only 1 or 0.
            If GetIntFeld(Me.db, "recycling") = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                SetIntFeld(Me.db, "recycling", 1)
            Else
                SetIntFeld(Me.db, "recycling", 0)
            End If
        End Set
    End Property
    Public Property FeldRecnoOptimierung() As Boolean
        Get
            Return GetBoolFeld(db, "recno_opt")
        End Get
        Set(ByVal value As Boolean)
            SetBoolFeld(db, "recno_opt", value)
        End Set
    End Property
    Public Property FeldIstIndexMandant() As Boolean
        Get
            Return GetBoolFeld(db, "idxmandant")
        End Get
        Set(ByVal value As Boolean)
            SetBoolFeld(db, "idxmandant", value)
        End Set
    End Property
    Public Property FeldUerbergehen() As Boolean
        Get
            Return GetBoolFeld(db, "uebergehen")
        End Get
        Set(ByVal value As Boolean)
            SetBoolFeld(db, "uebergehen", value)
        End Set
    End Property
End Class
Public Class CHISDBUpdate
    Inherits CHISDatenbank

    ''' <summary>
    ''' The optional name lets the same column layout be opened under another table name. The index
    ''' takes the table's name.
    ''' </summary>
    Public Sub New(Optional ByVal cDateiname As String = "dbupdate")
        cDatenbankName = cDateiname
        cIndexName(0) = cDateiname
        cIndexAusdruck(0) = "upper(dateiname)+upper(feldname)"
    End Sub
    Public Sub NeuesFeld(ByVal strDateiName As String, ByVal strName As String, ByVal strTyp As String, ByVal iLaenge As Integer, ByVal iDecimalLaenge As Integer, ByVal bInHauptDB As Boolean, ByVal bInKomplettDB As Boolean, ByVal bInAenderungsDB As Boolean, ByVal bVerkuerzen As Boolean, ByVal strInfo As String)
        ' Forwards to the full overload with empty new and change function names and an empty ID.
        NeuesFeld(strDateiName:=strDateiName, strName:=strName, strTyp:=strTyp, iLaenge:=iLaenge, iDecimalLaenge:=iDecimalLaenge, bInHauptDB:=bInHauptDB, bInKomplettDB:=bInKomplettDB, bInAenderungsDB:=bInAenderungsDB, bVerkuerzen:=bVerkuerzen, strInfo:=strInfo, strFunktionNeu:="", strFunktionAenderung:="", strID:="")
    End Sub
    ''' <summary>
    ''' Short form: the field goes into the main database only, not shortened, no info text.
    ''' </summary>
    Public Sub NeuesFeld(ByVal strDateiName As String, ByVal strName As String, ByVal strTyp As String, ByVal iLaenge As Integer, ByVal iDecimalLaenge As Integer, Optional ByVal bInHauptDB As Boolean = True, Optional ByVal bInKomplettDB As Boolean = False, Optional ByVal bInAenderungsDB As Boolean = False)
        ' Supplies False for bVerkuerzen and an empty info text, then reaches the full overload
        ' through the ten-parameter form.
        NeuesFeld(strDateiName, strName, strTyp, iLaenge, iDecimalLaenge, bInHauptDB, bInKomplettDB, bInAenderungsDB, False, "")
    End Sub
    ''' <summary>
    ''' Appends an entry only when no record for this file and field exists. An existing entry is
    ''' left unchanged and nothing is reported to the caller, unlike NeuerIndex, which updates and
    ''' returns a change flag.
    ''' </summary>
    Public Sub NeuesFeld(ByVal strDateiName As String, ByVal strName As String, ByVal strTyp As String, ByVal iLaenge As Integer, ByVal iDecimalLaenge As Integer, ByVal bInHauptDB As Boolean, ByVal bInKomplettDB As Boolean, ByVal bInAenderungsDB As Boolean, ByVal bVerkuerzen As Boolean, ByVal strInfo As String, ByVal strFunktionNeu As String, ByVal strFunktionAenderung As String, ByVal strID As String)
        ' FeldDateiname and FeldFeldname return the raw, untrimmed column text, so their Length
        ' equals the column width used to pad each key part with spaces.
        If CodeBase.d4seek(db, strDateiName.ToUpper.PadRight(FeldDateiname.Length, " ") + strName.ToUpper.PadRight(FeldFeldname.Length, " ")) <> 0 Then
            AppendBlank(True)
            ' Only the file and field names are uppercased so that they match the index
            ' expression. Type, info, function names and ID are stored as given.
            FeldDateiname = strDateiName.ToUpper
            FeldFeldname = strName.ToUpper
            FeldFeldTyp = strTyp
            FeldFeldLaenge = iLaenge
            FeldFeldDecimalLaenge = iDecimalLaenge
            FeldFeldInHauptDB = bInHauptDB
            FeldFeldInAenderungsDB = bInAenderungsDB
            FeldFeldInKomplettDB = bInKomplettDB
            FeldVerkuerzen = bVerkuerzen
            FeldInfo = strInfo
            FeldFunktionNeu = strFunktionNeu
            FeldFunktionAenderung = strFunktionAenderung
            FeldID = strID
        End If
    End Sub
    ''' <summary>
    ''' Not trimmed: NeuesFeld uses the Length of this value as the column width when building seek
    ''' keys.
    ''' </summary>
    Public Property FeldDateiname() As String
        Get
            Return GetStringFeld(db, "dateiname")
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "dateiname", value)
        End Set
    End Property
    ''' <summary>
    ''' Also returned untrimmed, because its Length pads the field-name part of the seek key.
    ''' </summary>
    Public Property FeldFeldname() As String
        Get
            Return GetStringFeld(db, "feldname")
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "feldname", value)
        End Set
    End Property
    Public Property FeldFeldTyp() As String
        Get
            Return GetStringFeld(db, "feldtyp")
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "feldtyp", value)
        End Set
    End Property
    Public Property FeldFeldLaenge() As Integer
        Get
            Return GetIntFeld(db, "feldlaenge")
        End Get
        Set(ByVal value As Integer)
            SetIntFeld(db, "feldlaenge", value)
        End Set
    End Property
    Public Property FeldFeldDecimalLaenge() As Integer
        Get
            Return GetIntFeld(db, "felddeclen")
        End Get
        Set(ByVal value As Integer)
            SetIntFeld(db, "felddeclen", value)
        End Set
    End Property
    Public Property FeldFeldInHauptDB() As Boolean
        Get
            Return GetBoolFeld(db, "InHauptDB")
        End Get
        Set(ByVal value As Boolean)
            SetBoolFeld(db, "InHauptDB", value)
        End Set
    End Property
    Public Property FeldFeldInKomplettDB() As Boolean
        Get
            Return GetBoolFeld(db, "InKomplDB")
        End Get
        Set(ByVal value As Boolean)
            SetBoolFeld(db, "InKomplDB", value)
        End Set
    End Property
    Public Property FeldFeldInAenderungsDB() As Boolean
        Get
            Return GetBoolFeld(db, "InAendDB")
        End Get
        Set(ByVal value As Boolean)
            SetBoolFeld(db, "InAendDB", value)
        End Set
    End Property
    Public Property FeldInfo() As String
        Get
            Return GetStringFeld(db, "info")
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "info", value)
        End Set
    End Property
    Public Property FeldVerkuerzen() As Boolean
        Get
            Return GetBoolFeld(db, "verkuerzen")
        End Get
        Set(ByVal value As Boolean)
            SetBoolFeld(db, "verkuerzen", value)
        End Set
    End Property
    Public Property FeldFunktionNeu() As String
        Get
            Return GetStringFeld(db, "fkt_neu")
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "fkt_neu", value)
        End Set
    End Property
    Public Property FeldFunktionAenderung() As String
        Get
            Return GetStringFeld(db, "fkt_aend")
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "fkt_aend", value)
        End Set
    End Property
    Public Property FeldID() As String
        Get
            Return GetStringFeld(db, "id")
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "id", value)
        End Set
    End Property
End Class
Public Class CHISDBUpdateFeldlaenge
    Inherits CHISDatenbank

    ''' <summary>
    ''' Defaults to the table "dbupflen", with the same file-plus-field key layout as the
    ''' field-addition table.
    ''' </summary>
    Public Sub New(Optional ByVal cDateiname As String = "dbupflen")
        cDatenbankName = cDateiname
        cIndexName(0) = cDateiname
        cIndexAusdruck(0) = "upper(dateiname)+upper(feldname)"
    End Sub
    ''' <summary>
    ''' Returns True only when d4seek reports an exact hit, which leaves the found record current
    ''' for the properties below. PadRight without a character pads with spaces, giving the same key
    ''' form as the other lookups.
    ''' </summary>
    Public Function SucheDateinameFeldname(ByVal strDateiname As String, ByVal strFeldname As String) As Boolean
        If CodeBase.d4seek(db, strDateiname.ToUpper.PadRight(FeldDateiname.Length) + strFeldname.ToUpper.PadRight(FeldFeldname.Length)) = 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Property FeldID() As String
        Get
            Return GetStringFeld(db, "id")
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "id", value)
        End Set
    End Property
    ''' <summary>
    ''' Returned untrimmed so its Length can size the file-name part of the key in
    ''' SucheDateinameFeldname.
    ''' </summary>
    Public Property FeldDateiname() As String
        Get
            Return GetStringFeld(db, "dateiname")
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "dateiname", value)
        End Set
    End Property
    Public Property FeldFeldname() As String
        Get
            Return GetStringFeld(db, "feldname")
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "feldname", value)
        End Set
    End Property
    Public Property FeldRefDateiname() As String
        Get
            Return GetStringFeld(db, "ref_datei")
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "ref_datei", value)
        End Set
    End Property
    Public Property FeldRefFeldname() As String
        Get
            Return GetStringFeld(db, "ref_feld")
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "ref_feld", value)
        End Set
    End Property
    ''' <summary>
    ''' Integer column read and written as is, with no range check in this class.
    ''' </summary>
    Public Property FeldModLaenge() As Integer
        Get
            Return GetIntFeld(db, "mod_laenge")
        End Get
        Set(ByVal value As Integer)
            SetIntFeld(db, "mod_laenge", value)
        End Set
    End Property
    ''' <summary>
    ''' Logical column. Its companion integer columns for implied decimals are read and written
    ''' unchanged, and nothing here ties one to the other.
    ''' </summary>
    Public Property FeldDezimalstellenAendern() As Boolean
        Get
            Return GetBoolFeld(db, "dez_aend")
        End Get
        Set(ByVal value As Boolean)
            SetBoolFeld(db, "dez_aend", value)
        End Set
    End Property
    Public Property FeldRefDezimalstellenImplizit() As Integer
        Get
            Return GetIntFeld(db, "ref_dezimp")
        End Get
        Set(ByVal value As Integer)
            SetIntFeld(db, "ref_dezimp", value)
        End Set
    End Property
    Public Property FeldDezimalstellenImplizit() As Integer
        Get
            Return GetIntFeld(db, "dez_impliz")
        End Get
        Set(ByVal value As Integer)
            SetIntFeld(db, "dez_impliz", value)
        End Set
    End Property
    Public Property FeldFunktionAenderung() As String
        Get
            Return GetStringFeld(db, "fkt_aend")
        End Get
        Set(ByVal value As String)
            SetStringFeld(db, "fkt_aend", value)
        End Set
    End Property
End Class
