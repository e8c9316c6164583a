' Maps two kinds of records onto named columns through the base class CTaldeVik_Datenbank: one
' wide Abschluss record of amounts, counts and differences, and Abschluss detail rows keyed by
' kasse, datum, zeit and a detail type. Each property reads or writes exactly one column by name
' through GetStringFeld, GetIntFeld or GetDoubleFeld and their Set counterparts, so all record
' state lives in the base class and every property acts on whatever state that base holds at the
' moment of the call. Both classes keep the date as raw text and also offer a read-only parsed
' Date view of that same column. The detail class adds a two-mode search: one call positions on
' the first article-type row for a kasse, datum and zeit, and each later call steps one row
' forward and reports whether the key still matches.
Namespace CalteLin_TaldeVik_VB

'----------------------------------------------------------------------------------
' Abschlüsse
'----------------------------------------------------------------------------------
Public Class CTaldeVik_Abschluss
    Inherits CTaldeVik_Datenbank

    ''' <summary>
    ''' Passes "ABSCHLUS" and "ABSCHNR" to the base constructor. This class keeps no fields of its
    ''' own, so every property below reads or writes through the base class's field accessors.
    ''' </summary>
    Public Sub New()
        MyBase.New("ABSCHLUS", "ABSCHNR")
    End Sub

    Public Property FeldFiliale() As String
        Get
            ' Text columns are passed through unchanged. There is no trimming, padding or length
            ' check in this class, so any width rule for "filiale" is whatever the base class
            ' applies.
            FeldFiliale = GetStringFeld("filiale")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("filiale", Value)
        End Set
    End Property

    Public Property FeldKasse() As String
        Get
            FeldKasse = GetStringFeld("kasse")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("kasse", Value)
        End Set
    End Property

    Public Property FeldDatumString() As String
        Get
            ' Raw date text with no format check on set. FeldDatumDate parses the same "datum"
            ' column, so text written here that is not in the yyyymmdd digit layout can make later
            ' reads of FeldDatumDate throw.
            FeldDatumString = GetStringFeld("datum")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("datum", Value)
        End Set
    End Property

    Public Property FeldFibuDat() As String
        Get
            ' "fibu_dat" is a separate text column with no parsed counterpart in this class;
            ' FeldDatumDate never reads it.
            FeldFibuDat = GetStringFeld("fibu_dat")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("fibu_dat", Value)
        End Set
    End Property

    Public ReadOnly Property FeldDatumDate() As Date
        Get
            ' Read-only parsed view of "datum" that returns Date.MinValue as the marker for an
            ' empty date, so callers test against Date.MinValue rather than for Nothing.
            Dim sDatum As String
            sDatum = GetStringFeld("datum")
            ' Val reads only leading numeric text, so eight blanks, all zeros or text that starts
            ' with a non-digit all give 0 and are treated as empty instead of throwing. Text with
            ' a non-zero Val that is shorter than eight characters reaches the Substring calls and
            ' throws there.
            If sDatum = "        " _
            OrElse Val(sDatum) = 0.0# Then
                FeldDatumDate = Date.MinValue
            Else
                ' Year, month and day come from the fixed slices 0-3, 4-5 and 6-7. DateSerial
                ' normalizes parts that are out of range instead of failing: month digits 13 give
                ' January of the following year, and day digits 00 give the last day of the
                ' previous month. Convert.ToInt32 still throws if a slice holds non-digit text.
                FeldDatumDate = DateSerial(Convert.ToInt32(sDatum.Substring(0, 4)), _
                                            Convert.ToInt32(sDatum.Substring(4, 2)), _
                                            Convert.ToInt32(sDatum.Substring(6, 2)))
            End If
        End Get
    End Property

    Public Property FeldZeit() As String
        Get
            ' "zeit" is kept as text and never parsed here. In the detail class it is part of the
            ' search key together with kasse and datum.
            FeldZeit = GetStringFeld("zeit")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("zeit", Value)
        End Set
    End Property

    Public Property FeldZNummer() As Integer
        Get
            ' Integer columns go through GetIntFeld and SetIntFeld rather than the Double
            ' accessors, so values set here are Integer-typed on the way in.
            FeldZNummer = GetIntFeld("znummer")
        End Get
        Set(ByVal Value As Integer)
            SetIntFeld("znummer", Value)
        End Set
    End Property

    Public Property FeldVonBeleg() As Integer
        Get
            ' "von" and "bis" are independent Integer columns. Nothing in this class relates them,
            ' so any ordering between FeldVonBeleg and FeldBisBeleg has to be kept by the callers.
            FeldVonBeleg = GetIntFeld("von")
        End Get
        Set(ByVal Value As Integer)
            SetIntFeld("von", Value)
        End Set
    End Property

    Public Property FeldBisBeleg() As Integer
        Get
            FeldBisBeleg = GetIntFeld("bis")
        End Get
        Set(ByVal Value As Integer)
            SetIntFeld("bis", Value)
        End Set
    End Property

    Public Property FeldInWaehrung() As String
        Get
            ' "inwaehrung" is stored as text, unlike the Double-typed currency amounts further
            ' down.
            FeldInWaehrung = GetStringFeld("inwaehrung")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("inwaehrung", Value)
        End Set
    End Property

    Public Property FeldVersion() As Integer
        Get
            ' "version" is read and written exactly as given. Nothing in this class increments it
            ' or compares it.
            FeldVersion = GetIntFeld("version")
        End Get
        Set(ByVal Value As Integer)
            SetIntFeld("version", Value)
        End Set
    End Property

    Public Property FeldWechselgeldVortag() As Double
        Get
            ' The two change-money columns "wechselv" and "wechseln" are stored independently; no
            ' amount here is computed from another.
            FeldWechselgeldVortag = GetDoubleFeld("wechselv")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("wechselv", Value)
        End Set
    End Property

    Public Property FeldWechselgeldNeu() As Double
        Get
            FeldWechselgeldNeu = GetDoubleFeld("wechseln")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("wechseln", Value)
        End Set
    End Property

    Public Property FeldBelegNachlass() As Double
        Get
            FeldBelegNachlass = GetDoubleFeld("belnach")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("belnach", Value)
        End Set
    End Property

    Public Property FeldArtikelNachlass() As Double
        Get
            FeldArtikelNachlass = GetDoubleFeld("artnach")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("artnach", Value)
        End Set
    End Property

    Public Property FeldWaehrungGesamt() As Double
        Get
            FeldWaehrungGesamt = GetDoubleFeld("waehrges")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("waehrges", Value)
        End Set
    End Property

    Public Property FeldWaehrung() As Double
        Get
            ' The parameterless FeldWaehrung maps to the column "waehrung", while the indexed
            ' overload further down maps to "fremd" plus the index. VB picks the overload by the
            ' argument count, so leaving out the index quietly targets a different column.
            FeldWaehrung = GetDoubleFeld("waehrung")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("waehrung", Value)
        End Set
    End Property

    Public Property FeldBargeld() As Double
        Get
            FeldBargeld = GetDoubleFeld("bargeld")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("bargeld", Value)
        End Set
    End Property

    Public Property FeldBar() As Double
        Get
            FeldBar = GetDoubleFeld("bar")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("bar", Value)
        End Set
    End Property

    Public Property FeldSollEinzahlung() As Double
        Get
            ' Amount, actual and difference columns are independent stored values. Setting
            ' FeldIstEinzahlung to 100, for example, leaves FeldIstEinzahlungDifferenz at its old
            ' value until that property is set as well, and the same holds for every amount and
            ' difference pair in this class.
            FeldSollEinzahlung = GetDoubleFeld("solleinz")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("solleinz", Value)
        End Set
    End Property

    Public Property FeldIstEinzahlung() As Double
        Get
            FeldIstEinzahlung = GetDoubleFeld("isteinz")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("isteinz", Value)
        End Set
    End Property

    Public Property FeldIstEinzahlungDifferenz() As Double
        Get
            FeldIstEinzahlungDifferenz = GetDoubleFeld("einz_diff")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("einz_diff", Value)
        End Set
    End Property

    Public Property FeldUmsatzBrutto1() As Double
        Get
            ' The digit in each property name matches the column suffix: FeldUmsatzBrutto1 uses
            ' "sumbrmwst1", and FeldUmsatzBrutto0 uses "sumbrmwst0". The order in which the
            ' properties are declared has no effect.
            FeldUmsatzBrutto1 = GetDoubleFeld("sumbrmwst1")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("sumbrmwst1", Value)
        End Set
    End Property

    Public Property FeldUmsatzBrutto2() As Double
        Get
            FeldUmsatzBrutto2 = GetDoubleFeld("sumbrmwst2")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("sumbrmwst2", Value)
        End Set
    End Property

    Public Property FeldUmsatzBrutto3() As Double
        Get
            FeldUmsatzBrutto3 = GetDoubleFeld("sumbrmwst3")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("sumbrmwst3", Value)
        End Set
    End Property

    Public Property FeldUmsatzBrutto0() As Double
        Get
            FeldUmsatzBrutto0 = GetDoubleFeld("sumbrmwst0")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("sumbrmwst0", Value)
        End Set
    End Property

    Public Property FeldMwSt1() As Double
        Get
            ' FeldMwSt1 to FeldMwSt3 use the columns "mwst1" to "mwst3". FeldMwStAlt1 to
            ' FeldMwStAlt3 below are separate columns, "mwstalt1" to "mwstalt3", and nothing here
            ' copies values between the two sets.
            FeldMwSt1 = GetDoubleFeld("mwst1")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("mwst1", Value)
        End Set
    End Property

    Public Property FeldMwSt2() As Double
        Get
            FeldMwSt2 = GetDoubleFeld("mwst2")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("mwst2", Value)
        End Set
    End Property

    Public Property FeldMwSt3() As Double
        Get
            FeldMwSt3 = GetDoubleFeld("mwst3")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("mwst3", Value)
        End Set
    End Property


    Public Property FeldMwStAlt1() As Double
        Get
            FeldMwStAlt1 = GetDoubleFeld("mwstalt1")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("mwstalt1", Value)
        End Set
    End Property

    Public Property FeldMwStAlt2() As Double
        Get
            FeldMwStAlt2 = GetDoubleFeld("mwstalt2")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("mwstalt2", Value)
        End Set
    End Property

    Public Property FeldMwStAlt3() As Double
        Get
            FeldMwStAlt3 = GetDoubleFeld("mwstalt3")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("mwstalt3", Value)
        End Set
    End Property

    Public Property FeldScheck() As Double
        Get
            ' "scheck" and "scheckdiff" form one amount and difference pair. As with the other
            ' pairs, each column changes only when its own property is set.
            FeldScheck = GetDoubleFeld("scheck")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("scheck", Value)
        End Set
    End Property

    Public Property FeldScheckDiff() As Double
        Get
            FeldScheckDiff = GetDoubleFeld("scheckdiff")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("scheckdiff", Value)
        End Set
    End Property

    Public Property FeldLast() As Double
        Get
            ' The column names "last" and "lastdiff" are used exactly as written. Renaming the
            ' property does not affect which column is read.
            FeldLast = GetDoubleFeld("last")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("last", Value)
        End Set
    End Property

    Public Property FeldLastDiff() As Double
        Get
            FeldLastDiff = GetDoubleFeld("lastdiff")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("lastdiff", Value)
        End Set
    End Property

    Public Property FeldCash() As Double
        Get
            FeldCash = GetDoubleFeld("cash")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("cash", Value)
        End Set
    End Property

    Public Property FeldECashDiff() As Double
        Get
            ' The difference column for the cash amount is "ecashdiff", not "cashdiff". Column
            ' names do not always follow the property names, so each one must be checked on its
            ' own.
            FeldECashDiff = GetDoubleFeld("ecashdiff")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("ecashdiff", Value)
        End Set
    End Property

    Public Property FeldRech() As Double
        Get
            FeldRech = GetDoubleFeld("rech")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("rech", Value)
        End Set
    End Property

    Public Property FeldLieferschein() As Double
        Get
            FeldLieferschein = GetDoubleFeld("liefschein")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("liefschein", Value)
        End Set
    End Property

    Public Property FeldSoz() As Double
        Get
            FeldSoz = GetDoubleFeld("soz")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("soz", Value)
        End Set
    End Property

    Public Property FeldWir() As Double
        Get
            FeldWir = GetDoubleFeld("wir")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("wir", Value)
        End Set
    End Property

    Public Property FeldVerrAnz() As Double
        Get
            FeldVerrAnz = GetDoubleFeld("verranz")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("verranz", Value)
        End Set
    End Property

    Public Property FeldAngezahlt() As Double
        Get
            FeldAngezahlt = GetDoubleFeld("angezahlt")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("angezahlt", Value)
        End Set
    End Property

    Public Property FeldBarDiff() As Double
        Get
            ' "bardiff" and "differenz" are two distinct columns. FeldBarDiff and FeldDifferenz do
            ' not share storage.
            FeldBarDiff = GetDoubleFeld("bardiff")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("bardiff", Value)
        End Set
    End Property

    Public Property FeldDifferenz() As Double
        Get
            FeldDifferenz = GetDoubleFeld("differenz")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("differenz", Value)
        End Set
    End Property

    Public Property FeldBarBank() As Double
        Get
            ' FeldBarBank and FeldBarBankE use the separate columns "barbank" and "barbanke".
            FeldBarBank = GetDoubleFeld("barbank")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("barbank", Value)
        End Set
    End Property

    Public Property FeldAuswahl() As Double
        Get
            ' "auswahl" is read and written as a Double like the amount columns, whatever values
            ' callers store in it.
            FeldAuswahl = GetDoubleFeld("auswahl")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("auswahl", Value)
        End Set
    End Property

    Public Property FeldBarBankE() As Double
        Get
            FeldBarBankE = GetDoubleFeld("barbanke")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("barbanke", Value)
        End Set
    End Property

    Public Property FeldBarDEuro() As Double
        Get
            FeldBarDEuro = GetDoubleFeld("bardeuro")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("bardeuro", Value)
        End Set
    End Property

    Public Property FeldWaehrung(ByVal iIndex As Integer) As Double
        Get
            ' The index is joined to the prefix with &, which turns the Integer into its decimal
            ' text with no padding. An iIndex of 2 gives "fremd2", 12 gives "fremd12" and -1 gives
            ' "fremd-1". No range check is made here, so what happens for a column that does not
            ' exist is up to the base class.
            FeldWaehrung = GetDoubleFeld("fremd" & iIndex)
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("fremd" & iIndex, Value)
        End Set
    End Property

    Public Property FeldWaehrDM(ByVal iIndex As Integer) As Double
        Get
            ' The same index selects a matching set of columns across the three currency
            ' properties: FeldWaehrung(3), FeldWaehrDM(3) and FeldWaehrDiff(3) read "fremd3",
            ' "fremddm3" and "fremddif3".
            FeldWaehrDM = GetDoubleFeld("fremddm" & iIndex)
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("fremddm" & iIndex, Value)
        End Set
    End Property

    Public Property FeldWaehrDiff(ByVal iIndex As Integer) As Double
        Get
            ' The prefix is "fremddif" with a single trailing f, so FeldWaehrDiff(1) reads
            ' "fremddif1".
            FeldWaehrDiff = GetDoubleFeld("fremddif" & iIndex)
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("fremddif" & iIndex, Value)
        End Set
    End Property

    Public Property FeldKartAnz(ByVal iIndex As Integer) As Double
        Get
            ' The card columns follow the same indexed scheme as the currency columns.
            ' FeldKartAnz(1), FeldKartDM(1) and FeldKartDiff(1) map to "kkart1", "kkartdm1" and
            ' "kkartdif1".
            FeldKartAnz = GetDoubleFeld("kkart" & iIndex)
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("kkart" & iIndex, Value)
        End Set
    End Property

    Public Property FeldKartDM(ByVal iIndex As Integer) As Double
        Get
            FeldKartDM = GetDoubleFeld("kkartdm" & iIndex)
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("kkartdm" & iIndex, Value)
        End Set
    End Property

    Public Property FeldKartDiff(ByVal iIndex As Integer) As Double
        Get
            ' The difference prefix is "kkartdif" with a single f, in line with "fremddif".
            FeldKartDiff = GetDoubleFeld("kkartdif" & iIndex)
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("kkartdif" & iIndex, Value)
        End Set
    End Property

    Public Property FeldELVZahl() As Double
        Get
            ' "elvzahl" and "elvdiff" form another independent amount and difference pair.
            FeldELVZahl = GetDoubleFeld("elvzahl")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("elvzahl", Value)
        End Set
    End Property

    Public Property FeldELVDiff() As Double
        Get
            FeldELVDiff = GetDoubleFeld("elvdiff")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("elvdiff", Value)
        End Set
    End Property

    Public Property FeldRueckUeb() As Double
        Get
            FeldRueckUeb = GetDoubleFeld("rueckueb")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("rueckueb", Value)
        End Set
    End Property

    Public Property FeldRueckUebDiff() As Double
        Get
            ' The difference column is spelled "rueckubdif", without the "e" of "rueckueb". Code
            ' that builds or renames column names must not derive one name from the other.
            FeldRueckUebDiff = GetDoubleFeld("rueckubdif")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("rueckubdif", Value)
        End Set
    End Property

    Public Property FeldPOZZahl() As Double
        Get
            ' "pozzahl" and "pozdiff" form another amount and difference pair with no computed
            ' link.
            FeldPOZZahl = GetDoubleFeld("pozzahl")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("pozzahl", Value)
        End Set
    End Property

    Public Property FeldPOZDiff() As Double
        Get
            FeldPOZDiff = GetDoubleFeld("pozdiff")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("pozdiff", Value)
        End Set
    End Property

    Public Property FeldOnLastZahl() As Double
        Get
            ' "onlastzahl" and "onlastdiff" are stored independently like the pairs above.
            FeldOnLastZahl = GetDoubleFeld("onlastzahl")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("onlastzahl", Value)
        End Set
    End Property

    Public Property FeldOnLastDiff() As Double
        Get
            FeldOnLastDiff = GetDoubleFeld("onlastdiff")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("onlastdiff", Value)
        End Set
    End Property

    Public Property FeldOffeneRestzahlung() As Double
        Get
            ' Open and paid remainders are the separate columns "orestzahl" and "restzahl". This
            ' class does not subtract one from the other.
            FeldOffeneRestzahlung = GetDoubleFeld("orestzahl")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("orestzahl", Value)
        End Set
    End Property

    Public Property FeldGeleisteteRestzahlung() As Double
        Get
            FeldGeleisteteRestzahlung = GetDoubleFeld("restzahl")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("restzahl", Value)
        End Set
    End Property

    Public Property FeldEntnahme() As Double
        Get
            ' The column names "entnahm" and "einlag" are shortened forms and must be used exactly
            ' as written.
            FeldEntnahme = GetDoubleFeld("entnahm")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("entnahm", Value)
        End Set
    End Property

    Public Property FeldEinlage() As Double
        Get
            FeldEinlage = GetDoubleFeld("einlag")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("einlag", Value)
        End Set
    End Property

    Public Property FeldBargeldAbschoepfung() As Double
        Get
            ' "abschoepf" is a single Double column. It is not derived from the cash amounts.
            FeldBargeldAbschoepfung = GetDoubleFeld("abschoepf")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("abschoepf", Value)
        End Set
    End Property

    Public Property FeldEuroGesamt() As Double
        Get
            ' "euroges" is stored as given and not summed from the other columns.
            FeldEuroGesamt = GetDoubleFeld("euroges")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("euroges", Value)
        End Set
    End Property

    Public Property FeldRundungsverluste() As Double
        Get
            ' The loss amount is a Double, but the companion "rundverbuc" below is stored as text.
            ' That text is not converted to a Boolean or checked in this class.
            FeldRundungsverluste = GetDoubleFeld("rundverlus")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("rundverlus", Value)
        End Set
    End Property

    Public Property FeldRundungsverlusteBuchen() As String
        Get
            FeldRundungsverlusteBuchen = GetStringFeld("rundverbuc")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("rundverbuc", Value)
        End Set
    End Property

    Public Property FeldMwStRueckerstattung() As Double
        Get
            ' This column name is written in upper case, unlike most names above. It is passed to
            ' the base class exactly as written.
            FeldMwStRueckerstattung = GetDoubleFeld("MWST_RUECK")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("MWST_RUECK", Value)
        End Set
    End Property

    Public Property FeldGutsVerk() As Double
        Get
            ' The gift-voucher group uses "gutverk", "gutzahl" and "gutsdiff". The goods-credit
            ' group below uses "gutwverk", "gutwzahl" and "gutswdiff", so the difference columns
            ' differ from their amount columns in more than one letter.
            FeldGutsVerk = GetDoubleFeld("gutverk")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("gutverk", Value)
        End Set
    End Property

    Public Property FeldGutsZahl() As Double
        Get
            FeldGutsZahl = GetDoubleFeld("gutzahl")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("gutzahl", Value)
        End Set
    End Property

    Public Property FeldGutsDiff() As Double
        Get
            FeldGutsDiff = GetDoubleFeld("gutsdiff")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("gutsdiff", Value)
        End Set
    End Property

    Public Property FeldWarenGutschriftVerkauf() As Double
        Get
            FeldWarenGutschriftVerkauf = GetDoubleFeld("gutwverk")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("gutwverk", Value)
        End Set
    End Property

    Public Property FeldWarenGutschriftZahl() As Double
        Get
            FeldWarenGutschriftZahl = GetDoubleFeld("gutwzahl")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("gutwzahl", Value)
        End Set
    End Property

    Public Property FeldWarenGutschriftDifferenz() As Double
        Get
            FeldWarenGutschriftDifferenz = GetDoubleFeld("gutswdiff")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("gutswdiff", Value)
        End Set
    End Property

    Public Property FeldRGutsZahl() As Double
        Get
            ' The column is "rabgzahl", not a name formed from the property name. Likewise
            ' FeldRGutsDiff uses "rgutdiff" and FeldWGutsZahl uses "werbgzahl".
            FeldRGutsZahl = GetDoubleFeld("rabgzahl")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("rabgzahl", Value)
        End Set
    End Property

    Public Property FeldRGutsDiff() As Double
        Get
            FeldRGutsDiff = GetDoubleFeld("rgutdiff")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("rgutdiff", Value)
        End Set
    End Property

    Public Property FeldRGutsZahl_Nachlass() As Double
        Get
            ' GibtEsFeld guards these four _Nachlass properties. The getter returns 0 when the
            ' column is missing, and the setter then stores nothing. On such a table, setting
            ' FeldRGutsZahl_Nachlass to 5 and reading it back gives 0, where the unguarded
            ' properties go straight to GetDoubleFeld.
            If GibtEsFeld("RGUNACHLAS") Then FeldRGutsZahl_Nachlass = GetDoubleFeld("RGUNACHLAS") Else FeldRGutsZahl_Nachlass = 0
        End Get
        Set(ByVal Value As Double)
            If GibtEsFeld("RGUNACHLAS") Then SetDoubleFeld("RGUNACHLAS", Value)
        End Set
    End Property

    Public Property FeldRGutsDiff_Nachlass() As Double
        Get
            ' Same guard as above, with the same result: on a table without "RGUNACHDIF", a write
            ' is dropped and reads return 0. The existence check is repeated on every get and set.
            If GibtEsFeld("RGUNACHDIF") Then FeldRGutsDiff_Nachlass = GetDoubleFeld("RGUNACHDIF") Else FeldRGutsDiff_Nachlass = 0
        End Get
        Set(ByVal Value As Double)
            If GibtEsFeld("RGUNACHDIF") Then SetDoubleFeld("RGUNACHDIF", Value)
        End Set
    End Property

    Public Property FeldWGutsZahl() As Double
        Get
            FeldWGutsZahl = GetDoubleFeld("werbgzahl")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("werbgzahl", Value)
        End Set
    End Property

    Public Property FeldWGutsDiff() As Double
        Get
            FeldWGutsDiff = GetDoubleFeld("wgutdiff")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("wgutdiff", Value)
        End Set
    End Property

    Public Property FeldWGutsZahl_Nachlass() As Double
        Get
            ' Same GibtEsFeld guard for "WGUNACHLAS". The getter falls back to 0 and the setter
            ' does nothing when the column is absent.
            If GibtEsFeld("WGUNACHLAS") Then FeldWGutsZahl_Nachlass = GetDoubleFeld("WGUNACHLAS") Else FeldWGutsZahl_Nachlass = 0
        End Get
        Set(ByVal Value As Double)
            If GibtEsFeld("WGUNACHLAS") Then SetDoubleFeld("WGUNACHLAS", Value)
        End Set
    End Property

    Public Property FeldWGutsDiff_Nachlass() As Double
        Get
            ' Same guard for "WGUNACHDIF". A caller cannot tell from the value alone whether 0 was
            ' stored or the column is missing.
            If GibtEsFeld("WGUNACHDIF") Then FeldWGutsDiff_Nachlass = GetDoubleFeld("WGUNACHDIF") Else FeldWGutsDiff_Nachlass = 0
        End Get
        Set(ByVal Value As Double)
            If GibtEsFeld("WGUNACHDIF") Then SetDoubleFeld("WGUNACHDIF", Value)
        End Set
    End Property

    Public Property FeldTGutsVerk() As Double
        Get
            ' The T-voucher group uses "tgutverk", "tgutzahl" and "tgutdiff" as three independent
            ' columns.
            FeldTGutsVerk = GetDoubleFeld("tgutverk")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("tgutverk", Value)
        End Set
    End Property

    Public Property FeldTGutsZahl() As Double
        Get
            FeldTGutsZahl = GetDoubleFeld("tgutzahl")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("tgutzahl", Value)
        End Set
    End Property

    Public Property FeldTGutsDiff() As Double
        Get
            FeldTGutsDiff = GetDoubleFeld("tgutdiff")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("tgutdiff", Value)
        End Set
    End Property

    Public Property FeldGut() As Double
        Get
            ' "gut" is a single Double column. It is not computed from any of the voucher groups.
            FeldGut = GetDoubleFeld("gut")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("gut", Value)
        End Set
    End Property

    Public Property FeldEinzweck_GeschenkGutscheineAusgestellt() As Double
        Get
            ' In the Einzweck gift-voucher group, the issued amount has only the column
            ' "GUTVERKEZ", while the redeemed amount and the difference each have a current column
            ' and an _alt column: "GUTZAHLEZ" and "GUTZAHLEZA", "GUTSDIFFEZ" and "GUTSDIFFEA".
            FeldEinzweck_GeschenkGutscheineAusgestellt = GetDoubleFeld("GUTVERKEZ")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("GUTVERKEZ", Value)
        End Set
    End Property

    Public Property FeldEinzweck_GeschenkGutscheineEingeloest() As Double
        Get
            FeldEinzweck_GeschenkGutscheineEingeloest = GetDoubleFeld("GUTZAHLEZ")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("GUTZAHLEZ", Value)
        End Set
    End Property

    Public Property FeldEinzweck_GeschenkGutscheineEingeloest_alt() As Double
        Get
            ' The _alt properties are plain columns. Nothing in this class copies the current
            ' value into the _alt column, so both must be set explicitly.
            FeldEinzweck_GeschenkGutscheineEingeloest_alt = GetDoubleFeld("GUTZAHLEZA")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("GUTZAHLEZA", Value)
        End Set
    End Property

    Public Property FeldEinzweck_GeschenkGutscheineDifferenz() As Double
        Get
            FeldEinzweck_GeschenkGutscheineDifferenz = GetDoubleFeld("GUTSDIFFEZ")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("GUTSDIFFEZ", Value)
        End Set
    End Property

    Public Property FeldEinzweck_GeschenkGutscheineDifferenz_alt() As Double
        Get
            FeldEinzweck_GeschenkGutscheineDifferenz_alt = GetDoubleFeld("GUTSDIFFEA")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("GUTSDIFFEA", Value)
        End Set
    End Property

    Public Property FeldEinzweck_WarenGutschriftenAusgestellt() As Double
        Get
            ' The Einzweck goods-credit group uses the same layout: issued "GUTWVERKEZ" only,
            ' redeemed "GUTWZAHLEZ" and "GUTWZAHLEA", difference "GUTSWDIFEZ" and "GUTSWDIFEA".
            FeldEinzweck_WarenGutschriftenAusgestellt = GetDoubleFeld("GUTWVERKEZ")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("GUTWVERKEZ", Value)
        End Set
    End Property

    Public Property FeldEinzweck_WarenGutschriftenEingeloest() As Double
        Get
            FeldEinzweck_WarenGutschriftenEingeloest = GetDoubleFeld("GUTWZAHLEZ")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("GUTWZAHLEZ", Value)
        End Set
    End Property

    Public Property FeldEinzweck_WarenGutschriftenEingeloest_alt() As Double
        Get
            FeldEinzweck_WarenGutschriftenEingeloest_alt = GetDoubleFeld("GUTWZAHLEA")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("GUTWZAHLEA", Value)
        End Set
    End Property

    Public Property FeldEinzweck_WarenGutschriftenDifferenz() As Double
        Get
            FeldEinzweck_WarenGutschriftenDifferenz = GetDoubleFeld("GUTSWDIFEZ")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("GUTSWDIFEZ", Value)
        End Set
    End Property

    Public Property FeldEinzweck_WarenGutschriftenDifferenz_alt() As Double
        Get
            FeldEinzweck_WarenGutschriftenDifferenz_alt = GetDoubleFeld("GUTSWDIFEA")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("GUTSWDIFEA", Value)
        End Set
    End Property

    Public Property FeldEGS04_GeschenkGutscheineAusgestellt() As Double
        Get
            ' The EGS04 columns follow the pattern prefix plus kind code plus V for issued, Z for
            ' redeemed and ZDI for difference. For example, "EGS04GEV", "EGS04GEZ" and
            ' "EGS04GEZDI" form the gift-voucher triple.
            FeldEGS04_GeschenkGutscheineAusgestellt = GetDoubleFeld("EGS04GEV")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("EGS04GEV", Value)
        End Set
    End Property

    Public Property FeldEGS04_GeschenkGutscheineEingeloest() As Double
        Get
            FeldEGS04_GeschenkGutscheineEingeloest = GetDoubleFeld("EGS04GEZ")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("EGS04GEZ", Value)
        End Set
    End Property

    Public Property FeldEGS04_GeschenkGutscheineDifferenz() As Double
        Get
            FeldEGS04_GeschenkGutscheineDifferenz = GetDoubleFeld("EGS04GEZDI")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("EGS04GEZDI", Value)
        End Set
    End Property

    Public Property FeldEGS04_WarenGutschriftenAusgestellt() As Double
        Get
            FeldEGS04_WarenGutschriftenAusgestellt = GetDoubleFeld("EGS04WAV")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("EGS04WAV", Value)
        End Set
    End Property

    Public Property FeldEGS04_WarenGutschriftenEingeloest() As Double
        Get
            FeldEGS04_WarenGutschriftenEingeloest = GetDoubleFeld("EGS04WAZ")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("EGS04WAZ", Value)
        End Set
    End Property

    Public Property FeldEGS04_WarenGutschriftenDifferenz() As Double
        Get
            FeldEGS04_WarenGutschriftenDifferenz = GetDoubleFeld("EGS04WAZDI")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("EGS04WAZDI", Value)
        End Set
    End Property

    Public Property FeldEGS04_RabattGutscheineEingeloest() As Double
        Get
            ' Discount and promotion vouchers in the EGS04 group have only redeemed and difference
            ' columns, Z and ZDI, with no issued V column.
            FeldEGS04_RabattGutscheineEingeloest = GetDoubleFeld("EGS04RAZ")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("EGS04RAZ", Value)
        End Set
    End Property

    Public Property FeldEGS04_RabattGutscheineDifferenz() As Double
        Get
            FeldEGS04_RabattGutscheineDifferenz = GetDoubleFeld("EGS04RAZDI")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("EGS04RAZDI", Value)
        End Set
    End Property

    Public Property FeldEGS04_WerbeGutscheineEingeloest() As Double
        Get
            FeldEGS04_WerbeGutscheineEingeloest = GetDoubleFeld("EGS04WEZ")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("EGS04WEZ", Value)
        End Set
    End Property

    Public Property FeldEGS04_WerbeGutscheineDifferenz() As Double
        Get
            FeldEGS04_WerbeGutscheineDifferenz = GetDoubleFeld("EGS04WEZDI")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("EGS04WEZDI", Value)
        End Set
    End Property

    Public Property FeldEGS04_TGutscheineAusgestellt() As Double
        Get
            ' The T-voucher triple "EGS04TGV", "EGS04TGZ" and "EGS04TGZDI" follows the same V, Z
            ' and ZDI pattern.
            FeldEGS04_TGutscheineAusgestellt = GetDoubleFeld("EGS04TGV")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("EGS04TGV", Value)
        End Set
    End Property

    Public Property FeldEGS04_TGutscheineEingeloest() As Double
        Get
            FeldEGS04_TGutscheineEingeloest = GetDoubleFeld("EGS04TGZ")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("EGS04TGZ", Value)
        End Set
    End Property

    Public Property FeldEGS04_TGutscheineDifferenz() As Double
        Get
            FeldEGS04_TGutscheineDifferenz = GetDoubleFeld("EGS04TGZDI")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("EGS04TGZDI", Value)
        End Set
    End Property

    Public Property FeldEGS04_HDGutscheineAusgestellt() As Double
        Get
            ' The HD triple "EGS04HDV", "EGS04HDZ" and "EGS04HDZDI" also follows the V, Z and ZDI
            ' pattern.
            FeldEGS04_HDGutscheineAusgestellt = GetDoubleFeld("EGS04HDV")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("EGS04HDV", Value)
        End Set
    End Property

    Public Property FeldEGS04_HDGutscheineEingeloest() As Double
        Get
            FeldEGS04_HDGutscheineEingeloest = GetDoubleFeld("EGS04HDZ")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("EGS04HDZ", Value)
        End Set
    End Property

    Public Property FeldEGS04_HDGutscheineDifferenz() As Double
        Get
            FeldEGS04_HDGutscheineDifferenz = GetDoubleFeld("EGS04HDZDI")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("EGS04HDZDI", Value)
        End Set
    End Property

    Public Property FeldEGS05_GeschenkGutscheineAusgestellt() As Double
        Get
            ' The EGS05 group has only the gift-voucher triple, "EGS05GEV", "EGS05GEZ" and
            ' "EGS05GEZDI", using the same suffix pattern as EGS04.
            FeldEGS05_GeschenkGutscheineAusgestellt = GetDoubleFeld("EGS05GEV")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("EGS05GEV", Value)
        End Set
    End Property

    Public Property FeldEGS05_GeschenkGutscheineEingeloest() As Double
        Get
            FeldEGS05_GeschenkGutscheineEingeloest = GetDoubleFeld("EGS05GEZ")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("EGS05GEZ", Value)
        End Set
    End Property

    Public Property FeldEGS05_GeschenkGutscheineDifferenz() As Double
        Get
            FeldEGS05_GeschenkGutscheineDifferenz = GetDoubleFeld("EGS05GEZDI")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("EGS05GEZDI", Value)
        End Set
    End Property

    Public Property FeldEGS06_GeschenkGutscheineAusgestellt() As Double
        Get
            ' The EGS06 group repeats the EGS05 layout with only a gift-voucher triple.
            FeldEGS06_GeschenkGutscheineAusgestellt = GetDoubleFeld("EGS06GEV")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("EGS06GEV", Value)
        End Set
    End Property

    Public Property FeldEGS06_GeschenkGutscheineEingeloest() As Double
        Get
            FeldEGS06_GeschenkGutscheineEingeloest = GetDoubleFeld("EGS06GEZ")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("EGS06GEZ", Value)
        End Set
    End Property

    Public Property FeldEGS06_GeschenkGutscheineDifferenz() As Double
        Get
            FeldEGS06_GeschenkGutscheineDifferenz = GetDoubleFeld("EGS06GEZDI")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("EGS06GEZDI", Value)
        End Set
    End Property

    Public Property FeldEGS07_GeschenkGutscheineAusgestellt() As Double
        Get
            ' The EGS07 group also has only the gift-voucher triple. Its columns run from
            ' "EGS07GEV" to "EGS07GEZDI".
            FeldEGS07_GeschenkGutscheineAusgestellt = GetDoubleFeld("EGS07GEV")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("EGS07GEV", Value)
        End Set
    End Property

    Public Property FeldEGS07_GeschenkGutscheineEingeloest() As Double
        Get
            FeldEGS07_GeschenkGutscheineEingeloest = GetDoubleFeld("EGS07GEZ")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("EGS07GEZ", Value)
        End Set
    End Property

    Public Property FeldEGS07_GeschenkGutscheineDifferenz() As Double
        Get
            FeldEGS07_GeschenkGutscheineDifferenz = GetDoubleFeld("EGS07GEZDI")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("EGS07GEZDI", Value)
        End Set
    End Property

