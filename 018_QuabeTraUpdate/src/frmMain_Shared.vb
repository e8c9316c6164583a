' Creates any missing dBASE tables the program needs, and computes widened field lengths and
' decimal counts when an original numeric field definition is reconciled with a reference
' definition. getLaengeNeu and getDecLenNeu work as a pair: getLaengeNeu calls getDecLenNeu to
' learn the resulting decimal count, then rebuilds the total width from the integer digits, the
' decimals and the separator. NeueDateien checks each table in turn under cgDateiPfad and builds a
' fresh field list only for a .dbf file that does not exist yet. Files that already exist are
' never touched here.
Imports System.IO
Imports Microsoft.VisualBasic.Strings

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Eigene Funktionen"

    ''' <summary>
    ''' Returns the total field width for a field that must hold values of both the original
    ''' definition (Org) and the reference definition (Ref), widened by iModLaenge. When both have
    ''' the same explicit and implicit decimals, the widths are compared directly. Otherwise each
    ''' width is reduced to its integer digits, the larger is kept, and the decimal part is added
    ''' back. Explicit decimals (iDecLen*) cost one extra character for the separator; implicit
    ''' decimals (iDecImplizit*) count only their digits. A negative iModLaenge never shrinks the
    ''' result.
    ''' </summary>
    Private Function getLaengeNeu(iLaengeOrg As Integer, iDecLenOrg As Integer, _
                                  iLaengeRef As Integer, iDecLenRef As Integer, _
                                  iModLaenge As Integer, _
                                  bModDecLenJN As Boolean, _
                                  iDecImplizitOrg As Integer, _
                                  iDecImplizitRef As Integer) As Integer

        ' These hold the integer-digit widths of each side, and iDecLenNeu holds the decimal count
        ' chosen by getDecLenNeu.
        Dim iLaengeOrg_A As Integer
        Dim iLaengeRef_A As Integer
        Dim iDecLenNeu As Integer

        ' If the decimal layouts match, the separator and decimals take the same room on both
        ' sides, so the whole widths can be compared. Example: Org 7, Ref 8, iModLaenge 2 gives
        ' max(9, 8). The growth is added to the original width here, but to the reference side in
        ' the other branch.
        If (iDecLenOrg = iDecLenRef) AndAlso (iDecImplizitOrg = iDecImplizitRef) Then
            'Feldlängen addieren
            getLaengeNeu = max(iLaengeOrg + max(iModLaenge, 0), iLaengeRef)

        Else
            'Reale Ganzzahlige Längen ermitteln
            iLaengeOrg_A = iLaengeOrg
            ' An explicit decimal part takes its digits plus one separator character. For example,
            ' width 7 with 2 decimals leaves 7 - 2 - 1 = 4 integer digits.
            If iDecLenOrg > 0 Then
                iLaengeOrg_A = iLaengeOrg_A - iDecLenOrg - 1
            ElseIf iDecImplizitOrg > 0 Then
                ' Implicit decimals have no separator, so only their digit count is removed. For
                ' example, width 7 with 2 implicit decimals leaves 5 integer digits.
                iLaengeOrg_A = iLaengeOrg_A - iDecImplizitOrg
            End If

            iLaengeRef_A = iLaengeRef
            ' The reference width is reduced by the same rule as the original width, so both
            ' integer widths are compared on equal terms.
            If iDecLenRef > 0 Then
                iLaengeRef_A = iLaengeRef_A - iDecLenRef - 1
            ElseIf iDecImplizitRef > 0 Then
                iLaengeRef_A = iLaengeRef_A - iDecImplizitRef
            End If

            ' In this branch the growth goes onto the reference's integer digits only, and values
            ' below zero are clamped to 0. Example: Ref 9 with 2 decimals gives 6 integer digits,
            ' and iModLaenge 3 makes that 9.
            iLaengeRef_A = iLaengeRef_A + max(iModLaenge, 0)

            ' At this point the function result holds only the integer-digit width. The decimal
            ' part is added to it below.
            getLaengeNeu = max(iLaengeOrg_A, iLaengeRef_A)

            'Länge neu ermitteln: Ganzzahlig max + max-Dez + ',' + [dec_vim]...
            iDecLenNeu = getDecLenNeu(iDecLenOrg, iDecLenRef, bModDecLenJN, iDecImplizitOrg, iDecImplizitRef)

            'Feldlängen addieren
            If iDecLenNeu > 0 Then
                ' One character is added for the separator. Traced example: Org 7/2 gives 4
                ' integer digits, Ref 9/2 plus 3 gives 9, and the integer width is max(4, 9). If
                ' getDecLenNeu returns 2, another 3 characters are added.
                getLaengeNeu = getLaengeNeu + (iDecLenNeu + 1)
            ElseIf iDecImplizitOrg > 0 Then
                ' With no explicit decimals in the result, only the original's implicit digits are
                ' appended. The reference's implicit count is not used on this path.
                getLaengeNeu = getLaengeNeu + iDecImplizitOrg
            End If

        End If
    End Function

    ''' <summary>
    ''' Chooses the decimal count for the reconciled field. The reference decimals are taken into
    ''' account only when bModDecLenJN is set and neither side uses implicit decimals. In every
    ''' other case the original's explicit decimal count is returned unchanged.
    ''' </summary>
    Private Function getDecLenNeu(iDecLenOrg As Integer, iDecLenRef As Integer, _
                                  bModDecLenJN As Boolean, _
                                  iDecImplizitOrg As Integer, iDecImplizitRef As Integer) As Integer

        ' All three conditions must hold. If either side has implicit decimals, mixing in the
        ' reference decimals is skipped, even when the flag is set.
        If bModDecLenJN AndAlso iDecImplizitOrg = 0 AndAlso iDecImplizitRef = 0 Then
            getDecLenNeu = max(iDecLenOrg, iDecLenRef)
        Else
            ' In this case the reference cannot change the decimal count. getLaengeNeu then sizes
            ' the decimal part from the original alone.
            getDecLenNeu = iDecLenOrg
        End If
    End Function
