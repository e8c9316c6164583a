' Gives typed access to the records of the art_eing table through the inherited
' CTaldeVik_Datenbank base, which holds the open file, the active index and the current record.
' Each search method first selects an index (eing_dat or EIN_AUFN), joins its arguments into one
' seek key and reports whether HISSeek succeeded. After that, every Feld property reads or writes
' the record the cursor is on. The per-size columns bgr1, bgr2 and so on are counted into m_iMaxGr
' by this class's OeffneDatei. That method has to run before SumEingang, LadeEingang or FeldGrBis
' give useful values.
Option Explicit On

Namespace HISDatenbanken_TaldeVik_VB
Public Class CTaldeVik_ArtEing
    Inherits CTaldeVik_Datenbank
    ''' <summary>
    ''' Number of bgr size columns in the open table, set only in OeffneDatei. It bounds SumEingang,
    ''' LadeEingang and the cap in FeldGrBis.
    ''' </summary>
    Private m_iMaxGr As Int16
    Public Sub New()
        MyBase.New("art_eing", "art_eing")
    End Sub
    ''' <summary>
    ''' Shadows, as in CTaldeVik_Artdat. Calling through a base reference leaves m_iMaxGr at 0, which
    ''' empties SumEingang and LadeEingang and caps FeldGrBis at 0.
    ''' </summary>
    Public Shadows Function OeffneDatei(Optional ByVal bOpenMode As Boolean = False, Optional ByVal strDateiPfad As String = "", Optional ByVal bExclusive As Boolean = False, Optional ByVal strIndexName As String = "", Optional ByVal bNurLesen As Boolean = False) As Integer
        OeffneDatei = MyBase.OeffneDatei(bOpenMode, strDateiPfad, bExclusive, strIndexName, bNurLesen)
        ' Runs after the base open, so the count comes from the file just opened. The base open's
        ' return code is passed through unchanged.
        m_iMaxGr = getMaxGr("bgr")
    End Function
    Public Function SucheIartNrMonat(ByVal strIArtNr As String, ByVal strMonat As String, ByVal strJahr As String) As Boolean
        ' Each search switches the active index, and that index stays selected for later seeks and
        ' Skip calls on this object.
        SetzeIndex("eing_dat")
        ' The key is strIArtNr & strJahr & strMonat, so the year comes before the month even
        ' though the parameters arrive month first. The parts are joined exactly as given, with no
        ' padding, so they must already have the width used in the index.
        Return HISSeek(strIArtNr & strJahr & strMonat) = TaldeVik.DBCode.__r4success
    End Function
    Public Function SucheLetztenWareneingang(ByVal strIArtNr As String) As Date
        ' Rückgabe: null für nicht vorhanden
        SetzeIndex("eing_dat")
        ' Nothing for a Date is Date.MinValue, not a null, so callers test for that value to
        ' detect "no entry found".
        SucheLetztenWareneingang = Nothing
        If HISSeek(strIArtNr) = TaldeVik.DBCode.__r4success Then
            ' Walks forward past the last record of this article. It stops either on the first
            ' record of another article or at end of file. FeldIArtNr is read before EOF is
            ' tested.
            While FeldIArtNr = strIArtNr AndAlso Not EOF()
                Skip(1)
            End While
            ' Stepping back one record lands on the last matching record in both stop cases.
            Skip(-1)
            ' The article number is checked again after stepping back, before the date is read.
            If FeldIArtNr = strIArtNr Then
                SucheLetztenWareneingang = FeldDatum
            End If
        End If
    End Function
    Public Function SucheIartNrDatumZeitFilialeGruppe(ByVal strIArtNr As String, ByVal strJahr As String, ByVal strMonat As String, ByVal strTag As String, ByVal strZeit As String, ByVal strFiliale As String, ByVal strGruppe As String) As Boolean
        SetzeIndex("eing_dat")
        ' Gruppe is normalised as a number: the result of HISValInt goes through Str, which puts a
        ' space before non-negative numbers, then Trim, then PadLeft(2). If HISValInt returns 7,
        ' this gives " 7"; 12 stays "12". The other parts are joined unpadded in the order year,
        ' month, day, time, branch.
        Return HISSeek(strIArtNr & strJahr & strMonat & strTag & strZeit & strFiliale & Str(globale_Funktionen.HISValInt(strGruppe)).Trim().PadLeft(2)) = TaldeVik.DBCode.__r4success
    End Function
    Public Function SucheIartNrDatum(ByVal strIArtNr As String, ByVal strJahr As String, ByVal strMonat As String, ByVal strTag As String) As Boolean
        SetzeIndex("eing_dat")
        Return HISSeek(strIArtNr & strJahr & strMonat & strTag) = TaldeVik.DBCode.__r4success
    End Function
    Public Function SucheAuftragNrIartNr(ByVal strAuftragNr As String, ByVal strIArtNr As String) As Boolean
        SetzeIndex("EIN_AUFN")
        ' The order number is passed to padr with the length of the auf_nr string of the record
        ' the cursor is on before the seek. So the key width comes from that record, not from the
        ' argument.
        Return HISSeek(padr(strAuftragNr, FeldAuftragNr.Length()) & strIArtNr) = TaldeVik.DBCode.__r4success
    End Function
    Public ReadOnly Property SumEingang() As Integer
        Get
            ' Adds FeldBGR(1) through FeldBGR(m_iMaxGr) of the current record. For example, sizes
            ' holding 2, 0 and 5 give 7.
            SumEingang = 0
            Dim i As Int16
            For i = 1 To m_iMaxGr
                SumEingang = SumEingang + FeldBGR(i)
            Next
        End Get
    End Property
    Property FeldIArtNr() As String
        Get
            FeldIArtNr = GetStringFeld("iartnr")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("iartnr", Value)
        End Set
    End Property
    Property FeldFiliale() As String
        Get
            FeldFiliale = GetStringFeld("filiale")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("filiale", Value)
        End Set
    End Property
    ''' <summary>
    ''' Tag, Monat and Jahr are read here as integers, but they are written only through the Str
    ''' properties further down.
    ''' </summary>
    ReadOnly Property FeldTag() As Int32
        'LESEZUGRIFF - LAUT FELDEIGENSCHAFTEN IN DER ARTEIN.DBF
        Get
            FeldTag = GetIntFeld("tag")
        End Get
    End Property
    ReadOnly Property FeldMonat() As Int32
        'LESEZUGRIFF - LAUT FELDEIGENSCHAFTEN IN DER ARTEIN.DBF
        Get
            FeldMonat = GetIntFeld("monat")
        End Get
    End Property
    ReadOnly Property FeldJahr() As Int32
        'LESEZUGRIFF - LAUT FELDEIGENSCHAFTEN IN DER ARTEIN.DBF
        Get
            FeldJahr = GetIntFeld("jahr")
        End Get
    End Property
    Property FeldTagStr() As String
        Get
            FeldTagStr = GetStringFeld("tag")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("tag", Value)
        End Set
    End Property
    Property FeldMonatStr() As String
        Get
            FeldMonatStr = GetStringFeld("monat")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("monat", Value)
        End Set
    End Property
    Property FeldJahrStr() As String
        Get
            FeldJahrStr = GetStringFeld("jahr")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("jahr", Value)
        End Set
    End Property
    ReadOnly Property FeldDatum() As Date
        Get
            ' At end of file there is no current record, so Nothing (Date.MinValue) is returned
            ' instead of a date built from empty fields. Otherwise the integer year, month and day
            ' fields are combined into a Date.
            If Not EOF() Then
                FeldDatum = New Date(FeldJahr, FeldMonat, FeldTag)
            Else
                FeldDatum = Nothing
            End If
        End Get
    End Property
    Property FeldVonFiliale() As String
        Get
            FeldVonFiliale = GetStringFeld("vonfil")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("vonfil", Value)
        End Set
    End Property
    Property FeldStorno() As Date
        Get
            FeldStorno = GetDateFeld("storno")
        End Get
        Set(ByVal Value As Date)
            SetDateFeld("storno", Value)
        End Set
    End Property
    Property FeldGrVon() As Int32
        Get
            ' falls nicht gesetzt, wird 1 zurückgeliefert
            FeldGrVon = globale_Funktionen.max(GetIntFeld("grvon"), 1)
        End Get
        Set(ByVal Value As Int32)
            SetIntFeld("grvon", Value)
        End Set
    End Property
    Property FeldGrBis() As Int32
        Get
            ' The stored value is capped at m_iMaxGr: a stored 40 with 12 size columns reads as
            ' 12. CShort narrows the stored value first, so it has to fit in Int16.
            FeldGrBis = globale_Funktionen.min(CShort(GetIntFeld("grbis")), m_iMaxGr)
        End Get
        Set(ByVal Value As Int32)
            SetIntFeld("grbis", Value)
        End Set
    End Property
    Property FeldGruppe() As String
        Get
            FeldGruppe = GetStringFeld("gruppe")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("gruppe", Value)
        End Set
    End Property
    Property FeldValuta() As Int32
        Get
            FeldValuta = GetIntFeld("valuta")
        End Get
        Set(ByVal Value As Int32)
            SetIntFeld("valuta", Value)
        End Set
    End Property
    ReadOnly Property FeldDispoDekadeUmgewandelt() As String
        Get
            FeldDispoDekadeUmgewandelt = GetStringFeld("ddek")
            ' "1", "2" and "3" hit empty cases and are returned as stored. Any other value is
            ' treated as a letter code: Asc reads only the first character, and subtracting 64
            ' turns "A" into 1 and "B" into 2. That number is then passed to StrZero with width 2.
            Select Case FeldDispoDekadeUmgewandelt
                Case "1"
                Case "2"
                Case "3"
                Case Else
                    ' bei alter Dekade wird ein A,B updatet
                    FeldDispoDekadeUmgewandelt = StrZero(Asc(FeldDispoDekadeUmgewandelt) - 64, 2)
            End Select
        End Get
    End Property
    Property FeldDispoMonat() As Int32
        Get
            FeldDispoMonat = GetIntFeld("dmonat")
        End Get
        Set(ByVal Value As Int32)
            ' The integer is written into the string field through StrZero with width 2, and the
            ' getter reads it back as an integer.
            SetStringFeld("dmonat", StrZero(Value, 2))
        End Set
    End Property
    Property FeldDispoJahr() As Int32
        Get
            FeldDispoJahr = GetIntFeld("djahr")
        End Get
        Set(ByVal Value As Int32)
            ' As with the month, the value is written through StrZero, here with width 4.
            SetStringFeld("djahr", StrZero(Value, 4))
        End Set
    End Property
    Property FeldDispoDekadeStr() As String
        Get
            FeldDispoDekadeStr = GetStringFeld("ddek")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("ddek", Value)
        End Set
    End Property
    Property FeldDispoMonatStr() As String
        Get
            FeldDispoMonatStr = GetStringFeld("dmonat")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("dmonat", Value)
        End Set
    End Property
    Property FeldDispoJahrStr() As String
        Get
            FeldDispoJahrStr = GetStringFeld("djahr")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("djahr", Value)
        End Set
    End Property
    Property FeldRechNr() As String
        Get
            FeldRechNr = GetStringFeld("rg_nr")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("rg_nr", Value)
        End Set
    End Property
    Property FeldRechDatum() As Date
        Get
            FeldRechDatum = GetDateFeld("rg_datum")
        End Get
        Set(ByVal Value As Date)
            SetDateFeld("rg_datum", Value)
        End Set
    End Property
    Property FeldAuftragNr() As String
        Get
            FeldAuftragNr = GetStringFeld("auf_nr")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("auf_nr", Value)
        End Set
    End Property
    Property FeldAuftragDatum() As Date
        Get
            FeldAuftragDatum = GetDateFeld("auf_datum")
        End Get
        Set(ByVal Value As Date)
            SetDateFeld("auf_datum", Value)
        End Set
    End Property
    Property FeldLiefNr() As String
        Get
            FeldLiefNr = GetStringFeld("lief_nr")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("lief_nr", Value)
        End Set
    End Property
    Property FeldLiefDatum() As Date
        Get
            FeldLiefDatum = GetDateFeld("lief_datum")
        End Get
        Set(ByVal Value As Date)
            SetDateFeld("lief_datum", Value)
        End Set
    End Property
    Property FeldEKBrutto() As Double
        Get
            FeldEKBrutto = GetDoubleFeld("ek_preis")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("ek_preis", Value)
        End Set
    End Property
    Property FeldEKBruttoMandant() As Double
        Get
            FeldEKBruttoMandant = GetDoubleFeld("mek_preis")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("mek_preis", Value)
        End Set
    End Property
    Property FeldVK1Mandant() As Double
        Get
            FeldVK1Mandant = GetDoubleFeld("mvk1")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("mvk1", Value)
        End Set
    End Property
    Property FeldVK2Mandant() As Double
        Get
            FeldVK2Mandant = GetDoubleFeld("mvk2")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("mvk2", Value)
        End Set
    End Property
    Property FeldVK3Mandant() As Double
        Get
            FeldVK3Mandant = GetDoubleFeld("mvk3")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("mvk3", Value)
        End Set
    End Property
    Property FeldSkonto() As Double
        Get
            FeldSkonto = GetDoubleFeld("skonto")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("skonto", Value)
        End Set
    End Property
    Property FeldEKNetto() As Double
        Get
            FeldEKNetto = GetDoubleFeld("red_skonto")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("red_skonto", Value)
        End Set
    End Property
    Property FeldEKNettoMandant() As Double
        Get
            FeldEKNettoMandant = GetDoubleFeld("mred_skont")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("mred_skont", Value)
        End Set
    End Property
    Property FeldTransKost() As Double
        Get
            FeldTransKost = GetDoubleFeld("trans_kost")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("trans_kost", Value)
        End Set
    End Property
    Property FeldTransKostMandant() As Double
        Get
            FeldTransKostMandant = GetDoubleFeld("mtrans_kos")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("mtrans_kos", Value)
        End Set
    End Property
    Default Public Property FeldRabTxt(ByVal iIndex As Int32) As String
        Get
            ' Default indexed property: the index is appended to "rabtxt", so obj(2) reads and
            ' writes the field rabtxt2. There is no range check. FeldRabVon, FeldRabProz and
            ' FeldRabProzMandant build their field names the same way.
            FeldRabTxt = GetStringFeld("rabtxt" & iIndex)
        End Get
        Set(ByVal Value As String)
            SetStringFeld("rabtxt" & iIndex, Value)
        End Set
    End Property
    Property FeldRabVon(ByVal iIndex As Int32) As String
        Get
            FeldRabVon = GetStringFeld("rabvon" & iIndex)
        End Get
        Set(ByVal Value As String)
            SetStringFeld("rabvon" & iIndex, Value)
        End Set
    End Property
    Property FeldRabProz(ByVal iIndex As Int32) As Double
        Get
            FeldRabProz = GetDoubleFeld("rabproz" & iIndex)
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("rabproz" & iIndex, Value)
        End Set
    End Property
    Property FeldRabProzMandant(ByVal iIndex As Int32) As Double
        Get
            FeldRabProzMandant = GetDoubleFeld("mrabproz" & iIndex)
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("mrabproz" & iIndex, Value)
        End Set
    End Property
    Property FeldZeit() As String
        Get
            FeldZeit = GetStringFeld("eing_zeit")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("eing_zeit", Value)
        End Set
    End Property
    ''' <summary>
    ''' Same array rule as in CTaldeVik_Artdat: used from index 1, with at least m_iMaxGr + 1 elements.
    ''' </summary>
    Public Sub LadeEingang(ByRef viEingang As Int32())
        Dim iGroesse As Int16
        For iGroesse = 1 To m_iMaxGr
            ' Copies bgr1 to bgrN of the current record into the same positions of the array.
            ' Element 0 is never touched.
            viEingang(iGroesse) = GetIntFeld("bgr" & CStr(iGroesse))
        Next
    End Sub
    Property FeldWareBerechnen() As String
        Get
            FeldWareBerechnen = GetStringFeld("wareberech")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("wareberech", Value)
        End Set
    End Property
    ''' <summary>
    ''' Unlike CTaldeVik_Artdat, there is no check against m_iMaxGr; any index is turned into a field
    ''' name.
    ''' </summary>
    Public Overloads ReadOnly Property FeldBGR(ByVal iGroesse As Int16) As Int32
        Get
            FeldBGR = GetIntFeld("bgr" & CStr(iGroesse))
        End Get
    End Property
    ''' <summary>
    ''' Same formatting as in CTaldeVik_Artdat, but without a size guard. Example: 5 plus -7 gives -2,
    ''' kept only with "J", otherwise blanked.
    ''' </summary>
    Public Sub FeldBGRAdd(ByVal iGroesse As Int16, ByVal iMenge As Int32, ByVal bMinusErlaubt As String)
        ' iLen is measured before the write, so the new number is right-aligned to the width of
        ' the value already stored. PadLeft never shortens a string, so a number wider than iLen
        ' is written in full.
        Dim iLen As Integer = GetStringFeld("bgr" & CStr(iGroesse)).Length()   ' wir holen uns die Eigenschaft des Feldes, alle auf die gleiche Länge formatiert werden 
        ' The stored amount is read through FeldBGR and the change is added. For example, stored 3
        ' plus 4 gives 7, written right-aligned.
        Dim iNeueMenge As Integer = FeldBGR(iGroesse) + iMenge

        ' A result of zero is written as an empty field. A negative result is kept only when
        ' bMinusErlaubt equals "J"; otherwise it is blanked just like zero.
        Select Case iNeueMenge
            Case 0
                SetStringFeld("bgr" & CStr(iGroesse), "")
            Case Is < 0
                If bMinusErlaubt = "J" Then
                    ' wir schreiben nur das Minus-Zeichen, falls es gewünscht ist
                    SetStringFeld("bgr" & CStr(iGroesse), CStr(iNeueMenge).PadLeft(iLen))
                Else
                    SetStringFeld("bgr" & CStr(iGroesse), "")
                End If
            Case Is > 0
                SetStringFeld("bgr" & CStr(iGroesse), CStr(iNeueMenge).PadLeft(iLen))
        End Select
    End Sub
    Property FeldFuerSaison() As String
        Get
            FeldFuerSaison = GetStringFeld("fuersais")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("fuersais", Value)
        End Set
    End Property
    Property FeldLieferant() As String
        Get
            FeldLieferant = GetStringFeld("lieferant")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("lieferant", Value)
        End Set
    End Property
    Property FeldOrderTyp() As String
        Get
            FeldOrderTyp = GetStringFeld("ordertyp")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("ordertyp", Value)
        End Set
    End Property
    Property FeldEingUser() As String
        Get
            FeldEingUser = GetStringFeld("eing_user")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("eing_user", Value)
        End Set
    End Property
    Property FeldZoll() As Double
        Get
            FeldZoll = GetDoubleFeld("zoll")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("zoll", Value)
        End Set
    End Property
    Property FeldZollMandant() As Double
        Get
            FeldZollMandant = GetDoubleFeld("mzoll")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("mzoll", Value)
        End Set
    End Property
End Class
End Namespace
