' Wraps the article table "artikel" as a record cursor. The base class is opened on that table
' with "iartnr" as its starting index. Every search here first selects an index with SetzeIndex
' and then moves the shared record pointer with Suche or HISSeek. The Feld properties read and
' write columns of whichever record that pointer currently sits on, so a search must come before
' any property access meant to describe a particular article. The selected index is object state,
' so each search leaves its index active for later Skip, GoBottom or HISSeek calls by callers, and
' a rejected key in SucheIartNr and a failed supplier match in SucheLiefFabArtNr both end with
' GoBottom followed by Skip(1).
Imports TaldeVik
Namespace HISDatenbanken_TaldeVik_VB

    ''' <summary>
    ''' Several property pairs share one column: FeldGrundartikelNummer and FeldModellFamilie both
    ''' use "grundart", FeldBezugUeberLieferant and FeldBezugNr both use "bezugnr", and
    ''' FeldBezugReklamierenWo and FeldBezugReklamation both use "bezrek", so writing through one
    ''' changes what the other returns.
    ''' </summary>
    Public Class CTaldeVik_Artikel
        Inherits CTaldeVik_Datenbank

        ''' <summary>
        ''' Initialisierung der Vaterklasse mit den Werten der Artikeldatei
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            ' Passes the table name and the starting index name to the base class; SucheIartNr
            ' selects the same "iartnr" index explicitly again, so it does not depend on this
            ' starting choice.
            MyBase.New("artikel", "iartnr")
            ' Initialisierung der Struktur
        End Sub

        ''' <summary>
        ''' Alles wie „FINDEARTIKEL" , jedoch IndexName = InternArtikelnummer
        ''' </summary>
        ''' <param name="strIArtNr"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SucheIartNr(strIArtNr As String) As Boolean
            ' Stays False when the key is rejected below, because the Else branch never assigns
            ' the result.
            SucheIartNr = False

            ' Maximal aktuelle Artikel Nummer
            If strIArtNr.Trim().Length = 6 Then
                ' The index is switched only on the search path; a rejected key leaves whatever
                ' index was selected before still active.
                SetzeIndex("iartnr")
                ' On success the found record is current and "iartnr" stays the selected index for
                ' any following navigation.
                SucheIartNr = Suche(strIArtNr)
            Else
                ' A rejected key still moves the cursor with the same GoBottom and Skip(1)
                ' sequence that SucheLiefFabArtNr uses after a failed match, instead of leaving
                ' the cursor on the previously current record.
                GoBottom()
                Skip(1)
            End If

        End Function

        ''' <summary>
        ''' Sucht Artikel anhand der eingegebenen Artikelnummer und liefert true wenn Artikelnummer gefunden wurde
        ''' </summary>
        ''' <param name="strArtikelNr"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SucheArtikelNr(strArtikelNr As String) As Boolean
            ' Wechselt den Index und sucht Begriff

            SetzeIndex("artnr")
            ' The key goes to Suche exactly as given, without the Fabtrim and Trim steps that the
            ' factory and catalogue number searches apply.
            SucheArtikelNr = Suche(strArtikelNr)
        End Function

        ''' <summary>
        ''' Alles wie FINDEARTIKEL, jedoch IndexName = Fabrikart. Nummer
        ''' </summary>
        ''' <param name="strFabArtNr"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SucheFabArtNr(strFabArtNr As String) As Boolean
            ' Wechselt den Index und sucht Begriff

            SetzeIndex("artfab")
            ' The key passes through Fabtrim and then Trim before the lookup on the "artfab"
            ' index; SucheLiefFabArtNr seeks on the same index but pads or cuts the input to field
            ' width first, and skips Trim.
            SucheFabArtNr = Suche(Trim(Fabtrim(strFabArtNr)))
        End Function

        ''' <summary>
        ''' Alles wie FINDEARTIKEL, jedoch IndexName = Katalog Nummer
        ''' </summary> 
        ''' <param name="strKatalogNr"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SucheKatalogNr(strKatalogNr As String) As Boolean
            ' Wechselt den Index und sucht Begriff

            SetzeIndex("artkat")
            ' Catalogue numbers get the same Fabtrim-then-Trim treatment as factory numbers, but
            ' are looked up on the "artkat" index.
            SucheKatalogNr = Suche(Trim(Fabtrim(strKatalogNr)))
        End Function

        ''' <summary>
        ''' Findet Artikel anhand der von uns vergebenen Artikelnummer und jener der Fabrik
        ''' </summary>
        ''' <param name="strLieferant"></param>
        ''' <param name="strFabArtNr"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SucheLiefFabArtNr(strLieferant As String, strFabArtNr As String) As Boolean
            ' Remains False unless a record with both a matching factory number and a matching
            ' supplier is reached. strLieferant is converted with CInt whenever a record's
            ' supplier is numeric, so a non-numeric supplier argument raises InvalidCastException
            ' instead of producing False.
            Dim boGef As Boolean = False

            ' Mindestens so lang wie Artikelnummer gestalten, eventuell nach hinten auffüllen
            If strFabArtNr.Length < FeldFabrikartikelNummer.Length Then
                ' The target width is the length of the current record's lief_nr value as returned
                ' by FeldFabrikartikelNummer. Example: with a 10-character field, "AB12" becomes
                ' "AB12" followed by six spaces.
                strFabArtNr = strFabArtNr.PadRight(FeldFabrikartikelNummer.Length)
            End If
            ' Wenn zu lang dann nur die Feldgroesse
            If strFabArtNr.Length > FeldFabrikartikelNummer.Length Then
                ' Longer input is cut to field width, e.g. a 14-character number keeps its first
                ' 10 characters when the field holds 10; after both steps the input has exactly
                ' the field's length.
                strFabArtNr = strFabArtNr.Substring(0, FeldFabrikartikelNummer.Length)
            End If

            ' The index is set before seeking so that HISSeek and the following Skip calls walk
            ' records in "artfab" order, where all records with the same factory number lie next
            ' to each other.
            SetzeIndex("artfab")

            ' The return code of the seek is not checked; whether a match was reached is decided
            ' by the loop condition comparing the record's factory number with the input.
            HISSeek(Fabtrim(strFabArtNr))
            ' Both sides go through Fabtrim, so the stored value and the padded input compare
            ' equal when they differ only in what Fabtrim removes. The walk stops at the first
            ' record with a different factory number or at end of file.
            While Fabtrim(FeldFabrikartikelNummer) = Fabtrim(strFabArtNr) AndAlso Not EOF()
                ' Suppliers are compared as integers, so "007" matches "7". A record whose
                ' supplier is blank or not numeric is skipped.
                If IsNumeric(FeldLieferant) AndAlso CInt(FeldLieferant) = CInt(strLieferant) Then
                    boGef = True
                    ' Leaving here keeps the cursor on the matching record, so callers can read
                    ' its fields right after a True result.
                    Exit While
                End If
                ' Moves to the next record in "artfab" order; if that record has another factory
                ' number the loop condition ends the walk.
                Skip(1)
            End While

            ' Without a supplier match the cursor is moved to the end even when records with the
            ' right factory number exist, so no record from the walk stays current.
            If Not boGef Then
                GoBottom()
                Skip(1)
            End If

            ' Example: factory number "X1" with records for suppliers "12" and "7", called with
            ' "007": the first record fails 12 = 7, Skip moves on, the second matches 7 = 7, and
            ' True is returned with that record current.
            SucheLiefFabArtNr = boGef
        End Function

#Region "Importfeldeigenschaften"

        ''' <summary>Artikelnummer Feldeigenschaft</summary>
        ''' <returns>Artikelnummer</returns>
        Public Property FeldArtikelNummer As String
            Get
                ' Returned as stored, without trimming; FeldArtikelNrFormatiert gives the trimmed,
                ' masked form of the same column.
                Return GetStringFeld("artikel_nr")
            End Get
            Set(value As String)
                SetStringFeld("artikel_nr", value)
            End Set
        End Property

        ''' <summary>Artikelnummer Formatiert Feldeigenschaft</summary>
        ''' <returns>Artikelnummer Formatiert</returns>
        Public ReadOnly Property FeldArtikelNrFormatiert As String
            Get
                ' The value is trimmed before HISFormat applies the global article mask, so
                ' padding in the stored field does not reach the formatted result.
                Return HISFormat(GetStringFeldTrim("artikel_nr"), globaleVariablen.cgHISArtikelMaske)
            End Get
        End Property

        ''' <summary>Artikelart Feldeigenschaft</summary>
        ''' <returns>Artikelart</returns>
        ''' <remarks>Ein Wert aus cgArtEinzelartikel und anderen</remarks>
        Public Property FeldArtikelArt As Integer
            Get
                Return GetIntFeld("art")
            End Get
            Set(value As Integer)
                SetIntFeld("art", value)
            End Set
        End Property

        ''' <summary>Abweichendes Etikett Feldeigenschaft</summary>
        ''' <returns>Abweichendes Etiketten</returns>
        ''' <remarks></remarks>
        Public Property FeldAbweichendesEtikett As Integer
            Get
                Return GetIntFeld("abw_eti")
            End Get
            Set(value As Integer)
                SetIntFeld("abw_eti", value)
            End Set
        End Property

        ''' <summary>HasBild Feldeigenschaft</summary>
        ''' <returns>Has Bild Wert</returns>
        ''' <remarks></remarks>
        Public Property FeldBild As Boolean
            Get
                Return GetBoolFeld("bild")
            End Get
            Set(value As Boolean)
                SetBoolFeld("bild", value)
            End Set
        End Property

        ''' <summary>Interne Artikelnummer Feldeigenschaft</summary>
        ''' <returns>interne Artikelnummer</returns>
        ''' <remarks></remarks>
        Public Property FeldIArtNr As String
            Get
                Return GetStringFeld("iartnr")
            End Get
            Set(value As String)
                SetStringFeld("iartnr", value)
            End Set
        End Property

        ''' <summary>Bildtyp Feldeigenschaft</summary>
        ''' <returns>Bildtyp</returns>
        ''' <remarks></remarks>
        Public Property FeldBildTyp As String
            Get
                ' No column backs this property: the getter always yields an empty string and the
                ' setter discards its value.
                Return ""
            End Get
            Set(value As String)
            End Set
        End Property

        ''' <summary>Zusatztext Feldeigenschaft</summary>
        ''' <returns>Zusatztext</returns>
        ''' <remarks></remarks>
        Public Property FeldZusatztext As String
            Get
                Return GetStringFeld("zus_text")
            End Get
            Set(value As String)
                SetStringFeld("zus_text", value)
            End Set
        End Property

        ''' <summary>Ersatzartikel Feldeigenschaft für interne Artikelnummer</summary>
        ''' <returns>Ersatzartikel</returns>
        ''' <remarks></remarks>
        Public Property FeldErsatzArtikel As String
            Get
                Return GetStringFeld("ersatz_art")
            End Get
            Set(value As String)
                SetStringFeld("ersatz_art", value)
            End Set
        End Property

        ''' <summary>Artikelbezeichnung als Beschreibungstext Feldeigenschaft</summary>
        ''' <returns>Bezeichnung</returns>
        ''' <remarks></remarks>
        Public Property FeldBezeichnung As String
            Get
                Return GetStringFeld("bezeich")
            End Get
            Set(value As String)
                SetStringFeld("bezeich", value)
            End Set
        End Property

        ''' <summary>Fabrikartikelnummer Feldeigenschaft falls abweichend</summary>
        ''' <returns>Fabrikartikelnummer</returns>
        ''' <remarks></remarks>
        Public Property FeldFabrikartikelNummer As String
            Get
                ' The column is "lief_nr"; SucheLiefFabArtNr uses this property both to size the
                ' search key and to compare factory numbers during its walk.
                Return GetStringFeld("lief_nr")
            End Get
            Set(value As String)
                SetStringFeld("lief_nr", value)
            End Set
        End Property

        ''' <summary>Grundartikelnummer Feldeigenschaft</summary>
        ''' <returns>Grundartikelnummer</returns>
        ''' <remarks></remarks>
        Public Property FeldGrundartikelNummer As String
            Get
                ' Shares the "grundart" column with FeldModellFamilie.
                Return GetStringFeld("grundart")
            End Get
            Set(value As String)
                SetStringFeld("grundart", value)
            End Set
        End Property


        ''' <summary>Etikettendruck Feldeigenschaft</summary>
        ''' <returns>Etikettendruck</returns>
        ''' <remarks></remarks>
        Public Property FeldEtikettendruck As String
            Get
                Return GetStringFeld("etidruck")
            End Get
            Set(value As String)
                SetStringFeld("etidruck", value)
            End Set
        End Property

        ''' <summary>Zolltarifnummer Feldeigenschaft</summary>
        ''' <returns>Zolltarifnummer</returns>
        ''' <remarks></remarks>
        Public Property FeldZolltarifnummer As String
            Get
                Return GetStringFeld("zolltarif")
            End Get
            Set(value As String)
                SetStringFeld("zolltarif", value)
            End Set
        End Property

        ''' <summary>ECC Reference Number Feldeigenschaft</summary>
        ''' <returns>ECC Reference Number</returns>
        ''' <remarks></remarks>
        Public Property FeldECCID As String
            Get
                Return GetStringFeld("ecc_id")
            End Get
            Set(value As String)
                SetStringFeld("ecc_id", value)
            End Set
        End Property

        ''' <summary>ECC ArticelNumber Feldeigenschaft</summary>
        ''' <returns>ECC Article Number</returns>
        ''' <remarks></remarks>
        Public Property FeldECCArtikelNr As String
            Get
                Return GetStringFeld("ecc_artnr")
            End Get
            Set(value As String)
                SetStringFeld("ecc_artnr", value)
            End Set
        End Property

        ''' <summary>Warengruppe Feldeigenschaft</summary>
        ''' <returns>Warengruppe</returns>
        ''' <remarks>wird durch warengr aus USR gefüllt</remarks>
        Public Property FeldWarengruppe As String
            Get
                ' Reading trims the stored value, while the setter hands the value to
                ' SetStringFeld unchanged.
                Return GetStringFeld("wargrp").Trim()
            End Get
            Set(value As String)
                SetStringFeld("wargrp", value)
            End Set
        End Property

        ''' <summary>EAS_Warengruppe Feldeigenschaft</summary>
        ''' <returns>EAS_Warengruppe</returns>
        ''' <remarks>wird durch warengr aus USR gefüllt</remarks>
        Public Property FeldEASWarengruppe As String
            Get
                Return GetStringFeld("eas_wargrp")
            End Get
            Set(value As String)
                SetStringFeld("eas_wargrp", value)
            End Set
        End Property

        ''' <summary>FEDASKateogrie Feldeigenschaft</summary>
        ''' <returns>FEDASKategorie</returns>
        ''' <remarks></remarks>
        Public Property FeldFEDASKategorie As String
            Get
                ' Trimmed on read like FeldWarengruppe; FeldFEDASWarengruppeKomplett reads the
                ' same column without trimming.
                Return GetStringFeld("fed_kat").Trim()
            End Get
            Set(value As String)
                SetStringFeld("fed_kat", value)
            End Set
        End Property

        ''' <summary>FEDASErlebnisbereich Feldeigenschaft</summary>
        ''' <returns>FEDASErlebnisbereich</returns>
        ''' <remarks></remarks>
        Public Property FeldFEDASErlebnisbereich As String
            Get
                Return GetStringFeld("fed_erleb").Trim()
            End Get
            Set(value As String)
                SetStringFeld("fed_erleb", value)
            End Set
        End Property

        ''' <summary>FEDASWarenhauptgruppe Feldeigenschaft</summary>
        ''' <returns>FEDASwarenhauptgruppe</returns>
        ''' <remarks>Nur mehr aus FELD wargrp auslesbar</remarks>
        Public ReadOnly Property FeldFEDASWarenhauptgruppe As String
            Get
                ' Takes the first two characters of the untrimmed wargrp value, e.g. "123456"
                ' gives "12"; a stored value shorter than two characters raises
                ' ArgumentOutOfRangeException.
                Return GetStringFeld("wargrp").Substring(0, 2)
            End Get
        End Property

        ''' <summary>FEDASWarengruppe Feldeigenschaft</summary>
        ''' <returns>FEDASWarengruppe</returns>
        ''' <remarks>Nur mehr aus FELD wargrp auslesbar</remarks>
        Public ReadOnly Property FeldFEDASWarengruppe As String
            Get
                ' Third character of the untrimmed wargrp value, e.g. "123456" gives "3"; at least
                ' three characters must be stored.
                Return GetStringFeld("wargrp").Substring(2, 1)
            End Get
        End Property

        ''' <summary>FEDAS komplette Warengruppe Feldeigenschaft</summary>
        ''' <returns>FEDASWarengruppeKomplett</returns>
        ''' <remarks>FEDASKAT und FEDASERLEB</remarks>
        Public ReadOnly Property FeldFEDASWarengruppeKomplett As String
            Get
                ' Joins the untrimmed fed_kat and fed_erleb values with the first three wargrp
                ' characters, whereas FeldFEDASKategorie and FeldFEDASErlebnisbereich trim.
                ' Example: "A", "B" and "123456" give "AB123"; any padding in the first two
                ' columns stays inside the result.
                Return GetStringFeld("fed_kat") & GetStringFeld("fed_erleb") & GetStringFeld("wargrp").Substring(0, 3)
            End Get
        End Property

        ''' <summary>Zielgruppe Feldeigenschaft</summary>
        ''' <returns>Zielgruppe</returns>
        ''' <remarks></remarks>
        Public Property FeldZielgruppe As String
            Get
                Return GetStringFeld("zielgrp")
            End Get
            Set(value As String)
                SetStringFeld("zielgrp", value)
            End Set
        End Property

        ''' <summary>Modellfamilie Feldeigenschaft</summary>
        ''' <returns>Modellfamilie</returns>
        ''' <remarks></remarks>
        Public Property FeldModellFamilie As String
            Get
                ' Same "grundart" column as FeldGrundartikelNummer.
                Return GetStringFeld("grundart")
            End Get
            Set(value As String)
                SetStringFeld("grundart", value)
            End Set
        End Property

        ''' <summary>Farbe Feldeigenschaft</summary>
        ''' <returns>Farbe</returns>
        ''' <remarks></remarks>
        Public Property FeldFarbe As Integer
            Get
                Return GetIntFeld("farbe")
            End Get
            Set(value As Integer)
                SetIntFeld("farbe", value)
            End Set
        End Property

        ''' <summary>Form Feldeigenschaft</summary>
        ''' <returns>Form</returns>
        ''' <remarks></remarks>
        Public Property FeldForm As Integer
            Get
                Return GetIntFeld("form")
            End Get
            Set(value As Integer)
                SetIntFeld("form", value)
            End Set
        End Property

        ''' <summary>Weite Feldeigenschaft</summary>
        ''' <returns>Weite</returns>
        ''' <remarks></remarks>
        Public Property FeldWeite As Integer
            Get
                Return GetIntFeld("weite")
            End Get
            Set(value As Integer)
                SetIntFeld("weite", value)
            End Set
        End Property

        ''' <summary>Material Feldeigenschaft</summary>
        ''' <returns>Material</returns>
        ''' <remarks></remarks>
        Public Property FeldMaterial As Integer
            Get
                Return GetIntFeld("material")
            End Get
            Set(value As Integer)
                SetIntFeld("material", value)
            End Set
        End Property

        ''' <summary>Signal1 Feldeigenschaft</summary>
        ''' <returns>Signal1</returns>
        ''' <remarks></remarks>
        Public Property FeldSignal1 As String
            Get
                ' Numbering is shifted: FeldSignal1 reads "kennnr", and FeldSignal2 to FeldSignal4
                ' read the columns signal1 to signal3.
                Return GetStringFeld("kennnr")
            End Get
            Set(value As String)
                SetStringFeld("kennnr", value)
            End Set
        End Property

        ''' <summary>signal1 Feldeigenschaft</summary>
        ''' <returns>signal1</returns>
        ''' <remarks></remarks>
        Public Property FeldSignal2 As String
            Get
                Return GetStringFeld("signal1")
            End Get
            Set(value As String)
                SetStringFeld("signal1", value)
            End Set
        End Property

        ''' <summary>signal2 Feldeigenschaft</summary>
        ''' <returns>signal2</returns>
        ''' <remarks></remarks>
        Public Property FeldSignal3 As String
            Get
                Return GetStringFeld("signal2")
            End Get
            Set(value As String)
                SetStringFeld("signal2", value)
            End Set
        End Property

        ''' <summary>Signal3 Feldeigenschaft</summary>
        ''' <returns>Signal3</returns>
        ''' <remarks></remarks>
        Public Property FeldSignal4 As String
            Get
                Return GetStringFeld("signal3")
            End Get
            Set(value As String)
                SetStringFeld("signal3", value)
            End Set
        End Property

        ''' <summary>Lagerort Feldeigenschaft</summary>
        ''' <returns>Lagerort</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property FeldLagerort As String
            Get
                ' There is no setter, so this class can only read the storage location.
                Dim Lagerort As String = GetStringFeld("lagerort")
                Return Lagerort
            End Get
        End Property

        ''' <summary>Saison Feldeigenschaft</summary>
        ''' <returns>Saison</returns>
        ''' <remarks></remarks>
        Public Property FeldSaison As Integer
            Get
                Dim strSaison As Integer = GetIntFeld("saison")
                Return strSaison
            End Get
            Set(value As Integer)
                SetIntFeld("saison", value)
            End Set
        End Property

        ''' <summary>Verteilercode Feldeigenschaft</summary>
        ''' <returns>Verteilercode</returns>
        ''' <remarks></remarks>
        Public Property FeldVerteilcode As Integer
            Get
                Return GetIntFeld("ver_code")
            End Get
            Set(value As Integer)
                SetIntFeld("ver_code", value)
            End Set
        End Property

        ''' <summary>Katalognummer Feldeigenschaft</summary>
        ''' <returns>Katalognummer</returns>
        ''' <remarks></remarks>
        Public Property FeldKatalogNummer As String
            Get
                Return GetStringFeld("kat_nr")
            End Get
            Set(value As String)
                SetStringFeld("kat_nr", value)
            End Set
        End Property

        ''' <summary>Größengang Feldeigenschaft</summary>
        ''' <returns>Größengang</returns>
        ''' <remarks></remarks>
        Public Property FeldGroessengang As Int16
            Get
                ' The field's integer value is exposed through an Int16 property, so stored values
                ' must fit the Int16 range.
                Return GetIntFeld("groess")
            End Get
            Set(value As Int16)
                SetIntFeld("groess", value)
            End Set
        End Property

        ''' <summary>Preisklasse Feldeigenschaft</summary>
        ''' <returns>Preisklasse</returns>
        ''' <remarks></remarks>
        Public Property FeldPreisklasse As Integer
            Get
                Return GetIntFeld("preisklass")
            End Get
            Set(value As Integer)
                SetIntFeld("preisklass", value)
            End Set
        End Property

        ''' <summary>Lieferant Feldeigenschaft</summary>
        ''' <returns>Lieferant</returns>
        ''' <remarks></remarks>
        Public Property FeldLieferant As String
            Get
                Return GetStringFeld("lieferant")
            End Get
            Set(value As String)
                SetStringFeld("lieferant", value)
            End Set
        End Property

        ''' <summary>Bezugsnummer Feldeigenschaft</summary>
        ''' <returns>Bezugsnummer</returns>
        ''' <remarks></remarks>
        Public Property FeldBezugUeberLieferant As Integer
            Get
                Return GetIntFeld("bezugnr")
            End Get
            Set(value As Integer)
                SetIntFeld("bezugnr", value)
            End Set
        End Property

        ''' <summary>WO Reklamieren Feldeigenschaft</summary>
        ''' <returns>WO Reklamieren</returns>
        ''' <remarks></remarks>
        Public Property FeldBezugReklamierenWo As String
            Get
                Return GetStringFeld("bezrek")
            End Get
            Set(value As String)
                SetStringFeld("bezrek", value)
            End Set
        End Property

        ''' <summary>Automatisch disponieren Feldeigenschaft</summary>
        ''' <returns>Automatisch disponieren (True or False)</returns>
        ''' <remarks></remarks>
        Public Property FeldAutomatischDisponieren As Integer
            Get
                ' Exposed as Integer rather than Boolean; callers receive the raw numeric field
                ' value.
                Return GetIntFeld("autodispo")
            End Get
            Set(value As Integer)
                SetIntFeld("autodispo", value)
            End Set
        End Property

        ''' <summary>Lieferzeit Feldeigenschaft</summary>
        ''' <returns>Lieferzeit</returns>
        ''' <remarks></remarks>
        Public Property FeldLieferzeit As Integer
            Get
                Return GetIntFeld("liefzeit")
            End Get
            Set(value As Integer)
                SetIntFeld("liefzeit", value)
            End Set
        End Property

        ''' <summary>Lieferart Feldeigenschaft</summary>
        ''' <returns>Lieferart</returns>
        ''' <remarks></remarks>
        Public Property FeldLieferart As Integer
            Get
                Return GetIntFeld("liefdezent")
            End Get
            Set(value As Integer)
                SetIntFeld("liefdezent", value)
            End Set
        End Property

        ''' <summary>Verschiebeeinheit Feldeigenschaft</summary>
        ''' <returns>Verschiebeeinheit</returns>
        ''' <remarks></remarks>
        Public Property FeldVerschiebeeinheit As Integer
            Get
                Return GetIntFeld("absort_anz")
            End Get
            Set(value As Integer)
                SetIntFeld("absort_anz", value)
            End Set
        End Property

        ''' <summary>LieferungInFiliale Feldeigenschaft</summary>
        ''' <returns>LieferungInFiliale</returns>
        ''' <remarks></remarks>
        Public Property FeldLieferungInFiliale As String
            Get
                Return GetStringFeld("lieffil")
            End Get
            Set(value As String)
                SetStringFeld("lieffil", value)
            End Set
        End Property

        ''' <summary>EingangsdatumErstes Feldeigenschaft</summary>
        ''' <returns>EingangsdatumErstes</returns>
        ''' <remarks>WICHTIG: HANDLINGSDATUM NICHT VERWECHSELN</remarks>
        Public Property FeldEingangsdatumErstes As Date
            Get
                ' The first receipt date lives in "edatum1", while FeldEingangsdatumLetztes reads
                ' "edatum"; the two column names differ only by the trailing digit.
                Return GetDateFeld("edatum1")
            End Get
            Set(value As Date)
                SetDateFeld("edatum1", value)
            End Set
        End Property

        ''' <summary>EingangsdatumLetztes Feldeigenschaft</summary>
        ''' <returns>EingangsdatumErstes</returns>
        ''' <remarks>WICHTIG: HANDLINGSDATUM NICHT VERWECHSELN</remarks>
        Public Property FeldEingangsdatumLetztes As Date
            Get
                Return GetDateFeld("edatum")
            End Get
            Set(value As Date)
                SetDateFeld("edatum", value)
            End Set
        End Property

        ''' <summary>AutoDispo1 Feldeigenschaft</summary>
        ''' <returns>AutoDispo1 From Value</returns>
        ''' <remarks></remarks>
        Public Property FeldAutoDispo1Von As Date
            Get
                Return GetDateFeld("dispo_von1")
            End Get
            Set(value As Date)
                SetDateFeld("dispo_von1", value)
            End Set
        End Property

        ''' <summary>AutoDispo2 Feldeigenschaft</summary>
        ''' <returns>AutoDispo2 From Value</returns>
        ''' <remarks></remarks>
        Public Property FeldAutoDispo2Von As Date
            Get
                Return GetDateFeld("dispo_von2")
            End Get
            Set(value As Date)
                SetDateFeld("dispo_von2", value)
            End Set
        End Property

        ''' <summary>AutoDispo1 Bis Feldeigenschaft</summary>
        ''' <returns>AutoDispo1 From Value</returns>
        ''' <remarks></remarks>
        Public Property FeldAutoDispo1Bis As Date
            Get
                Return GetDateFeld("dispo_bis1")
            End Get
            Set(value As Date)
                SetDateFeld("dispo_bis1", value)
            End Set
        End Property

        ''' <summary>AutoDispo2 Bis Feldeigenschaft</summary>
        ''' <returns>AutoDispo2 From Value</returns>
        ''' <remarks></remarks>
        Public Property FeldAutoDispo2Bis As Date
            Get
                Return GetDateFeld("dispo_bis2")
            End Get
            Set(value As Date)
                SetDateFeld("dispo_bis2", value)
            End Set
        End Property

        ''' <summary>BestellbarVon Feldeigenschaft</summary>
        ''' <returns>BestellbarVon Value</returns>
        ''' <remarks>Steht in Datei als String, muss konvertiert werden</remarks>
        Public ReadOnly Property FeldBestellbarVon As Date
            Get
                ' The column holds text. Blank or all-space content returns DateTime.MinValue as
                ' the no-date value; otherwise the untrimmed text is handed to
                ' RegistryFunktionen.StringToDatum.
                If GetStringFeld("bestbarab").Trim().Length = 0 Then
                    Return DateTime.MinValue
                Else
                    Return RegistryFunktionen.StringToDatum(GetStringFeld("bestbarab"))
                End If
            End Get
        End Property

        ''' <summary>BestellbarBis Feldeigenschaft</summary>
        ''' <returns>BestellbarBis Value</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property FeldBestellbarBis As Date
            Get
                ' Same blank-to-DateTime.MinValue rule as FeldBestellbarVon, applied to the
                ' bestbarbis column.
                If GetStringFeld("bestbarbis").Trim().Length = 0 Then
                    Return DateTime.MinValue
                Else
                    Return RegistryFunktionen.StringToDatum(GetStringFeld("bestbarbis"))
                End If
            End Get
        End Property

        ''' <summary>LieferbarVon Feldeigenschaft</summary>
        ''' <returns>LieferbarVon Value</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property FeldLieferbarVon As Date
            Get
                ' Same blank-to-DateTime.MinValue rule, applied to the liefbarab column.
                If GetStringFeld("liefbarab").Trim().Length = 0 Then
                    Return DateTime.MinValue
                Else
                    Return RegistryFunktionen.StringToDatum(GetStringFeld("liefbarab"))
                End If
            End Get
        End Property

        ''' <summary>LieferbarBis Feldeigenschaft</summary>
        ''' <returns>LieferbarVon Value</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property FeldLieferbarBis As Date
            Get
                ' Same blank-to-DateTime.MinValue rule, applied to the liefbarbis column.
                If GetStringFeld("liefbarbis").Trim().Length = 0 Then
                    Return DateTime.MinValue
                Else
                    Return RegistryFunktionen.StringToDatum(GetStringFeld("liefbarbis"))
                End If
            End Get
        End Property


        ''' <summary>ErfassungsDatum Feldeigenschaft</summary>
        ''' <returns>ErfassungsDatum</returns>
        ''' <remarks></remarks>
        Public Property FeldErfDatum As Date
            Get
                Return GetDateFeld("erf_datum")
            End Get
            Set(value As Date)
                SetDateFeld("erf_datum", value)
            End Set
        End Property

        ''' <summary>Einheit Feldeigenschaft</summary>
        ''' <returns>EINHEIT</returns>
        ''' <remarks></remarks>
        Public Property FeldEinheit As Integer
            Get
                Return GetIntFeld("einheit")
            End Get
            Set(value As Integer)
                SetIntFeld("einheit", value)
            End Set
        End Property