#End Region

    ''' <summary>
    ''' Creates each table below only when its .dbf file is missing from cgDateiPfad. Because
    ''' existing files are skipped, changing a field list here affects only newly created tables,
    ''' not tables already on disk. Each block follows the same sequence: set the name, check the
    ''' file, build the field list with NeuesFeld, and pass the list to ErzeugeDatei together with
    ''' the same name and path.
    ''' </summary>
    Private Sub NeueDateien()

        Dim cDateiname As String

        ' cDateiname is reused for every block, so it must be set before the existence check, the
        ' NeuesFeld calls and ErzeugeDatei of the same block.
        cDateiname = "DBUpdate"
        ' The path and name are joined without a separator, so cgDateiPfad must already end with
        ' one for the check to find the file.
        If File.Exists(cgDateiPfad & cDateiname & ".dbf") = False Then
            ' Each block declares its own array starting as Nothing, so field definitions from one
            ' table never carry over into the next.
            Dim fields() As CodeBase.FIELD4INFO = Nothing

            ' The arguments follow one pattern: the array, the table name, the field name, the
            ' dBASE type code (C character, N numeric, L logical, D date, M memo), the width and
            ' the decimal count. The False and "" arguments are the same in every call in this
            ' method. This table records per-file field definitions (type, length, decimals) and
            ' flags for which databases a field belongs to.
            NeuesFeld(fields, cDateiname, "Dateiname", "C", 20, 0, False, "")
            NeuesFeld(fields, cDateiname, "Feldname", "C", 10, 0, False, "")
            NeuesFeld(fields, cDateiname, "FeldTyp", "C", 1, 0, False, "")
            ' Length and decimal count are stored as text rather than numbers. A width of 3 fits
            ' lengths up to 999, and a width of 2 fits decimal counts up to 99.
            NeuesFeld(fields, cDateiname, "FeldLaenge", "C", 3, 0, False, "")
            NeuesFeld(fields, cDateiname, "FeldDecLen", "C", 2, 0, False, "")
            ' Logical fields are always given width 1 and no decimals here.
            NeuesFeld(fields, cDateiname, "InHauptDB", "L", 1, 0, False, "")
            NeuesFeld(fields, cDateiname, "InAendDB", "L", 1, 0, False, "")
            NeuesFeld(fields, cDateiname, "InKomplDB", "L", 1, 0, False, "")
            NeuesFeld(fields, cDateiname, "Verkuerzen", "L", 1, 0, False, "")
            NeuesFeld(fields, cDateiname, "Info", "C", 40, 0, False, "")


            ErzeugeDatei(cDateiname, fields, cgDateiPfad)
        End If

        ' This table adds extra per-customer data keyed by a 10-character KundenNr. That is the
        ' same width KundNr has in vs_mails.
        cDateiname = "KundExt"
        If File.Exists(cgDateiPfad & cDateiname & ".dbf") = False Then
            Dim fields() As CodeBase.FIELD4INFO = Nothing
            NeuesFeld(fields, cDateiname, "KundenNr", "C", 10, 0, False, "")
            NeuesFeld(fields, cDateiname, "eBayName", "C", 40, 0, False, "")
            NeuesFeld(fields, cDateiname, "eiastoken", "C", 64, 0, False, "")
            NeuesFeld(fields, cDateiname, "eBayEMail", "C", 60, 0, False, "")
            NeuesFeld(fields, cDateiname, "eBayEStat", "C", 60, 0, False, "")

            ErzeugeDatei(cDateiname, fields, cgDateiPfad)
        End If

        ' This table maps an order number (BestNr, 6 characters) to an external order ID. vsp_ebay
        ' below uses the same BestNr width, so its positions can refer to these orders.
        cDateiname = "vsk_ebay"
        If File.Exists(cgDateiPfad & cDateiname & ".dbf") = False Then
            Dim fields() As CodeBase.FIELD4INFO = Nothing
            NeuesFeld(fields, cDateiname, "BestNr", "C", 6, 0, False, "")
            NeuesFeld(fields, cDateiname, "ebOrderID", "C", 40, 0, False, "")

            ErzeugeDatei(cDateiname, fields, cgDateiPfad)
        End If

        cDateiname = "vsp_ebay"
        If File.Exists(cgDateiPfad & cDateiname & ".dbf") = False Then
            Dim fields() As CodeBase.FIELD4INFO = Nothing

            ' BestNr plus the 3-character Pos identify one position of an order.
            NeuesFeld(fields, cDateiname, "BestNr", "C", 6, 0, False, "")
            NeuesFeld(fields, cDateiname, "Pos", "C", 3, 0, False, "")
            NeuesFeld(fields, cDateiname, "AuktNr", "C", 6, 0, False, "")
            NeuesFeld(fields, cDateiname, "AuktTitel", "C", 160, 0, False, "")
            NeuesFeld(fields, cDateiname, "ebItemID", "C", 19, 0, False, "")
            NeuesFeld(fields, cDateiname, "ebTransID", "C", 19, 0, False, "")
            ' For dBASE numeric fields the width includes the decimal point. So 7 with 2 decimals
            ' leaves 4 integer digits, which is the same arithmetic getLaengeNeu uses.
            NeuesFeld(fields, cDateiname, "ebGebuehr", "N", 7, 2, False, "")

            ' Date fields always use width 8, and each date is followed by an ID, a one-character
            ' type and a comment. Three such groups follow, and the last group has only a date.
            NeuesFeld(fields, cDateiname, "BewertDat", "D", 8, 0, False, "")
            NeuesFeld(fields, cDateiname, "BewertID", "C", 19, 0, False, "")
            NeuesFeld(fields, cDateiname, "BewertTyp", "C", 1, 0, False, "")
            NeuesFeld(fields, cDateiname, "BewertKom", "C", 80, 0, False, "")
            NeuesFeld(fields, cDateiname, "BewErhDat", "D", 8, 0, False, "")
            NeuesFeld(fields, cDateiname, "BewErhID", "C", 19, 0, False, "")
            NeuesFeld(fields, cDateiname, "BewErhTyp", "C", 1, 0, False, "")
            NeuesFeld(fields, cDateiname, "BewErhKom", "C", 80, 0, False, "")
            NeuesFeld(fields, cDateiname, "BewAnfDat", "D", 8, 0, False, "")

            ErzeugeDatei(cDateiname, fields, cgDateiPfad)
        End If

        ' The fields mirror the parts of an index tag: table name, tag name, key expression,
        ' filter, and unique and descending flags. The Datei width of 8 limits the table names
        ' that can be stored here.
        cDateiname = "Dictio2"
        If File.Exists(cgDateiPfad & cDateiname & ".dbf") = False Then
            Dim fields() As CodeBase.FIELD4INFO = Nothing
            NeuesFeld(fields, cDateiname, "Datei", "C", 8, 0, False, "")
            NeuesFeld(fields, cDateiname, "Name", "C", 12, 0, False, "")
            NeuesFeld(fields, cDateiname, "expression", "C", 100, 0, False, "")
            NeuesFeld(fields, cDateiname, "filter", "C", 100, 0, False, "")
            NeuesFeld(fields, cDateiname, "unique", "L", 1, 0, False, "")
            NeuesFeld(fields, cDateiname, "descending", "L", 1, 0, False, "")
            NeuesFeld(fields, cDateiname, "recycling", "N", 1, 0, False, "")
            NeuesFeld(fields, cDateiname, "recno_opt", "L", 1, 0, False, "")

            ErzeugeDatei(cDateiname, fields, cgDateiPfad)
        End If

        ' This is the widest table. It holds per-shop connection, logging, payment-option, proxy
        ' and mail settings under a 2-character ShopNr. The other eb_ tables use the same ShopNr
        ' width to link to it.
        cDateiname = "eb_shops"
        If File.Exists(cgDateiPfad & cDateiname & ".dbf") = False Then
            Dim fields() As CodeBase.FIELD4INFO = Nothing
            NeuesFeld(fields, cDateiname, "ShopNr", "C", 2, 0, False, "")
            NeuesFeld(fields, cDateiname, "ShopName", "C", 30, 0, False, "")
            NeuesFeld(fields, cDateiname, "Land", "N", 3, 0, False, "")
            NeuesFeld(fields, cDateiname, "Filiale", "C", 3, 0, False, "")
            NeuesFeld(fields, cDateiname, "Standort", "C", 40, 0, False, "")
            NeuesFeld(fields, cDateiname, "StOrtLand", "N", 3, 0, False, "")
            NeuesFeld(fields, cDateiname, "devcert", "C", 100, 0, False, "")
            NeuesFeld(fields, cDateiname, "appcert", "C", 100, 0, False, "")
            NeuesFeld(fields, cDateiname, "cert", "C", 100, 0, False, "")

            NeuesFeld(fields, cDateiname, "s_api", "C", 100, 0, False, "")
            NeuesFeld(fields, cDateiname, "s_signin", "C", 100, 0, False, "")
            NeuesFeld(fields, cDateiname, "s_eps", "C", 100, 0, False, "")

            ' Memo fields take width 10 in the record. The text itself lives in the table's
            ' separate memo file.
            NeuesFeld(fields, cDateiname, "s_token", "M", 10, 0, False, "")

            NeuesFeld(fields, cDateiname, "p_api", "C", 100, 0, False, "")
            NeuesFeld(fields, cDateiname, "p_signin", "C", 100, 0, False, "")
            NeuesFeld(fields, cDateiname, "p_eps", "C", 100, 0, False, "")
            ' The p_ group repeats the s_ group's layout of three 100-character fields and one
            ' memo.
            NeuesFeld(fields, cDateiname, "p_token", "M", 10, 0, False, "")

            NeuesFeld(fields, cDateiname, "err_lang", "C", 5, 0, False, "")
            ' The timeout is numeric with no decimals, so up to 6 digits are possible.
            NeuesFeld(fields, cDateiname, "timeout", "N", 6, 0, False, "")
            NeuesFeld(fields, cDateiname, "log_enable", "L", 1, 0, False, "")
            NeuesFeld(fields, cDateiname, "log_api", "L", 1, 0, False, "")
            NeuesFeld(fields, cDateiname, "log_except", "L", 1, 0, False, "")
            NeuesFeld(fields, cDateiname, "log_file", "C", 80, 0, False, "")
            NeuesFeld(fields, cDateiname, "sandbox", "L", 1, 0, False, "")

            NeuesFeld(fields, cDateiname, "paypalmail", "C", 40, 0, False, "")

            NeuesFeld(fields, cDateiname, "zahl_ueb", "L", 1, 0, False, "")
            NeuesFeld(fields, cDateiname, "zahl_art", "L", 1, 0, False, "")
            NeuesFeld(fields, cDateiname, "zahl_bar", "L", 1, 0, False, "")
            NeuesFeld(fields, cDateiname, "zahl_nach", "L", 1, 0, False, "")
            NeuesFeld(fields, cDateiname, "zahl_treu", "L", 1, 0, False, "")

            NeuesFeld(fields, cDateiname, "proxyhost", "C", 80, 0, False, "")
            ' A 5-digit numeric port field holds values up to 99999.
            NeuesFeld(fields, cDateiname, "proxyport", "N", 5, 0, False, "")
            NeuesFeld(fields, cDateiname, "proxyname", "C", 40, 0, False, "")
            NeuesFeld(fields, cDateiname, "proxypw", "C", 40, 0, False, "")

            ' LayoutID and ThemeID are N 12,0 both here and in eb_aukt, so a per-auction value can
            ' hold any per-shop value.
            NeuesFeld(fields, cDateiname, "LayoutID", "N", 12, 0, False, "")
            NeuesFeld(fields, cDateiname, "ThemeID", "N", 12, 0, False, "")

            NeuesFeld(fields, cDateiname, "MailDomain", "C", 80, 0, False, "")
            ' Unlike proxyport, the mail port is stored as 6-character text.
            NeuesFeld(fields, cDateiname, "MailPort", "C", 6, 0, False, "")
            NeuesFeld(fields, cDateiname, "MailAdress", "C", 40, 0, False, "")
            NeuesFeld(fields, cDateiname, "MailAdrAnz", "C", 40, 0, False, "")
            NeuesFeld(fields, cDateiname, "MailName", "C", 40, 0, False, "")
            NeuesFeld(fields, cDateiname, "MailPasswo", "C", 40, 0, False, "")
            NeuesFeld(fields, cDateiname, "MailHost", "C", 80, 0, False, "")

            NeuesFeld(fields, cDateiname, "MailBZahl", "C", 80, 0, False, "")
            NeuesFeld(fields, cDateiname, "MailBVers", "C", 80, 0, False, "")
            NeuesFeld(fields, cDateiname, "MailBBewrt", "C", 80, 0, False, "")
            NeuesFeld(fields, cDateiname, "MailBBewAb", "C", 80, 0, False, "")
            NeuesFeld(fields, cDateiname, "MailSMTPAn", "L", 1, 0, False, "")

            ErzeugeDatei(cDateiname, fields, cgDateiPfad)
        End If

        ' Parent has the same 12-character width as Kategorie, so a row's Parent can hold another
        ' row's Kategorie. Level is stored as 2-character text.
        cDateiname = "eb_kat"
        If File.Exists(cgDateiPfad & cDateiname & ".dbf") = False Then
            Dim fields() As CodeBase.FIELD4INFO = Nothing
            NeuesFeld(fields, cDateiname, "ShopNr", "C", 2, 0, False, "")
            NeuesFeld(fields, cDateiname, "Kategorie", "C", 12, 0, False, "")
            NeuesFeld(fields, cDateiname, "Parent", "C", 12, 0, False, "")
            NeuesFeld(fields, cDateiname, "Level", "C", 2, 0, False, "")
            NeuesFeld(fields, cDateiname, "Bezeich", "C", 80, 0, False, "")
            NeuesFeld(fields, cDateiname, "Leaf", "L", 1, 0, False, "")
            NeuesFeld(fields, cDateiname, "Aktiv", "C", 1, 0, False, "")

            ErzeugeDatei(cDateiname, fields, cgDateiPfad)
        End If

        ' This table and the next three are all keyed by ShopNr plus a 12-character Kategorie,
        ' matching eb_kat. They attach conditions, goods groups or descriptions to a category.
        cDateiname = "eb_kcond"
        If File.Exists(cgDateiPfad & cDateiname & ".dbf") = False Then
            Dim fields() As CodeBase.FIELD4INFO = Nothing
            NeuesFeld(fields, cDateiname, "ShopNr", "C", 2, 0, False, "")
            NeuesFeld(fields, cDateiname, "Kategorie", "C", 12, 0, False, "")
            NeuesFeld(fields, cDateiname, "ConditID", "C", 6, 0, False, "")
            NeuesFeld(fields, cDateiname, "Bezeich", "C", 80, 0, False, "")

            ErzeugeDatei(cDateiname, fields, cgDateiPfad)
        End If

        cDateiname = "eb_catwg"
        If File.Exists(cgDateiPfad & cDateiname & ".dbf") = False Then
            Dim fields() As CodeBase.FIELD4INFO = Nothing
            NeuesFeld(fields, cDateiname, "ShopNr", "C", 2, 0, False, "")
            NeuesFeld(fields, cDateiname, "Kategorie", "C", 12, 0, False, "")
            ' WarGrp is 4 characters wide, the same in eb_catwg and eb_shpwg.
            NeuesFeld(fields, cDateiname, "WarGrp", "C", 4, 0, False, "")

            ErzeugeDatei(cDateiname, fields, cgDateiPfad)
        End If

        cDateiname = "eb_shp"
        If File.Exists(cgDateiPfad & cDateiname & ".dbf") = False Then
            Dim fields() As CodeBase.FIELD4INFO = Nothing
            NeuesFeld(fields, cDateiname, "ShopNr", "C", 2, 0, False, "")
            NeuesFeld(fields, cDateiname, "Kategorie", "C", 12, 0, False, "")
            NeuesFeld(fields, cDateiname, "Bezeich", "C", 150, 0, False, "")

            ErzeugeDatei(cDateiname, fields, cgDateiPfad)
        End If

        cDateiname = "eb_shpwg"
        If File.Exists(cgDateiPfad & cDateiname & ".dbf") = False Then
            Dim fields() As CodeBase.FIELD4INFO = Nothing
            NeuesFeld(fields, cDateiname, "ShopNr", "C", 2, 0, False, "")
            NeuesFeld(fields, cDateiname, "Kategorie", "C", 12, 0, False, "")
            NeuesFeld(fields, cDateiname, "WarGrp", "C", 4, 0, False, "")

            ErzeugeDatei(cDateiname, fields, cgDateiPfad)
        End If

        ' This table has the same shipping layout as eb_auktv, but it is keyed by shop instead of
        ' auction. Kosten and Zusatz use N 7,2, which fits up to 9999.99.
        cDateiname = "eb_svers"
        If File.Exists(cgDateiPfad & cDateiname & ".dbf") = False Then
            Dim fields() As CodeBase.FIELD4INFO = Nothing
            NeuesFeld(fields, cDateiname, "ShopNr", "C", 2, 0, False, "")
            NeuesFeld(fields, cDateiname, "VersandID", "C", 4, 0, False, "")
            NeuesFeld(fields, cDateiname, "Kosten", "N", 7, 2, False, "")
            NeuesFeld(fields, cDateiname, "Zusatz", "N", 7, 2, False, "")
            NeuesFeld(fields, cDateiname, "Prioritaet", "N", 2, 0, False, "")

            ErzeugeDatei(cDateiname, fields, cgDateiPfad)
        End If

        ' This table holds per-shop image URLs for an item number (IartNr) and image number.
        ' eb_epsa below adds AuktionNr and the Galerie and verwenden flags for the
        ' auction-specific case.
        cDateiname = "eb_epsi"
        If File.Exists(cgDateiPfad & cDateiname & ".dbf") = False Then
            Dim fields() As CodeBase.FIELD4INFO = Nothing
            NeuesFeld(fields, cDateiname, "ShopNr", "C", 2, 0, False, "")
            NeuesFeld(fields, cDateiname, "IartNr", "C", 6, 0, False, "")
            NeuesFeld(fields, cDateiname, "BildNr", "C", 2, 0, False, "")
            ' A 250-character width fits long URLs, and character fields in the .dbf format allow
            ' at most 254 characters.
            NeuesFeld(fields, cDateiname, "BildURL", "C", 250, 0, False, "")
            NeuesFeld(fields, cDateiname, "BisDatum", "D", 8, 0, False, "")

            ErzeugeDatei(cDateiname, fields, cgDateiPfad)
        End If

        cDateiname = "eb_epsa"
        If File.Exists(cgDateiPfad & cDateiname & ".dbf") = False Then
            Dim fields() As CodeBase.FIELD4INFO = Nothing
            NeuesFeld(fields, cDateiname, "AuktionNr", "C", 6, 0, False, "")
            NeuesFeld(fields, cDateiname, "IartNr", "C", 6, 0, False, "")
            NeuesFeld(fields, cDateiname, "BildNr", "C", 2, 0, False, "")
            NeuesFeld(fields, cDateiname, "Galerie", "L", 1, 0, False, "")
            NeuesFeld(fields, cDateiname, "verwenden", "L", 1, 0, False, "")
            NeuesFeld(fields, cDateiname, "BildURL", "C", 250, 0, False, "")
            NeuesFeld(fields, cDateiname, "BisDatum", "D", 8, 0, False, "")

            ErzeugeDatei(cDateiname, fields, cgDateiPfad)
        End If

        ' This table and eb_vrab are small per-shop lookup lists of an ID and an 80-character
        ' text.
        cDateiname = "eb_bewrt"
        If File.Exists(cgDateiPfad & cDateiname & ".dbf") = False Then
            Dim fields() As CodeBase.FIELD4INFO = Nothing
            NeuesFeld(fields, cDateiname, "ShopNr", "C", 2, 0, False, "")
            NeuesFeld(fields, cDateiname, "BewertNr", "C", 2, 0, False, "")
            NeuesFeld(fields, cDateiname, "BewertText", "C", 80, 0, False, "")

            ErzeugeDatei(cDateiname, fields, cgDateiPfad)
        End If

        cDateiname = "eb_vrab"
        If File.Exists(cgDateiPfad & cDateiname & ".dbf") = False Then
            Dim fields() As CodeBase.FIELD4INFO = Nothing
            NeuesFeld(fields, cDateiname, "ShopNr", "C", 2, 0, False, "")
            NeuesFeld(fields, cDateiname, "RabattID", "C", 20, 0, False, "")
            NeuesFeld(fields, cDateiname, "RabattText", "C", 80, 0, False, "")

            ErzeugeDatei(cDateiname, fields, cgDateiPfad)
        End If

        ' This is the main auction table. Its 6-character AuktionNr is the key that eb_auktg,
        ' eb_auktv, eb_auktk, eb_abild and eb_epsa all use with the same width.
        cDateiname = "eb_aukt"
        If File.Exists(cgDateiPfad & cDateiname & ".dbf") = False Then
            Dim fields() As CodeBase.FIELD4INFO = Nothing

            NeuesFeld(fields, cDateiname, "ShopNr", "C", 2, 0, False, "")
            NeuesFeld(fields, cDateiname, "AuktionNr", "C", 6, 0, False, "")
            NeuesFeld(fields, cDateiname, "IartNr", "C", 6, 0, False, "")
            NeuesFeld(fields, cDateiname, "AuktionID", "C", 19, 0, False, "")
            NeuesFeld(fields, cDateiname, "AktionText", "C", 80, 0, False, "")
            NeuesFeld(fields, cDateiname, "Kat1", "C", 12, 0, False, "")
            NeuesFeld(fields, cDateiname, "Kat2", "C", 12, 0, False, "")

            NeuesFeld(fields, cDateiname, "ShopKat1", "C", 12, 0, False, "")
            NeuesFeld(fields, cDateiname, "ShopKat2", "C", 12, 0, False, "")
            ' Zustand and AuktTyp are numeric codes, while categories are stored as 12-character
            ' text.
            NeuesFeld(fields, cDateiname, "Zustand", "N", 4, 0, False, "")
            NeuesFeld(fields, cDateiname, "AuktTyp", "N", 2, 0, False, "")

            NeuesFeld(fields, cDateiname, "HatUT", "L", 1, 0, False, "")
            NeuesFeld(fields, cDateiname, "Untertitel", "C", 55, 0, False, "")
            NeuesFeld(fields, cDateiname, "Fett", "L", 1, 0, False, "")
            NeuesFeld(fields, cDateiname, "Highlight", "L", 1, 0, False, "")
            NeuesFeld(fields, cDateiname, "Galerie", "L", 1, 0, False, "")
            NeuesFeld(fields, cDateiname, "GaleriePls", "L", 1, 0, False, "")
            NeuesFeld(fields, cDateiname, "Vorschlag", "L", 1, 0, False, "")

            ' These are counter fields with no decimals, up to 6 digits each.
            NeuesFeld(fields, cDateiname, "ZaehlerTyp", "N", 2, 0, False, "")
            NeuesFeld(fields, cDateiname, "ZaehlStand", "N", 6, 0, False, "")
            NeuesFeld(fields, cDateiname, "Verkauft", "N", 6, 0, False, "")
            NeuesFeld(fields, cDateiname, "Beobachter", "N", 6, 0, False, "")
            NeuesFeld(fields, cDateiname, "Gebote", "N", 6, 0, False, "")

            NeuesFeld(fields, cDateiname, "HochstBiet", "C", 40, 0, False, "")
            NeuesFeld(fields, cDateiname, "EinzGroess", "L", 1, 0, False, "")
            NeuesFeld(fields, cDateiname, "VarBezeich", "C", 30, 0, False, "")
            NeuesFeld(fields, cDateiname, "Groesse", "C", 2, 0, False, "")
            ' The price fields share N 7,2. verk_geb below is wider at N 9,2, which leaves 6
            ' integer digits.
            NeuesFeld(fields, cDateiname, "startpreis", "N", 7, 2, False, "")
            NeuesFeld(fields, cDateiname, "sofortkauf", "N", 7, 2, False, "")
            NeuesFeld(fields, cDateiname, "mind_preis", "N", 7, 2, False, "")
            NeuesFeld(fields, cDateiname, "akt_preis", "N", 7, 2, False, "")

            NeuesFeld(fields, cDateiname, "Prom_Ship", "L", 1, 0, False, "")
            NeuesFeld(fields, cDateiname, "RabattID", "C", 15, 0, False, "")
            NeuesFeld(fields, cDateiname, "LayoutID", "N", 12, 0, False, "")
            NeuesFeld(fields, cDateiname, "ThemeID", "N", 12, 0, False, "")
            NeuesFeld(fields, cDateiname, "laufzeit", "N", 2, 0, False, "")

            NeuesFeld(fields, cDateiname, "einst_geb", "N", 7, 2, False, "")
            NeuesFeld(fields, cDateiname, "verk_geb", "N", 9, 2, False, "")
            ' Each date is paired with a 6-character time text in a separate field.
            NeuesFeld(fields, cDateiname, "start_dat", "D", 8, 0, False, "")
            NeuesFeld(fields, cDateiname, "start_zeit", "C", 6, 0, False, "")
            NeuesFeld(fields, cDateiname, "end_dat", "D", 8, 0, False, "")
            NeuesFeld(fields, cDateiname, "end_zeit", "C", 6, 0, False, "")

            ' The audit stamps come in pairs: a date plus a 3-character user code for entry,
            ' posting, change, ending and release.
            NeuesFeld(fields, cDateiname, "erf_dat", "D", 8, 0, False, "")
            NeuesFeld(fields, cDateiname, "erf_ben", "C", 3, 0, False, "")
            NeuesFeld(fields, cDateiname, "einst_dat", "D", 8, 0, False, "")
            NeuesFeld(fields, cDateiname, "einst_ben", "C", 3, 0, False, "")
            NeuesFeld(fields, cDateiname, "aend_dat", "D", 8, 0, False, "")
            NeuesFeld(fields, cDateiname, "aend_ben", "C", 3, 0, False, "")
            NeuesFeld(fields, cDateiname, "beend_dat", "D", 8, 0, False, "")
            NeuesFeld(fields, cDateiname, "beend_ben", "C", 3, 0, False, "")
            NeuesFeld(fields, cDateiname, "freig_dat", "D", 8, 0, False, "")
            NeuesFeld(fields, cDateiname, "freig_ben", "C", 3, 0, False, "")

            ErzeugeDatei(cDateiname, fields, cgDateiPfad)
        End If

        ' This table holds one row per auction and size. Groesse has the same 2-character width as
        ' in eb_aukt, with quantity, price and sold count per size.
        cDateiname = "eb_auktg"
        If File.Exists(cgDateiPfad & cDateiname & ".dbf") = False Then
            Dim fields() As CodeBase.FIELD4INFO = Nothing

            NeuesFeld(fields, cDateiname, "AuktionNr", "C", 6, 0, False, "")
            NeuesFeld(fields, cDateiname, "Groesse", "C", 2, 0, False, "")
            NeuesFeld(fields, cDateiname, "Menge", "N", 4, 0, False, "")
            NeuesFeld(fields, cDateiname, "Preis", "N", 7, 2, False, "")
            NeuesFeld(fields, cDateiname, "verkauft", "N", 4, 0, False, "")

            ErzeugeDatei(cDateiname, fields, cgDateiPfad)
        End If

        cDateiname = "eb_auktv"
        If File.Exists(cgDateiPfad & cDateiname & ".dbf") = False Then
            Dim fields() As CodeBase.FIELD4INFO = Nothing
            NeuesFeld(fields, cDateiname, "AuktionNr", "C", 6, 0, False, "")
            NeuesFeld(fields, cDateiname, "VersandID", "C", 4, 0, False, "")
            NeuesFeld(fields, cDateiname, "Kosten", "N", 7, 2, False, "")
            NeuesFeld(fields, cDateiname, "Zusatz", "N", 7, 2, False, "")
            NeuesFeld(fields, cDateiname, "Prioritaet", "N", 2, 0, False, "")

            ErzeugeDatei(cDateiname, fields, cgDateiPfad)
        End If

        cDateiname = "eb_auktk"
        If File.Exists(cgDateiPfad & cDateiname & ".dbf") = False Then
            Dim fields() As CodeBase.FIELD4INFO = Nothing

            ' This table stores name/value text pairs per auction.
            NeuesFeld(fields, cDateiname, "AuktionNr", "C", 6, 0, False, "")
            NeuesFeld(fields, cDateiname, "VorgName", "C", 30, 0, False, "")
            NeuesFeld(fields, cDateiname, "VorgWert", "C", 50, 2, False, "")

            ErzeugeDatei(cDateiname, fields, cgDateiPfad)
        End If

        cDateiname = "eb_abild"
        If File.Exists(cgDateiPfad & cDateiname & ".dbf") = False Then
            Dim fields() As CodeBase.FIELD4INFO = Nothing

            ' This table holds image flags per auction and image number, without the URL and
            ' expiry date that eb_epsa carries.
            NeuesFeld(fields, cDateiname, "AuktionNr", "C", 6, 0, False, "")
            NeuesFeld(fields, cDateiname, "BildNr", "C", 2, 0, False, "")
            NeuesFeld(fields, cDateiname, "Galerie", "L", 1, 0, False, "")
            NeuesFeld(fields, cDateiname, "verwenden", "L", 1, 0, False, "")

            ErzeugeDatei(cDateiname, fields, cgDateiPfad)
        End If

        'Nachricht aus emails
        cDateiname = "vs_mails" '->OrdnerNr uuid 
        If File.Exists(cgDateiPfad & cDateiname & ".dbf") = False Then
            Dim fields() As CodeBase.FIELD4INFO = Nothing

            ' UID is 70 characters wide, while the answer and reply references below are 36
            ' characters.
            NeuesFeld(fields, cDateiname, "UID", "C", 70, 0, False, "")
            NeuesFeld(fields, cDateiname, "ShopNr", "C", 2, 0, False, "")
            NeuesFeld(fields, cDateiname, "KundNr", "C", 10, 0, False, "")
            NeuesFeld(fields, cDateiname, "BestellNr", "C", 8, 0, False, "")
            NeuesFeld(fields, cDateiname, "Betreff", "C", 250, 0, False, "")
            NeuesFeld(fields, cDateiname, "Absender", "C", 80, 0, False, "")
            NeuesFeld(fields, cDateiname, "Empfaenger", "C", 80, 0, False, "")
            ' Like eb_aukt, the message time is kept as 6-character text next to the date.
            NeuesFeld(fields, cDateiname, "Datum", "D", 8, 0, False, "")
            NeuesFeld(fields, cDateiname, "Zeit", "C", 6, 0, False, "")
            NeuesFeld(fields, cDateiname, "Typ", "C", 1, 0, False, "")
            NeuesFeld(fields, cDateiname, "Status", "C", 1, 0, False, "")
            ' The one-character Typ and Status fields plus a follow-up date (wv_dat) are kept per
            ' message.
            NeuesFeld(fields, cDateiname, "wv_dat", "D", 8, 0, False, "")

            ' The folder number and the two answer links allow messages to be grouped and chained.
            NeuesFeld(fields, cDateiname, "OrdnerNr", "C", 6, 0, False, "")
            NeuesFeld(fields, cDateiname, "AntwVonUID", "C", 36, 0, False, "")
            NeuesFeld(fields, cDateiname, "AntwortUID", "C", 36, 0, False, "")
            NeuesFeld(fields, cDateiname, "BlockUser", "C", 36, 0, False, "")

            ErzeugeDatei(cDateiname, fields, cgDateiPfad)
        End If

    End Sub

    Private Sub DateienLoeschen()
    End Sub

End Class
