/*
 * Holds a hard-coded catalogue of CSV column descriptors for an article export and writes it out
 * as two semicolon-separated reference lists, one per export mode. Spalteninfos builds a fresh
 * list on every call and adds the entries in a fixed order; each entry carries a column key, a
 * data area label, a mode string, a parameter hint, a description and a note. Spalteninfos_CSV
 * takes that list, opens both target files and writes the same header to each. It then sends every
 * entry to the mode 0 file, the mode 1 file, both or neither, depending on which digits its mode
 * string contains. No static state is kept between calls.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace VelnoVan
{
    /// <summary>
    /// One row of the column catalogue. Its six strings are private and are assigned only in the
    /// constructor. Only Spalteninfos_CSV reads them, so other code can create and collect
    /// instances but cannot read their contents through this class.
    /// </summary>
    public class AI_CSVAllgemein_Spalteninfo
    {
        #region Private Felder
        // Kennung
        private string m_strKennung;
        // Bereich (Bezeichnung Datengruppe)
        private string m_strBereich;
        // Exportmodi, in denen diese Spalte gültig ist
        private string m_strExportModi;
        // Parameterbeschreibung
        private string m_strParameter;
        // Beschreibung
        private string m_strBeschreibung;
        // Hinweis
        private string m_strHinweis;
        #endregion

        #region Konstruktor
        /// <summary>
        /// Stores the six arguments as given, without trimming, checking or defaulting. Null is
        /// accepted here. Spalteninfos_CSV later calls Contains on the mode string and Replace on
        /// the description and the note, so null in any of those three makes the writer throw a
        /// NullReferenceException. Every entry built in Spalteninfos passes empty strings rather
        /// than null.
        /// </summary>
        public AI_CSVAllgemein_Spalteninfo (string strKennung, string strBereich, string strExportModi, string strParameter, string strBeschreibung, string strHinweis)
        {
            // These are plain reference assignments. Strings are immutable, so later changes to
            // the caller's variables cannot alter a stored descriptor.
            this.m_strKennung = strKennung;
            this.m_strBereich = strBereich;
            // The mode string is read only by substring tests for the characters 0 and 1. So
            // "0,1", "10" or "01" each place a row in both files, "0" or "1" in one, and "" in
            // neither. The comma is only a separator for human readers.
            this.m_strExportModi = strExportModi;
            this.m_strParameter = strParameter;
            this.m_strBeschreibung = strBeschreibung;
            this.m_strHinweis = strHinweis;
        }
        #endregion

        #region Spalteninfos
        /// <summary>
        /// Builds and returns the complete catalogue. List order is the order of the Add calls
        /// below, and Spalteninfos_CSV writes rows in that order, so moving a block moves its row
        /// in both output files. A key is added twice when its mode 0 and mode 1 meanings differ.
        /// Each such pair has one entry with mode "0" and one with mode "1", which gives exactly
        /// one row per file for that key.
        /// </summary>
        public static List<AI_CSVAllgemein_Spalteninfo> Spalteninfos ()
        {
            // A new list and new descriptor objects are created on every call. A caller that adds,
            // removes or reorders entries therefore changes only its own copy and does not affect
            // later calls.
            List<AI_CSVAllgemein_Spalteninfo> objRueckgabe = new List<AI_CSVAllgemein_Spalteninfo>();

            #region Angelegt in Modi 0 und 1
            {
                // Each braced block opens its own scope, which is why strKennung can be declared
                // again in every block. The key is stored exactly as spelled, case included, so
                // keys such as artikelKategorien_… and hissignalText1 keep their capital letters
                // in the output.
                string strKennung = "aktiv";
                // Argument order is key, area, modes, parameter, description, note. Mode "0,1"
                // with an empty parameter puts an identical row into both files, as happens for
                // this key.
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten iShop", "0,1", "", "Aktiv-Flag", ""));
            }
            {
                string strKennung = "artikelnr";
                // A plain article-number column, the same in both modes. Its area is
                // "Artikeldaten" without the iShop suffix, which sets it apart from shop-specific
                // columns such as aktiv above.
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten", "0,1", "", "ArtikelNr", ""));
            }
            {
                string strKennung = "fabrikartikelnr";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten", "0,1", "", "FabrikArtikelNe", ""));
            }
            {
                string strKennung = "fabrikbezeichnung";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten", "0,1", "", "Fabrikbezeichnung", ""));
            }
            {
                string strKennung = "bildnr";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Bilddaten", "0,1", "", "BildNr / IArtNr", ""));
            }
            {
                string strKennung = "warengruppennr";
                // The area is free text and is written verbatim. Its wording varies between
                // blocks, for example "Stammdaten" here and "iShop-Stammdaten" for the colour and
                // material columns that follow, and nothing in this class groups or sorts rows by
                // it.
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten iShop / Stammdaten", "0,1", "", "iShop-Warengruppen-Nr", ""));
            }
            {
                string strKennung = "warengruppenname";
                // SPRACHE in the parameter column marks a column that needs a language argument.
                // The name columns (warengruppenname, farbename, materialname) carry it, while the
                // matching number columns have an empty parameter.
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten iShop / iShop-Stammdaten", "0,1", "SPRACHE", "iShop-Warengruppen-Name in übergebener SPRACHE", ""));
            }
            {
                string strKennung = "farbenr";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten iShop / iShop-Stammdaten", "0,1", "", "iShop-Farb-Nr", ""));
            }
            {
                string strKennung = "farbename";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten iShop / iShop-Stammdaten", "0,1", "SPRACHE", "iShop-Farb-Name in übergebener SPRACHE", ""));
            }
            {
                string strKennung = "materialnr";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten iShop / iShop-Stammdaten", "0,1", "", "iShop-Material-Nr", ""));
            }
            {
                string strKennung = "materialname";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten iShop / iShop-Stammdaten", "0,1", "SPRACHE", "iShop-Material-Name in übergebener SPRACHE", ""));
            }
            {
                string strKennung = "herstellernr";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten iShop / iShop-Stammdaten", "0,1", "", "HerstellerNr", ""));
            }
            {
                string strKennung = "herstellername";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten iShop / iShop-Stammdaten", "0,1", "", "HerstellerName", ""));
            }
            {
                string strKennung = "lieferantennr";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten iShop / iShop-Stammdaten", "0,1", "", "LieferantNr", ""));
            }
            {
                string strKennung = "lieferantenname";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten iShop / iShop-Stammdaten", "0,1", "", "LieferantName", ""));
            }
            {
                string strKennung = "markennr";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten iShop / iShop-Stammdaten", "0,1", "", "MarkenNr", ""));
            }
            {
                string strKennung = "markenname";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten iShop / iShop-Stammdaten", "0,1", "", "MarkenName", ""));
            }
            {
                // A single value per article, so unlike the per-size columns that follow it needs
                // neither INDEX nor separate mode entries.
                string strKennung = "groessengangnr";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten iShop / Stammdaten", "0,1", "", "GrößengangNr", ""));
            }
            {
                string strKennung = "mehrwertsteuersatz";
                // The last size-independent price column: mode "0,1" with no parameter. The price
                // keys after it are split into a mode 0 and a mode 1 entry.
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "0,1", "", "MwSt-Prozent", ""));
            }
            {
                // This is the shape shared by the per-size columns below: one entry with mode "0"
                // and parameter INDEX, and one with mode "1" and no parameter. The mode 0 file
                // therefore shows the key with INDEX and the long description, and the mode 1 file
                // shows the same key with an empty parameter and the short description.
                string strKennung = "vkpreise_vkpreis";
                // Worked example from the description: with INDEX 3 the column holds the "VK
                // aktiv" value of the third size. Without INDEX it falls back to the first size.
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "0", "INDEX", "VK aktiv der x-ten Größe (x = übergebener INDEX), wenn INDEX nicht angegeben, dann VK aktiv der ersten Größe", ""));
                // This is the mode 1 counterpart without INDEX, so its row in the mode 1 file has
                // an empty parameter column.
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "1", "", "VK aktiv", ""));
            }
            {
                string strKennung = "vkpreise_vkpreis_grindex";
                // Each _grindex pair describes the size index at the same position as its base
                // column. With INDEX 2, vkpreise_vkpreis and vkpreise_vkpreis_grindex both refer
                // to the second size, so the two columns belong together.
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "0", "INDEX", "Größenindex der x-ten Größe (x = übergebener INDEX), wenn INDEX nicht angegeben, dann Größenindex der ersten Größe", ""));
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "1", "", "Größenindex", ""));
            }
            {
                string strKennung = "vkpreise_vkpreis_waehrung";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "0", "INDEX", "Währung der x-ten Größe (x = übergebener INDEX), wenn INDEX nicht angegeben, dann Währung der ersten Größe", ""));
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "1", "", "Währung", ""));
            }
            {
                // VK1 to VK3 follow in three blocks of identical shape; only the key suffix and
                // label differ. A further price tier would need its own pair here plus matching
                // list and count entries further down.
                string strKennung = "vkpreise_vkpreis_vk1";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "0", "INDEX", "VK1 der x-ten Größe (x = übergebener INDEX), wenn INDEX nicht angegeben, dann VK1 der ersten Größe", ""));
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "1", "", "VK1", ""));
            }
            {
                string strKennung = "vkpreise_vkpreis_vk2";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "0", "INDEX", "VK2 der x-ten Größe (x = übergebener INDEX), wenn INDEX nicht angegeben, dann VK2 der ersten Größe", ""));
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "1", "", "VK2", ""));
            }
            {
                string strKennung = "vkpreise_vkpreis_vk3";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "0", "INDEX", "Vk3 der x-ten Größe (x = übergebener INDEX), wenn INDEX nicht angegeben, dann Vk3 der ersten Größe", ""));
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "1", "", "Vk3", ""));
            }
            {
                string strKennung = "vkpreise_vkpreis_groesse";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "0", "INDEX", "Größentext der x-ten Größe (x = übergebener INDEX), wenn INDEX nicht angegeben, Größentext XXX der ersten Größe", ""));
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "1", "", "Größentext", ""));
            }
            {
                string strKennung = "vkpreise_vkpreis_groessedruck";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "0", "INDEX", "GrößenDrucktext der x-ten Größe (x = übergebener INDEX), wenn INDEX nicht angegeben, dann GrößenDrucktext der ersten Größe", ""));
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "1", "", "GrößenDrucktext", ""));
            }
            {
                string strKennung = "vkpreise_vkpreis_groesseshop";
                // Only the mode 1 entry of this pair carries the setting prerequisite. This mode 0
                // entry has an empty note, so its row in the mode 0 file shows no note.
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "0", "INDEX", "Shop-Größe aus Mapping der x-ten Größe (x = übergebener INDEX), wenn INDEX nicht angegeben, dann Shop-Größe aus Mapping der ersten Größe", ""));
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "1", "", "Shop-Größe aus Mapping", "Voraussetzung: Einstellung \"Export Shop-Größen\" aktiv"));
            }
            {
                // Keys ending in _1..n| are stored literally, with the dots and the pipe as part
                // of the key text. As the description states, such a column holds the values of
                // all sizes joined by |. Three sizes priced 10, 12 and 15 would give the single
                // field 10|12|15. These list forms are mode 0 only.
                string strKennung = "vkpreise_vkpreis_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "0", "", "VK Preis aller Größen in einem Feld durch | getrennt", ""));
            }
            {
                // The list forms come after all single-value price keys and keep their order:
                // vkpreis, grindex, waehrung, vk1, vk2, vk3, groesse, groessedruck, groesseshop.
                // The count forms below repeat that same order.
                string strKennung = "vkpreise_vkpreis_grindex_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "0", "", "Größenindex aller Größen in einem Feld durch | getrennt", ""));
            }
            {
                string strKennung = "vkpreise_vkpreis_waehrung_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "0", "", "Währung aller Größen in einem Feld durch | getrennt", ""));
            }
            {
                string strKennung = "vkpreise_vkpreis_vk1_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "0", "", "VK1 aller Größen in einem Feld durch | getrennt", ""));
            }
            {
                string strKennung = "vkpreise_vkpreis_vk2_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "0", "", "VK2 aller Größen in einem Feld durch | getrennt", ""));
            }
            {
                string strKennung = "vkpreise_vkpreis_vk3_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "0", "", "VK3 aller Größen in einem Feld durch | getrennt", ""));
            }
            {
                string strKennung = "vkpreise_vkpreis_groesse_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "0", "", "Größentext aller Größen in einem Feld durch | getrennt", ""));
            }
            {
                string strKennung = "vkpreise_vkpreis_groessedruck_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "0", "", "Größen-Drucktext aller Größen in einem Feld durch | getrennt", ""));
            }
            {
                string strKennung = "vkpreise_vkpreis_groesseshop_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "0", "", "Shop-Größe aus Mapping aller Größen in einem Feld durch | getrennt", "Voraussetzung: Einstellung \"Export Shop-Größen\" aktiv"));
            }
            {
                // The _anz1..n keys describe n+1 fields: first the count, then one value per size.
                // An article with three sizes therefore yields four fields, the count 3 followed
                // by the three prices. Because n depends on the article, the number of fields this
                // column takes can differ from article to article.
                string strKennung = "vkpreise_vkpreis_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "0", "", "VK Preis aller Größen in n+1 Feldern (n = Anzahl Größen des Artikels). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils der VK Wert der entsprechenden Größe", ""));
            }
            {
                string strKennung = "vkpreise_vkpreis_grindex_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "0", "", "Größenindex aller Größen in n+1 Feldern (n = Anzahl Größen des Artikels). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils der Größenindex der entsprechenden Größe", ""));
            }
            {
                string strKennung = "vkpreise_vkpreis_waehrung_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "0", "", "Währung aller Größen in n+1 Feldern (n = Anzahl Größen des Artikels). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils die Währung der entsprechenden Größe", ""));
            }
            {
                string strKennung = "vkpreise_vkpreis_vk1_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "0", "", "VK1 aller Größen in n+1 Feldern (n = Anzahl Größen des Artikels). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils der VK1 der entsprechenden Größe", ""));
            }
            {
                string strKennung = "vkpreise_vkpreis_vk2_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "0", "", "VK2 aller Größen in n+1 Feldern (n = Anzahl Größen des Artikels). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils der VK2 der entsprechenden Größe", ""));
            }
            {
                string strKennung = "vkpreise_vkpreis_vk3_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "0", "", "VK3 aller Größen in n+1 Feldern (n = Anzahl Größen des Artikels). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils der VK3 der entsprechenden Größe", ""));
            }
            {
                string strKennung = "vkpreise_vkpreis_groesse_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "0", "", "Größentext aller Größen in n+1 Feldern (n = Anzahl Größen des Artikels). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils der Größentext der entsprechenden Größe", ""));
            }
            {
                string strKennung = "vkpreise_vkpreis_groessedruck_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "0", "", "Größen-Drucktext aller Größen in n+1 Feldern (n = Anzahl Größen des Artikels). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils der Größen-Drucktext der entsprechenden Größe", ""));
            }
            {
                string strKennung = "vkpreise_vkpreis_groesseshop_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "0", "", "Shop-Größe aus Mapping aller Größen in n+1 Feldern (n = Anzahl Größen des Artikels). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils die Shop-Größe aus Mapping der entsprechenden Größe", "Voraussetzung: Einstellung \"Export Shop-Größen\" aktiv"));
            }
            {
                // This column takes only a SPRACHE parameter and no INDEX, because there is one
                // short description per language. Mode "0,1" puts the same row into both files.
                string strKennung = "kurzbeschreibungen_kurzbeschreibung";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten iShop / Kurzbeschreibung", "0,1", "SPRACHE", "iShop-Kurzbeschreibung in übergebener SPRACHE", ""));
            }
            {
                // The full description is language-dependent like the short one, and neither takes
                // INDEX.
                string strKennung = "beschreibungen_beschreibung";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten iShop / Beschreibung", "0,1", "SPRACHE", "iShop-Beschreibung in übergebener SPRACHE", ""));
            }
            {
                // Category columns use INDEX in both modes, unlike the size columns above, so the
                // mode 1 file also shows INDEX for this key. The description gives no fallback for
                // a missing INDEX.
                string strKennung = "artikelKategorien_artikelkategorienr";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten iShop / Kategorien", "0,1", "INDEX", "Nummer der x-ten Kategorie (x = übergebener INDEX)", ""));
            }
            {
                string strKennung = "artikelKategorien_artikelkategoriename";
                // The parameter column holds "INDEX,SPRACHE" as one value. The comma stays inside
                // the column because the output separator is a semicolon.
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten iShop / Kategorien", "0,1", "INDEX,SPRACHE", "Name der x-ten Kategorie in übergebener SPRACHE (x = übergebener INDEX)", ""));
            }
            {
                // Category list and count forms are marked for both modes, whereas the size-based
                // list forms of prices are mode 0 only.
                string strKennung = "artikelKategorien_artikelkategorie_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten iShop / Kategorien", "0,1", "", "alle KategorieNr in einem Feld durch | getrennt", ""));
            }
            {
                string strKennung = "artikelKategorien_artikelkategoriename_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten iShop / Kategorien", "0,1", "SPRACHE", "alle KategorieNamen in übergebener SPRACHE in einem Feld durch | getrennt", ""));
            }
            {
                // Here n counts categories, not sizes. With two categories the description calls
                // for three fields: the count 2, then the two category numbers.
                string strKennung = "artikelKategorien_artikelkategorie_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten iShop / Kategorien", "0,1", "", "KategorieNr aller Kategorien in n+1 Feldern (n = Anzahl Kategorien des Artikels). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils die KategorieNr der entsprechenden Kategorie", ""));
            }
            {
                // This combines a language argument with the count layout. With two categories and
                // SPRACHE given, the fields are the count 2 followed by the two names in that
                // language.
                string strKennung = "artikelKategorien_artikelkategoriename_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten iShop / Kategorien", "0,1", "SPRACHE", "KategorieNamen aller Kategorien in übergebener Sprache in n+1 Feldern (n = Anzahl Kategorien des Artikels). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils der KategorieName der entsprechenden Kategorie", ""));
            }
            {
                // Stock columns follow the same two-entry shape as prices: an INDEX-based row in
                // the mode 0 file and a parameterless row in the mode 1 file. The _grindex key
                // gives the size index at the same position.
                string strKennung = "bestaende_bestand";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Bestandsdaten", "0", "INDEX", "Bestand Menge der x-ten Größe (x = übergebener INDEX), wenn INDEX nicht angegeben, dann Bestand Menge der ersten Größe", ""));
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Bestandsdaten", "1", "", "Bestand Menge", ""));
            }
            {
                string strKennung = "bestaende_bestand_grindex";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Bestandsdaten", "0", "INDEX", "Größenindex der x-ten Größe (x = übergebener INDEX), wenn INDEX nicht angegeben, dann Größenindex der ersten Größe", ""));
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Bestandsdaten", "1", "", "Größenindex", ""));
            }
            {
                // Stock list and count forms are marked mode 0 only, so the mode 1 file lists just
                // the two parameterless stock keys bestaende_bestand and
                // bestaende_bestand_grindex.
                string strKennung = "bestaende_bestand_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Bestandsdaten", "0", "", "Bestand Menge aller Größen in einem Feld durch | getrennt", ""));
            }
            {
                string strKennung = "bestaende_bestand_grindex_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Bestandsdaten", "0", "", "Größenindex aller Größen in einem Feld durch | getrennt", ""));
            }
            {
                string strKennung = "bestaende_bestand_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Bestandsdaten", "0", "", "Bestand Menge aller Größen in n+1 Feldern (n = Anzahl Größen des Artikels). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils die Bestand Menge der entsprechenden Größe", ""));
            }
            {
                string strKennung = "bestaende_bestand_grindex_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Bestandsdaten", "0", "", "Größenindex aller Größen in n+1 Feldern (n = Anzahl Größen des Artikels). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils der Größenindex der entsprechenden Größe", ""));
            }
            {
                // The EAN group uses six keys in the same layout as stock: a value pair and a
                // _grindex pair for the two modes, then list and count forms for mode 0 only.
                string strKennung = "ean_codes_ean";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / EAN", "0", "INDEX", "EAN / GTIN der x-ten Größe (x = übergebener INDEX), wenn INDEX nicht angegeben, dann EAN / GTIN der ersten Größe", ""));
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / EAN", "1", "", "EAN / GTIN", ""));
            }
            {
                string strKennung = "ean_codes_ean_grindex";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / EAN", "0", "INDEX", "Größenindex der x-ten Größe (x = übergebener INDEX), wenn INDEX nicht angegeben, dann Größenindex der ersten Größe", ""));
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / EAN", "1", "", "Größenindex", ""));
            }
            {
                string strKennung = "ean_codes_ean_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / EAN", "0", "", "EAN / GTIN aller Größen in einem Feld durch | getrennt", ""));
            }
            {
                string strKennung = "ean_codes_ean_grindex_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / EAN", "0", "", "Größenindex aller Größen in einem Feld durch | getrennt", ""));
            }
            {
                string strKennung = "ean_codes_ean_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / EAN", "0", "", "EAN / GTIN aller Größen in n+1 Feldern (n = Anzahl Größen des Artikels). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils die EAN / GTIN der entsprechenden Größe", ""));
            }
            {
                string strKennung = "ean_codes_ean_grindex_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / EAN", "0", "", "Größenindex aller Größen in n+1 Feldern (n = Anzahl Größen des Artikels). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils der Größenindex der entsprechenden Größe", ""));
            }
            {
                // This group has the same six-key layout as the EAN group, with ASIN in place of
                // EAN and its own area label.
                string strKennung = "asin_codes_asin";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / ASIN", "0", "INDEX", "ASIN der x-ten Größe (x = übergebener INDEX), wenn INDEX nicht angegeben, dann ASIN der ersten Größe", ""));
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / ASIN", "1", "", "ASIN", ""));
            }
            {
                string strKennung = "asin_codes_asin_grindex";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / ASIN", "0", "INDEX", "Größenindex der x-ten Größe (x = übergebener INDEX), wenn INDEX nicht angegeben, dann Größenindex der ersten Größe", ""));
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / ASIN", "1", "", "Größenindex", ""));
            }
            {
                string strKennung = "asin_codes_asin_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / ASIN", "0", "", "ASIN aller Größen in einem Feld durch | getrennt", ""));
            }
            {
                string strKennung = "asin_codes_asin_grindex_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / ASIN", "0", "", "Größenindex aller Größen in einem Feld durch | getrennt", ""));
            }
            {
                string strKennung = "asin_codes_asin_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / ASIN", "0", "", "ASIN aller Größen in n+1 Feldern (n = Anzahl Größen des Artikels). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils die ASIN der entsprechenden Größe", ""));
            }
            {
                string strKennung = "asin_codes_asin_grindex_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / ASIN", "0", "", "Größenindex aller Größen in n+1 Feldern (n = Anzahl Größen des Artikels). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils der Größenindex der entsprechenden Größe", ""));
            }
            {
                // Model columns index the models of the model family rather than sizes, so INDEX
                // here counts models. These columns are in both modes, and the description gives
                // no fallback for a missing INDEX.
                string strKennung = "modelle_modell_bildnr";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Modelle", "0,1", "INDEX", "BildNr / IArtNr des x-ten Modells der Modellfamilie (x = übergebener INDEX)", ""));
            }
            {
                string strKennung = "modelle_modell_artikelnr";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Modelle", "0,1", "INDEX", "ArtikelNr des x-ten Modells  der Modellfamilie (x = übergebener INDEX)", ""));
            }
            {
                string strKennung = "modelle_modell_fabrikartikelnr";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Modelle", "0,1", "INDEX", "FabrikartikelNr des x-ten Modells der Modellfamilie (x = übergebener INDEX)", ""));
            }
            {
                // Family-level values need no INDEX, since each describes the model family as a
                // whole rather than one of its models.
                string strKennung = "modellfamilie_modellname";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Modelle", "0,1", "", "Modellname der Modellfamilie", ""));
            }
            {
                string strKennung = "modellfamilie_herstellernr";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Modelle", "0,1", "", "Hersteller der Modellfamilie", ""));
            }
            {
                // Model list forms are in both modes like the single model keys, in contrast to
                // the size-based groups, whose list forms are mode 0 only.
                string strKennung = "modelle_modell_bildnr_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Modelle", "0,1", "", "BildNr / IArtNr aller Modelle der Modellfamilie in einem Feld durch | getrennt", ""));
            }
            {
                string strKennung = "modelle_modell_artikelnr_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Modelle", "0,1", "", "ArtikelNr aller Modelle der Modellfamilie in einem Feld durch | getrennt", ""));
            }
            {
                string strKennung = "modelle_modell_fabrikartikelnr_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Modelle", "0,1", "", "FabrikArtikelNr aller Modelle der Modellfamilie in einem Feld durch | getrennt", ""));
            }
            {
                // Here n counts the models of the family. A family of four models gives five
                // fields, the count 4 followed by four image numbers.
                string strKennung = "modelle_modell_bildnr_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Modelle", "0,1", "", "BildNr/ IArtNr aller Modelle der Modellfamilie in n+1 Feldern (n = Anzahl Modelle der Modellfamilie des Artikels). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils die BildNr / IArtNr des entsprechenden Modells", ""));
            }
            {
                string strKennung = "modelle_modell_artikelnr_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Modelle", "0,1", "", "ArtikelNr aller Modelle der Modellfamilie in n+1 Feldern (n = Anzahl Modelle der Modellfamilie des Artikels). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils die ArtikelNr des entsprechenden Modells", ""));
            }
            {
                string strKennung = "modelle_modell_fabrikartikelnr_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Modelle", "0,1", "", "FabrikArtikelNr aller Modelle der Modellfamilie in n+1 Feldern (n = Anzahl Modelle der Modellfamilie des Artikels). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils die FabrikArtikelNr des entsprechenden Modells", ""));
            }
            {
                // The Reichweite group repeats the six-key stock layout, with its INDEX row in
                // mode 0 and its parameterless row in mode 1.
                string strKennung = "reichweiten_reichweite";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Reichweiten", "0", "INDEX", "Reichweite der x-ten Größe (x = übergebener INDEX), wenn INDEX nicht angegeben, dann Reichweite der ersten Größe", ""));
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Reichweiten", "1", "", "Reichweite", ""));
            }
            {
                string strKennung = "reichweiten_reichweite_grindex";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Reichweiten", "0", "INDEX", "Größenindex der x-ten Größe (x = übergebener INDEX), wenn INDEX nicht angegeben, dann Größenindex der ersten Größe", ""));
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Reichweiten", "1", "", "Größenindex", ""));
            }
            {
                // Like every size-based list form in this catalogue, the Reichweite lists appear
                // only in the mode 0 file.
                string strKennung = "reichweiten_reichweite_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Reichweiten", "0", "", "Reichweiten aller Größen in einem Feld durch | getrennt", ""));
            }
            {
                string strKennung = "reichweiten_reichweite_grindex_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Reichweiten", "0", "", "Größenindex aller Größen in einem Feld durch | getrennt", ""));
            }
            {
                string strKennung = "reichweiten_reichweite_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Reichweiten", "0", "", "Reichweite aller Größen in n+1 Feldern (n = Anzahl Größen des Artikels). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils die Reichweite der entsprechenden Größe", ""));
            }
            {
                string strKennung = "reichweiten_reichweite_grindex_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Reichweiten", "0", "", "Größenindex aller Größen in n+1 Feldern (n = Anzahl Größen des Artikels). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils der Größenindex der entsprechenden Größe", ""));
            }

            // ab hier Erweiterungen
            {
                string strKennung = "hiswarengruppennr";
                // Many of the entries that follow carry a note naming the setting "erweiterter
                // Artikeldatenexport" as a prerequisite. The note is plain text for the fifth
                // output column, and nothing in this class checks that setting.
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Stammdaten", "0,1", "", "HIS-Warengruppen-Nr", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hiswarengruppentext";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Stammdaten", "0,1", "", "HIS-Warengruppen-Name", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hisfarbenr";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Stammdaten", "0,1", "", "HIS-Farb-Nr", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hisfarbetext";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Stammdaten", "0,1", "", "HIS-Farb-Name", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                // Colour, material, form and width each have three keys: number, name and an
                // erweitert key whose description is the additional text.
                string strKennung = "hisfarbetexterweitert";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Stammdaten", "0,1", "", "HIS-Farb-Zusatztext", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hismaterialnr";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Stammdaten", "0,1", "", "HIS-Material-Nr", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hismaterialtext";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Stammdaten", "0,1", "", "HIS-Material-Name", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hismaterialtexterweitert";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Stammdaten", "0,1", "", "HIS-Material-Zusatztext", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hisformnr";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Stammdaten", "0,1", "", "HIS-Form-Nr", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hisformtext";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Stammdaten", "0,1", "", "HIS-Form-Name", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hisformtexterweitert";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Stammdaten", "0,1", "", "HIS-Form-Zusatztext", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hisweitenr";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Stammdaten", "0,1", "", "HIS-Weite-Nr", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hisweitetext";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Stammdaten", "0,1", "", "HIS-Weite-Name", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hisweitetexterweitert";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Stammdaten", "0,1", "", "HIS-Weite-Zusatztext", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                // Season and target group have only number and name keys, without an erweitert
                // variant.
                string strKennung = "hissaisonnr";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Stammdaten", "0,1", "", "HIS-Saison-Nr", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hissaisontext";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Stammdaten", "0,1", "", "HIS-Saison-Name", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hiszielgruppennr";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Stammdaten", "0,1", "", "HIS-Zielgruppe-Nr", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hiszielgruppentext";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Stammdaten", "0,1", "", "HIS-Zielgruppe-Name", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                // Fifteen numbered keys, hisbenutzertext1 to hisbenutzertext15, share the area
                // "Artikeldaten / Benutzertexte" and the same note. Each is added in its own
                // block, and all are in both modes.
                string strKennung = "hisbenutzertext1";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Benutzertexte", "0,1", "", "HIS-Benutzertext 1", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hisbenutzertext2";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Benutzertexte", "0,1", "", "HIS-Benutzertext 2", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hisbenutzertext3";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Benutzertexte", "0,1", "", "HIS-Benutzertext 3", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hisbenutzertext4";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Benutzertexte", "0,1", "", "HIS-Benutzertext 4", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hisbenutzertext5";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Benutzertexte", "0,1", "", "HIS-Benutzertext 5", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hisbenutzertext6";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Benutzertexte", "0,1", "", "HIS-Benutzertext 6", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hisbenutzertext7";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Benutzertexte", "0,1", "", "HIS-Benutzertext 7", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hisbenutzertext8";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Benutzertexte", "0,1", "", "HIS-Benutzertext 8", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hisbenutzertext9";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Benutzertexte", "0,1", "", "HIS-Benutzertext 9", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hisbenutzertext10";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Benutzertexte", "0,1", "", "HIS-Benutzertext 10", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hisbenutzertext11";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Benutzertexte", "0,1", "", "HIS-Benutzertext 11", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hisbenutzertext12";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Benutzertexte", "0,1", "", "HIS-Benutzertext 12", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hisbenutzertext13";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Benutzertexte", "0,1", "", "HIS-Benutzertext 13", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hisbenutzertext14";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Benutzertexte", "0,1", "", "HIS-Benutzertext 14", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hisbenutzertext15";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Benutzertexte", "0,1", "", "HIS-Benutzertext 15", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                // Signal numbers and names alternate for N from 1 to 4: hissignalN, then
                // hissignalTextN. In this group only the Text keys contain a capital letter.
                string strKennung = "hissignal1";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Signale", "0,1", "", "HIS-Signal-Nr 1", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hissignalText1";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Signale", "0,1", "", "HIS-Signal-Name 1", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hissignal2";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Signale", "0,1", "", "HIS-Signal-Nr 2", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hissignalText2";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Signale", "0,1", "", "HIS-Signal-Name 2", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hissignal3";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Signale", "0,1", "", "HIS-Signal-Nr 3", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hissignalText3";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Signale", "0,1", "", "HIS-Signal-Name 3", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hissignal4";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Signale", "0,1", "", "HIS-Signal-Nr 4", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hissignalText4";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Signale", "0,1", "", "HIS-Signal-Name 4", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                // The entries from here through hisistaufschlag have an empty mode string.
                // Spalteninfos_CSV tests the mode string for "0" and "1", and "".Contains("0") and
                // "".Contains("1") are both false. These five descriptors are therefore returned
                // by Spalteninfos but written to neither file.
                string strKennung = "hiseinheit";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Stammdaten", "", "", "HIS-Einheit-Nr", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hiseinheittext";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Stammdaten", "", "", "HIS-Einheit-Name", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hiskatalognr";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten", "", "", "KatalogNr", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hiszusatztext";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten", "", "", "Zusatztext", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv"));
            }
            {
                string strKennung = "hisistaufschlag";
                // The note joins two prerequisites with "\r\n". Spalteninfos_CSV replaces that
                // pair with a space so a row stays on one line, but with its empty mode string
                // this entry is not written at all.
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Preisdaten", "", "", "IstAufschlag in Prozent", "Voraussetzung: Einstellung \"erweiterter Artikeldatenexport\" aktiv" + "\r\n" + "Voraussetzung: Einstellung \"Ist-Aufschlag\" aktiv"));
            }
            {
                // From here the mode strings are set again, so the remaining entries each reach at
                // least one file.
                string strKennung = "nos";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten", "0,1", "", "NOS", ""));
            }
            {
                string strKennung = "erster_dispotermin";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Dispodaten", "0,1", "", "Erster Dispotermin", ""));
            }
            {
                // The first and last dispo dates are single values per article in both modes.
                // Per-size dispo quantities follow in the INDEX layout.
                string strKennung = "letzter_dispotermin";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Dispodaten", "0,1", "", "Letzter Dispotermin", ""));
            }
            {
                // Dispo quantities follow the stock layout: an INDEX row for mode 0 and a plain
                // row for mode 1, with a _grindex pair alongside.
                string strKennung = "dispositionen_dispo";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Dispodaten", "0", "INDEX", "Dispo Menge der x-ten Größe (x = übergebener INDEX), wenn INDEX nicht angegeben, dann Dispo Menge der ersten Größe", ""));
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Dispodaten", "1", "", "Dispo Menge", ""));
            }
            {
                string strKennung = "dispositionen_dispo_grindex";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Dispodaten", "0", "INDEX", "Größenindex der x-ten Größe (x = übergebener INDEX), wenn INDEX nicht angegeben, dann Größenindex der ersten Größe", ""));
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Dispodaten", "1", "", "Größenindex", ""));
            }
            {
                string strKennung = "dispositionen_dispo_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Dispodaten", "0", "", "Dispo Menge aller Größen in einem Feld durch | getrennt", ""));
            }
            {
                string strKennung = "dispositionen_dispo_grindex_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Dispodaten", "0", "", "Größenindex aller Größen in einem Feld durch | getrennt", ""));
            }
            {
                // With five sizes this count form yields six fields: the count 5, then one dispo
                // quantity per size.
                string strKennung = "dispositionen_dispo_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Dispodaten", "0", "", "Dispo Menge aller Größen in n+1 Feldern (n = Anzahl Größen des Artikels). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils die Dispo Menge der entsprechenden Größe", ""));
            }
            {
                string strKennung = "dispositionen_dispo_grindex_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Dispodaten", "0", "", "Größenindex aller Größen in n+1 Feldern (n = Anzahl Größen des Artikels). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils der Größenindex der entsprechenden Größe", ""));
            }
            {
                // Cross-selling list 1 uses the bare prefix crossselling_, while the second and
                // third lists use crossselling2_ and crossselling3_. These single-value keys take
                // INDEX in both modes.
                string strKennung = "crossselling_bildnr";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "CrossSelling", "0,1", "INDEX", "BildNr / IArtNr des x-ten Artikels aus CrossSelling 1 (X = übergebener INDEX)", ""));
            }
            {
                string strKennung = "crossselling_artikelnr";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "CrossSelling", "0,1", "INDEX", "ArtikelNr des x-ten Artikels aus CrossSelling 1 (X = übergebener INDEX)", ""));
            }
            {
                string strKennung = "crossselling_fabrikartikelnr";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "CrossSelling", "0,1", "INDEX", "FabrikArtikelNr des x-ten Artikels aus CrossSelling 1 (X = übergebener INDEX)", ""));
            }
            {
                // Cross-selling list forms are in both modes, like the model lists, and n counts
                // the articles of the cross-selling list rather than sizes.
                string strKennung = "crossselling_bildnr_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "CrossSelling", "0,1", "", "BildNr / IArtNr aller Artikel aus CrossSelling 1 in einem Feld durch | getrennt", ""));
            }
            {
                string strKennung = "crossselling_artikelnr_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "CrossSelling", "0,1", "", "ArtikelNr aller Artikel aus CrossSelling 1 in einem Feld durch | getrennt", ""));
            }
            {
                string strKennung = "crossselling_fabrikartikelnr_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "CrossSelling", "0,1", "", "FabrikArtikelNr aller Artikel aus CrossSelling 1 in einem Feld durch | getrennt", ""));
            }
            {
                string strKennung = "crossselling_bildnr_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "CrossSelling", "0,1", "", "BildNr / IArtNr aller Artikel aus CrossSelling 1 in n+1 Feldern (n = Anzahl Artikel in CrossSelling 1). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils die BildNr / IArtNr des entsprechenden Artikels aus CrossSelling 1", ""));
            }
            {
                string strKennung = "crossselling_artikelnr_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "CrossSelling", "0,1", "", "ArtikelNr aller Artikel aus CrossSelling 1 in n+1 Feldern (n = Anzahl Artikel in CrossSelling 1). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils die ArtikelNr des entsprechenden Artikels aus CrossSelling 1", ""));
            }
            {
                string strKennung = "crossselling_fabrikartikelnr_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "CrossSelling", "0,1", "", "FabrikArtikelNr aller Artikel aus CrossSelling 1 in n+1 Feldern (n = Anzahl Artikel in CrossSelling 1). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils die FabrikArtikelNr des entsprechenden Artikels aus CrossSelling 1", ""));
            }
            {
                string strKennung = "crossselling2_bildnr";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "CrossSelling", "0,1", "", "BildNr / IArtNr des x-ten Artikels aus CrossSelling 2 (X = übergebener INDEX)", ""));
            }
            {
                string strKennung = "crossselling2_artikelnr";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "CrossSelling", "0,1", "", "ArtikelNr des x-ten Artikels aus CrossSelling 2 (X = übergebener INDEX)", ""));
            }
            {
                string strKennung = "crossselling2_fabrikartikelnr";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "CrossSelling", "0,1", "", "FabrikArtikelNr des x-ten Artikels aus CrossSelling 2 (X = übergebener INDEX)", ""));
            }
            {
                string strKennung = "crossselling2_bildnr_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "CrossSelling", "0,1", "", "BildNr / IArtNr aller Artikel aus CrossSelling 2 in einem Feld durch | getrennt", ""));
            }
            {
                string strKennung = "crossselling2_artikelnr_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "CrossSelling", "0,1", "", "ArtikelNr aller Artikel aus CrossSelling 2 in einem Feld durch | getrennt", ""));
            }
            {
                string strKennung = "crossselling2_fabrikartikelnr_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "CrossSelling", "0,1", "", "FabrikArtikelNr aller Artikel aus CrossSelling 2 in einem Feld durch | getrennt", ""));
            }
            {
                string strKennung = "crossselling2_bildnr_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "CrossSelling", "0,1", "", "BildNr / IArtNr aller Artikel aus CrossSelling 1 in n+1 Feldern (n = Anzahl Artikel in CrossSelling 2). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils die BildNr / IArtNr des entsprechenden Artikels aus CrossSelling 2", ""));
            }
            {
                string strKennung = "crossselling2_artikelnr_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "CrossSelling", "0,1", "", "ArtikelNr aller Artikel aus CrossSelling 1 in n+1 Feldern (n = Anzahl Artikel in CrossSelling 2). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils die ArtikelNr des entsprechenden Artikels aus CrossSelling 2", ""));
            }
            {
                string strKennung = "crossselling2_fabrikartikelnr_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "CrossSelling", "0,1", "", "FabrikArtikelNr aller Artikel aus CrossSelling 1 in n+1 Feldern (n = Anzahl Artikel in CrossSelling 2). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils die FabrikArtikelNr des entsprechenden Artikels aus CrossSelling 2", ""));
            }
            {
                // The third cross-selling list has the same nine keys as the first: three single
                // values, three list forms and three count forms.
                string strKennung = "crossselling3_bildnr";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "CrossSelling", "0,1", "", "BildNr / IArtNr des x-ten Artikels aus CrossSelling 3 (X = übergebener INDEX)", ""));
            }
            {
                string strKennung = "crossselling3_artikelnr";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "CrossSelling", "0,1", "", "ArtikelNr des x-ten Artikels aus CrossSelling 3 (X = übergebener INDEX)", ""));
            }
            {
                string strKennung = "crossselling3_fabrikartikelnr";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "CrossSelling", "0,1", "", "FabrikArtikelNr des x-ten Artikels aus CrossSelling 3 (X = übergebener INDEX)", ""));
            }
            {
                string strKennung = "crossselling3_bildnr_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "CrossSelling", "0,1", "", "BildNr / IArtNr aller Artikel aus CrossSelling 3 in einem Feld durch | getrennt", ""));
            }
            {
                string strKennung = "crossselling3_artikelnr_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "CrossSelling", "0,1", "", "ArtikelNr aller Artikel aus CrossSelling 3 in einem Feld durch | getrennt", ""));
            }
            {
                string strKennung = "crossselling3_fabrikartikelnr_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "CrossSelling", "0,1", "", "FabrikArtikelNr aller Artikel aus CrossSelling 3 in einem Feld durch | getrennt", ""));
            }
            {
                string strKennung = "crossselling3_bildnr_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "CrossSelling", "0,1", "", "BildNr / IArtNr aller Artikel aus CrossSelling 3 in n+1 Feldern (n = Anzahl Artikel in CrossSelling 3). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils die BildNr / IArtNr des entsprechenden Artikels aus CrossSelling 3", ""));
            }
            {
                string strKennung = "crossselling3_artikelnr_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "CrossSelling", "0,1", "", "ArtikelNr aller Artikel aus CrossSelling 3 in n+1 Feldern (n = Anzahl Artikel in CrossSelling 3). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils die ArtikelNr des entsprechenden Artikels aus CrossSelling 3", ""));
            }
            {
                string strKennung = "crossselling3_fabrikartikelnr_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "CrossSelling", "0,1", "", "FabrikArtikelNr aller Artikel aus CrossSelling 3 in n+1 Feldern (n = Anzahl Artikel in CrossSelling 3). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils die FabrikArtikelNr des entsprechenden Artikels aus CrossSelling 3", ""));
            }
            {
                // Image columns carry the note that the setting "Bildinfo in XML" must be active.
                // INDEX here counts images, and in the count form below n is the number of images
                // of the article.
                string strKennung = "bilder_bild";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Bilddaten", "0,1", "INDEX", "Dateiname des x-ten Bildes (x = übergebener Index)", "Voraussetzung: Einstellung \"Bildinfo in XML\" aktiv"));
            }
            {
                string strKennung = "bilder_bild_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Bilddaten", "0,1", "", "Dateiname aller Bilder in einem Feld durch | getrennt", "Voraussetzung: Einstellung \"Bildinfo in XML\" aktiv"));
            }
            {
                string strKennung = "bilder_bild_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Bilddaten", "0,1", "", "Dateiname aller Bilder in n+1 Feldern (n = Anzahl Bilder des Artikels). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils der Dateiname des entsprechenden Bildes", "Voraussetzung: Einstellung \"Bildinfo in XML\" aktiv"));
            }
            {
                // Capture date and first and last goods receipt are single values per article and
                // appear in both files.
                string strKennung = "artikelerfassungsdatum";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten", "0,1", "", "Artikelerfassungsdatum", ""));
            }
            {
                string strKennung = "erster_wareneingang";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten", "0,1", "", "Erster Warenreingang", ""));
            }
            {
                string strKennung = "letzter_wareneingang";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten", "0,1", "", "Letzter Wareneingang", ""));
            }
            {
                // All eight custproperties keys take an ID parameter, and the description's XXXX
                // placeholder stands for that ID. Each notes that the setting "Zusätzliche
                // Stammdaten" must be greater than 0.
                string strKennung = "custproperties_custproperty_kurztext";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Zusätzliche Stammdaten", "0,1", "ID", "Kurzname von zus. Stammdatenattribut mit ID XXXX (XXXX = übergebene ID)", "Voraussetzung: Einstellung \"Zusätzliche Stammdaten\" > 0"));
            }
            {
                string strKennung = "custproperties_custproperty_text";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Zusätzliche Stammdaten", "0,1", "ID", "Name von zus. Stammdatenattribut mit ID XXXX (XXXX = übergebene ID)", "Voraussetzung: Einstellung \"Zusätzliche Stammdaten\" > 0"));
            }
            {
                string strKennung = "custproperties_custproperty_datatyp";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Zusätzliche Stammdaten", "0,1", "ID", "Datentyp von zus. Stammdatenattribut mit ID XXXX (XXXX = übergebene ID)", "Voraussetzung: Einstellung \"Zusätzliche Stammdaten\" > 0"));
            }
            {
                string strKennung = "custproperties_custproperty_laenge";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Zusätzliche Stammdaten", "0,1", "ID", "Länge von zus. Stammdatenattribut mit ID XXXX (XXXX = übergebene ID)", "Voraussetzung: Einstellung \"Zusätzliche Stammdaten\" > 0"));
            }
            {
                string strKennung = "custproperties_custproperty_dez";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Zusätzliche Stammdaten", "0,1", "ID", "Anzahl Dezimalstellen von zus. Stammdatenattribut mit ID XXXX (XXXX = übergebene ID)", "Voraussetzung: Einstellung \"Zusätzliche Stammdaten\" > 0"));
            }
            {
                string strKennung = "custproperties_custproperty_mitliste";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Zusätzliche Stammdaten", "0,1", "ID", "Info ob mit Liste von zus. Stammdatenattribut mit ID XXXX (XXXX = übergebene ID)", "Voraussetzung: Einstellung \"Zusätzliche Stammdaten\" > 0"));
            }
            {
                // value1 and value2 close the custproperties group and, like the rest of it, are
                // selected by ID rather than by INDEX.
                string strKennung = "custproperties_custproperty_value1";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Zusätzliche Stammdaten", "0,1", "ID", "Wert 1 des zus. Stammdatenattribut mit ID XXXX (XXXX = übergebene ID)", "Voraussetzung: Einstellung \"Zusätzliche Stammdaten\" > 0"));
            }
            {
                string strKennung = "custproperties_custproperty_value2";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Artikeldaten / Zusätzliche Stammdaten", "0,1", "ID", "Wert 2 des zus. Stammdatenattribut mit ID XXXX (XXXX = übergebene ID)", "Voraussetzung: Einstellung \"Zusätzliche Stammdaten\" > 0"));
            }            
            {
                // verkauf and verkauf_vkist give totals over all sizes and note the setting value
                // 1. The per-size keys below use the prefix verkaeufe_ and note the value 2.
                string strKennung = "verkauf";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Verkaufsdaten", "0,1", "", "Verkauf Menge gesamt (alle Größen)", "Voraussetzung: Einstellung \"Export Verkaufsdaten\" = 1"));
            }
            {
                string strKennung = "verkauf_vkist";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Verkaufsdaten", "0,1", "", "Verkauf Wert ist gesamt (alle Größen)", "Voraussetzung: Einstellung \"Export Verkaufsdaten\" = 1"));
            }            
            {
                string strKennung = "verkaeufe_verkauf";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Verkaufsdaten", "0", "INDEX", "Verkauf Menge der x-ten Größe (x = übergebener INDEX), wenn INDEX nicht angegeben, dann Verkauf Menge der ersten Größe", ""));
                // In each per-size sales pair only the mode 1 entry carries the "= 2" note. The
                // mode 0 entry above it has an empty note.
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Verkaufsdaten", "1", "", "Verkauf Menge", "Voraussetzung: Einstellung \"Export Verkaufsdaten\" = 2"));
            }
            {
                string strKennung = "verkaeufe_verkauf_grindex";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Verkaufsdaten", "0", "INDEX", "Größenindex der x-ten Größe (x = übergebener INDEX), wenn INDEX nicht angegeben, dann Größenindex der ersten Größe", ""));
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Verkaufsdaten", "1", "", "Größenindex", "Voraussetzung: Einstellung \"Export Verkaufsdaten\" = 2"));
            }
            {
                string strKennung = "verkaeufe_verkauf_vkist";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Verkaufsdaten", "0", "INDEX", "Verkauf Wert ist der x-ten Größe (x = übergebener INDEX), wenn INDEX nicht angegeben, dann Verkauf Wert ist der ersten Größe", ""));
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Verkaufsdaten", "1", "", "Verkauf Wert ist", "Voraussetzung: Einstellung \"Export Verkaufsdaten\" = 2"));
            }
            {
                // From this list form on, the sales entries carry the "= 2" note in the mode 0
                // file as well.
                string strKennung = "verkaeufe_verkauf_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Verkaufsdaten", "0", "", "Verkauf Menge aller Größen in einem Feld durch | getrennt", "Voraussetzung: Einstellung \"Export Verkaufsdaten\" = 2"));
            }
            {
                string strKennung = "verkaeufe_verkauf_grindex_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Verkaufsdaten", "0", "", "Größenindex aller Größen in einem Feld durch | getrennt", "Voraussetzung: Einstellung \"Export Verkaufsdaten\" = 2"));
            }
            {
                string strKennung = "verkaeufe_verkauf_vkist_1..n|";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Verkaufsdaten", "0", "", "Verkauf Wert ist aller Größen in einem Feld durch | getrennt", "Voraussetzung: Einstellung \"Export Verkaufsdaten\" = 2"));
            }
            {
                // With two sizes this form yields three fields: the count 2, then the sales
                // quantity of each size.
                string strKennung = "verkaeufe_verkauf_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Verkaufsdaten", "0", "", "Verkauf Menge aller Größen in n+1 Feldern (n = Anzahl Größen des Artikels). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils die Verkauf Menge der entsprechenden Größe", "Voraussetzung: Einstellung \"Export Verkaufsdaten\" = 2"));
            }
            {
                string strKennung = "verkaeufe_verkauf_grindex_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Verkaufsdaten", "0", "", "Größenindex aller Größen in n+1 Feldern (n = Anzahl Größen des Artikels). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils der Größenindex der entsprechenden Größe", "Voraussetzung: Einstellung \"Export Verkaufsdaten\" = 2"));
            }
            {
                string strKennung = "verkaeufe_verkauf_vkist_anz1..n";
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Verkaufsdaten", "0", "", "Verkauf Wert ist aller Größen in n+1 Feldern (n = Anzahl Größen des Artikels). Im ersten Feld steht die Anzahl in den folgenden n Feldern jeweils der Verkauf Wert ist der entsprechenden Größe", "Voraussetzung: Einstellung \"Export Verkaufsdaten\" = 2"));
            }            
            {
                string strKennung = "fixtext";
                // fixtext is the last entry and so the last row of both files. Its TEXT parameter
                // is the constant that, per the description, is the same in every exported row.
                objRueckgabe.Add(new AI_CSVAllgemein_Spalteninfo(strKennung, "Sonstiges", "0,1", "TEXT", "Konstanter Text, für alle Zeilen gleich.", ""));
            }
            #endregion

            // The caller receives the list itself and can change it freely, since a new one is
            // built on each call.
            return objRueckgabe;
        }
        #endregion

        #region Ausgabe
        /// <summary>
        /// Writes the catalogue to two files. strDateiname_Modus0 receives the rows whose mode
        /// string contains 0, and strDateiname_Modus1 those containing 1. Existing files are
        /// overwritten. A key split into a "0" entry and a "1" entry produces one row per file
        /// under the same key, each with its own parameter and description.
        /// </summary>
        public static void Spalteninfos_CSV (string strDateiname_Modus0, string strDateiname_Modus1)
        {
            // The list is rebuilt here rather than cached, so changes to Spalteninfos take effect
            // on the next call.
            List<AI_CSVAllgemein_Spalteninfo> objSpalteninfos = Spalteninfos();

            // false selects overwrite rather than append. Encoding.Default is the platform's
            // default encoding, so how umlauts and ß in areas and descriptions are encoded depends
            // on the runtime and system the code runs on.
            using (System.IO.StreamWriter objDatei_Modus0 = new System.IO.StreamWriter(strDateiname_Modus0, false, System.Text.Encoding.Default))
            {
                // The writers are nested so that both files are open for the single pass below. If
                // opening this second file throws, the first has already been created or emptied.
                // Its using block then closes it with nothing written, because the header lines
                // come only after both opens.
                using (System.IO.StreamWriter objDatei_Modus1 = new System.IO.StreamWriter(strDateiname_Modus1, false, System.Text.Encoding.Default))
                {
                    // Both headers name five columns, and the mode string is not among them, since
                    // the file a row lands in already shows its mode. Fields are written unquoted,
                    // so a semicolon inside any value would add a column. The catalogue's
                    // parameters use commas instead, as in INDEX,SPRACHE.
                    objDatei_Modus0.WriteLine("Kennung;Bereich;Parameter;Beschreibung;Hinweis");
                    objDatei_Modus1.WriteLine("Kennung;Bereich;Parameter;Beschreibung;Hinweis");

                    // One pass in catalogue order. Each entry is tested against both modes
                    // independently, so one entry can yield zero, one or two rows.
                    foreach (AI_CSVAllgemein_Spalteninfo objSpalteninfo in objSpalteninfos)
                    {
                        // A substring test, not a parse of the comma list: "0,1" matches here and
                        // in the test below, "1" matches only below, and "" matches neither.
                        if (objSpalteninfo.m_strExportModi.Contains("0"))
                        {
                            // Only the exact "\r\n" pair is replaced by a space, in the
                            // description and the note, which keeps each descriptor on one output
                            // line. Key, area and parameter are written unchanged.
                            objDatei_Modus0.WriteLine(string.Format("{0};{1};{2};{3};{4}",
                                objSpalteninfo.m_strKennung,
                                objSpalteninfo.m_strBereich,
                                objSpalteninfo.m_strParameter,
                                objSpalteninfo.m_strBeschreibung.Replace("\r\n", " "),
                                objSpalteninfo.m_strHinweis.Replace("\r\n", " ")
                                ));
                        }
                        // An independent if rather than else-if, so an entry marked "0,1" is
                        // written to both files.
                        if (objSpalteninfo.m_strExportModi.Contains("1"))
                        {
                            objDatei_Modus1.WriteLine(string.Format("{0};{1};{2};{3};{4}",
                                objSpalteninfo.m_strKennung,
                                objSpalteninfo.m_strBereich,
                                objSpalteninfo.m_strParameter,
                                objSpalteninfo.m_strBeschreibung.Replace("\r\n", " "),
                                objSpalteninfo.m_strHinweis.Replace("\r\n", " ")
                                ));
                        }
                    }

                    // Close flushes the buffered rows and releases both files while still inside
                    // the using blocks. Disposing an already closed StreamWriter afterwards is
                    // allowed.
                    objDatei_Modus0.Close();
                    objDatei_Modus1.Close();
                }
            }
        }
        #endregion
    }
}