End Class

'----------------------------------------------------------------------------------
' Abschlüsse Details
'----------------------------------------------------------------------------------
Public Class CTaldeVik_AbschlussDetail
    Inherits CTaldeVik_Datenbank

    Public Sub New()
        ' Passes "abschdet" as both constructor arguments to the base class. Like the Abschluss
        ' class, this class keeps its record state only in the base.
        MyBase.New("abschdet", "abschdet")
    End Sub

    '----------------------------------------------------------------------------------
    ' Prozeduren und Funktionen
    '----------------------------------------------------------------------------------

    Public Function sucheUmsatzArtikelart( _
     ByVal strKasse As String, _
     ByVal strDatum As String, _
     ByVal strZeit As String, _
     ByVal bErsteSuche As Boolean) As Boolean

        ' Two-mode search. Call it first with bErsteSuche True, then repeatedly with False while
        ' it returns True, reading the fields after each True. The False branch calls neither
        ' SetzeIndex nor Suche, so it continues from whatever index and row this object holds at
        ' that moment, and other calls on the same object between iterations change where it
        ' continues.
        If bErsteSuche Then
            ' The index is chosen only on the first call. The order in which later Skip(1) calls
            ' walk depends on this call having been made on the same object.
            SetzeIndex("ABSCHDET")
            ' The key is kasse, datum, zeit and "AART" joined end to end with no separator or
            ' padding. The result is Suche's Boolean as it stands, and unlike the continuation
            ' branch, the fields of the row found are not rechecked here.
            sucheUmsatzArtikelart = Suche( _
                strKasse & strDatum & strZeit & _
                DetailTyp_ArtikelArt)
        Else
            ' Moves one row and then checks whether that row still belongs to the same kasse,
            ' datum, zeit and detail type. The first mismatch ends the walk.
            Skip(1)
            ' AndAlso short-circuits, so EOF is tested before any field is read and no field is
            ' read past the end. The = comparisons require the arguments to equal the stored field
            ' text exactly under the file's string-comparison setting, including any trailing
            ' blanks.
            sucheUmsatzArtikelart = ( _
                (Not EOF()) AndAlso _
                FeldKasse = strKasse AndAlso _
                FeldDatumString = strDatum AndAlso _
                FeldZeit = strZeit AndAlso _
                FeldDetailTyp = DetailTyp_ArtikelArt)
        End If

    End Function

    '----------------------------------------------------------------------------------
    ' Grunddaten
    '----------------------------------------------------------------------------------

    Public Property FeldKasse() As String
        Get
            ' This column is the first part of the search key and is compared again on every
            ' continuation step.
            FeldKasse = GetStringFeld("kasse")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("kasse", Value)
        End Set
    End Property

    ''' <summary>
    ''' Raw date text, written the same way as in CTaldeVik_Abschluss. FeldDatumDate below is the
    ''' read-only parsed view.
    ''' </summary>
    Public Property FeldDatumString() As String
        Get
            ' Both the first search key and each continuation check compare against this raw text,
            ' not the parsed date.
            FeldDatumString = GetStringFeld("datum")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("datum", Value)
        End Set
    End Property

    Public ReadOnly Property FeldDatumDate() As Date
        Get
            Dim sDatum As String
            sDatum = GetStringFeld("datum")
            ' Same parsing as FeldDatumDate of CTaldeVik_Abschluss. Eight blanks or a zero Val give
            ' Date.MinValue. Anything else must hold year, month and day digits at positions 0, 4
            ' and 6, or Substring or Convert.ToInt32 throw.
            If sDatum = "        " _
            OrElse Val(sDatum) = 0.0# Then
                FeldDatumDate = Date.MinValue
            Else
                ' As in the Abschluss class, DateSerial normalizes out-of-range month or day
                ' digits instead of throwing.
                FeldDatumDate = DateSerial(Convert.ToInt32(sDatum.Substring(0, 4)), _
                                            Convert.ToInt32(sDatum.Substring(4, 2)), _
                                            Convert.ToInt32(sDatum.Substring(6, 2)))
            End If
        End Get
    End Property

    Public Property FeldZeit() As String
        Get
            ' Third key part. It is compared as text, so "0930" and "930" count as different
            ' times.
            FeldZeit = GetStringFeld("zeit")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("zeit", Value)
        End Set
    End Property

    Public Property FeldZNummer() As Integer
        Get
            FeldZNummer = GetIntFeld("znummer")
        End Get
        Set(ByVal Value As Integer)
            SetIntFeld("znummer", Value)
        End Set
    End Property

    Public Property FeldDetailTyp() As String
        Get
            ' The search matches this column against DetailTyp_ArtikelArt. Rows whose type differs
            ' end a walk in progress.
            FeldDetailTyp = GetStringFeld("detail_typ")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("detail_typ", Value)
        End Set
    End Property

    Public Property FeldDetailNummer() As String
        Get
            ' "detail_nr" is not part of the search key, so rows returned by one walk can differ
            ' here.
            FeldDetailNummer = GetStringFeld("detail_nr")
        End Get
        Set(ByVal Value As String)
            SetStringFeld("detail_nr", Value)
        End Set
    End Property

    Public Property FeldAnzahl() As Integer
        Get
            ' Count and amount are independent columns. The class does not compute FeldBetrag from
            ' FeldAnzahl.
            FeldAnzahl = GetIntFeld("anzahl")
        End Get
        Set(ByVal Value As Integer)
            SetIntFeld("anzahl", Value)
        End Set
    End Property

    Public Property FeldBetrag() As Double
        Get
            FeldBetrag = GetDoubleFeld("betrag")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("betrag", Value)
        End Set
    End Property

    Public Property FeldMwStKZ() As Integer
        Get
            ' The code "mwst_kz" and the rate "mwst_proz" are stored side by side per row. No
            ' lookup links one to the other here.
            FeldMwStKZ = GetIntFeld("mwst_kz")
        End Get
        Set(ByVal Value As Integer)
            SetIntFeld("mwst_kz", Value)
        End Set
    End Property

    Public Property FeldMwStProz() As Double
        Get
            FeldMwStProz = GetDoubleFeld("mwst_proz")
        End Get
        Set(ByVal Value As Double)
            SetDoubleFeld("mwst_proz", Value)
        End Set
    End Property

    ''' <summary>
    ''' This single Shared value feeds both the first search key and the continuation check, so
    ''' changing it changes both places in step.
    ''' </summary>
    Private Shared ReadOnly DetailTyp_ArtikelArt As String = "AART"

End Class
End Namespace
