' Wraps the dispprei price table, whose records are keyed by article and period (year, month,
' decade) and optionally by branch. Each record carries size-range limits, sales and purchase
' prices, discounts, currency and duty columns, most of them in a plain and an m-prefixed mandant
' version. Searches select either the dispprei index or the dispprid index and then call HISSeek
' with a concatenated key, returning True only on __r4success. The size bounds are clamped on both
' read and write. Mandant is reachable both as a number and as its raw string.
Namespace HISDatenbanken_TaldeVik_VB

Public Class CTaldeVik_DispoPreise
    Inherits CTaldeVik_Datenbank

    Public Sub New()
        ' Table and index are both named dispprei.
        MyBase.New("dispprei", "dispprei")
    End Sub

    ''' <summary>
    ''' The caller supplies the complete key, and nothing is concatenated or padded here.
    ''' </summary>
    Public Function SuchePreis(ByVal strSuche As String) As Boolean


        Call SetzeIndex("dispprei")

        Return (HISSeek(strSuche) = TaldeVik.DBCode.__r4success)


    End Function

    Public Function SucheIartNrTermin(ByVal strIArtNr As String, ByVal strJahr As String, _
                             ByVal strMonat As String, ByVal strDekade As String, _
                             Optional ByVal strFiliale As String = "") As Boolean

        ' The dispprei index keys on article, year, month, decade and optionally branch.
        Call SetzeIndex("dispprei")

        ' The order is article, year, month, decade, then branch. "4711", "2024", "05", "2" give
        ' "47112024052", and omitting strFiliale just drops the last part.
        Return (HISSeek(strIArtNr & strJahr & strMonat & strDekade & strFiliale) = TaldeVik.DBCode.__r4success)

    End Function

    ''' <summary>
    ''' String overload: the mandant is joined exactly as passed (+ concatenates two strings), so
    ''' "3" and "03" produce different keys.
    ''' </summary>
    Public Function SucheInterneAuftragsNr(ByVal strAuftragsNr As String, _
                                           ByVal strMandant As String, _
                                           Optional ByVal strFiliale As String = "", _
                                           Optional ByVal strGruppe As String = "") As Boolean

        ' Both SucheInterneAuftragsNr overloads select dispprid before seeking.
        Call SetzeIndex("dispprid")

        Return (HISSeek(strAuftragsNr + strMandant + strFiliale + strGruppe) = TaldeVik.DBCode.__r4success)

    End Function

    ''' <summary>
    ''' Integer overload, chosen when the second argument is numeric or omitted, since the string
    ''' overload has no default for strMandant.
    ''' </summary>
    Public Function SucheInterneAuftragsNr(ByVal strAuftragsNr As String, Optional ByVal iMandant As Integer = 0) As Boolean

        Dim strSuch As String = ""

        ' A mandant of 0 adds nothing, so the key is then strAuftragsNr alone.
        If iMandant <> 0 Then
            ' D02 pads to at least two digits: 3 becomes "03", 12 stays "12" and 123 stays "123".
            strSuch = String.Format("{0:D02}", iMandant)
        End If

        Call SetzeIndex("dispprid")

        ' For example, "A100" with iMandant 3 seeks "A10003", the same key the string overload
        ' builds only if it is given "03".
        Return (HISSeek(strAuftragsNr & strSuch) = TaldeVik.DBCode.__r4success)

    End Function

    Property FeldIArtNr() As String
        Get
            Return GetStringFeld("iartnr")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("iartnr", Value)
        End Set
    End Property

    Property FeldAuftragsNrIntern() As String
        Get
            Return GetStringFeld("auf_nrint")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("auf_nrint", Value)
        End Set
    End Property

    Property FeldGruppe() As String
        Get
            Return GetStringFeld("gruppe")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("gruppe", Value)
        End Set
    End Property

    Property FeldJahr() As String
        Get
            Return GetStringFeld("jahr")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("jahr", Value)
        End Set
    End Property

    Property FeldMonat() As String
        Get
            Return GetStringFeld("monat")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("monat", Value)
        End Set
    End Property

    Property FeldDekade() As String
        Get
            Return GetStringFeld("dekade")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("dekade", Value)
        End Set
    End Property

    Property FeldFiliale() As String
        Get
            Return GetStringFeld("filiale")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("filiale", Value)
        End Set
    End Property

    ''' <summary>
    ''' The lower size bound is clamped with max(..., 1) on both read and write, so a stored 0 reads
    ''' as 1 and setting -2 stores 1.
    ''' </summary>
    Property FeldGrAnf() As Integer
        Get
            Return max(GetIntFeld("granf"), 1)
        End Get
        Set(ByVal Value As Integer)
            SetIntFeld("granf", max(Value, 1))
        End Set
    End Property

    ''' <summary>
    ''' The VAT type is kept as an Integer code and passed through unchanged.
    ''' </summary>
    Property FeldMwStTyp() As Integer
        Get
            Return GetIntFeld("mwst")
        End Get
        Set(ByVal Value As Integer)
            SetIntFeld("mwst", Value)
        End Set
    End Property

    ''' <summary>
    ''' The upper size bound is capped at ngMaxGr in both directions, so a larger stored value reads
    ''' as ngMaxGr; the getter returns the capped value as a Short.
    ''' </summary>
    Property FeldGrEnd() As Short
        Get
            Return min(GetIntFeld("grend"), ngMaxGr)
        End Get
        Set(ByVal Value As Short)
            SetIntFeld("grend", min(Value, ngMaxGr))
        End Set
    End Property

    ''' <summary>
    ''' Same lower clamp as FeldGrAnf, applied to grvon.
    ''' </summary>
    Property FeldGrVon() As Integer
        Get
            Return max(GetIntFeld("grvon"), 1)
        End Get
        Set(ByVal Value As Integer)
            SetIntFeld("grvon", max(Value, 1))
        End Set
    End Property

    ''' <summary>
    ''' Same ngMaxGr cap as FeldGrEnd, applied to grbis.
    ''' </summary>
    Property FeldGrBis() As Short
        Get
            Return min(GetIntFeld("grbis"), ngMaxGr)
        End Get
        Set(ByVal Value As Short)
            SetIntFeld("grbis", min(Value, ngMaxGr))
        End Set
    End Property

    Property FeldValuta() As Integer
        Get
            Return GetIntFeld("valuta")
        End Get
        Set(ByVal Value As Integer)
            SetIntFeld("valuta", Value)
        End Set
    End Property

    ''' <summary>
    ''' VK1 to VK3, MVK1 to MVK3 and EVK1 to EVK3 are nine independent Double columns, and setting
    ''' one never updates another.
    ''' </summary>
    Property FeldVK1() As Double
        Get
            Return GetDoubleFeld("VK1")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("VK1", Value)
        End Set
    End Property

    Property FeldVK2() As Double
        Get
            Return GetDoubleFeld("VK2")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("VK2", Value)
        End Set
    End Property

    Property FeldVK3() As Double
        Get
            Return GetDoubleFeld("VK3")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("VK3", Value)
        End Set
    End Property

    Property FeldVK1Mandant() As Double
        Get
            Return GetDoubleFeld("MVK1")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("MVK1", Value)
        End Set
    End Property

    Property FeldVK2Mandant() As Double
        Get
            Return GetDoubleFeld("MVK2")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("MVK2", Value)
        End Set
    End Property

    Property FeldVK3Mandant() As Double
        Get
            Return GetDoubleFeld("MVK3")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("MVK3", Value)
        End Set
    End Property

    Property FeldEVK1() As Double
        Get
            Return GetDoubleFeld("EVK1")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("EVK1", Value)
        End Set
    End Property

    Property FeldEVK2() As Double
        Get
            Return GetDoubleFeld("EVK2")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("EVK2", Value)
        End Set
    End Property

    Property FeldEVK3() As Double
        Get
            Return GetDoubleFeld("EVK3")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("EVK3", Value)
        End Set
    End Property

    ''' <summary>
    ''' Gross purchase price is stored in ek_preis, and its mandant twin is mek_preis.
    ''' </summary>
    Property FeldEKBrutto() As Double
        Get
            Return GetDoubleFeld("ek_preis")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("ek_preis", Value)
        End Set
    End Property

    ''' <summary>
    ''' Net purchase price is stored in the red_skonto column, not a column named after the
    ''' property; the mandant version below uses mred_skont.
    ''' </summary>
    Property FeldEKNetto() As Double
        Get
            Return GetDoubleFeld("red_skonto")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("red_skonto", Value)
        End Set
    End Property

    Property FeldEKBruttoMandant() As Double
        Get
            Return GetDoubleFeld("mek_preis")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("mek_preis", Value)
        End Set
    End Property

    Property FeldEKNettoMandant() As Double
        Get
            Return GetDoubleFeld("mred_skont")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("mred_skont", Value)
        End Set
    End Property

    ''' <summary>
    ''' The mixed purchase prices come in gross/net pairs, each with an mm-prefixed mandant column,
    ''' and none of them is computed here.
    ''' </summary>
    Property FeldMischEKBrutto() As Double
        Get
            Return GetDoubleFeld("mischekb")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("mischekb", Value)
        End Set
    End Property

    Property FeldMischEKBruttoMandant() As Double
        Get
            Return GetDoubleFeld("mmischekb")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("mmischekb", Value)
        End Set
    End Property

    Property FeldMischEKNetto() As Double
        Get
            Return GetDoubleFeld("mischekn")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("mischekn", Value)
        End Set
    End Property

    Property FeldMischEKNettoMandant() As Double
        Get
            Return GetDoubleFeld("mmischekn")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("mmischekn", Value)
        End Set
    End Property

    ''' <summary>
    ''' The general discount rabatt and the rekla_rab value further down are separate Double
    ''' columns.
    ''' </summary>
    Property FeldRabatt() As Double
        Get
            Return GetDoubleFeld("rabatt")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("rabatt", Value)
        End Set
    End Property

    ''' <summary>
    ''' pr_aktiv is a string column, returned without any Boolean conversion.
    ''' </summary>
    Property FeldPrAktiv() As String
        Get
            Return GetStringFeld("pr_aktiv")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("pr_aktiv", Value)
        End Set
    End Property

    ''' <summary>
    ''' Numeric view of the mandant string: it is read through HISValInt and written back through
    ''' StrZero with width 2. FeldMandantStr below reads and writes the same column without
    ''' conversion.
    ''' </summary>
    Property FeldMandant() As Integer
        Get
            Return HISValInt(GetStringFeld("mandant"))
        End Get
        Set(ByVal Value As Integer)
            SetStringFeld("mandant", StrZero(Value, 2))
        End Set
    End Property

    ''' <summary>
    ''' Raw access to the same mandant column that FeldMandant converts; a value set here is what
    ''' FeldMandant parses on its next read.
    ''' </summary>
    Property FeldMandantStr() As String
        Get
            Return GetStringFeld("mandant")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("mandant", Value)
        End Set
    End Property

    Property FeldTransKost() As Double
        Get
            Return GetDoubleFeld("trans_kost")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("trans_kost", Value)
        End Set
    End Property

    ''' <summary>
    ''' The mandant transport-cost column is named mtrans_kos.
    ''' </summary>
    Property FeldTransKostMandant() As Double
        Get
            Return GetDoubleFeld("mtrans_kos")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("mtrans_kos", Value)
        End Set
    End Property

    ''' <summary>
    ''' The currency amount, rate and date are stored independently, and nothing here computes one
    ''' of them from the others.
    ''' </summary>
    Property FeldWaehrBet() As Double
        Get
            Return GetDoubleFeld("waehrbet")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("waehrbet", Value)
        End Set
    End Property

    Property FeldWaehrKurs() As Double
        Get
            Return GetDoubleFeld("waehrkurs")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("waehrkurs", Value)
        End Set
    End Property

    Property FeldWaehrDatum() As Date
        Get
            Return GetDateFeld("waehrdat")
        End Get
        Set(ByVal Value As Date)
            SetDateFeld("waehrdat", Value)
        End Set
    End Property

    ''' <summary>
    ''' Default indexed property, so obj(i) addresses column "rabtxt" &amp; i; for example, i = 2
    ''' reads rabtxt2. No range check is made, so i must name an existing column.
    ''' </summary>
    Default Property FeldRabTxt(ByVal iIndex As Integer) As String
        Get
            Return GetStringFeld("rabtxt" & iIndex)
        End Get
        Set(ByVal Value As String)
            SetStringFeld("rabtxt" & iIndex, Value)
        End Set
    End Property

    ''' <summary>
    ''' Uses the same suffix scheme as FeldRabTxt, so one index i selects matching columns across
    ''' rabtxt, rabvon, rabproz and mrabproz.
    ''' </summary>
    Property FeldRabVon(ByVal iIndex As Integer) As String
        Get
            Return GetStringFeld("rabvon" & iIndex)
        End Get
        Set(ByVal Value As String)
            SetStringFeld("rabvon" & iIndex, Value)
        End Set
    End Property

    Property FeldRabProz(ByVal iIndex As Integer) As Double
        Get
            Return GetDoubleFeld("rabproz" & iIndex)
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("rabproz" & iIndex, Value)
        End Set
    End Property

    ''' <summary>
    ''' The mandant discount percentage for entry i is read from mrabproz &amp; i, separately from
    ''' rabproz &amp; i.
    ''' </summary>
    Property FeldRabProzMandant(ByVal iIndex As Integer) As Double
        Get
            Return GetDoubleFeld("mrabproz" & iIndex)
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("mrabproz" & iIndex, Value)
        End Set
    End Property

    Property FeldReklaRabatt() As Double
        Get
            Return GetDoubleFeld("rekla_rab")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("rekla_rab", Value)
        End Set
    End Property

    Property FeldWaehrung() As String
        Get
            Return GetStringFeld("waehrung")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("waehrung", Value)
        End Set
    End Property


    Property FeldSkonto() As Double
        Get
            Return GetDoubleFeld("skonto")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("skonto", Value)
        End Set
    End Property

    ''' <summary>
    ''' ist_euro is kept as a string and stored as given.
    ''' </summary>
    Property FeldIstEuro() As String
        Get
            Return GetStringFeld("ist_euro")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("ist_euro", Value)
        End Set
    End Property

    Property FeldZoll() As Double
        Get
            Return GetDoubleFeld("zoll")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("zoll", Value)
        End Set
    End Property

    ''' <summary>
    ''' mzoll is the mandant counterpart of zoll and is stored independently of it.
    ''' </summary>
    Property FeldZollMandant() As Double
        Get
            Return GetDoubleFeld("mzoll")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("mzoll", Value)
        End Set
    End Property


End Class
End Namespace