#End Region

        ''' <summary>Bezugsnummer Feldeigenschaft</summary>
        ''' <returns>Bezugsnummer</returns>
        ''' <remarks></remarks>
        Public Property FeldBezugNr As Integer
            Get
                ' Same "bezugnr" column as FeldBezugUeberLieferant; both properties read and write
                ' one value.
                Return GetIntFeld("bezugnr")
            End Get
            Set(value As Integer)
                SetIntFeld("bezugnr", value)
            End Set
        End Property

        ''' <summary>Bezugsnummer Feldeigenschaft</summary>
        ''' <returns>Bezugsnummer</returns>
        ''' <remarks></remarks>
        Public Property FeldBezugReklamation As String
            Get
                ' Same "bezrek" column as FeldBezugReklamierenWo.
                Return GetStringFeld("bezrek")
            End Get
            Set(value As String)
                SetStringFeld("bezrek", value)
            End Set
        End Property

        ''' <summary>SISHandlingsGroesse Feldeigenschaft</summary>
        ''' <returns>SISHandlingsGroesse</returns>
        ''' <remarks></remarks>
        Public Property FeldSISGr As Integer
            Get
                ' The sis_gr column is checked for existence first, so tables without it read as
                ' 0; the setter writes without this check.
                If GibtEsFeld("sis_gr") Then
                    Return GetIntFeld("sis_gr")
                Else
                    Return 0
                End If
            End Get
            Set(value As Integer)
                SetIntFeld("sis_gr", value)
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes the nosartikel text column as a flag.
        ''' </summary>
        Public Property FeldNOS As Boolean
            Get
                Dim strNos As String = GetStringFeld("nosartikel").Trim()
                ' After trimming, any non-empty value other than "0" counts as True: "1", " 1 "
                ' and "J" are True, while "", "   " and "0" are False.
                Return (strNos <> String.Empty AndAlso strNos <> "0")
            End Get
            Set(value As Boolean)
                ' Writes only "1" or "0", so writing back a True read from other text such as "J"
                ' stores "1" instead.
                If value = True Then
                    SetStringFeld("nosartikel", "1")
                Else
                    SetStringFeld("nosartikel", "0")
                End If
            End Set
        End Property

    End Class
End Namespace
