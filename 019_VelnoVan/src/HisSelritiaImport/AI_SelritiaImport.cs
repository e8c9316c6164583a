/*
 * Reads a semicolon-separated article file, folds its rows into articles keyed by a configurable
 * H-ArtikelNr, maps supplier, product group, colour, material and season through five DBDatei
 * master tables, and builds a WelbeRen.AI_dorraTorDataExport from the articles that pass.
 * ToAI_dorraTorDataExport works in stages that must run in this order: field mapping and size runs
 * from the ini, column positions from the header row, one AI_SelritiaShopArtikel per key in
 * m_SelritiaData, then per article the table lookups, size sorting, stock and price groups. Column
 * indices, lookup caches and table handles are instance fields shared by these stages, and
 * closeDateien releases the tables.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using System.Linq;
using TaldeVik;
using MiroRo;
using System.Text;
using MiroRo.Misc;
using Microsoft.VisualBasic.FileIO;

namespace HisSelritiaImport
{
    /// <summary>
    /// Converts a semicolon-separated supplier article file into an dorraTor article export.
    /// Rows are grouped into one shop article per H-ArtikelNr. Every row or article that gets
    /// skipped is written to the protocol file.
    /// </summary>
    public class AI_SelritiaImport : MiroRo.AI_Modell
    {
        // Spaltennummern der Importdatei
        private int m_iSpalte_ArtikelBez = -1;
        /// <summary>
        /// The m_iSpalte_* fields hold zero-based column positions taken from the header row, and
        /// -1 means no header cell matched. A position is overwritten by each matching header cell,
        /// so of two cells with accepted spellings for the same column the later one wins. Data
        /// rows test &gt; -1 before indexing.
        /// </summary>
        private int m_iSpalte_Beschreibung = -1;
        private int m_iSpalte_ArtikelNr = -1;
        private int m_iSpalte_Warenbestand = -1;
        private int m_iSpalte_EAN_GTIN = -1;
        private int m_iSpalte_SKU = -1;
        private int m_iSpalte_HerstellerNr = -1;
        private int m_iSpalte_Hersteller_Marke = -1;
        private int m_iSpalte_VKPreis_Netto = -1;
        private int m_iSpalte_VKPreis_Brutto = -1;
        private int m_iSpalte_UVP_Brutto = -1;
        private int m_iSpalte_ArtikelKategorien = -1;
        private int m_iSpalte_Nettogewicht = -1;
        private int m_iSpalte_Gewichtseinheit = -1;
        private int m_iSpalte_Bruttogewicht = -1;
        private int m_iSpalte_Lieferdauer_Tage = -1;
        private int m_iSpalte_Volumen_m3 = -1;
        private int m_iSpalte_Laenge_cm = -1;
        private int m_iSpalte_Breite_cm = -1;
        private int m_iSpalte_Tiefe_cm = -1;
        private int m_iSpalte_Hoehe_cm = -1;
        /// <summary>
        /// Positions of up to AnzSpalten_Bild picture columns, indexed by picture number minus one.
        /// The array starts as zeros by language default, so ToAI_dorraTorDataExport resets every
        /// slot to -1 before the header is read; a slot left at -1 leaves that entry of
        /// shopArtikel.Bilder untouched.
        /// </summary>
        private int[] m_viSpalte_Bild = new int[AI_SelritiaShopArtikel.AnzSpalten_Bild]; // Bild1..Bild24
        private int m_iSpalte_VariantenAttribute = -1;
        private int m_iSpalte_Farben = -1;
        private int m_iSpalte_Groessen = -1;
        private int m_iSpalte_Saisonname = -1;
        private int m_iSpalte_FilialNr = -1;
        private int m_iSpalte_HauptwarengruppenName = -1;
        private int m_iSpalte_WarengruppenName = -1;
        private int m_iSpalte_MaterialName = -1;
        private int m_iSpalte_HerstellerFarbname = -1;
        private int m_iSpalte_Hauptwarengruppe = -1;
        private int m_iSpalte_Warengruppe = -1;

        /// <summary>
        /// Size runs filled by getListenGroessengangPruefung, keyed by an int, each value an
        /// ordered array of size texts. The conversion walks the keys in ascending order and
        /// reorders an article's sizes by the first run that contains all of them.
        /// </summary>
        private SortedList<int, string[]> m_slistGroessengangSortPruefung = new SortedList<int, string[]>();
        /// <summary>
        /// Written as text into every exported article's Mehrwertsteuersatz; no input column
        /// changes it.
        /// </summary>
        private double m_dMwStSatz = 19;

        /// <summary>
        /// Passed to getListenGroessengangPruefung together with the size-run configuration string.
        /// </summary>
        private int m_iMaxGroesse = AI_Einstellungen.MaxGroesse;

        // dorraTor-Mapping
        private SortedList<string, string> m_slistOR_LIEF;              // HerstellerNr, Lief
        /// <summary>
        /// Lookup caches for the five master tables. Each SortedList is recreated with an empty-key
        /// entry before the article loop and handed by ref, together with its List and DBDatei, to
        /// the GlobaleFunktionen mapping calls. After a non-empty supplier result the code reads
        /// m_slistOR_LIEF_GLN and m_slistOR_LIEF directly with the file's HerstellerNr as key, so
        /// it relies on the lookup having put that key there.
        /// </summary>
        private SortedList<string, string> m_slistOR_LIEF_GLN;          // HerstellerNr, GLN
        private List<string> m_listOR_LIEF;
        private SortedList<string, string> m_slistOR_FARB; // Farbcode, Farbe
        private List<string> m_listOR_FARB;
        private SortedList<string, string> m_slistOR_MAT; // MatCode, Mat
        private List<string> m_listOR_MAT;
        private SortedList<string, string> m_slistOR_SAIS; // SaisNr, Sais
        private List<string> m_listOR_SAIS;
        private SortedList<string, string> m_slistOR_WGRP; // WGrNr, WG
        private List<string> m_listOR_WGRP;
        /// <summary>
        /// Handles to the master tables. They are opened and selected only after the import file
        /// has been read, and closeDateien closes, disposes and nulls them.
        /// </summary>
        private DBDatei m_OR_FARB;
        private DBDatei m_OR_MAT;
        private DBDatei m_OR_LIEF;
        private DBDatei m_OR_SAIS;
        private DBDatei m_OR_WGRP;

        /// <summary>
        /// Holds the grouped articles: ListeArtikelNr4HIS_ZeilenNr maps each H-ArtikelNr to the
        /// line number of its first row, and ListeZeilenNrShopArtikel maps that line number to its
        /// AI_SelritiaShopArtikel. It is set to null at the start of each conversion and created on
        /// the first row that gets through validation, so null after reading means no usable row.
        /// </summary>
        private AI_SelritiaDataExport m_SelritiaData;

        private bool m_bTestModus;

        /// <summary>
        /// H-ArtikelNr values for which the too-many-sizes message has already been written. The
        /// list lives as long as the instance and is not cleared between conversions.
        /// </summary>
        private List<string> listHArtikelNr_FehlerAnzGroessen = new List<string>();

        /// <summary>
        /// Table handles are released through closeDateien only when disposing is true; m_bDisposed
        /// is set either way, so any later call does nothing.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (!m_bDisposed)
            {
                if (disposing)
                {
                    closeDateien();
                }

                m_bDisposed = true;
            }
        }

        /// <summary>
        /// Each of the five handles that is not null is closed if it reports isValid, then disposed
        /// and set to null. Because of the null checks the method can run more than once, as it
        /// does from the conversion's finally block and again from Dispose.
        /// </summary>
        public override void closeDateien()
        {
            if (m_OR_FARB != null)
            {
                if (m_OR_FARB.isValid()) m_OR_FARB.close();
                m_OR_FARB.Dispose();
                m_OR_FARB = null;
            }
            if (m_OR_MAT != null)
            {
                if (m_OR_MAT.isValid()) m_OR_MAT.close();
                m_OR_MAT.Dispose();
                m_OR_MAT = null;
            }
            if (m_OR_LIEF != null)
            {
                if (m_OR_LIEF.isValid()) m_OR_LIEF.close();
                m_OR_LIEF.Dispose();
                m_OR_LIEF = null;
            }
            if (m_OR_SAIS != null)
            {
                if (m_OR_SAIS.isValid()) m_OR_SAIS.close();
                m_OR_SAIS.Dispose();
                m_OR_SAIS = null;
            }
            if (m_OR_WGRP != null)
            {
                if (m_OR_WGRP.isValid()) m_OR_WGRP.close();
                m_OR_WGRP.Dispose();
                m_OR_WGRP = null;
            }
        }

        public void setTestModus(bool bTestModus)
        {
            m_bTestModus = bTestModus;
        }

        /// <summary>
        /// Converts strDateiname into orData and returns 0, -1 or -2. -1 comes from an invalid
        /// field mapping item or a missing file; -2 from a read failure, from a file without any
        /// usable row, or from a master table that cannot be opened. 0 is returned even when no
        /// article passes, in which case orData stays null, so callers must check orData as well.
        /// wait is advanced once per grouped article.
        /// </summary>
        public int ToAI_dorraTorDataExport(string strDateiname, string strUebergabeFirma, string strORProtokoll, out WelbeRen.AI_dorraTorDataExport orData, ref HISForm.Tools.AI_WaitForm wait)
        {
            orData = null;
            // Reformats the firm number to three digits, e.g. "7" becomes "007"; Convert.ToInt32
            // throws FormatException for non-numeric text and nothing in this method catches it.
            // The padded value is later written to ShopDaten.OR_Firma.
            strUebergabeFirma = String.Format("{0:D03}", Convert.ToInt32(strUebergabeFirma));

            // strFirmaIni is the suffix appended to the firm-specific ini keys
            // DORRATOR_FELDERMAPPING_, DORRATOR_GROESSENGANGSORTPRUEF_ and DORRATOR_ENCODING_, and
            // strIni is the ini file that every GetIni call below reads.
            string strFirmaIni = WelbeRen.AI_dorraTorExport.getUbergabeFirma_INI(strUebergabeFirma);
            string strIni = VelnoVan.GlobaleFunktionen.getIniDatei_HisImport("", strORProtokoll);

            SortedList<string, string> slistFelderMapping = new SortedList<string, string>();
            bool bMapping = true;
            // The field mapping is a comma-separated list of FIELD:SOURCE items and empty items
            // are dropped by the split. For example "HArtikelNr: sku+herstellerfarbname,
            // ISHOPBESCHREIBUNG:-" yields HARTIKELNR mapped to SKU+HERSTELLERFARBNAME and
            // ISHOPBESCHREIBUNG mapped to "-", since both halves are upper-cased and trimmed
            // separately.
            string[] strsConfig = MiroRoNET.GetIni("DORRATOR", String.Format("DORRATOR_FELDERMAPPING_{0}", strFirmaIni), "", strIni).Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
            int iConfig;
            string strConfig;
            string strConfigFeld;
            string strConfigMap;
            for (iConfig = 0; iConfig < strsConfig.Length; iConfig++)
            {
                strConfig = strsConfig[iConfig];
                // Items without a colon are passed over without a protocol entry.
                if (strConfig.Contains(":"))
                {
                    strConfigFeld = strConfig.Substring(0, strConfig.IndexOf(":")).ToUpper().Trim();
                    strConfigMap = strConfig.Substring(strConfig.IndexOf(":") + 1).ToUpper().Trim();

                    // A field named a second time, or an item whose source is empty after
                    // trimming, fails the whole mapping just like a source not allowed for that
                    // field.
                    if (!slistFelderMapping.ContainsKey(strConfigFeld) && strConfigMap != String.Empty)
                    {
                        // Allowed sources per field: the combined forms with +HERSTELLERFARBNAME
                        // only for HARTIKELNR, "-" only for the three text fields, and any unknown
                        // field name falls to default and fails.
                        switch (strConfigFeld)
                        {
                            case "HARTIKELNR":
                                bMapping =
                                    strConfigMap == "ARTIKELBEZ" || strConfigMap == "BESCHREIBUNG" || strConfigMap == "ARTIKELNR" || strConfigMap == "SKU" ||
                                    strConfigMap == "ARTIKELBEZ+HERSTELLERFARBNAME" || strConfigMap == "BESCHREIBUNG+HERSTELLERFARBNAME" ||
                                    strConfigMap == "ARTIKELNR+HERSTELLERFARBNAME" || strConfigMap == "SKU+HERSTELLERFARBNAME";
                                break;
                            case "FABRIKARTIKELNR":
                                bMapping = strConfigMap == "ARTIKELBEZ" || strConfigMap == "BESCHREIBUNG" || strConfigMap == "ARTIKELNR" || strConfigMap == "SKU";
                                break;
                            case "FABRIKBEZEICHNUNG":
                                bMapping = strConfigMap == "ARTIKELBEZ" || strConfigMap == "BESCHREIBUNG" || strConfigMap == "ARTIKELNR" || strConfigMap == "SKU" || strConfigMap == "-";
                                break;
                            case "ISHOPKURZBESCHREIBUNG":
                                bMapping = strConfigMap == "ARTIKELBEZ" || strConfigMap == "BESCHREIBUNG" || strConfigMap == "ARTIKELNR" || strConfigMap == "SKU" || strConfigMap == "-";
                                break;
                            case "ISHOPBESCHREIBUNG":
                                bMapping = strConfigMap == "ARTIKELBEZ" || strConfigMap == "BESCHREIBUNG" || strConfigMap == "ARTIKELNR" || strConfigMap == "SKU" || strConfigMap == "-";
                                break;
                            default:
                                bMapping = false;
                                break;
                        }
                    }
                    else bMapping = false;

                    // The first invalid item writes one protocol line and returns -1 before the
                    // import file is opened; items accepted before it are discarded with the local
                    // list.
                    if (bMapping) slistFelderMapping.Add(strConfigFeld, strConfigMap);
                    else
                    {
                        DBCode.Write_Prot(String.Format("Fehler in Feldermapping bei \"{0}\"!", strConfig), strORProtokoll, true);
                        return -1;
                    }
                }
            }

            // Unconfigured fields get defaults: both article numbers from ArtikelNr plus "_" plus
            // Hersteller-Farbname, Fabrikbezeichnung from Beschreibung, the short shop text from
            // Artikel-Bez., and the long shop text suppressed with "-". After this every key read
            // later by the indexer exists.
            if (!slistFelderMapping.ContainsKey("HARTIKELNR")) slistFelderMapping.Add("HARTIKELNR", "ARTIKELNR+HERSTELLERFARBNAME");
            if (!slistFelderMapping.ContainsKey("FABRIKARTIKELNR")) slistFelderMapping.Add("FABRIKARTIKELNR", "ARTIKELNR+HERSTELLERFARBNAME");
            if (!slistFelderMapping.ContainsKey("FABRIKBEZEICHNUNG")) slistFelderMapping.Add("FABRIKBEZEICHNUNG", "BESCHREIBUNG");
            if (!slistFelderMapping.ContainsKey("ISHOPKURZBESCHREIBUNG")) slistFelderMapping.Add("ISHOPKURZBESCHREIBUNG", "ARTIKELBEZ");
            if (!slistFelderMapping.ContainsKey("ISHOPBESCHREIBUNG")) slistFelderMapping.Add("ISHOPBESCHREIBUNG", "-");

            // The firm-specific size-run key is tried first; an empty value falls back to the same
            // key without firm suffix.
            string strGroessengangConfig = MiroRoNET.GetIni("DORRATOR", String.Format("DORRATOR_GROESSENGANGSORTPRUEF_{0}", strFirmaIni), "", strIni);
            if (strGroessengangConfig == String.Empty) // andere Sortierung
                strGroessengangConfig = MiroRoNET.GetIni("DORRATOR", "DORRATOR_GROESSENGANGSORTPRUEF", "", strIni);
            // Fills m_slistGroessengangSortPruefung by ref from the config string and
            // m_iMaxGroesse; the list is only read in the size reordering step per article.
            VelnoVan.GlobaleFunktionen.getListenGroessengangPruefung(strGroessengangConfig, m_iMaxGroesse, ref m_slistGroessengangSortPruefung);

            // The file test comes after the mapping test, so a bad mapping is reported even when
            // the file is also missing.
            if (!File.Exists(strDateiname))
            {
                DBCode.Write_Prot(String.Format("Importdatei {0} nicht gefunden!", strDateiname), strORProtokoll, true);
                return -1;
            }

            int i;
            // Resets every picture slot for this run; "pictures" and "BildN" header cells then set
            // them.
            for (i = 0; i < AI_SelritiaShopArtikel.AnzSpalten_Bild; i++)
                m_viSpalte_Bild[i] = -1;

            // Cleared so that articles from an earlier call on this instance are not mixed into
            // this run; the null test after reading depends on it.
            m_SelritiaData = null;
            string[] txtEintraege;
            int iSpaltenAnzahl = -1;
            int iZeilenNr = 0;
            Encoding decode;
            string strEncoding;
            try
            {
                // The file is decoded with Encoding.Default unless the firm's DORRATOR_ENCODING_
                // value is exactly "UTF-8"; the comparison is case-sensitive, so "utf-8" or any
                // other text keeps the default.
                decode = Encoding.Default;
                strEncoding = MiroRoNET.GetIni("DORRATOR", String.Format("DORRATOR_ENCODING_{0}", strFirmaIni), "", strIni);
                if (strEncoding == "UTF-8") decode = Encoding.UTF8;
                using (TextFieldParser parser = new TextFieldParser(strDateiname, decode))
                {
                    // Fields may be quoted, so a semicolon inside quotes stays part of the field;
                    // a line the parser cannot split raises MalformedLineException, which is
                    // handled per line below.
                    parser.HasFieldsEnclosedInQuotes = true;
                    parser.SetDelimiters(new string[] { ";" });
                    while (!parser.EndOfData)
                    {
                        if (iZeilenNr == 0)
                        {
                            try
                            {
                                iZeilenNr++;
                                txtEintraege = parser.ReadFields();
                                iSpaltenAnzahl = txtEintraege.Length;

                                for (i = 0; i < iSpaltenAnzahl; i++)
                                {
                                    // Header matching is exact and case-sensitive, with up to
                                    // three accepted spellings per column: a display label, an
                                    // English field name and an upper-case name. Cells that match
                                    // nothing are ignored.
                                    switch (txtEintraege[i])
                                    {
                                        case "Artikel-Bez.":
                                        case "name":
                                        case "ARTIKELBEZ":
                                            m_iSpalte_ArtikelBez = i;
                                            break;
                                        case "Beschreibung":
                                        case "detailDescription":
                                        case "BESCHREIBUNG":
                                            m_iSpalte_Beschreibung = i;
                                            break;
                                        case "Artikel-Nr.":
                                        case "matCode":
                                        case "ARTIKELNR":
                                            m_iSpalte_ArtikelNr = i;
                                            break;
                                        case "Warenbestand":
                                        case "stockItems":
                                        case "WARENBESTAND":
                                            m_iSpalte_Warenbestand = i;
                                            break;
                                        case "EAN/GTIN":
                                        case "gtin":
                                        case "EANGTIN":
                                            m_iSpalte_EAN_GTIN = i;
                                            break;
                                        case "SKU":
                                        case "sku":
                                            m_iSpalte_SKU = i;
                                            break;
                                        case "Hersteller-Nr.":
                                        case "manufacturerNumber":
                                        case "HERSTELLERNR":
                                            m_iSpalte_HerstellerNr = i;
                                            break;
                                        case "Hersteller/Marke":
                                        case "brand":
                                        case "HERSTELLERMARKE":
                                            m_iSpalte_Hersteller_Marke = i;
                                            break;
                                        case "VK-Preis Netto":
                                        case "salesPrice":
                                        case "VKPREISNETTO":
                                            m_iSpalte_VKPreis_Netto = i;
                                            break;
                                        case "VK-Preis Brutto":
                                        case "salesPriceGross":
                                        case "VKPREISBRUTTO":
                                            m_iSpalte_VKPreis_Brutto = i;
                                            break;
                                        case "UVP-Brutto":
                                        case "rrp":
                                        case "UVPBRUTTO":
                                            m_iSpalte_UVP_Brutto = i;
                                            break;
                                        case "Artikel-Kategorien":
                                        case "categories":
                                        case "ARTIKELKATEGORIEN":
                                            m_iSpalte_ArtikelKategorien = i;
                                            break;
                                        case "Nettogewicht":
                                        case "netWeight":
                                        case "NETTOGEWICHT":
                                            m_iSpalte_Nettogewicht = i;
                                            break;
                                        case "Gewichtseinheit":
                                        case "netWeightUnit":
                                        case "GEWICHTSEINHEIT":
                                            m_iSpalte_Gewichtseinheit = i;
                                            break;
                                        case "Bruttogewicht":
                                        case "grossWeight":
                                        case "BRUTTOGEWICHT":
                                            m_iSpalte_Bruttogewicht = i;
                                            break;
                                        case "Lieferdauer (Tage)":
                                        case "deliveryDays":
                                        case "LIEFERDAUERTAGE":
                                            m_iSpalte_Lieferdauer_Tage = i;
                                            break;
                                        case "Volumen m3":
                                        case "volume":
                                        case "VOLOUMENM3":
                                            m_iSpalte_Volumen_m3 = i;
                                            break;
                                        case "Länge cm":
                                        case "length":
                                        case "LAENGECM":
                                            m_iSpalte_Laenge_cm = i;
                                            break;
                                        case "Breite cm":
                                        case "width":
                                        case "BREITECM":
                                            m_iSpalte_Breite_cm = i;
                                            break;
                                        case "Tiefe cm":
                                        case "depth":
                                        case "TIEFECM":
                                            m_iSpalte_Tiefe_cm = i;
                                            break;
                                        case "Höhe cm":
                                        case "height":
                                        case "HOEHECM":
                                            m_iSpalte_Hoehe_cm = i;
                                            break;
                                        case "Varianten-Attribute":
                                        case "variant_attributes":
                                        case "VARIANTENATTRIBUTE":
                                            m_iSpalte_VariantenAttribute = i;
                                            break;
                                        case "Farben":
                                        case "Farbe":
                                        case "FARBE":
                                            m_iSpalte_Farben = i;
                                            break;
                                        case "Größen":
                                        case "Größe":
                                        case "GROESSE":
                                            m_iSpalte_Groessen = i;
                                            break;
                                        case "Saisonname":
                                        case "SAISONNAME":
                                            m_iSpalte_Saisonname = i;
                                            break;
                                        case "Filial Nr.":
                                        case "FILIALNR":
                                            m_iSpalte_FilialNr = i;
                                            break;
                                        case "Hauptwarengruppen Name":
                                        case "HAUPTWARENGRUPPENNAME":
                                            m_iSpalte_HauptwarengruppenName = i;
                                            break;
                                        case "Warengruppen Name":
                                        case "WARENGRUPPENNAME":
                                            m_iSpalte_WarengruppenName = i;
                                            break;
                                        case "Material Name":
                                        case "MATERIALNAME":
                                            m_iSpalte_MaterialName = i;
                                            break;
                                        case "Hersteller-Farbname":
                                        case "HERSTELLERFARBNAME":
                                            m_iSpalte_HerstellerFarbname = i;
                                            break;
                                        case "Hauptwarengruppe":
                                        case "HAUPTWARENGRUPPE":
                                            m_iSpalte_Hauptwarengruppe = i;
                                            break;
                                        case "Warengruppe":
                                        case "WARENGRUPPE":
                                            m_iSpalte_Warengruppe = i;
                                            break;
                                        // Each "pictures" header takes the next free picture slot,
                                        // so repeated pictures columns fill slots 0, 1, 2 in
                                        // header order, and once all AnzSpalten_Bild slots are
                                        // used further ones are ignored. A slot already taken by
                                        // an earlier BildN header is skipped.
                                        case "pictures":
                                            for (int k = 0; k < AI_SelritiaShopArtikel.AnzSpalten_Bild; k++)
                                            {
                                                if (m_viSpalte_Bild[k] == -1)
                                                {
                                                    m_viSpalte_Bild[k] = i;
                                                    break;
                                                }
                                            }
                                            break;
                                        default:
                                            // Headers starting with Bild or BILD carry their
                                            // picture number after the first four characters, e.g.
                                            // "Bild3" sets slot 2. Text that is not a number, or a
                                            // number outside the slot range, leaves the header
                                            // unused, either through the range test or through the
                                            // empty catch.
                                            if (txtEintraege[i].StartsWith("Bild") || txtEintraege[i].StartsWith("BILD"))
                                            {
                                                try
                                                {
                                                    int iBildNr = System.Convert.ToInt32(txtEintraege[i].Substring(4));
                                                    if (iBildNr >= 0 && iBildNr <= AI_SelritiaShopArtikel.AnzSpalten_Bild) m_viSpalte_Bild[iBildNr - 1] = i;
                                                }
                                                catch { }
                                            }
                                            break;
                                    }
                                }
                            }
                            catch (MalformedLineException e)
                            {
                                // A malformed header line is logged and the loop goes on;
                                // iZeilenNr is already 1 at this point, so the next line is
                                // handled as a data row.
                                DBCode.Write_Prot(String.Format("Fehler in Zeile {0}: Falsches CSV-Format: {1}", iZeilenNr, e.Message), strORProtokoll, true);
                                continue;
                            }
                        }
                        else
                        {
                            try
                            {
                                // A malformed data line is logged with its number and skipped; the
                                // counter was raised first, so the skipped line still counts in
                                // later numbers.
                                iZeilenNr++;
                                txtEintraege = parser.ReadFields();
                            }
                            catch (MalformedLineException e)
                            {
                                DBCode.Write_Prot(String.Format("Fehler in Zeile {0}: Falsches CSV-Format: {1}", iZeilenNr, e.Message), strORProtokoll, true);
                                continue;
                            }

                            // Rows with fewer fields than the header are skipped without a
                            // protocol entry; longer rows are accepted and their extra fields
                            // ignored.
                            if (txtEintraege.Length >= iSpaltenAnzahl)
                            {
                                // Any exception while handling one row is swallowed by the empty
                                // catch at the end, so that row is dropped without a protocol
                                // entry while reading continues.
                                try
                                {
                                    // Checks run in column order and stop at the first failure, so
                                    // a rejected row logs exactly one message. Artikel-Bez.,
                                    // Beschreibung, Artikel-Nr., SKU, Filial Nr., Farbe,
                                    // Hersteller-Farbname, Größe and EAN/GTIN must all exist as
                                    // columns; if one is missing from the header, every data row
                                    // with enough fields is logged and skipped.
                                    string strArtikelBez = "";
                                    string strBeschreibung = "";
                                    string strArtikelNr = "";
                                    string strSKU = "";
                                    string strFilial = "";
                                    string strFarbe = "";
                                    string strHerstellerFarbname = "";
                                    string strGroesse = "";
                                    string strEAN = "";
                                    string strHArtikelNr = "";

                                    // For the four identifier columns an empty value rejects the
                                    // row only when the HARTIKELNR or FABRIKARTIKELNR mapping
                                    // starts with that source, so "ARTIKELNR+HERSTELLERFARBNAME"
                                    // counts as using ARTIKELNR while an empty SKU passes with the
                                    // default mapping.
                                    if (m_iSpalte_ArtikelBez > -1)
                                    {
                                        strArtikelBez = txtEintraege[m_iSpalte_ArtikelBez];
                                        if ((slistFelderMapping["HARTIKELNR"].StartsWith("ARTIKELBEZ") || slistFelderMapping["FABRIKARTIKELNR"].StartsWith("ARTIKELBEZ")) && strArtikelBez == String.Empty)
                                        {
                                            DBCode.Write_Prot(String.Format("Fehler in Zeile {0}: Spalte \"Artikel-Bez.\" leer", iZeilenNr), strORProtokoll, true);
                                            continue;
                                        }
                                    }
                                    else
                                    {
                                        DBCode.Write_Prot(String.Format("Fehler in Zeile {0}: Spalte \"Artikel-Bez.\" nicht vorhanden", iZeilenNr), strORProtokoll, true);
                                        continue;
                                    }

                                    if (m_iSpalte_Beschreibung > -1)
                                    {
                                        strBeschreibung = txtEintraege[m_iSpalte_Beschreibung];
                                        if ((slistFelderMapping["HARTIKELNR"].StartsWith("BESCHREIBUNG") || slistFelderMapping["FABRIKARTIKELNR"].StartsWith("BESCHREIBUNG")) && strBeschreibung == String.Empty)
                                        {
                                            DBCode.Write_Prot(String.Format("Fehler in Zeile {0}: Spalte \"Beschreibung\" leer", iZeilenNr), strORProtokoll, true);
                                            continue;
                                        }
                                    }
                                    else
                                    {
                                        DBCode.Write_Prot(String.Format("Fehler in Zeile {0}: Spalte \"Beschreibung\" nicht vorhanden", iZeilenNr), strORProtokoll, true);
                                        continue;
                                    }

                                    if (m_iSpalte_ArtikelNr > -1)
                                    {
                                        strArtikelNr = txtEintraege[m_iSpalte_ArtikelNr];
                                        if ((slistFelderMapping["HARTIKELNR"].StartsWith("ARTIKELNR") || slistFelderMapping["FABRIKARTIKELNR"].StartsWith("ARTIKELNR")) && strArtikelNr == String.Empty)
                                        {
                                            DBCode.Write_Prot(String.Format("Fehler in Zeile {0}: Spalte \"Artikel-Nr.\" leer", iZeilenNr), strORProtokoll, true);
                                            continue;
                                        }
                                    }
                                    else
                                    {
                                        DBCode.Write_Prot(String.Format("Fehler in Zeile {0}: Spalte \"Artikel-Nr.\" nicht vorhanden", iZeilenNr), strORProtokoll, true);
                                        continue;
                                    }

                                    if (m_iSpalte_SKU > -1)
                                    {
                                        strSKU = txtEintraege[m_iSpalte_SKU];
                                        if ((slistFelderMapping["HARTIKELNR"].StartsWith("SKU") || slistFelderMapping["FABRIKARTIKELNR"].StartsWith("SKU")) && strSKU == String.Empty)
                                        {
                                            DBCode.Write_Prot(String.Format("Fehler in Zeile {0}: Spalte \"SKU\" leer", iZeilenNr), strORProtokoll, true);
                                            continue;
                                        }
                                    }
                                    else
                                    {
                                        DBCode.Write_Prot(String.Format("Fehler in Zeile {0}: Spalte \"SKU\" nicht vorhanden", iZeilenNr), strORProtokoll, true);
                                        continue;
                                    }

                                    // Filial numbers are left-padded with zeros to three
                                    // characters, e.g. "7" becomes "007", while longer values stay
                                    // as they are; the result is the stock key for this row.
                                    if (m_iSpalte_FilialNr > -1)
                                        strFilial = txtEintraege[m_iSpalte_FilialNr].PadLeft(3, '0');
                                    else
                                    {
                                        DBCode.Write_Prot(String.Format("Fehler in Zeile {0}: Spalte \"Filial Nr.\" nicht vorhanden", iZeilenNr), strORProtokoll, true);
                                        continue;
                                    }

                                    // Farbe must exist as a column but may be empty here; an empty
                                    // colour is handled later by the colour lookup, which logs it
                                    // as missing in the file.
                                    if (m_iSpalte_Farben > -1)
                                        strFarbe = txtEintraege[m_iSpalte_Farben];
                                    else
                                    {
                                        DBCode.Write_Prot(String.Format("Fehler in Zeile {0}: Spalte \"Farbe\" nicht vorhanden", iZeilenNr), strORProtokoll, true);
                                        continue;
                                    }

                                    // Unlike the identifier columns, Hersteller-Farbname is
                                    // required non-empty for every row, whatever the mapping says.
                                    if (m_iSpalte_HerstellerFarbname > -1)
                                    {
                                        strHerstellerFarbname = txtEintraege[m_iSpalte_HerstellerFarbname];
                                        if (strHerstellerFarbname == String.Empty)
                                        {
                                            DBCode.Write_Prot(String.Format("Fehler in Zeile {0}: Spalte \"Hersteller-Farbname\" leer", iZeilenNr), strORProtokoll, true);
                                            continue;
                                        }
                                    }
                                    else
                                    {
                                        DBCode.Write_Prot(String.Format("Fehler in Zeile {0}: Spalte \"Hersteller-Farbname\" nicht vorhanden", iZeilenNr), strORProtokoll, true);
                                        continue;
                                    }

                                    // An empty size becomes "-", so rows without a size still get
                                    // a size slot and pass the later empty-size check.
                                    if (m_iSpalte_Groessen > -1)
                                    {
                                        strGroesse = txtEintraege[m_iSpalte_Groessen];
                                        if (strGroesse == String.Empty) strGroesse = "-";
                                    }
                                    else
                                    {
                                        DBCode.Write_Prot(String.Format("Fehler in Zeile {0}: Spalte \"Größe\" nicht vorhanden", iZeilenNr), strORProtokoll, true);
                                        continue;
                                    }

                                    // The EAN is required on every row because it selects the size
                                    // slot inside the article below.
                                    if (m_iSpalte_EAN_GTIN > -1)
                                    {
                                        strEAN = txtEintraege[m_iSpalte_EAN_GTIN];
                                        if (strEAN == String.Empty)
                                        {
                                            DBCode.Write_Prot(String.Format("Fehler in Zeile {0}: Spalte \"EAN/GTIN\" leer", iZeilenNr), strORProtokoll, true);
                                            continue;
                                        }
                                    }
                                    else
                                    {
                                        DBCode.Write_Prot(String.Format("Fehler in Zeile {0}: Spalte \"EAN/GTIN\" nicht vorhanden", iZeilenNr), strORProtokoll, true);
                                        continue;
                                    }

                                    // Builds the grouping key. With the default mapping, ArtikelNr
                                    // "4711" and Hersteller-Farbname "navy" give "4711_navy", so
                                    // each manufacturer colour of a model becomes its own article.
                                    switch (slistFelderMapping["HARTIKELNR"])
                                    {
                                        case "ARTIKELBEZ":
                                            strHArtikelNr = strArtikelBez;
                                            break;
                                        case "ARTIKELBEZ+HERSTELLERFARBNAME":
                                            strHArtikelNr = strArtikelBez + "_" + strHerstellerFarbname;
                                            break;
                                        case "BESCHREIBUNG":
                                            strHArtikelNr = strBeschreibung;
                                            break;
                                        case "BESCHREIBUNG+HERSTELLERFARBNAME":
                                            strHArtikelNr = strBeschreibung + "_" + strHerstellerFarbname;
                                            break;
                                        case "ARTIKELNR":
                                            strHArtikelNr = strArtikelNr;
                                            break;
                                        case "ARTIKELNR+HERSTELLERFARBNAME":
                                            strHArtikelNr = strArtikelNr + "_" + strHerstellerFarbname;
                                            break;
                                        case "SKU":
                                            strHArtikelNr = strSKU;
                                            break;
                                        case "SKU+HERSTELLERFARBNAME":
                                            strHArtikelNr = strSKU + "_" + strHerstellerFarbname;
                                            break;
                                        default:
                                            DBCode.Write_Prot(String.Format("Fehler in Zeile {0}: H-ArtikelNr konnte nicht ermittelt werden", iZeilenNr), strORProtokoll, true);
                                            continue;
                                    }

                                    AI_SelritiaShopArtikel shopArtikel;


                                    // A key seen before reuses the article built from its first
                                    // row; only that first row's article-level values such as
                                    // names, supplier, groups and pictures are kept, and later
                                    // rows contribute sizes, prices and stock.
                                    if (m_SelritiaData != null && m_SelritiaData.ListeArtikelNr4HIS_ZeilenNr != null
                                        && m_SelritiaData.ListeArtikelNr4HIS_ZeilenNr.ContainsKey(strHArtikelNr))
                                    {
                                        shopArtikel = m_SelritiaData.ListeZeilenNrShopArtikel[m_SelritiaData.ListeArtikelNr4HIS_ZeilenNr[strHArtikelNr]];
                                        // Once AnzGroessenMax sizes are filled, further rows with a
                                        // new EAN for this key are dropped. The protocol message is
                                        // written only once per key.
                                        if (shopArtikel.AnzahlGroessen == AI_SelritiaShopArtikel.AnzGroessenMax
                                            && Array.IndexOf(shopArtikel.EAN_GTIN, strEAN) == -1)
                                        {
                                            if (!listHArtikelNr_FehlerAnzGroessen.Contains(strHArtikelNr))
                                            {
                                                // Meldung nur einmal pro H-ArtikelNr
                                                DBCode.Write_Prot(String.Format("Für H-ArtikelNr {0} wurden zu viele Größen gemeldet. Es können maximal {1} Größen übernommen werden. Weitere Größen werden nicht verarbeitet.",
                                                    strHArtikelNr, AI_SelritiaShopArtikel.AnzGroessenMax), strORProtokoll, true);
                                                listHArtikelNr_FehlerAnzGroessen.Add(strHArtikelNr);
                                            }
                                            continue;
                                        }
                                        // Als neue (bisher nicht verwendete) Größe eintragen
                                    }
                                    else
                                    {
                                        // First row of a key: copies the article-level columns
                                        // that exist in the header; missing optional columns leave
                                        // the AI_SelritiaShopArtikel defaults in place.
                                        shopArtikel = new AI_SelritiaShopArtikel();
                                        shopArtikel.ArtikelNr4HIS = strHArtikelNr;
                                        shopArtikel.ArtikelBez = strArtikelBez;
                                        shopArtikel.Beschreibung = strBeschreibung;
                                        shopArtikel.ArtikelNr = strArtikelNr;
                                        shopArtikel.SKU = strSKU;
                                        shopArtikel.Farbe = strFarbe;
                                        shopArtikel.HerstellerFarbname = strHerstellerFarbname;
                                        if (m_iSpalte_HerstellerNr > -1) shopArtikel.HerstellerNr = txtEintraege[m_iSpalte_HerstellerNr];
                                        if (m_iSpalte_Hersteller_Marke > -1) shopArtikel.Hersteller_Marke = txtEintraege[m_iSpalte_Hersteller_Marke];
                                        if (m_iSpalte_ArtikelKategorien > -1) shopArtikel.ArtikelKategorien = txtEintraege[m_iSpalte_ArtikelKategorien];
                                        if (m_iSpalte_Nettogewicht > -1) shopArtikel.Nettogewicht = txtEintraege[m_iSpalte_Nettogewicht];
                                        if (m_iSpalte_Gewichtseinheit > -1) shopArtikel.Gewichtseinheit = txtEintraege[m_iSpalte_Gewichtseinheit];
                                        if (m_iSpalte_Bruttogewicht > -1) shopArtikel.Bruttogewicht = txtEintraege[m_iSpalte_Bruttogewicht];
                                        if (m_iSpalte_Lieferdauer_Tage > -1) shopArtikel.Lieferdauer_Tage = txtEintraege[m_iSpalte_Lieferdauer_Tage];
                                        if (m_iSpalte_Volumen_m3 > -1) shopArtikel.Volumen_m3 = txtEintraege[m_iSpalte_Volumen_m3];
                                        if (m_iSpalte_Laenge_cm > -1) shopArtikel.Laenge_cm = txtEintraege[m_iSpalte_Laenge_cm];
                                        if (m_iSpalte_Breite_cm > -1) shopArtikel.Breite_cm = txtEintraege[m_iSpalte_Breite_cm];
                                        if (m_iSpalte_Tiefe_cm > -1) shopArtikel.Tiefe_cm = txtEintraege[m_iSpalte_Tiefe_cm];
                                        if (m_iSpalte_Hoehe_cm > -1) shopArtikel.Hoehe_cm = txtEintraege[m_iSpalte_Hoehe_cm];
                                        if (m_iSpalte_Saisonname > -1) shopArtikel.Saisonname = txtEintraege[m_iSpalte_Saisonname];
                                        if (m_iSpalte_HauptwarengruppenName > -1) shopArtikel.HauptwarengruppenName = txtEintraege[m_iSpalte_HauptwarengruppenName];
                                        if (m_iSpalte_WarengruppenName > -1) shopArtikel.WarengruppenName = txtEintraege[m_iSpalte_WarengruppenName];
                                        if (m_iSpalte_MaterialName > -1) shopArtikel.MaterialName = txtEintraege[m_iSpalte_MaterialName];
                                        if (m_iSpalte_Hauptwarengruppe > -1) shopArtikel.Hauptwarengruppe = txtEintraege[m_iSpalte_Hauptwarengruppe];
                                        if (m_iSpalte_Warengruppe > -1) shopArtikel.Warengruppe = txtEintraege[m_iSpalte_Warengruppe];
                                        for (i = 0; i < AI_SelritiaShopArtikel.AnzSpalten_Bild; i++)
                                            if (m_viSpalte_Bild[i] > -1) shopArtikel.Bilder[i] = txtEintraege[m_viSpalte_Bild[i]];
                                    }

                                    int iDeltaIndex;
                                    double fWbdb;
                                    int iWbdb;
                                    // Size slot selection by EAN. A known EAN reuses its slot, so
                                    // a later row with the same EAN, e.g. for another Filial, only
                                    // adds stock and its size and prices are ignored; a new EAN
                                    // takes the next slot. Example: rows EAN A for 001, EAN B for
                                    // 001, EAN A for 002 give slots 0 = A and 1 = B, with stock
                                    // 001 = [qA, qB] and 002 = [qA2, 0].
                                    if (shopArtikel.AnzahlGroessen > 0 && Array.IndexOf(shopArtikel.EAN_GTIN, strEAN) > -1)
                                    {
                                        // in Orchestrator gibt es keine Varianten zu strGroesse mit gleicher EAN
                                        iDeltaIndex = Array.IndexOf(shopArtikel.EAN_GTIN, strEAN);
                                    }
                                    else
                                    { // neue Größe
                                        // AnzahlGroessen is raised first and the new slot is the
                                        // old count. EAN_GTIN is filled from the same column as
                                        // strEAN, so later rows with this EAN find the slot.
                                        i = shopArtikel.AnzahlGroessen++;
                                        iDeltaIndex = shopArtikel.AnzahlGroessen - 1;
                                        if (m_iSpalte_EAN_GTIN > -1) shopArtikel.EAN_GTIN[iDeltaIndex] = txtEintraege[m_iSpalte_EAN_GTIN];
                                        if (m_iSpalte_VKPreis_Netto > -1) shopArtikel.VKPreis_Netto[iDeltaIndex] = txtEintraege[m_iSpalte_VKPreis_Netto];
                                        if (m_iSpalte_VKPreis_Brutto > -1) shopArtikel.VKPreis_Brutto[iDeltaIndex] = txtEintraege[m_iSpalte_VKPreis_Brutto];
                                        if (m_iSpalte_UVP_Brutto > -1) shopArtikel.UVP_Brutto[iDeltaIndex] = txtEintraege[m_iSpalte_UVP_Brutto];
                                        shopArtikel.Groessen[iDeltaIndex] = strGroesse;

                                    }

                                    // Stock is parsed with double.TryParse in the current culture
                                    // and unparsable text counts as 0. Convert.ToInt32 rounds to
                                    // the nearest integer with halves to even, and negatives are
                                    // clamped to 0: a parsed 3.7 gives 4, 2.5 gives 2, -2 gives 0.
                                    // A repeated EAN for the same Filial overwrites its quantity;
                                    // it does not add.
                                    if (m_iSpalte_Warenbestand > -1)
                                    {
                                        fWbdb = 0;
                                        double.TryParse(txtEintraege[m_iSpalte_Warenbestand], out fWbdb);
                                        iWbdb = Math.Max(Convert.ToInt32(fWbdb), 0);
                                        // Each Filial key gets a zero-filled array of
                                        // AnzGroessenMax entries on first use, so sizes without a
                                        // row for that Filial hold 0.
                                        if (!shopArtikel.Warenbestand.ContainsKey(strFilial)) shopArtikel.Warenbestand.Add(strFilial, new int[AI_SelritiaShopArtikel.AnzGroessenMax]);
                                        shopArtikel.Warenbestand[strFilial][iDeltaIndex] = iWbdb;
                                    }

                                    // The container is created on the first row that reaches this
                                    // point; Update is set to false here, and that value becomes
                                    // the export's Update flag.
                                    if (m_SelritiaData == null)
                                    {
                                        m_SelritiaData = new AI_SelritiaDataExport();
                                        m_SelritiaData.Update = false;
                                    }
                                    // Only a key's first row registers it, under that row's line
                                    // number, so an article is stored once however many rows it
                                    // has.
                                    if (!m_SelritiaData.ListeArtikelNr4HIS_ZeilenNr.ContainsKey(strHArtikelNr))
                                    {
                                        m_SelritiaData.ListeArtikelNr4HIS_ZeilenNr.Add(strHArtikelNr, iZeilenNr);
                                        m_SelritiaData.ListeZeilenNrShopArtikel.Add(iZeilenNr, shopArtikel);
                                    }
                                }
                                catch (Exception)
                                { }
                            }
                        }
                    }
                }
            }
            catch
            {
                // Any exception not caught per line, e.g. the file cannot be opened or read, ends
                // the conversion with -2.
                DBCode.Write_Prot(String.Format("Importdatei {0} konnte nicht serialisiert werden!", strDateiname), strORProtokoll, true);
                return -2;
            }

            // No row got through; this also covers an empty or header-only file.
            if (m_SelritiaData == null)
            {
                DBCode.Write_Prot(String.Format("Importdatei {0} enthält keine gültigen Artikeldaten!", strDateiname), strORProtokoll, true);
                return -2;
            }

            List<WelbeRen.AI_dorraTorArtikel> dorraTorArtikelListe = new List<WelbeRen.AI_dorraTorArtikel>();
            List<WelbeRen.AI_dorraTorArtikelLoeschen> dorraTorArtikelLoeschenListe = new List<WelbeRen.AI_dorraTorArtikelLoeschen>();
            WelbeRen.AI_dorraTorArtikel actArtikel; // akt. verarbeiteter Artikel

            // Range of 1-based size indices of the current article, reset per article; iBisGrIndex
            // is the provisional end of each new price group.
            uint iVonGrIndex = 0;
            uint iBisGrIndex = 0;

            bool bUpdate = m_SelritiaData.Update;

            // The lookup caches are rebuilt for every conversion, each seeded with an empty key;
            // the material cache maps it to "0", the others to an empty string.
            m_slistOR_LIEF = new SortedList<string, string>(); m_slistOR_LIEF.Add("", ""); m_slistOR_LIEF_GLN = new SortedList<string, string>(); m_slistOR_LIEF_GLN.Add("", ""); m_listOR_LIEF = new List<string>();
            m_slistOR_FARB = new SortedList<string, string>(); m_slistOR_FARB.Add("", ""); m_listOR_FARB = new List<string>();
            m_slistOR_MAT = new SortedList<string, string>(); m_slistOR_MAT.Add("", "0"); m_listOR_MAT = new List<string>();
            m_slistOR_SAIS = new SortedList<string, string>(); m_slistOR_SAIS.Add("", ""); m_listOR_SAIS = new List<string>();
            m_slistOR_WGRP = new SortedList<string, string>(); m_slistOR_WGRP.Add("", ""); m_listOR_WGRP = new List<string>();

            // The five tables are opened and selected in this order, and the first failure is
            // logged with the table name and returns -2. This runs after parsing, so file errors
            // are reported without opening any table.
            m_OR_FARB = new DBDatei("OR_FARB");
            if (!m_OR_FARB.isValid() || m_OR_FARB.select("OR_FARB") != DBCode.__r4success)
            {
                DBCode.Write_Prot(String.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "OR_FARB"), strORProtokoll, true);
                return -2;
            }
            m_OR_MAT = new DBDatei("OR_MAT");
            if (!m_OR_MAT.isValid() || m_OR_MAT.select("OR_MAT") != DBCode.__r4success)
            {
                DBCode.Write_Prot(String.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "OR_MAT"), strORProtokoll, true);
                return -2;
            }
            m_OR_LIEF = new DBDatei("OR_LIEF");
            if (!m_OR_LIEF.isValid() || m_OR_LIEF.select("OR_LIEF") != DBCode.__r4success)
            {
                DBCode.Write_Prot(String.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "OR_LIEF"), strORProtokoll, true);
                return -2;
            }
            m_OR_SAIS = new DBDatei("OR_SAIS");
            if (!m_OR_SAIS.isValid() || m_OR_SAIS.select("OR_SAIS") != DBCode.__r4success)
            {
                DBCode.Write_Prot(String.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "OR_SAIS"), strORProtokoll, true);
                return -2;
            }
            m_OR_WGRP = new DBDatei("OR_WGRP");
            if (!m_OR_WGRP.isValid() || m_OR_WGRP.select("OR_WGRP") != DBCode.__r4success)
            {
                DBCode.Write_Prot(String.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "OR_WGRP"), strORProtokoll, true);
                return -2;
            }

            // An exception escaping the per-article catch is logged once and ends the article
            // loop; orData is only assigned after the loop, so it stays null while the method
            // still returns 0.
            try
            {
                // Per-article work lists, cleared before each article: stock lists by Filial key,
                // sale and purchase prices by 1-based size index, and price groups by group
                // number. Being SortedLists, they yield their values in ascending key order for
                // the export arrays.
                SortedList<string, List<WelbeRen.AI_dorraTorArtikelBestand>> listBestand = new SortedList<string, List<WelbeRen.AI_dorraTorArtikelBestand>>();
                SortedList<int, WelbeRen.AI_dorraTorArtikelVKPreis> listVKPreis = new SortedList<int, WelbeRen.AI_dorraTorArtikelVKPreis>();
                SortedList<int, string> listEKPreis = new SortedList<int, string>();
                SortedList<int, WelbeRen.AI_dorraTorArtikelPreisgruppe> listPreisgruppe = new SortedList<int, WelbeRen.AI_dorraTorArtikelPreisgruppe>();
                iVonGrIndex = 0;
                iBisGrIndex = 0;

                int iGrIndex;
                int iPreisgruppe;
                bool bArtikelOK;

                SortedList<string, string> lisFehlendInHIS = new SortedList<string, string>();

                // Season number used when an article has no Saisonname and the season lookup
                // returns empty.
                string strKeinMapping_SaisonNr = MiroRoNET.GetIni("DORRATOR", "DORRATOR_SAISONNR_UNBEKANNT", "", strIni);
                string strLiefNr;
                string strWgrNr;
                string strFarbe;
                string strMat;
                string strSaisonNr = "0";

                // The wait form range is the number of grouped articles, at least 1, and it is
                // stepped once per article inside the loop, including articles that are skipped.
                int iWaitValue = 1;
                int iWaitCounter = 0;
                int iWaitCounterLimit = m_SelritiaData.ListeZeilenNrShopArtikel.Values.Count;
                iWaitValue = VelnoVan.GlobaleFunktionen.getWaitStep(iWaitCounterLimit);
                wait.setRange(0, Math.Max(iWaitCounterLimit, 1), iWaitValue);
                wait.Value = wait.Minimum;

                // Each article passes three filters in turn: stock, then the master-data lookups,
                // then required per-size values. Every rejection writes a protocol line and moves
                // on to the next article.
                foreach (AI_SelritiaShopArtikel actShopArtikel in m_SelritiaData.ListeZeilenNrShopArtikel.Values)
                {
                    VelnoVan.GlobaleFunktionen.WaitStepIt(ref wait, iWaitValue, ref iWaitCounter);

                    // Drops Filial keys with no positive stock in any used size. Example: {"001":
                    // [0, 0], "002": [0, 1]} keeps only 002. The keys are collected first and
                    // removed after the enumeration rather than during it.
                    List<string> lwbstandDelKey = new List<string>();
                    foreach (KeyValuePair<string, int[]> warenbListElem in actShopArtikel.Warenbestand)
                    {
                        bool bWarenbListElemOK = false;
                        i = 0;
                        while (i < actShopArtikel.AnzahlGroessen)
                        {
                            if (warenbListElem.Value[i] > 0) bWarenbListElemOK = true;
                            i++;
                        }
                        if (!bWarenbListElemOK && !lwbstandDelKey.Contains(warenbListElem.Key))
                            lwbstandDelKey.Add(warenbListElem.Key);
                    }
                    foreach (string delKey in lwbstandDelKey)
                    {
                        actShopArtikel.Warenbestand.Remove(delKey);
                    }

                    // An article with no remaining Filial is skipped before any master table is
                    // queried.
                    if (actShopArtikel.Warenbestand.Count == 0)
                    {
                        DBCode.Write_Prot(String.Format("Artikel {0} wird übersprungen, da kein ausreichender Bestand übermittelt wurde!", actShopArtikel.ArtikelInfo), strORProtokoll, true);
                        continue;
                    }

                    // First pass: all five lookups run with false as last argument, and each "#"
                    // result is recorded under its category. If anything is recorded, one combined
                    // message from getTextStammdatenKeinMapping is written and the article is
                    // skipped, so all missing master entries of an article appear in a single
                    // line.
                    lisFehlendInHIS.Clear();

                    strLiefNr = VelnoVan.GlobaleFunktionen.getMappingLieferant(strUebergabeFirma, actShopArtikel.HerstellerNr, actShopArtikel.Hersteller_Marke, ref m_OR_LIEF, ref m_slistOR_LIEF, ref m_slistOR_LIEF_GLN, ref m_listOR_LIEF, false);
                    if (strLiefNr == "#") lisFehlendInHIS.Add("Lieferant", actShopArtikel.HerstellerNr + " " + actShopArtikel.Hersteller_Marke);
                    strWgrNr = VelnoVan.GlobaleFunktionen.getMappingWarengruppe(strUebergabeFirma, actShopArtikel.Hauptwarengruppe + "-" + actShopArtikel.Warengruppe,
                        actShopArtikel.HauptwarengruppenName + " " + actShopArtikel.WarengruppenName, ref m_OR_WGRP, ref m_slistOR_WGRP, ref m_listOR_WGRP, false);
                    if (strWgrNr == "#") lisFehlendInHIS.Add("WG", actShopArtikel.Hauptwarengruppe + "-" + actShopArtikel.Warengruppe + " " + actShopArtikel.HauptwarengruppenName + " " + actShopArtikel.WarengruppenName);

                    strFarbe = VelnoVan.GlobaleFunktionen.getMappingFarbe(strUebergabeFirma, "", actShopArtikel.Farbe, ref m_OR_FARB, ref m_slistOR_FARB, ref m_listOR_FARB, false);
                    if (strFarbe == "#") lisFehlendInHIS.Add("Farbe", actShopArtikel.Farbe);
                    strMat = VelnoVan.GlobaleFunktionen.getMappingMaterial(strUebergabeFirma, "", actShopArtikel.MaterialName, ref m_OR_MAT, ref m_slistOR_MAT, ref m_listOR_MAT, false);
                    if (strMat == "#") lisFehlendInHIS.Add("Material", actShopArtikel.MaterialName);
                    strSaisonNr = VelnoVan.GlobaleFunktionen.getMappingSaison(strUebergabeFirma, "", actShopArtikel.Saisonname, ref m_OR_SAIS, ref m_slistOR_SAIS, ref m_listOR_SAIS, false);
                    if (strSaisonNr == "#") lisFehlendInHIS.Add("Saison", actShopArtikel.Saisonname);

                    if (lisFehlendInHIS.Count > 0)
                    {
                        DBCode.Write_Prot(VelnoVan.GlobaleFunktionen.getTextStammdatenKeinMapping(actShopArtikel.ArtikelInfo, ref lisFehlendInHIS, ""), strORProtokoll, true);
                        continue;
                    }

                    // Second pass: the same lookups with true. An empty result marks the article
                    // as failed, but the remaining lookups still run, so each problem of the
                    // article is logged before it is skipped at the bArtikelOK test.
                    bArtikelOK = true;
                    strLiefNr = VelnoVan.GlobaleFunktionen.getMappingLieferant(strUebergabeFirma, actShopArtikel.HerstellerNr, actShopArtikel.Hersteller_Marke, ref m_OR_LIEF, ref m_slistOR_LIEF, ref m_slistOR_LIEF_GLN, ref m_listOR_LIEF, true);
                    // The supplier must both map and have a GLN. The GLN is read from
                    // m_slistOR_LIEF_GLN under the file's HerstellerNr; an empty value skips the
                    // article and the message names the mapped supplier from m_slistOR_LIEF.
                    if (strLiefNr == String.Empty)
                    {
                        if (actShopArtikel.Hersteller_Marke.Trim() != String.Empty)
                            DBCode.Write_Prot(String.Format("Artikel {0} / Lieferant {1} {2} wird übersprungen, da kein passender HIS-Lieferant ermittelt werden konnte!", actShopArtikel.ArtikelInfo, actShopArtikel.HerstellerNr, actShopArtikel.Hersteller_Marke), strORProtokoll, true);
                        else
                            DBCode.Write_Prot(String.Format("Artikel {0} wird übersprungen, da kein passender HIS-Lieferant ermittelt werden konnte (kein Lieferant in Importdatei)!", actShopArtikel.ArtikelInfo), strORProtokoll, true);
                        bArtikelOK = false;
                    }
                    else if (m_slistOR_LIEF_GLN[actShopArtikel.HerstellerNr] == String.Empty)
                    {
                        DBCode.Write_Prot(String.Format("Artikel {0} / Lieferant {1} {2} wird übersprungen, da keine GLN für HIS-Lieferant {3} eingetragen ist !",
                            actShopArtikel.ArtikelInfo, actShopArtikel.HerstellerNr, actShopArtikel.Hersteller_Marke, m_slistOR_LIEF[actShopArtikel.HerstellerNr]), strORProtokoll, true);
                        bArtikelOK = false;
                    }
                    // The product group key joins Hauptwarengruppe and Warengruppe with "-", e.g.
                    // "10" and "4" give "10-4", and the two names are joined with a space as the
                    // text.
                    strWgrNr = VelnoVan.GlobaleFunktionen.getMappingWarengruppe(strUebergabeFirma, actShopArtikel.Hauptwarengruppe + "-" + actShopArtikel.Warengruppe,
                        actShopArtikel.HauptwarengruppenName + " " + actShopArtikel.WarengruppenName, ref m_OR_WGRP, ref m_slistOR_WGRP, ref m_listOR_WGRP, true);
                    if (strWgrNr == String.Empty)
                    {
                        if ((actShopArtikel.HauptwarengruppenName + " " + actShopArtikel.WarengruppenName).Trim() != String.Empty)
                            DBCode.Write_Prot(String.Format("Artikel {0} / WG {1} {2} wird übersprungen, da keine passende HIS-WG ermittelt werden konnte!", actShopArtikel.ArtikelInfo, actShopArtikel.Hauptwarengruppe + "-" + actShopArtikel.Warengruppe, actShopArtikel.HauptwarengruppenName + " " + actShopArtikel.WarengruppenName), strORProtokoll, true);
                        else
                            DBCode.Write_Prot(String.Format("Artikel {0} wird übersprungen, da keine passende HIS-WG ermittelt werden konnte (keine WG in Importdatei)!", actShopArtikel.ArtikelInfo), strORProtokoll, true);
                        bArtikelOK = false;
                    }
                    // Colour and material are looked up by name only; the code argument is passed
                    // as an empty string.
                    strFarbe = VelnoVan.GlobaleFunktionen.getMappingFarbe(strUebergabeFirma, "", actShopArtikel.Farbe, ref m_OR_FARB, ref m_slistOR_FARB, ref m_listOR_FARB, true);
                    if (strFarbe == String.Empty)
                    {
                        if (actShopArtikel.Farbe.Trim() != String.Empty)
                            DBCode.Write_Prot(String.Format("Artikel {0} / Farbe {1} {2} wird übersprungen, da keine passende HIS-Farbe ermittelt werden konnte!", actShopArtikel.ArtikelInfo, "", actShopArtikel.Farbe), strORProtokoll, true);
                        else
                            DBCode.Write_Prot(String.Format("Artikel {0} wird übersprungen, da keine passende HIS-Farbe ermittelt werden konnte (keine Farbe in Importdatei)!", actShopArtikel.ArtikelInfo), strORProtokoll, true);
                        bArtikelOK = false;
                    }
                    strMat = VelnoVan.GlobaleFunktionen.getMappingMaterial(strUebergabeFirma, "", actShopArtikel.MaterialName, ref m_OR_MAT, ref m_slistOR_MAT, ref m_listOR_MAT, true);
                    if (strMat == String.Empty)
                    {
                        if (actShopArtikel.MaterialName.Trim() != String.Empty)
                            DBCode.Write_Prot(String.Format("Artikel {0} / Material {1} {2} wird übersprungen, da kein passendes HIS-Material ermittelt werden konnte!", actShopArtikel.ArtikelInfo, "", actShopArtikel.MaterialName), strORProtokoll, true);
                        else
                            DBCode.Write_Prot(String.Format("Artikel {0} wird übersprungen, da kein passendes HIS-Material ermittelt werden konnte (kein Material in Importdatei)!", actShopArtikel.ArtikelInfo), strORProtokoll, true);
                        bArtikelOK = false;
                    }
                    // Season is the only lookup with a fallback: an empty result with an empty
                    // Saisonname takes strKeinMapping_SaisonNr, while a non-empty name without
                    // match fails the article.
                    strSaisonNr = VelnoVan.GlobaleFunktionen.getMappingSaison(strUebergabeFirma, "", actShopArtikel.Saisonname, ref m_OR_SAIS, ref m_slistOR_SAIS, ref m_listOR_SAIS, true);
                    if (strSaisonNr == String.Empty)
                    {
                        if (actShopArtikel.Saisonname.Trim() != String.Empty)
                        {
                            DBCode.Write_Prot(String.Format("Artikel {0} / Saison {1} {2} wird übersprungen, da keine passende HIS-Saison ermittelt werden konnte!", actShopArtikel.ArtikelInfo, "", actShopArtikel.Saisonname), strORProtokoll, true);
                            bArtikelOK = false;
                        }
                        else
                            strSaisonNr = strKeinMapping_SaisonNr;
                    }
                    if (!bArtikelOK) continue;

                    try
                    {
                        // Pflichtfelder auf Vorhandensein prüfen, ansonsten Artikel überspringen
                        bool bPflichtfelderVorhanden_Groesse = true;
                        bool bPflichtfelderVorhanden_EAN = true;
                        bool bPflichtfelderVorhanden_VKPreis = true;
                        // Required per-size values, checked slot by slot; the first failing slot
                        // logs one line and skips the whole article. The EAN must have 12 or 13
                        // characters, and only VKPreis_Brutto is required because it becomes VK1;
                        // net price and RRP may be empty.
                        for (i = 0; i < actShopArtikel.AnzahlGroessen; i++)
                        {
                            if (actShopArtikel.Groessen[i] == String.Empty)
                            {
                                bPflichtfelderVorhanden_Groesse = false;
                                DBCode.Write_Prot(String.Format("Artikel {0} wird übersprungen, da keine Größe eingetragen ist !",
                                    actShopArtikel.ArtikelInfo, actShopArtikel.Groessen[i]), strORProtokoll, true);
                                break;
                            }
                            if (actShopArtikel.EAN_GTIN[i] == String.Empty)
                            {
                                bPflichtfelderVorhanden_EAN = false;
                                DBCode.Write_Prot(String.Format("Artikel {0} wird übersprungen, da für Größe {1} keine EAN eingetragen ist !",
                                    actShopArtikel.ArtikelInfo, actShopArtikel.Groessen[i]), strORProtokoll, true);
                                break;
                            }
                            if (actShopArtikel.EAN_GTIN[i].Length < 12 || actShopArtikel.EAN_GTIN[i].Length > 13)
                            {
                                bPflichtfelderVorhanden_EAN = false;
                                DBCode.Write_Prot(String.Format("Artikel {0} wird übersprungen, da für Größe {1} eine EAN mit ungültiger Länge eingetragen ist !",
                                    actShopArtikel.ArtikelInfo, actShopArtikel.Groessen[i]), strORProtokoll, true);
                                break;
                            }
                            if (actShopArtikel.VKPreis_Brutto[i] == String.Empty)
                            {
                                bPflichtfelderVorhanden_VKPreis = false;
                                DBCode.Write_Prot(String.Format("Artikel {0} wird übersprungen, da für Größe {1} kein Verkaufspreis festgelegt ist !",
                                    actShopArtikel.ArtikelInfo, actShopArtikel.Groessen[i]), strORProtokoll, true);
                                break;
                            }

                            if (!bPflichtfelderVorhanden_Groesse || !bPflichtfelderVorhanden_EAN || !bPflichtfelderVorhanden_VKPreis) break;
                        }
                        if (!bPflichtfelderVorhanden_Groesse || !bPflichtfelderVorhanden_EAN || !bPflichtfelderVorhanden_VKPreis) continue;

                        // The work lists are shared across articles, so they are cleared here;
                        // otherwise sizes and Filial entries of the previous article would carry
                        // into this one.
                        listBestand.Clear();
                        listVKPreis.Clear();
                        listEKPreis.Clear();
                        listPreisgruppe.Clear();
                        iVonGrIndex = 0;
                        iBisGrIndex = 0;

                        // ArtikelNr is the H-ArtikelNr grouping key. FabrikArtikelNr follows its
                        // mapping, whose default is ArtikelNr plus "_" plus Hersteller-Farbname,
                        // and any value not listed falls back to an empty string.
                        actArtikel = new WelbeRen.AI_dorraTorArtikel();
                        actArtikel.iAktiv = 1;
                        actArtikel.BildNr = "";
                        actArtikel.ArtikelNr = actShopArtikel.ArtikelNr4HIS;

                        switch (slistFelderMapping["FABRIKARTIKELNR"])
                        {
                            case "ARTIKELBEZ":
                                actArtikel.FabrikArtikelNr = actShopArtikel.ArtikelBez;
                                break;
                            case "BESCHREIBUNG":
                                actArtikel.FabrikArtikelNr = actShopArtikel.Beschreibung;
                                break;
                            case "ARTIKELNR":
                                actArtikel.FabrikArtikelNr = actShopArtikel.ArtikelNr;
                                break;
                            case "ARTIKELNR+HERSTELLERFARBNAME":
                                actArtikel.FabrikArtikelNr = actShopArtikel.ArtikelNr + "_" + actShopArtikel.HerstellerFarbname;
                                break;
                            case "SKU":
                                actArtikel.FabrikArtikelNr = actShopArtikel.SKU;
                                break;
                            default:
                                actArtikel.FabrikArtikelNr = "";
                                break;
                        }
                        // "-" leaves Fabrikbezeichnung unset on the new object instead of writing
                        // an empty string.
                        if (slistFelderMapping["FABRIKBEZEICHNUNG"] != "-")
                        {
                            switch (slistFelderMapping["FABRIKBEZEICHNUNG"])
                            {
                                case "ARTIKELBEZ":
                                    actArtikel.Fabrikbezeichnung = actShopArtikel.ArtikelBez;
                                    break;
                                case "BESCHREIBUNG":
                                    actArtikel.Fabrikbezeichnung = actShopArtikel.Beschreibung;
                                    break;
                                case "ARTIKELNR":
                                    actArtikel.Fabrikbezeichnung = actShopArtikel.ArtikelNr;
                                    break;
                                case "SKU":
                                    actArtikel.Fabrikbezeichnung = actShopArtikel.SKU;
                                    break;
                                default:
                                    actArtikel.Fabrikbezeichnung = "";
                                    break;
                            }
                        }

                        // The numbers from the second lookup pass go into the export, and the
                        // original colour and material names from the file are kept beside them as
                        // extended texts.
                        actArtikel.HerstellerNr = strLiefNr;
                        actArtikel.HerstellerGLN = m_slistOR_LIEF_GLN[actShopArtikel.HerstellerNr];
                        actArtikel.EASWarengruppenNr = strWgrNr;
                        actArtikel.EASFarbeNr = strFarbe;
                        actArtikel.HisFarbTextErweitert = actShopArtikel.HerstellerFarbname;
                        actArtikel.EASMaterial = strMat;
                        actArtikel.HisMaterialTextErweitert = actShopArtikel.MaterialName;
                        actArtikel.STDSaison = strSaisonNr;
                        actArtikel.Mehrwertsteuersatz = m_dMwStSatz.ToString();

                        // Shop texts are exported as single-entry arrays with Sprache "00"; "-"
                        // leaves Kurzbeschreibungen or Beschreibungen null.
                        if (slistFelderMapping["ISHOPKURZBESCHREIBUNG"] != "-")
                        {
                            actArtikel.Kurzbeschreibungen = new WelbeRen.AI_dorraTorArtikelKurzbeschreibungen();
                            actArtikel.Kurzbeschreibungen.Kurzbeschreibung = new WelbeRen.AI_dorraTorArtikelKurzbeschreibung[1];
                            switch (slistFelderMapping["ISHOPKURZBESCHREIBUNG"])
                            {
                                case "ARTIKELBEZ":
                                    actArtikel.Kurzbeschreibungen.Kurzbeschreibung[0] = new WelbeRen.AI_dorraTorArtikelKurzbeschreibung() { Sprache = "00", Text = actShopArtikel.ArtikelBez };
                                    break;
                                case "BESCHREIBUNG":
                                    actArtikel.Kurzbeschreibungen.Kurzbeschreibung[0] = new WelbeRen.AI_dorraTorArtikelKurzbeschreibung() { Sprache = "00", Text = actShopArtikel.Beschreibung };
                                    break;
                                case "ARTIKELNR":
                                    actArtikel.Kurzbeschreibungen.Kurzbeschreibung[0] = new WelbeRen.AI_dorraTorArtikelKurzbeschreibung() { Sprache = "00", Text = actShopArtikel.ArtikelNr };
                                    break;
                                case "SKU":
                                    actArtikel.Kurzbeschreibungen.Kurzbeschreibung[0] = new WelbeRen.AI_dorraTorArtikelKurzbeschreibung() { Sprache = "00", Text = actShopArtikel.SKU };
                                    break;
                                default:
                                    actArtikel.Kurzbeschreibungen.Kurzbeschreibung[0] = new WelbeRen.AI_dorraTorArtikelKurzbeschreibung() { Sprache = "00", Text = "" };
                                    break;
                            }
                        }
                        if (slistFelderMapping["ISHOPBESCHREIBUNG"] != "-")
                        {
                            actArtikel.Beschreibungen = new WelbeRen.AI_dorraTorArtikelBeschreibungen();
                            actArtikel.Beschreibungen.Beschreibung = new WelbeRen.AI_dorraTorArtikelBeschreibung[1];
                            switch (slistFelderMapping["ISHOPBESCHREIBUNG"])
                            {
                                case "ARTIKELBEZ":
                                    actArtikel.Beschreibungen.Beschreibung[0] = new WelbeRen.AI_dorraTorArtikelBeschreibung() { Sprache = "00", Text = actShopArtikel.ArtikelBez };
                                    break;
                                case "BESCHREIBUNG":
                                    actArtikel.Beschreibungen.Beschreibung[0] = new WelbeRen.AI_dorraTorArtikelBeschreibung() { Sprache = "00", Text = actShopArtikel.Beschreibung };
                                    break;
                                case "ARTIKELNR":
                                    actArtikel.Beschreibungen.Beschreibung[0] = new WelbeRen.AI_dorraTorArtikelBeschreibung() { Sprache = "00", Text = actShopArtikel.ArtikelNr };
                                    break;
                                case "SKU":
                                    actArtikel.Beschreibungen.Beschreibung[0] = new WelbeRen.AI_dorraTorArtikelBeschreibung() { Sprache = "00", Text = actShopArtikel.SKU };
                                    break;
                                default:
                                    actArtikel.Beschreibungen.Beschreibung[0] = new WelbeRen.AI_dorraTorArtikelBeschreibung() { Sprache = "00", Text = "" };
                                    break;
                            }
                        }

                        // Sorts the sizes by the first configured size run, in key order, that
                        // contains every size of the article; if none does, the file order is
                        // kept. Null or empty runs are passed over.
                        foreach (int groessengangKey in m_slistGroessengangSortPruefung.Keys)
                        {
                            if (m_slistGroessengangSortPruefung[groessengangKey] != null && m_slistGroessengangSortPruefung[groessengangKey].Length > 0)
                            {
                                string[] groessengangSortPruefung = m_slistGroessengangSortPruefung[groessengangKey];
                                bool containsAllGroesse = true;
                                i = 0;
                                while (i < actShopArtikel.AnzahlGroessen)
                                {
                                    if (!groessengangSortPruefung.Contains(actShopArtikel.Groessen[i]))
                                    {
                                        containsAllGroesse = false;
                                        break;
                                    }
                                    i++;
                                }

                                if (containsAllGroesse)
                                {
                                    // zuordnungNeu[old slot] is the new slot: the run is walked in
                                    // its own order and each size found gets the next position.
                                    // Example: sizes [L, S, M] and run [XS, S, M, L, XL] give
                                    // zuordnungNeu = [2, 0, 1].
                                    int[] zuordnungNeu = new int[actShopArtikel.AnzahlGroessen];
                                    i = 0;
                                    foreach (string pruefgr in groessengangSortPruefung)
                                    {
                                        if (Array.IndexOf(actShopArtikel.Groessen, pruefgr) > -1)
                                        {
                                            zuordnungNeu[Array.IndexOf(actShopArtikel.Groessen, pruefgr)] = i;
                                            i++;
                                        }
                                    }
                                    // The same permutation is applied to sizes, EANs and net,
                                    // gross and RRP prices by copying each array's used slots into
                                    // a buffer and writing them back to their new positions, so
                                    // each size keeps its EAN and prices. Continuing the example,
                                    // [L, S, M] becomes [S, M, L].
                                    string[] actGrNeu = new string[actShopArtikel.AnzahlGroessen];
                                    int[] actBestand = new int[actShopArtikel.AnzahlGroessen];
                                    i = 0;
                                    while (i < actShopArtikel.AnzahlGroessen)
                                    {
                                        actGrNeu[i] = actShopArtikel.Groessen[i];
                                        i++;
                                    }
                                    i = 0;
                                    while (i < actShopArtikel.AnzahlGroessen)
                                    {
                                        actShopArtikel.Groessen[zuordnungNeu[i]] = actGrNeu[i];
                                        i++;
                                    }
                                    i = 0;
                                    while (i < actShopArtikel.AnzahlGroessen)
                                    {
                                        actGrNeu[i] = actShopArtikel.EAN_GTIN[i];
                                        i++;
                                    }
                                    i = 0;
                                    while (i < actShopArtikel.AnzahlGroessen)
                                    {
                                        actShopArtikel.EAN_GTIN[zuordnungNeu[i]] = actGrNeu[i];
                                        i++;
                                    }
                                    i = 0;
                                    while (i < actShopArtikel.AnzahlGroessen)
                                    {
                                        actGrNeu[i] = actShopArtikel.VKPreis_Netto[i];
                                        i++;
                                    }
                                    i = 0;
                                    while (i < actShopArtikel.AnzahlGroessen)
                                    {
                                        actShopArtikel.VKPreis_Netto[zuordnungNeu[i]] = actGrNeu[i];
                                        i++;
                                    }
                                    i = 0;
                                    while (i < actShopArtikel.AnzahlGroessen)
                                    {
                                        actGrNeu[i] = actShopArtikel.VKPreis_Brutto[i];
                                        i++;
                                    }
                                    i = 0;
                                    while (i < actShopArtikel.AnzahlGroessen)
                                    {
                                        actShopArtikel.VKPreis_Brutto[zuordnungNeu[i]] = actGrNeu[i];
                                        i++;
                                    }
                                    i = 0;
                                    while (i < actShopArtikel.AnzahlGroessen)
                                    {
                                        actGrNeu[i] = actShopArtikel.UVP_Brutto[i];
                                        i++;
                                    }
                                    i = 0;
                                    while (i < actShopArtikel.AnzahlGroessen)
                                    {
                                        actShopArtikel.UVP_Brutto[zuordnungNeu[i]] = actGrNeu[i];
                                        i++;
                                    }
                                    // Stock of every remaining Filial is moved with the same
                                    // permutation, so quantities stay with their size.
                                    foreach (string key in actShopArtikel.Warenbestand.Keys)
                                    {
                                        i = 0;
                                        while (i < actShopArtikel.AnzahlGroessen)
                                        {
                                            actBestand[i] = actShopArtikel.Warenbestand[key][i];
                                            i++;
                                        }
                                        i = 0;
                                        while (i < actShopArtikel.AnzahlGroessen)
                                        {
                                            actShopArtikel.Warenbestand[key][zuordnungNeu[i]] = actBestand[i];
                                            i++;
                                        }
                                    }
                                    // Only the first matching run is applied.
                                    break;
                                }
                            }
                        }

                        // Bestand und Preise
                        i = 0;
                        // For each size, with 1-based index iGrIndex = slot + 1, one price entry
                        // is built with the gross price as VK1 and VKPreis and fixed "0,00" for
                        // VK2, VK3 and the purchase price. Afterwards iVonGrIndex is 1 and
                        // iBisGrIndex equals AnzahlGroessen.
                        while (i < actShopArtikel.AnzahlGroessen)
                        {
                            iGrIndex = i + 1;
                            if (iVonGrIndex == 0 || iGrIndex < iVonGrIndex) iVonGrIndex = (uint)iGrIndex;
                            if (iBisGrIndex == 0 || iGrIndex > iBisGrIndex) iBisGrIndex = (uint)iGrIndex;
                            if (!listVKPreis.ContainsKey(iGrIndex))
                            {
                                listVKPreis.Add(iGrIndex, new WelbeRen.AI_dorraTorArtikelVKPreis());
                                listVKPreis[iGrIndex].GrIndex = iGrIndex.ToString();
                                listVKPreis[iGrIndex].Groesse = actShopArtikel.Groessen[i];
                                listVKPreis[iGrIndex].EAN = actShopArtikel.EAN_GTIN[i];
                                listVKPreis[iGrIndex].Waehrung = "EUR";
                                listVKPreis[iGrIndex].VK1 = actShopArtikel.VKPreis_Brutto[i];
                                listVKPreis[iGrIndex].VK2 = "0,00";
                                listVKPreis[iGrIndex].VK3 = "0,00";
                                listVKPreis[iGrIndex].VKPreis = listVKPreis[iGrIndex].VK1;
                            }
                            if (!listEKPreis.ContainsKey(iGrIndex)) listEKPreis.Add(iGrIndex, "0,00");
                            // Every remaining Filial gets an entry for every size, including sizes
                            // with zero stock there. Convert.ToUInt16 throws for quantities above
                            // 65535, and that exception reaches the per-article catch, which logs
                            // and skips the article.
                            foreach (KeyValuePair<string, int[]> warenb in actShopArtikel.Warenbestand)
                            {
                                if (!listBestand.ContainsKey(warenb.Key)) listBestand.Add(warenb.Key, new List<WelbeRen.AI_dorraTorArtikelBestand>());
                                WelbeRen.AI_dorraTorArtikelBestand bestand = new WelbeRen.AI_dorraTorArtikelBestand();
                                bestand.GrIndex = iGrIndex.ToString();
                                bestand.GrTxt = actShopArtikel.Groessen[i];
                                bestand.EAN = actShopArtikel.EAN_GTIN[i];
                                bestand.Menge = Convert.ToUInt16(Math.Max(warenb.Value[i], 0));
                                listBestand[warenb.Key].Add(bestand);
                            }
                            i++;
                        }

                        // Filial stock arrays are emitted in the key order of listBestand, each
                        // with its sizes in index order.
                        actArtikel.BestaendeFilialen = new WelbeRen.AI_dorraTorArtikelBestaendeFilialen();
                        actArtikel.BestaendeFilialen.BestandFiliale = new WelbeRen.AI_dorraTorArtikelBestandFiliale[listBestand.Count];
                        i = 0;
                        foreach (KeyValuePair<string, List<WelbeRen.AI_dorraTorArtikelBestand>> actList in listBestand)
                        {
                            actArtikel.BestaendeFilialen.BestandFiliale[i] = new WelbeRen.AI_dorraTorArtikelBestandFiliale();
                            actArtikel.BestaendeFilialen.BestandFiliale[i].Filiale = actList.Key;
                            actArtikel.BestaendeFilialen.BestandFiliale[i].Bestand = actList.Value.ToArray();
                            i++;
                        }

                        actArtikel.VKPreise = new WelbeRen.AI_dorraTorArtikelVKPreise();
                        actArtikel.VKPreise.VKPreis = listVKPreis.Values.ToArray();

                        // Consecutive sizes with equal prices form one price group. A new group
                        // starts at the first size and whenever VKPreis, VK1 or VK2 differs from
                        // the current group, and the previous group then ends one index before.
                        // Example: gross prices 49,95, 49,95, 59,95 for indices 1 to 3 give group
                        // 01 from 01 to 02 and group 02 from 03 to 03; prices A, B, A would give
                        // three groups.
                        iPreisgruppe = 0;
                        foreach (KeyValuePair<int, WelbeRen.AI_dorraTorArtikelVKPreis> preis in listVKPreis)
                        {
                            if (iPreisgruppe == 0 || preis.Value.VKPreis != listPreisgruppe[iPreisgruppe].VKPreis ||
                                preis.Value.VK1 != listPreisgruppe[iPreisgruppe].VK1 || preis.Value.VK2 != listPreisgruppe[iPreisgruppe].VK2)
                            {
                                iGrIndex = preis.Key;
                                if (iPreisgruppe > 0) listPreisgruppe[iPreisgruppe].BisGrIndex = String.Format("{0:D02}", iGrIndex - 1);
                                iPreisgruppe++;
                                listPreisgruppe.Add(iPreisgruppe, new WelbeRen.AI_dorraTorArtikelPreisgruppe());
                                listPreisgruppe[iPreisgruppe].GruppenNr = String.Format("{0:D02}", iPreisgruppe);
                                listPreisgruppe[iPreisgruppe].VonGrIndex = String.Format("{0:D02}", iGrIndex);
                                // Each new group provisionally ends at the highest size index; the
                                // next group, if any, shortens it. Indices and group numbers are
                                // written as two-digit strings.
                                listPreisgruppe[iPreisgruppe].BisGrIndex = String.Format("{0:D02}", iBisGrIndex);
                                listPreisgruppe[iPreisgruppe].VonGroesse = "";
                                listPreisgruppe[iPreisgruppe].BisGroesse = "";
                                listPreisgruppe[iPreisgruppe].Waehrung = "EUR";
                                listPreisgruppe[iPreisgruppe].EKBrutto = listEKPreis[preis.Key];
                                listPreisgruppe[iPreisgruppe].VKPreis = preis.Value.VK1;
                                listPreisgruppe[iPreisgruppe].VK1 = preis.Value.VK1;
                                listPreisgruppe[iPreisgruppe].VK2 = preis.Value.VK2;
                                listPreisgruppe[iPreisgruppe].VK3 = preis.Value.VK3;
                            }
                        }
                        actArtikel.Preisgruppen = new WelbeRen.AI_dorraTorArtikelPreisgruppen();
                        actArtikel.Preisgruppen.Preisgruppe = listPreisgruppe.Values.ToArray();

                        dorraTorArtikelListe.Add(actArtikel);
                    }
                    catch (Exception e3)
                    {
                        // A failure while building one article is logged with the exception text
                        // and only that article is dropped; the loop continues.
                        DBCode.Write_Prot(String.Format("Fehler bei Verarbeitung von Artikel {0}: {1}", actShopArtikel.ArtikelInfo, e3.ToString()), strORProtokoll, true);
                    }
                }

                // The deletion list is always empty here. Update is always "0", because
                // m_SelritiaData.Update is set to false when it is created.
                if (dorraTorArtikelListe.Count > 0)
                {
                    // orData is created only when at least one article was built; otherwise it
                    // stays null while the method still returns 0.
                    orData = new WelbeRen.AI_dorraTorDataExport();
                    orData.Artikeldaten = new WelbeRen.AI_dorraTorArtikeldaten();
                    orData.Artikeldaten.Artikel = dorraTorArtikelListe.ToArray();
                    orData.GeloeschteArtikel = new WelbeRen.AI_dorraTorGeloeschteArtikel();
                    orData.GeloeschteArtikel.Artikel = dorraTorArtikelLoeschenListe.ToArray();

                    // Fixed header values: "0100", empty Datum and Zeit, and OR_Firma as the
                    // three-digit firm number.
                    orData.dorraTor = "0100";
                    orData.Datum = "";
                    orData.Zeit = "";
                    orData.Update = bUpdate ? "1" : "0";
                    orData.ShopDaten = new WelbeRen.AI_dorraTorDaten();
                    orData.ShopDaten.OR_Firma = strUebergabeFirma;
                }
            }
            catch (Exception e3)
            {
                // Logged with an empty article number, since this catch is outside the per-article
                // handling.
                DBCode.Write_Prot(String.Format("Artikel {0}: Fehler bei Verarbeitung {1}", "", e3.ToString()), strORProtokoll, true);
            }
            finally
            {
                // Releases the tables whether the article loop finished or failed.
                this.closeDateien();
            }

            // 0 means the run reached its end, not that any article was exported.
            return 0;
        }

    }
}
