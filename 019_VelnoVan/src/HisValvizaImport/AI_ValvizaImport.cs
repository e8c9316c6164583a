/*
 * Turns a semicolon-separated article list into an AI_dorraTorDataExport for one company, and can
 * also summarize an XML article export as CSV files. ToAI_dorraTorDataExport reads the header row
 * into the m_iSpalte_ and m_viSpalte_ column positions and turns each later row into an
 * AI_ValvizaShopArtikel held in m_ValvizaData. It then maps supplier, product group, color,
 * material and season to HIS numbers through the OR_LIEF, OR_WGRP, OR_FARB, OR_MAT and OR_SAIS
 * tables, caching each answer in the m_slistOR_ lists. Articles that pass every mapping and size
 * check become AI_dorraTorArtikel entries with per-branch stock, per-size prices and price groups.
 * The tables are opened inside that method and released by closeDateien, which both its finally
 * block and Dispose call, while TestSZ_StammdatenValviza is static and shares no state with an
 * instance.
 */
using MiroRo;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;
using System.Xml.Serialization;
using TaldeVik;
using Microsoft.VisualBasic.FileIO;
using WelbeRen;
using MiroRo.Basisdaten;

namespace HisValvizaImport
{
    /// <summary>
    /// Derives from AI_Modell, from which it takes the m_bDisposed flag and the overridable Dispose
    /// and closeDateien.
    /// </summary>
    public class AI_ValvizaImport : AI_Modell
    {
        /// <summary>
        /// Each cache maps a source value as read to the HIS number found for it, where an empty
        /// string means no usable mapping. The supplier and product-group caches are keyed by
        /// number, and the color, material and season caches by text. All six are rebuilt at the
        /// start of every mapping phase, and each is seeded with an empty key.
        /// </summary>
        private SortedList<string, string> m_slistOR_LIEF = null;
        /// <summary>
        /// Holds the supplier's GLN for the same keys as m_slistOR_LIEF, and is filled in step with
        /// it so that both always contain the same supplier numbers.
        /// </summary>
        private SortedList<string, string> m_slistOR_LIEF_GLN = null;
        private SortedList<string, string> m_slistOR_FARB = null;
        private SortedList<string, string> m_slistOR_MAT = null;
        private SortedList<string, string> m_slistOR_SAIS = null;
        private SortedList<string, string> m_slistOR_WGRP = null;

        /// <summary>
        /// Company mapping tables. They are opened only after the CSV has produced at least one
        /// article, and they are null whenever closeDateien has run.
        /// </summary>
        private DBDatei m_OR_FARB = null;
        private DBDatei m_OR_MAT = null;
        private DBDatei m_OR_LIEF = null;
        private DBDatei m_OR_SAIS = null;
        private DBDatei m_OR_WGRP = null;

        /// <summary>
        /// Holds the rows parsed from the current file. It is reset to null on every call and
        /// created at the first stored row, so a null value after parsing means no row was kept.
        /// </summary>
        private AI_ValvizaDataExport m_ValvizaData = null;

        private Boolean m_bTestModus = false;

        /// <summary>
        /// Zero-based positions of named header columns. A value of -1 means the header lacked that
        /// name, and the matching article property is then never assigned.
        /// </summary>
        private int m_iSpalte_ArtikelNummer = -1;
        private int m_iSpalte_BestellNummer = -1;
        private int m_iSpalte_BestellBezeichnung = -1;
        private int m_iSpalte_LieferantNummer = -1;
        private int m_iSpalte_LieferantName = -1;
        private int m_iSpalte_WarengruppenNummer = -1;
        private int m_iSpalte_WarengruppenBezeichnung = -1;
        private int m_iSpalte_GroessenrasterNummer = -1;
        private int m_iSpalte_BelegtVon = -1;
        private int m_iSpalte_BelegtBis = -1;
        private int m_iSpalte_FarbBezeichnung = -1;
        private int m_iSpalte_MaterialBezeichnung = -1;
        /// <summary>
        /// Column positions for numbered headers: a header whose suffix is k fills slot k-1. Every
        /// slot is reset to -1 at the start of each import.
        /// </summary>
        private int[] m_viSpalte_Info = new int[AI_ValvizaShopArtikel.AnzSpalten_Info];
        private int[] m_viSpalte_Vermerk = new int[AI_ValvizaShopArtikel.AnzSpalten_Vermerk];
        private int[] m_viSpalte_Schlagwort = new int[AI_ValvizaShopArtikel.AnzSpalten_Schlagwort];
        private int m_iSpalte_BildDatei = -1;
        private int[] m_viSpalte_KatText = new int[AI_ValvizaShopArtikel.AnzSpalten_KatText];
        private int m_iSpalte_Weite = -1;
        private int m_iSpalte_ReduzierungsKennung = -1;
        /// <summary>
        /// All the size arrays have AnzSpalten_Groessen slots, and slot i of each one belongs to
        /// size column i+1. This shared index ties a size label to its EANs, prices and stock.
        /// </summary>
        private int[] m_viSpalte_GrBez = new int[AI_ValvizaShopArtikel.AnzSpalten_Groessen];
        private int[] m_viSpalte_EigenerEAN = new int[AI_ValvizaShopArtikel.AnzSpalten_Groessen];
        private int[] m_viSpalte_HerstellerEAN = new int[AI_ValvizaShopArtikel.AnzSpalten_Groessen];
        private int[] m_viSpalte_UVP = new int[AI_ValvizaShopArtikel.AnzSpalten_Groessen];
        private int[] m_viSpalte_StandardPreis = new int[AI_ValvizaShopArtikel.AnzSpalten_Groessen];
        private int[] m_viSpalte_ReduzierterPreis = new int[AI_ValvizaShopArtikel.AnzSpalten_Groessen];
        private int[] m_viSpalte_AktuellerPreis = new int[AI_ValvizaShopArtikel.AnzSpalten_Groessen];
        /// <summary>
        /// Maps a three-digit branch code to the column position of the stock quantity for each
        /// size slot. The code is "000" when the header names no branch.
        /// </summary>
        private SortedList<string, int[]> m_listSpalte_BestandsMenge = new SortedList<string, int[]>();
        private int m_iSpalte_ArtikelIdentnummer = -1;
        private int m_iSpalte_ArtikelDetailText = -1;
        private int m_iSpalte_ArtikelBeschreibung = -1;
        private int m_iSpalte_ArtikelKurzBeschreibung = -1;
        private int m_iSpalte_ArtikelKeywords = -1;
        private int m_iSpalte_ArtikelZusatzbilder = -1;
        private int m_iSpalte_ArtikelLoeschen = -1;

        /// <summary>
        /// The tables are closed only on an explicit Dispose, where disposing is true. Setting
        /// m_bDisposed afterwards turns any repeated call into a no-op.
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
        /// Closes each table handle that is set, disposes it and sets it to null, so a second call
        /// finds nothing left to do. The isValid check skips close for a handle whose open failed,
        /// but that handle is still disposed.
        /// </summary>
        public override void closeDateien()
        {
            if (m_OR_FARB != null)
            {
                if (m_OR_FARB.isValid()) m_OR_FARB.close();
                m_OR_FARB.Dispose(); m_OR_FARB = null;
            }
            if (m_OR_MAT != null)
            {
                if (m_OR_MAT.isValid()) m_OR_MAT.close();
                m_OR_MAT.Dispose(); m_OR_MAT = null;
            }
            if (m_OR_LIEF != null)
            {
                if (m_OR_LIEF.isValid()) m_OR_LIEF.close();
                m_OR_LIEF.Dispose(); m_OR_LIEF = null;
            }
            if (m_OR_SAIS != null)
            {
                if (m_OR_SAIS.isValid()) m_OR_SAIS.close();
                m_OR_SAIS.Dispose(); m_OR_SAIS = null;
            }
            if (m_OR_WGRP != null)
            {
                if (m_OR_WGRP.isValid()) m_OR_WGRP.close();
                m_OR_WGRP.Dispose(); m_OR_WGRP = null;
            }
        }

        public void setTestModus(Boolean bTestModus)
        {
            m_bTestModus = bTestModus;
        }

        // --------------------------------------------------------------------
        // Daten von Valviza-Dateiexport(Artikelliste) lesen
        public int ToAI_dorraTorDataExport(String strDateiname, String strUebergabeFirma, String strORProtokoll,
            out AI_dorraTorDataExport orData, ref HISForm.Tools.AI_WaitForm wait)
        {
            // orData stays null on every early return and whenever no article passes, so callers
            // must check it as well as the return code. The company number is normalized to three
            // digits next, for example "7" becomes "007". A non-numeric value makes
            // Convert.ToInt32 throw out of the method before the file is checked.
            orData = null;
            //alle 6 Zeichen der 3 Zeichenfirmennummer aus Übergabefirma werden nicht benötigt
            strUebergabeFirma = string.Format("{0:D03}", Convert.ToInt32(strUebergabeFirma));

            int i;
            String strTmp;
            int iTmp;

            // H_Firmenname aus INI holen
            String strINIDatei_Bereich = AI_dorraTorExport.getUbergabeFirma_INI(strUebergabeFirma);
            String strIniDatei = VelnoVan.GlobaleFunktionen.getIniDatei_HisImport(String.Empty, strORProtokoll);
            String strHFirmenname = MiroRo.MiroRoNET.GetIni("DORRATOR", String.Format("DORRATOR_FEDAS_{0}", strINIDatei_Bereich), "0", strIniDatei);

            // Returns -1 for a missing file, -2 for read, table-open or mapping failures, and 0 otherwise;
            // only then can orData be non-null.
            if (!File.Exists(strDateiname))
            {
                TaldeVik.DBCode.Write_Prot(String.Format("Importdatei {0} nicht gefunden!", strDateiname), strORProtokoll, true);
                return -1;
            }

            // Resets every numbered-column slot so that a header sets only the slots it names. A
            // slot left at -1 makes the row reader skip that property.
            for (i = 0; i < AI_ValvizaShopArtikel.AnzSpalten_Info; i++) m_viSpalte_Info[i] = -1;
            for (i = 0; i < AI_ValvizaShopArtikel.AnzSpalten_Vermerk; i++) m_viSpalte_Vermerk[i] = -1;
            for (i = 0; i < AI_ValvizaShopArtikel.AnzSpalten_Schlagwort; i++) m_viSpalte_Schlagwort[i] = -1;
            for (i = 0; i < AI_ValvizaShopArtikel.AnzSpalten_KatText; i++) m_viSpalte_KatText[i] = -1;

            for (i = 0; i < AI_ValvizaShopArtikel.AnzSpalten_Groessen; i++)
            {
                m_viSpalte_GrBez[i] = -1;
                m_viSpalte_EigenerEAN[i] = -1;
                m_viSpalte_HerstellerEAN[i] = -1;
                m_viSpalte_UVP[i] = -1;
                m_viSpalte_StandardPreis[i] = -1;
                m_viSpalte_ReduzierterPreis[i] = -1;
                m_viSpalte_AktuellerPreis[i] = -1;
            }

            // Cleared so that rows from an earlier call are not returned again. The row reader
            // creates a new container when it stores the first row.
            m_ValvizaData = null;

            try
            {
                // Reads with Encoding.Default. Because HasFieldsEnclosedInQuotes is set, a quoted
                // field may contain semicolons without being split.
                using (TextFieldParser parser = new TextFieldParser(strDateiname, Encoding.Default))
                {

                    parser.HasFieldsEnclosedInQuotes = true;
                    parser.SetDelimiters(";");

                    int iAnzSpalten = -1;
                    String[] fields;
                    // Runs at most once. The first row is consumed as the header and the loop
                    // breaks. If that row throws MalformedLineException the loop also breaks,
                    // iAnzSpalten stays -1 and no column is mapped. In that case every later row
                    // passes the length check, and no header-driven property is assigned.
                    while (true)
                    {
                        try
                        {
                            fields = parser.ReadFields();
                            // The header's field count becomes the minimum length that each data
                            // row must reach to be imported.
                            iAnzSpalten = fields.Length;
                            // The first row that parses is treated as the header. Every field of
                            // that row is matched against the known column names.
                            for (i = 0; i < iAnzSpalten; i++)
                            {
                                strTmp = fields[i];
                                // Exact names are matched first. Any other name falls through to
                                // the numbered-prefix tests in default, which are tried in the
                                // order listed.
                                switch (strTmp)
                                {
                                    case "Artikel-Nummer": m_iSpalte_ArtikelNummer = i; break;
                                    case "Bestell-Nummer": m_iSpalte_BestellNummer = i; break;
                                    case "Bestell-Bezeichnung": m_iSpalte_BestellBezeichnung = i; break;
                                    case "Lieferant-Nummer": m_iSpalte_LieferantNummer = i; break;
                                    case "Lieferant-Name": m_iSpalte_LieferantName = i; break;
                                    case "Warengruppen-Nummer": m_iSpalte_WarengruppenNummer = i; break;
                                    case "Warengruppen-Bezeichnung": m_iSpalte_WarengruppenBezeichnung = i; break;
                                    case "Größenraster-Nummer": m_iSpalte_GroessenrasterNummer = i; break;
                                    case "Belegt-Von": m_iSpalte_BelegtVon = i; break;
                                    case "Belegt-Bis": m_iSpalte_BelegtBis = i; break;
                                    case "Farb-Bezeichnung": m_iSpalte_FarbBezeichnung = i; break;
                                    case "Material-Bezeichnung": m_iSpalte_MaterialBezeichnung = i; break;
                                    case "Bild-Datei": m_iSpalte_BildDatei = i; break;
                                    case "Weite": m_iSpalte_Weite = i; break;
                                    case "Reduzierungs-Kennung": m_iSpalte_ReduzierungsKennung = i; break;
                                    case "Artikel-Identnummer": m_iSpalte_ArtikelIdentnummer = i; break;
                                    case "Artikel-Detail-Text": m_iSpalte_ArtikelDetailText = i; break;
                                    case "Artikel-Beschreibung": m_iSpalte_ArtikelBeschreibung = i; break;
                                    case "Artikel-Kurz-Beschreibung": m_iSpalte_ArtikelKurzBeschreibung = i; break;
                                    case "Artikel-Keywords": m_iSpalte_ArtikelKeywords = i; break;
                                    case "Artikel-Zusatzbilder": m_iSpalte_ArtikelZusatzbilder = i; break;
                                    case "Artikel-Löschen": m_iSpalte_ArtikelLoeschen = i; break;
                                    default:
                                        // The text after the prefix is the 1-based slot number:
                                        // "Info3" gives 3 and lands in slot 2. "Info" alone fails
                                        // Convert.ToInt32, and "Info0" passes the range test but
                                        // indexes slot -1. Both exceptions are swallowed, so such
                                        // a header is ignored. A number above AnzSpalten_Info is
                                        // rejected by the range test.
                                        if (strTmp.StartsWith("Info"))
                                        {
                                            try
                                            {
                                                // Substring(4) skips exactly the four characters of
                                                // "Info".
                                                iTmp = Convert.ToInt32(strTmp.Substring(4));
                                                if (iTmp >= 0 && iTmp <= AI_ValvizaShopArtikel.AnzSpalten_Info)
                                                {
                                                    m_viSpalte_Info[iTmp - 1] = i;
                                                }
                                            }
                                            catch { }
                                        }
                                        else if (strTmp.StartsWith("Vermerk"))
                                        {
                                            try
                                            {
                                                // Uses the same scheme after the seven-character
                                                // prefix, so "Vermerk2" fills slot 1.
                                                iTmp = Convert.ToInt32(strTmp.Substring(7));
                                                if (iTmp >= 0 && iTmp <= AI_ValvizaShopArtikel.AnzSpalten_Vermerk)
                                                {
                                                    m_viSpalte_Vermerk[iTmp - 1] = i;
                                                }
                                            }
                                            catch { }
                                        }
                                        else if (strTmp.StartsWith("Schlagwort"))
                                        {
                                            try
                                            {
                                                // The prefix has ten characters, so "Schlagwort4"
                                                // fills slot 3.
                                                iTmp = Convert.ToInt32(strTmp.Substring(10));
                                                if (iTmp >= 0 && iTmp <= AI_ValvizaShopArtikel.AnzSpalten_Schlagwort)
                                                {
                                                    m_viSpalte_Schlagwort[iTmp - 1] = i;
                                                }
                                            }
                                            catch { }
                                        }
                                        else if (strTmp.StartsWith("Kat-Text"))
                                        {
                                            try
                                            {
                                                // The prefix has eight characters, so "Kat-Text1"
                                                // fills slot 0.
                                                iTmp = Convert.ToInt32(strTmp.Substring(8));
                                                if (iTmp >= 0 && iTmp <= AI_ValvizaShopArtikel.AnzSpalten_KatText)
                                                {
                                                    m_viSpalte_KatText[iTmp - 1] = i;
                                                }
                                            }
                                            catch { }
                                        }
                                        else if (strTmp.StartsWith("Gr-Bez-"))
                                        {
                                            try
                                            {
                                                // "Gr-Bez-5" fills slot 4 of the size labels. The
                                                // EAN, price and stock headers below use the same
                                                // size number, which ties them to this label.
                                                iTmp = Convert.ToInt32(strTmp.Substring(7));
                                                if (iTmp >= 0 && iTmp <= AI_ValvizaShopArtikel.AnzSpalten_Groessen)
                                                {
                                                    m_viSpalte_GrBez[iTmp - 1] = i;
                                                }
                                            }
                                            catch { }
                                        }
                                        else if (strTmp.StartsWith("Eigener-EAN-"))
                                        {
                                            try
                                            {
                                                // The prefix has twelve characters, so
                                                // "Eigener-EAN-2" fills slot 1. This EAN later
                                                // supplies the size index.
                                                iTmp = Convert.ToInt32(strTmp.Substring(12));
                                                if (iTmp >= 0 && iTmp <= AI_ValvizaShopArtikel.AnzSpalten_Groessen)
                                                {
                                                    m_viSpalte_EigenerEAN[iTmp - 1] = i;
                                                }
                                            }
                                            catch { }
                                        }
                                        else if (strTmp.StartsWith("Hersteller-EAN-"))
                                        {
                                            try
                                            {
                                                // The prefix has fifteen characters, so
                                                // "Hersteller-EAN-2" fills slot 1. This EAN is the
                                                // one checked and exported.
                                                iTmp = Convert.ToInt32(strTmp.Substring(15));
                                                if (iTmp >= 0 && iTmp <= AI_ValvizaShopArtikel.AnzSpalten_Groessen)
                                                {
                                                    m_viSpalte_HerstellerEAN[iTmp - 1] = i;
                                                }
                                            }
                                            catch { }
                                        }
                                        else if (strTmp.StartsWith("UVP-"))
                                        {
                                            try
                                            {
                                                // The prefix has four characters, so "UVP-3" fills
                                                // slot 2.
                                                iTmp = Convert.ToInt32(strTmp.Substring(4));
                                                if (iTmp >= 0 && iTmp <= AI_ValvizaShopArtikel.AnzSpalten_Groessen)
                                                {
                                                    m_viSpalte_UVP[iTmp - 1] = i;
                                                }
                                            }
                                            catch { }
                                        }
                                        else if (strTmp.StartsWith("Standard-Preis-"))
                                        {
                                            try
                                            {
                                                // The prefix has fifteen characters, so
                                                // "Standard-Preis-1" fills slot 0. This value
                                                // becomes VK1.
                                                iTmp = Convert.ToInt32(strTmp.Substring(15));
                                                if (iTmp >= 0 && iTmp <= AI_ValvizaShopArtikel.AnzSpalten_Groessen)
                                                {
                                                    m_viSpalte_StandardPreis[iTmp - 1] = i;
                                                }
                                            }
                                            catch { }
                                        }
                                        else if (strTmp.StartsWith("Reduzierter-Preis-"))
                                        {
                                            try
                                            {
                                                // The prefix has eighteen characters, so
                                                // "Reduzierter-Preis-1" fills slot 0. This value
                                                // becomes VK2.
                                                iTmp = Convert.ToInt32(strTmp.Substring(18));
                                                if (iTmp >= 0 && iTmp <= AI_ValvizaShopArtikel.AnzSpalten_Groessen)
                                                {
                                                    m_viSpalte_ReduzierterPreis[iTmp - 1] = i;
                                                }
                                            }
                                            catch { }
                                        }
                                        else if (strTmp.StartsWith("Aktueller-Preis-"))
                                        {
                                            try
                                            {
                                                // The prefix has sixteen characters, so
                                                // "Aktueller-Preis-1" fills slot 0. This price is
                                                // mandatory for every counted size.
                                                iTmp = Convert.ToInt32(strTmp.Substring(16));
                                                if (iTmp >= 0 && iTmp <= AI_ValvizaShopArtikel.AnzSpalten_Groessen)
                                                {
                                                    m_viSpalte_AktuellerPreis[iTmp - 1] = i;
                                                }
                                            }
                                            catch { }
                                        }
                                        else if (strTmp.StartsWith("Bestands-Menge-"))
                                        {
                                            try
                                            {
                                                // The size number is read as exactly two characters
                                                // after the fifteen-character prefix, so
                                                // "Bestands-Menge-03" gives 3. A one-digit form such
                                                // as "Bestands-Menge-3" is too short for
                                                // Substring(15, 2), throws, and is ignored.
                                                iTmp = Convert.ToInt32(strTmp.Substring(15, 2));
                                                if (iTmp >= 0 && iTmp <= AI_ValvizaShopArtikel.AnzSpalten_Groessen)
                                                {
                                                    String strFiliale = "000";

                                                    // An optional branch suffix follows the size number.
                                                    // In "Bestands-Menge-03-Fil-12" the "-Fil-" starts
                                                    // at position 17 and the branch is the two
                                                    // characters at 22, padded to "012". Without the
                                                    // suffix the column belongs to branch "000".
                                                    if (strTmp.Length > 17 && strTmp.Substring(17).StartsWith("-Fil-"))
                                                    {
                                                        strFiliale = strTmp.Substring(22, 2).PadLeft(3, '0');
                                                    }

                                                    // The first header seen for a branch creates its
                                                    // slot array with every size unset. Later headers
                                                    // for the same branch fill further slots in that
                                                    // array.
                                                    if (!m_listSpalte_BestandsMenge.ContainsKey(strFiliale))
                                                    {
                                                        m_listSpalte_BestandsMenge.Add(strFiliale, new int[AI_ValvizaShopArtikel.AnzSpalten_Groessen]);
                                                        for (int iIndex = 0; iIndex < AI_ValvizaShopArtikel.AnzSpalten_Groessen; iIndex++)
                                                        {
                                                            m_listSpalte_BestandsMenge[strFiliale][iIndex] = -1;
                                                        }
                                                    }

                                                    // If a size appears twice for one branch, the later
                                                    // column wins.
                                                    m_listSpalte_BestandsMenge[strFiliale][iTmp - 1] = i;
                                                }
                                            }
                                            catch { }
                                        }
                                        break;
                                }
                            }
                            // Leaves the header loop after this one row, whatever it contained.
                            break;
                        }
                        catch (MalformedLineException)
                        {
                            break;
                        }
                    }

                    // Every remaining row is treated as a data row.
                    while (!parser.EndOfData)
                    {
                        fields = null;
                        try
                        {
                            fields = parser.ReadFields();
                        }
                        catch (MalformedLineException)
                        {
                            // A malformed row is skipped without a log entry, and reading
                            // continues with the next line.
                            continue;
                        }

                        // Rows with fewer fields than the header are dropped without a log entry.
                        // Longer rows are read by column position, and their extra fields are
                        // ignored.
                        if (fields.Length >= iAnzSpalten)
                        {
                            try
                            {
                                // Each row gets a fresh article. Any exception while filling it is
                                // caught below and drops only this row.
                                AI_ValvizaShopArtikel artikel = new AI_ValvizaShopArtikel();

                                if (m_iSpalte_ArtikelNummer > -1) artikel.ArtikelNummer = fields[m_iSpalte_ArtikelNummer];
                                if (m_iSpalte_BestellNummer > -1) artikel.BestellNummer = fields[m_iSpalte_BestellNummer];
                                if (m_iSpalte_BestellBezeichnung > -1) artikel.BestellBezeichnung = fields[m_iSpalte_BestellBezeichnung];
                                if (m_iSpalte_LieferantNummer > -1) artikel.LieferantNummer = fields[m_iSpalte_LieferantNummer];
                                if (m_iSpalte_LieferantName > -1) artikel.LieferantName = fields[m_iSpalte_LieferantName];
                                if (m_iSpalte_WarengruppenNummer > -1) artikel.WarengruppenNummer = fields[m_iSpalte_WarengruppenNummer];
                                if (m_iSpalte_WarengruppenBezeichnung > -1) artikel.WarengruppenBezeichnung = fields[m_iSpalte_WarengruppenBezeichnung];
                                // Int32.TryParse sets its out value to 0 on failure, so the -1
                                // written first never survives. A blank or non-numeric cell is
                                // therefore stored as 0.
                                if (m_iSpalte_GroessenrasterNummer > -1)
                                {
                                    iTmp = -1;
                                    Int32.TryParse(fields[m_iSpalte_GroessenrasterNummer], out iTmp);
                                    artikel.GroessenrasterNummer = iTmp;
                                }
                                if (m_iSpalte_BelegtVon > -1) artikel.BelegtVon = fields[m_iSpalte_BelegtVon];
                                if (m_iSpalte_BelegtBis > -1) artikel.BelegtBis = fields[m_iSpalte_BelegtBis];
                                if (m_iSpalte_FarbBezeichnung > -1) artikel.FarbBezeichnung = fields[m_iSpalte_FarbBezeichnung];
                                if (m_iSpalte_MaterialBezeichnung > -1) artikel.MaterialBezeichnung = fields[m_iSpalte_MaterialBezeichnung];
                                // Numbered fields copy only the slots whose header was present.
                                // The other slots keep whatever AI_ValvizaShopArtikel initializes
                                // them to.
                                for (i = 0; i < AI_ValvizaShopArtikel.AnzSpalten_Info; i++)
                                {
                                    if (m_viSpalte_Info[i] > -1) artikel.Info[i] = fields[m_viSpalte_Info[i]];
                                }
                                for (i = 0; i < AI_ValvizaShopArtikel.AnzSpalten_Vermerk; i++)
                                {
                                    if (m_viSpalte_Vermerk[i] > -1) artikel.Vermerk[i] = fields[m_viSpalte_Vermerk[i]];
                                }
                                for (i = 0; i < AI_ValvizaShopArtikel.AnzSpalten_Schlagwort; i++)
                                {
                                    if (m_viSpalte_Schlagwort[i] > -1) artikel.Schlagwort[i] = fields[m_viSpalte_Schlagwort[i]];
                                }
                                if (m_iSpalte_BildDatei > -1) artikel.BildDatei = fields[m_iSpalte_BildDatei];
                                for (i = 0; i < AI_ValvizaShopArtikel.AnzSpalten_KatText; i++)
                                {
                                    if (m_viSpalte_KatText[i] > -1) artikel.KatText[i] = fields[m_viSpalte_KatText[i]];
                                }
                                if (m_iSpalte_Weite > -1) artikel.Weite = fields[m_iSpalte_Weite];
                                // Follows the same TryParse rule: a blank or unparsable value
                                // becomes 0.
                                if (m_iSpalte_ReduzierungsKennung > -1)
                                {
                                    iTmp = -1;
                                    Int32.TryParse(fields[m_iSpalte_ReduzierungsKennung], out iTmp);
                                    artikel.ReduzierungsKennung = iTmp;
                                }
                                for (i = 0; i < AI_ValvizaShopArtikel.AnzSpalten_Groessen; i++)
                                {
                                    // Size labels are copied as they stand. The first empty label
                                    // later marks the end of the sizes that count.
                                    if (m_viSpalte_GrBez[i] > -1) artikel.GrBez[i] = fields[m_viSpalte_GrBez[i]];
                                }
                                for (i = 0; i < AI_ValvizaShopArtikel.AnzSpalten_Groessen; i++)
                                {
                                    // The size index comes from the company's own EAN, not the
                                    // manufacturer's. It is characters 10 and 11 of a code of at
                                    // least 12 characters, so "1234567890071" gives "07". A
                                    // shorter code leaves the index empty, and the size check
                                    // later rejects the article.
                                    if (m_viSpalte_EigenerEAN[i] > -1)
                                    {
                                        artikel.EigenerEAN[i] = fields[m_viSpalte_EigenerEAN[i]];

                                        artikel.GrIndex()[i] = "";
                                        if (artikel.EigenerEAN[i].Length >= 12)
                                        {
                                            try { artikel.GrIndex()[i] = artikel.EigenerEAN[i].Substring(10, 2); }
                                            catch { }
                                        }
                                    }
                                }
                                // Manufacturer EANs are copied unchanged here; their length is
                                // checked only during mapping.
                                for (i = 0; i < AI_ValvizaShopArtikel.AnzSpalten_Groessen; i++)
                                {
                                    if (m_viSpalte_HerstellerEAN[i] > -1) artikel.HerstellerEAN[i] = fields[m_viSpalte_HerstellerEAN[i]];
                                }
                                for (i = 0; i < AI_ValvizaShopArtikel.AnzSpalten_Groessen; i++)
                                {
                                    if (m_viSpalte_UVP[i] > -1) artikel.UVP[i] = fields[m_viSpalte_UVP[i]];
                                }
                                for (i = 0; i < AI_ValvizaShopArtikel.AnzSpalten_Groessen; i++)
                                {
                                    if (m_viSpalte_StandardPreis[i] > -1) artikel.StandardPreis[i] = fields[m_viSpalte_StandardPreis[i]];
                                }
                                for (i = 0; i < AI_ValvizaShopArtikel.AnzSpalten_Groessen; i++)
                                {
                                    if (m_viSpalte_ReduzierterPreis[i] > -1) artikel.ReduzierterPreis[i] = fields[m_viSpalte_ReduzierterPreis[i]];
                                }
                                for (i = 0; i < AI_ValvizaShopArtikel.AnzSpalten_Groessen; i++)
                                {
                                    if (m_viSpalte_AktuellerPreis[i] > -1) artikel.AktuellerPreis[i] = fields[m_viSpalte_AktuellerPreis[i]];
                                }
                                // Every branch from the header gets a stock array on every
                                // article, and each entry starts at 0. A size without a column
                                // stays 0, and an unparsable cell also becomes 0 through TryParse.
                                foreach (KeyValuePair<string, int[]> pair in m_listSpalte_BestandsMenge)
                                {
                                    artikel.BestandsMenge.Add(pair.Key, new int[AI_ValvizaShopArtikel.AnzSpalten_Groessen]);

                                    for (i = 0; i < AI_ValvizaShopArtikel.AnzSpalten_Groessen; i++)
                                    {
                                        if (pair.Value[i] > -1)
                                        {
                                            iTmp = -1;
                                            Int32.TryParse(fields[pair.Value[i]], out iTmp);
                                            artikel.BestandsMenge[pair.Key][i] = iTmp;
                                        }
                                    }
                                }


                                if (m_iSpalte_ArtikelIdentnummer > -1) artikel.ArtikelIdentnummer = fields[m_iSpalte_ArtikelIdentnummer];
                                if (m_iSpalte_ArtikelDetailText > -1) artikel.ArtikelDetailText = fields[m_iSpalte_ArtikelDetailText];
                                if (m_iSpalte_ArtikelBeschreibung > -1) artikel.ArtikelBeschreibung = fields[m_iSpalte_ArtikelBeschreibung];
                                if (m_iSpalte_ArtikelKurzBeschreibung > -1) artikel.ArtikelKurzBeschreibung = fields[m_iSpalte_ArtikelKurzBeschreibung];
                                if (m_iSpalte_ArtikelKeywords > -1) artikel.ArtikelKeywords = fields[m_iSpalte_ArtikelKeywords];
                                if (m_iSpalte_ArtikelZusatzbilder > -1) artikel.ArtikelZusatzbilder = fields[m_iSpalte_ArtikelZusatzbilder];
                                // Only the value 1 later marks the article for deletion. A blank
                                // or non-numeric cell becomes 0.
                                if (m_iSpalte_ArtikelLoeschen > -1)
                                {
                                    iTmp = -1;
                                    Int32.TryParse(fields[m_iSpalte_ArtikelLoeschen], out iTmp);
                                    artikel.ArtikelLoeschen = iTmp;
                                }


                                // Created lazily, so m_ValvizaData is non-null only when at least
                                // one row reached this point.
                                if (m_ValvizaData == null) m_ValvizaData = new AI_ValvizaDataExport();
                                m_ValvizaData.ShopArtikel.Add(artikel);
                            }
                            catch (Exception)
                            {
                                // Drops only the current row, without a log entry, and parsing
                                // goes on.
                                continue;
                            }
                        }
                    }
                }
            }
            catch
            {
                // Any exception escaping the parser, including failure to open the file, ends the
                // call with -2, and no mapping is attempted.
                TaldeVik.DBCode.Write_Prot(String.Format("Importdatei {0} konnte nicht serialisiert werden!", strDateiname), strORProtokoll, true);
                return -2;
            }

            // Filled across all articles and packed into orData only at the end.
            List<AI_dorraTorArtikel> orArtikelListe = new List<AI_dorraTorArtikel>();
            List<AI_dorraTorArtikelLoeschen> orArtikelLoeschenListe = new List<AI_dorraTorArtikelLoeschen>();

            // m_ValvizaData is created only when at least one row was stored.
            if (m_ValvizaData == null) return 0;
            // Read from the container created during parsing, so it carries AI_ValvizaDataExport's
            // initial value. It becomes orData.Update.
            Boolean bUpdate = m_ValvizaData.bUpdate;

            // Initialisierung der internen Tabellenfelder
            m_slistOR_LIEF = new SortedList<string, string>();
            // The seeded empty key maps an empty source value to an empty result. An article with
            // a blank supplier number, group, color, material or season therefore fails that
            // mapping without a table seek and without a new mapping row.
            m_slistOR_LIEF.Add("", "");
            m_slistOR_LIEF_GLN = new SortedList<string, string>();
            m_slistOR_LIEF_GLN.Add("", "");
            m_slistOR_FARB = new SortedList<string, string>();
            m_slistOR_FARB.Add("", "");
            m_slistOR_MAT = new SortedList<string, string>();
            m_slistOR_MAT.Add("", "");
            m_slistOR_SAIS = new SortedList<string, string>();
            m_slistOR_SAIS.Add("", "");
            m_slistOR_WGRP = new SortedList<string, string>();
            m_slistOR_WGRP.Add("", "");

            // Firmen (vordefinierte) Hilfsdateien öffnen
            // Farben
            m_OR_FARB = new DBDatei("OR_FARB");
            // Each table must open and select its index, and the first one that fails ends the
            // call with -2. These returns come before the try whose finally calls closeDateien, so
            // handles already opened stay set until closeDateien or Dispose runs.
            if (!m_OR_FARB.isValid() || m_OR_FARB.select("OR_FARB") != DBCode.__r4success)
            {
                TaldeVik.DBCode.Write_Prot(String.Format("Datenbank oder Index {0} für Firma {1} konnte nicht geöffnet werden!", "OR_FARB", strUebergabeFirma), strORProtokoll, true);
                return -2;
            }
            // Material
            m_OR_MAT = new DBDatei("OR_MAT");
            if (!m_OR_MAT.isValid() || m_OR_MAT.select("OR_MAT") != DBCode.__r4success)
            {
                TaldeVik.DBCode.Write_Prot(String.Format("Datenbank oder Index {0} für Firma {1} konnte nicht geöffnet werden!", "OR_MAT", strUebergabeFirma), strORProtokoll, true);
                return -2;
            }
            // Lieferanten
            m_OR_LIEF = new DBDatei("OR_LIEF");
            if (!m_OR_LIEF.isValid() || m_OR_LIEF.select("OR_LIEF") != DBCode.__r4success)
            {
                TaldeVik.DBCode.Write_Prot(String.Format("Datenbank oder Index {0} für Firma {1} konnte nicht geöffnet werden!", "OR_LIEF", strUebergabeFirma), strORProtokoll, true);
                return -2;
            }
            // Saisons
            m_OR_SAIS = new DBDatei("OR_SAIS");
            if (!m_OR_SAIS.isValid() || m_OR_SAIS.select("OR_SAIS") != DBCode.__r4success)
            {
                TaldeVik.DBCode.Write_Prot(String.Format("Datenbank oder Index {0} für Firma {1} konnte nicht geöffnet werden!", "OR_SAIS", strUebergabeFirma), strORProtokoll, true);
                return -2;
            }
            // Warengruppen
            m_OR_WGRP = new DBDatei("OR_WGRP");
            if (!m_OR_WGRP.isValid() || m_OR_WGRP.select("OR_WGRP") != DBCode.__r4success)
            {
                TaldeVik.DBCode.Write_Prot(String.Format("Datenbank oder Index {0} für Firma {1} konnte nicht geöffnet werden!", "OR_WGRP", strUebergabeFirma), strORProtokoll, true);
                return -2;
            }

            // Artikel
            try
            {
                // Working lists are reused for every article and cleared before each one is built.
                List<String> listGrIndexUsed = new List<String>();
                SortedList<String, List<AI_dorraTorArtikelBestand>> listFilialBestand = new SortedList<string, List<AI_dorraTorArtikelBestand>>();
                SortedList<String, AI_dorraTorArtikelVKPreis> listVKPreise = new SortedList<string, AI_dorraTorArtikelVKPreis>();
                SortedList<String, String> listVKPreisGr = new SortedList<string, string>();
                SortedList<int, AI_dorraTorArtikelPreisgruppe> listVKPreisGr2 = new SortedList<int, AI_dorraTorArtikelPreisgruppe>();
                // The value 0 means "not yet set" for the smallest and largest size index of the
                // current article.
                UInt32 uiGrKleinsten_Iindex = 0;
                UInt32 uiGrGroessten_Iindex = 0;
                // The mapping lookups run outside the per-article try. An exception in them, for
                // example a non-numeric FARBNR, MATNR or SAISNR, reaches the outer catch and fails
                // the whole call with -2, leaving orData null.
                foreach (AI_ValvizaShopArtikel artikel in m_ValvizaData.ShopArtikel)
                {
                    listGrIndexUsed.Clear();

                    // Every lookup runs even after an earlier one has failed, so one pass logs
                    // each missing mapping and creates each missing mapping row.
                    Boolean bAktuellerEintragOK = true;

                    // HIS-Lieferanten-basierende Tabellenfelder besorgen
                    strTmp = artikel.LieferantNummer;
                    // Each supplier number is resolved once per call. Later articles with the same
                    // number reuse the cached result, including a failure.
                    if (!m_slistOR_LIEF.ContainsKey(strTmp))
                    {
                        m_slistOR_LIEF.Add(strTmp, "");
                        m_slistOR_LIEF_GLN.Add(strTmp, "");

                        // The seek key is the three-digit company followed by the supplier number
                        // padded to the width of H_LIEFNR. With a ten-character field, company
                        // "007" and number "123" give "007" plus "123" plus seven spaces.
                        if (m_OR_LIEF.HISSeek(strUebergabeFirma + strTmp.PadRight(m_OR_LIEF.GetStr("H_LIEFNR").Length)) == DBCode.__r4success)
                        {
                            // A mapping exists only when LIEFNR is filled and resolves to a valid
                            // AI_Lieferant. Its trimmed number and ILN then go into the two
                            // caches.
                            if (m_OR_LIEF.GetTrim("LIEFNR") != string.Empty)
                            {
                                using (AI_Lieferant lief = AI_Lieferant.getObject(m_OR_LIEF.GetStr("LIEFNR")))
                                {
                                    if (lief.istGueltig())
                                    {
                                        m_slistOR_LIEF[strTmp] = lief.getNummer().Trim();
                                        m_slistOR_LIEF_GLN[strTmp] = lief.getILN().Trim();
                                    }
                                }
                            }
                            // The stored name is replaced when it differs, ignoring case and
                            // surrounding spaces. Because of the cache, only the first article per
                            // supplier number can trigger this update.
                            if (m_OR_LIEF.GetTrim("H_LIEFNAME").ToUpper().Trim() != artikel.LieferantName.ToUpper().Trim())
                            {
                                m_OR_LIEF.HISLock();
                                m_OR_LIEF.Put("H_LIEFNAME", artikel.LieferantName);
                                m_OR_LIEF.unlock();
                            }
                        }
                        else
                        {
                            // An unknown supplier gets a new row with LIEFNR left empty, so its
                            // articles are skipped in this run. Once LIEFNR is filled in the
                            // table, a later run's seek finds the row and maps it.
                            m_OR_LIEF.NeuAppend();
                            m_OR_LIEF.HISLock();
                            m_OR_LIEF.Put("FIRMA", strUebergabeFirma);
                            m_OR_LIEF.Put("H_LIEFNR", artikel.LieferantNummer);
                            m_OR_LIEF.Put("H_LIEFNAME", artikel.LieferantName);
                            m_OR_LIEF.unlock();
                        }
                    }
                    // A supplier is usable only when it has both a HIS number and a GLN; a gap in
                    // either skips the article. The GLN is checked only when the number exists.
                    if (m_slistOR_LIEF[strTmp] == string.Empty)
                    {
                        TaldeVik.DBCode.Write_Prot(String.Format("ArtikelNr {0} / Lieferant {1} {2} für Firma {3} wird übersprungen, da kein passender HIS-Lieferant ermittelt werden konnte!",
                            artikel.ArtikelNummer, artikel.LieferantNummer, artikel.LieferantName, strUebergabeFirma),
                            strORProtokoll, true);
                        bAktuellerEintragOK = false;
                    }
                    else if (m_slistOR_LIEF_GLN[strTmp] == string.Empty)
                    {
                        TaldeVik.DBCode.Write_Prot(String.Format("ArtikelNr {0} / Lieferant {1} {2} für Firma {3} wird übersprungen, da keine GLN für HIS-Lieferant {4} eingetragen ist !",
                            artikel.ArtikelNummer, artikel.LieferantNummer, artikel.LieferantName, strUebergabeFirma,
                            m_slistOR_LIEF[artikel.LieferantNummer]),
                            strORProtokoll, true);
                        bAktuellerEintragOK = false;
                    }

                    // HIS-Warengruppen-basierende Tabellenfelder besorgen
                    strTmp = artikel.WarengruppenNummer;
                    // Product groups follow the supplier scheme: one seek per group number per
                    // call, with the result cached.
                    if (!m_slistOR_WGRP.ContainsKey(strTmp))
                    {
                        m_slistOR_WGRP.Add(strTmp, "");

                        // The key is the company followed by the group number padded to the width
                        // of H_WGRPNR.
                        if (m_OR_WGRP.HISSeek(strUebergabeFirma + strTmp.PadRight(m_OR_WGRP.GetStr("H_WGRPNR").Length)) == DBCode.__r4success)
                        {
                            // A group counts as mapped only when the referenced AI_Warengruppe has
                            // non-blank text. The cached value is its trimmed number.
                            if (m_OR_WGRP.GetTrim("WGRPNR") != string.Empty)
                            {
                                using (AI_Warengruppe wgr = AI_Warengruppe.getObject(m_OR_WGRP.GetTrim("WGRPNR")))
                                {
                                    if (wgr.getText().Trim() != "")
                                    {
                                        m_slistOR_WGRP[strTmp] = wgr.getNummer().Trim();
                                    }
                                }
                            }
                            // Keeps the stored group name in line with the file, comparing without
                            // regard to case or surrounding spaces.
                            if (m_OR_WGRP.GetTrim("H_WGRPNAME").ToUpper().Trim() != artikel.WarengruppenBezeichnung.ToUpper().Trim())
                            {
                                m_OR_WGRP.HISLock();
                                m_OR_WGRP.Put("H_WGRPNAME", artikel.WarengruppenBezeichnung);
                                m_OR_WGRP.unlock();
                            }
                        }
                        else
                        {
                            // An unknown group gets a new row with WGRPNR empty, so the article is
                            // skipped until that field is filled.
                            m_OR_WGRP.NeuAppend();
                            m_OR_WGRP.HISLock();
                            m_OR_WGRP.Put("FIRMA", strUebergabeFirma);
                            m_OR_WGRP.Put("H_WGRPNR", artikel.WarengruppenNummer);
                            m_OR_WGRP.Put("H_WGRPNAME", artikel.WarengruppenBezeichnung);
                            m_OR_WGRP.unlock();
                        }
                    }
                    // A missing group mapping skips the article, but the checks for color,
                    // material and season still run.
                    if (m_slistOR_WGRP[strTmp] == string.Empty)
                    {
                        TaldeVik.DBCode.Write_Prot(String.Format("ArtikelNr {0} / WG {1} {2} für Firma {3} wird übersprungen, da keine passende HIS-WG ermittelt werden konnte!",
                            artikel.ArtikelNummer, artikel.WarengruppenNummer, artikel.WarengruppenBezeichnung, strUebergabeFirma),
                            strORProtokoll, true);
                        bAktuellerEintragOK = false;
                    }

                    // HIS-Farb-basierende Tabellenfelder besorgen
                    strTmp = artikel.FarbBezeichnung.ToUpper();
                    // The cache is keyed by the text as read, while the table is searched and
                    // written with its upper-case form. So "rot" and "Rot" are cached separately
                    // but resolve to the same table row.
                    if (!m_slistOR_FARB.ContainsKey(artikel.FarbBezeichnung))
                    {
                        m_slistOR_FARB.Add(artikel.FarbBezeichnung, "");

                        // Color rows are keyed by company, then a blank H_FARBNR, then the
                        // upper-case name padded to the width of H_FARBNAME. The number part is
                        // always blank here, so the lookup is by name only.
                        if (m_OR_FARB.HISSeek(strUebergabeFirma + new String(' ', m_OR_FARB.GetStr("H_FARBNR").Length) + strTmp.PadRight(m_OR_FARB.GetStr("H_FARBNAME").Length)) == DBCode.__r4success)
                        {
                            if (m_OR_FARB.GetTrim("FARBNR") != string.Empty)
                            {
                                // FARBNR is converted to an integer. The color counts only when
                                // its text is not blank, and the cached value is its number as a
                                // string.
                                using (AI_Farbe farbe = AI_Farbe.getObject(Convert.ToInt32(m_OR_FARB.GetTrim("FARBNR"))))
                                {
                                    if (farbe.getText().Trim() != "")
                                    {
                                        m_slistOR_FARB[artikel.FarbBezeichnung] = farbe.getNr().ToString();
                                    }
                                }
                            }
                        }
                        else
                        {
                            // An unknown color gets a row with a blank number and the upper-case
                            // name. The same name is found by the next seek but stays unmapped
                            // while FARBNR is empty.
                            m_OR_FARB.NeuAppend();
                            m_OR_FARB.HISLock();
                            m_OR_FARB.Put("FIRMA", strUebergabeFirma);
                            m_OR_FARB.Put("H_FARBNR", "");
                            m_OR_FARB.Put("H_FARBNAME", strTmp);
                            m_OR_FARB.unlock();
                        }
                    }
                    // The cache entry was filled above, so this lookup always finds the key.
                    if (m_slistOR_FARB[artikel.FarbBezeichnung] == string.Empty)
                    {
                        TaldeVik.DBCode.Write_Prot(String.Format("ArtikelNr {0} / Farbe {1} {2} für Firma {3} wird übersprungen, da keine passende HIS-Farbe ermittelt werden konnte!",
                            artikel.ArtikelNummer, "", artikel.FarbBezeichnung, strUebergabeFirma),
                            strORProtokoll, true);
                        bAktuellerEintragOK = false;
                    }

                    // HIS-Material-basierende Tabellenfelder besorgen
                    strTmp = artikel.MaterialBezeichnung.ToUpper();
                    // Material follows the color scheme: the cache is keyed by the text as read,
                    // and the table is searched by upper-case name.
                    if (!m_slistOR_MAT.ContainsKey(artikel.MaterialBezeichnung))
                    {
                        m_slistOR_MAT.Add(artikel.MaterialBezeichnung, "");

                        // The key is the company, then blank padding for H_MATNR, then the
                        // upper-case name padded to the width of H_MATNAME.
                        if (m_OR_MAT.HISSeek(strUebergabeFirma + new String(' ', m_OR_MAT.GetStr("H_MATNR").Length) + strTmp.PadRight(m_OR_MAT.GetStr("H_MATNAME").Length)) == DBCode.__r4success)
                        {
                            if (m_OR_MAT.GetTrim("MATNR") != string.Empty)
                            {
                                // The material counts only when its text is not blank. The cached
                                // value is its number as a string.
                                using (AI_Material mat = AI_Material.getObject(Convert.ToInt32(m_OR_MAT.GetTrim("MATNR"))))
                                {
                                    if (mat.getText().Trim() != "")
                                    {
                                        m_slistOR_MAT[artikel.MaterialBezeichnung] = mat.getNr().ToString();
                                    }
                                }
                            }
                        }
                        else
                        {
                            // New material rows store the upper-cased name, matching the seek
                            // above.
                            m_OR_MAT.NeuAppend();
                            m_OR_MAT.HISLock();
                            m_OR_MAT.Put("FIRMA", strUebergabeFirma);
                            m_OR_MAT.Put("H_MATNR", "");
                            m_OR_MAT.Put("H_MATNAME", strTmp);
                            m_OR_MAT.unlock();
                        }
                    }
                    // A missing material mapping skips the article after it has been logged.
                    if (m_slistOR_MAT[artikel.MaterialBezeichnung] == string.Empty)
                    {
                        TaldeVik.DBCode.Write_Prot(String.Format("ArtikelNr {0} / Material {1} {2} für Firma {3} wird übersprungen, da kein passendes HIS-Material ermittelt werden konnte!",
                            artikel.ArtikelNummer, "", artikel.MaterialBezeichnung, strUebergabeFirma),
                            strORProtokoll, true);
                        bAktuellerEintragOK = false;
                    }

                    // HIS-Saison-basierende Tabellenfelder besorgen
                    strTmp = artikel.SaisonBezeichnung.ToUpper();
                    // No header column fills SaisonBezeichnung, so every article carries the value
                    // AI_ValvizaShopArtikel starts with. All articles therefore share one season
                    // cache entry and one seek.
                    if (!m_slistOR_SAIS.ContainsKey(artikel.SaisonBezeichnung))
                    {
                        m_slistOR_SAIS.Add(artikel.SaisonBezeichnung, "");

                        // The season key is built like the color key: company, blank H_SAISNR
                        // padding, then the upper-case name padded to the width of H_SAISNAME.
                        if (m_OR_SAIS.HISSeek(strUebergabeFirma + new String(' ', m_OR_SAIS.GetStr("H_SAISNR").Length) + strTmp.PadRight(m_OR_SAIS.GetStr("H_SAISNAME").Length)) == DBCode.__r4success)
                        {
                            if (m_OR_SAIS.GetTrim("SAISNR") != string.Empty)
                            {
                                // The season counts only when its text is not blank. The cached
                                // value is its number as a string.
                                using (AI_Saison sais = AI_Saison.getObject(Convert.ToInt32(m_OR_SAIS.GetTrim("SAISNR"))))
                                {
                                    if (sais.getText().Trim() != "")
                                    {
                                        m_slistOR_SAIS[artikel.SaisonBezeichnung] = sais.getNr().ToString();
                                    }
                                }
                            }
                        }
                        else
                        {
                            // An unknown season gets a row with a blank number and the upper-case
                            // name.
                            m_OR_SAIS.NeuAppend();
                            m_OR_SAIS.HISLock();
                            m_OR_SAIS.Put("FIRMA", strUebergabeFirma);
                            m_OR_SAIS.Put("H_SAISNR", "");
                            m_OR_SAIS.Put("H_SAISNAME", strTmp);
                            m_OR_SAIS.unlock();
                        }
                    }
                    // With a single shared season value, this check either passes for every
                    // article or fails for every article.
                    if (m_slistOR_SAIS[artikel.SaisonBezeichnung] == string.Empty)
                    {
                        TaldeVik.DBCode.Write_Prot(String.Format("ArtikelNr {0} / Saison {1} {2} für Firma {3} wird übersprungen, da keine passende HIS-Saison ermittelt werden konnte!",
                            artikel.ArtikelNummer, "", artikel.SaisonBezeichnung, strUebergabeFirma),
                            strORProtokoll, true);
                        bAktuellerEintragOK = false;
                    }


                    // Only articles with all five mappings go on; the others were logged above.
                    if (bAktuellerEintragOK)
                    {
                        try
                        {
                            // Artikel, Artikelbeziehungen und Bestände schreiben

                            // Löschartikel
                            if (artikel.ArtikelLoeschen == 1)
                            {
                                // The deletion entry is added before the size checks and before
                                // the article is built. It therefore stays in the deletion list
                                // even when the article is later skipped or fails, and an article
                                // can appear in both lists.
                                AI_dorraTorArtikelLoeschen aeol = new AI_dorraTorArtikelLoeschen();
                                aeol.BildNr = artikel.ArtikelIdentnummer;
                                aeol.ArtikelNr = artikel.ArtikelNummer;

                                orArtikelLoeschenListe.Add(aeol);
                            }

                            // Prüfen, ob Listen einkaufbar sind
                            Boolean bAktIndexMengenOK = true;
                            Boolean bAktGrIndexMiEanOK = true;
                            Boolean bAktGrIndexVkOK = true;

                            // Anzahl der noch mit WERTEN gefüllten Größenspalten besorgen
                            int iAnzGr = 0;
                            // Sizes are read from the first column up to the first empty label,
                            // and later columns are ignored. With labels "S", "M", "", "XL" only S
                            // and M count, and iAnzGr ends at 2. The first failing check writes a
                            // log entry, breaks, and causes the whole article to be skipped.
                            for (i = 0; i < AI_ValvizaShopArtikel.AnzSpalten_Groessen; i++)
                            {
                                if (artikel.GrBez[i] == string.Empty) break;
                                // iAnzGr ends as the number of checked size columns.
                                iAnzGr = i + 1;

                                // An empty size index means the company's own EAN was missing or
                                // shorter than 12 characters.
                                if (artikel.GrIndex()[i] == string.Empty)
                                {
                                    bAktIndexMengenOK = false;
                                    TaldeVik.DBCode.Write_Prot(String.Format("ArtikelNr {0} für Firma {1} wird übersprungen, da der Größenindex für Größe {2} nicht ermittelt werden konnte!",
                                        artikel.ArtikelNummer, strUebergabeFirma, artikel.GrBez[i]),
                                        strORProtokoll, true);
                                    break;
                                }

                                // The manufacturer EAN is required for every counted size and
                                // becomes the EAN of its price and stock entries. Only codes of 12
                                // or 13 characters are accepted.
                                if (artikel.HerstellerEAN[i] == string.Empty)
                                {
                                    bAktGrIndexMiEanOK = false;
                                    TaldeVik.DBCode.Write_Prot(String.Format("ArtikelNr {0} für Firma {1} wird übersprungen, da für Größe {2} keine EAN eingetragen ist !",
                                        artikel.ArtikelNummer, strUebergabeFirma, artikel.GrBez[i]),
                                        strORProtokoll, true);
                                    break;
                                }
                                else if (artikel.HerstellerEAN[i].Length < 12 || artikel.HerstellerEAN[i].Length > 13)
                                {
                                    bAktGrIndexMiEanOK = false;
                                    TaldeVik.DBCode.Write_Prot(String.Format("ArtikelNr {0} für Firma {1} wird übersprungen, da für Größe {2} eine EAN mit ungültiger Länge eingetragen ist !",
                                        artikel.ArtikelNummer, strUebergabeFirma, artikel.GrBez[i]),
                                        strORProtokoll, true);
                                    break;
                                }
                                // Only the current price is required. Standard and reduced prices
                                // are not checked.
                                if (artikel.AktuellerPreis[i] == string.Empty)
                                {
                                    bAktGrIndexVkOK = false;
                                    TaldeVik.DBCode.Write_Prot(String.Format("ArtikelNr {0} für Firma {1} wird übersprungen, da für Größe {2} kein Verkaufspreis festgelegt ist !",
                                        artikel.ArtikelNummer, strUebergabeFirma, artikel.GrBez[i]),
                                        strORProtokoll, true);
                                    break;
                                }

                                if (!(bAktIndexMengenOK && bAktGrIndexMiEanOK && bAktGrIndexVkOK)) break;
                            }

                            // This is zero only when the first label is empty, because a failed
                            // check has already set iAnzGr to at least 1.
                            if (iAnzGr == 0)
                            {
                                bAktGrIndexVkOK = false;
                                TaldeVik.DBCode.Write_Prot(String.Format("ArtikelNr {0} für Firma {1} wird übersprungen, da keine Größen definiert sind !",
                                    artikel.ArtikelNummer, strUebergabeFirma),
                                    strORProtokoll, true);
                                // Moves on to the next article, and nothing for this article is
                                // added to the export.
                                continue;
                            }
                            if (!(bAktIndexMengenOK && bAktGrIndexMiEanOK && bAktGrIndexVkOK))
                            {
                                continue; // Die äussere Schleife (weiter oben, nach Artikelbestellnummer) weiterlaufen lassen.
                            }

                            // Per-article state is reset only after the checks, so a skipped
                            // article never touches it.
                            listFilialBestand.Clear();
                            listVKPreise.Clear();
                            listVKPreisGr.Clear();
                            listVKPreisGr2.Clear();
                            uiGrKleinsten_Iindex = 0;
                            uiGrGroessten_Iindex = 0;

                            // HIS numbers come from the caches filled above. The source texts for
                            // color and material are passed along unchanged.
                            AI_dorraTorArtikel aeoa = new AI_dorraTorArtikel();
                            aeoa.BildNr = artikel.ArtikelIdentnummer;
                            aeoa.ArtikelNr = artikel.ArtikelNummer;
                            aeoa.FabrikArtikelNr = artikel.BestellNummer;
                            aeoa.Fabrikbezeichnung = artikel.BestellBezeichnung;
                            aeoa.HerstellerNr = m_slistOR_LIEF[artikel.LieferantNummer];
                            aeoa.HerstellerGLN = m_slistOR_LIEF_GLN[artikel.LieferantNummer];
                            aeoa.EASWarengruppenNr = m_slistOR_WGRP[artikel.WarengruppenNummer];
                            aeoa.EASFarbeNr = m_slistOR_FARB[artikel.FarbBezeichnung];
                            aeoa.HisFarbTextErweitert = artikel.FarbBezeichnung;
                            aeoa.EASMaterial = m_slistOR_MAT[artikel.MaterialBezeichnung];
                            aeoa.HisMaterialTextErweitert = artikel.MaterialBezeichnung;
                            aeoa.STDSaison = m_slistOR_SAIS[artikel.SaisonBezeichnung];

                            // Only the counted sizes are used, in column order, and every one of
                            // them has passed the checks.
                            for (i = 0; i < iAnzGr; i++)
                            {
                                // Kleinsten und Größten Index ermitteln
                                strTmp = artikel.GrIndex()[i];
                                // Two-digit indices are compared as numbers: "03", "05", "04" give
                                // a smallest of 3 and a largest of 5. Zero serves as "unset", so
                                // an index of "00" is overwritten by the next size. A non-numeric
                                // index throws, and the catch below logs the article and drops it.
                                if (uiGrKleinsten_Iindex == 0 || Convert.ToUInt16(strTmp) < uiGrKleinsten_Iindex) uiGrKleinsten_Iindex = Convert.ToUInt16(strTmp);
                                if (uiGrGroessten_Iindex == 0 || Convert.ToUInt16(strTmp) > uiGrGroessten_Iindex) uiGrGroessten_Iindex = Convert.ToUInt16(strTmp);

                                // Größen-VK-Listen aufbauen
                                if (!listVKPreise.ContainsKey(strTmp))
                                {
                                    // The list is keyed by size index, so entries come out in
                                    // index order. When two columns share an index, only the first
                                    // column's label, EAN and prices are kept. A missing reduced
                                    // price becomes "0,00", and VK3 and the currency are fixed.
                                    listVKPreise.Add(strTmp, new AI_dorraTorArtikelVKPreis());
                                    listVKPreise[strTmp].GrIndex = strTmp;
                                    listVKPreise[strTmp].Groesse = artikel.GrBez[i];
                                    listVKPreise[strTmp].EAN = artikel.HerstellerEAN[i];
                                    listVKPreise[strTmp].Waehrung = "EUR";
                                    listVKPreise[strTmp].VK1 = artikel.StandardPreis[i];
                                    listVKPreise[strTmp].VK2 = artikel.ReduzierterPreis[i] != string.Empty ? artikel.ReduzierterPreis[i] : "0,00";
                                    listVKPreise[strTmp].VK3 = "0,00";
                                    listVKPreise[strTmp].VKPreis = artikel.AktuellerPreis[i];
                                }

                                // Größenpreisgruppen-Liste aufbauen (Als Liste weil Reihenfolge unablässlich)
                                if (!listVKPreisGr.ContainsKey(strTmp))
                                {
                                    // Every size index maps to "0,00". That value becomes the
                                    // EKBrutto of the price group starting at that index.
                                    listVKPreisGr.Add(strTmp, "0,00");
                                }

                                // Bestandsaufbau
                                foreach (KeyValuePair<string, int[]> pair in artikel.BestandsMenge)
                                {
                                    // Each branch gets one stock list, with one entry per counted
                                    // size column. Columns that share a size index each add their
                                    // own entry.
                                    if (!listFilialBestand.ContainsKey(pair.Key)) listFilialBestand.Add(pair.Key, new List<AI_dorraTorArtikelBestand>());

                                    AI_dorraTorArtikelBestand aeoab = new AI_dorraTorArtikelBestand();
                                    aeoab.GrIndex = strTmp;
                                    aeoab.GrTxt = artikel.GrBez[i];
                                    aeoab.EAN = artikel.HerstellerEAN[i];
                                    // Negative stock is clamped to 0. A quantity above 65535
                                    // overflows UInt16 and throws, and the article is then logged
                                    // and dropped.
                                    aeoab.Menge = Convert.ToUInt16(Math.Max(pair.Value[i], 0));
                                    listFilialBestand[pair.Key].Add(aeoab);
                                }
                            }

                            // Bestände Filialen (Stueck) ........................................
                            aeoa.BestaendeFilialen = new AI_dorraTorArtikelBestaendeFilialen();
                            // Branches appear in the sorted order of their three-digit codes.
                            aeoa.BestaendeFilialen.BestandFiliale = new AI_dorraTorArtikelBestandFiliale[listFilialBestand.Count];

                            i = 0;
                            foreach (KeyValuePair<string, List<AI_dorraTorArtikelBestand>> pair in listFilialBestand)
                            {
                                aeoa.BestaendeFilialen.BestandFiliale[i] = new AI_dorraTorArtikelBestandFiliale();
                                aeoa.BestaendeFilialen.BestandFiliale[i].Filiale = pair.Key;
                                aeoa.BestaendeFilialen.BestandFiliale[i].Bestand = pair.Value.ToArray();
                                i++;
                            }

                            // Größen-VK-Liste
                            aeoa.VKPreise = new AI_dorraTorArtikelVKPreise();
                            // The per-size prices follow the index order of listVKPreise.
                            aeoa.VKPreise.VKPreis = listVKPreise.Values.ToArray();

                            // Größen-Preisgruppen-Liste
                            int iLfd = 0;
                            {
                                // Walks the sizes in index order. A new group opens at the first
                                // size and whenever a size's VKPreis, VK1 or VK2 differs from the
                                // values stored in the open group. The group's VKPreis is set from
                                // the opening size's VK1, so each size's current price is compared
                                // with that VK1.
                                foreach (KeyValuePair<String, AI_dorraTorArtikelVKPreis> pair in listVKPreise)
                                {
                                    if (iLfd == 0 || pair.Value.VKPreis != listVKPreisGr2[iLfd].VKPreis ||
                                        pair.Value.VK1 != listVKPreisGr2[iLfd].VK1 || pair.Value.VK2 != listVKPreisGr2[iLfd].VK2)
                                    {
                                        // Closing a group ends it one below the new group's first
                                        // index, which may name an index no size uses. Example:
                                        // sizes 03, 04 and 05 all have VKPreis equal to VK1 and
                                        // the same VK2, with 03 and 04 at "49,95" and 05 at
                                        // "59,95". Group 01 then spans 03 to 04 and group 02 spans
                                        // 05 to 05.
                                        int iGrNr = Convert.ToInt16(pair.Key);
                                        if (iLfd > 0)
                                        {
                                            listVKPreisGr2[iLfd].BisGrIndex = String.Format("{0:D02}", iGrNr - 1);
                                        }
                                        iLfd++;
                                        listVKPreisGr2.Add(iLfd, new AI_dorraTorArtikelPreisgruppe());
                                        listVKPreisGr2[iLfd].GruppenNr = String.Format("{0:D02}", iLfd);
                                        listVKPreisGr2[iLfd].VonGrIndex = String.Format("{0:D02}", iGrNr);
                                        // Each new group runs provisionally to the article's
                                        // largest index. The next group, if any, cuts it back.
                                        listVKPreisGr2[iLfd].BisGrIndex = String.Format("{0:D02}", uiGrGroessten_Iindex);
                                        listVKPreisGr2[iLfd].VonGroesse = "";
                                        listVKPreisGr2[iLfd].BisGroesse = "";
                                        listVKPreisGr2[iLfd].Waehrung = "EUR";
                                        listVKPreisGr2[iLfd].EKBrutto = listVKPreisGr[pair.Key];
                                        listVKPreisGr2[iLfd].VKPreis = pair.Value.VK1;
                                        listVKPreisGr2[iLfd].VK1 = pair.Value.VK1;
                                        listVKPreisGr2[iLfd].VK2 = pair.Value.VK2;
                                        listVKPreisGr2[iLfd].VK3 = pair.Value.VK3;
                                    }
                                }

                                aeoa.Preisgruppen = new AI_dorraTorArtikelPreisgruppen();
                                // Groups are numbered 01, 02 and so on, in the order they were
                                // opened.
                                aeoa.Preisgruppen.Preisgruppe = listVKPreisGr2.Values.ToArray();
                            }

                            // Reached only when the whole article was built without an exception.
                            orArtikelListe.Add(aeoa);
                        }
                        catch (Exception fehler)
                        {
                            // A failure while building one article is logged with the exception
                            // text, and the loop continues with the next article. The deletion
                            // entry added earlier stays in place.
                            TaldeVik.DBCode.Write_Prot(String.Format("Fehler bei Verarbeitung von ArtikelNr {0} für Firma {1}: {2}",
                                artikel.ArtikelNummer, strUebergabeFirma, fehler.ToString()),
                                strORProtokoll, true);
                        }
                    }
                }

                // orData is built only when at least one article passed. A file whose rows only
                // request deletions therefore returns 0 with orData still null.
                if (orArtikelListe.Count > 0)
                {
                    orData = new AI_dorraTorDataExport();
                    orData.Artikeldaten = new AI_dorraTorArtikeldaten();
                    orData.Artikeldaten.Artikel = orArtikelListe.ToArray();

                    // Deletion entries are attached only together with at least one exported
                    // article.
                    orData.GeloeschteArtikel = new AI_dorraTorGeloeschteArtikel();
                    orData.GeloeschteArtikel.Artikel = orArtikelLoeschenListe.ToArray();

                    // Fixed header values: Datum and Zeit are left empty, and Update reflects the
                    // container's flag.
                    orData.dorraTor = "0100";
                    orData.Datum = "";
                    orData.Zeit = "";
                    orData.Update = bUpdate ? "1" : "0";

                    orData.ShopDaten = new AI_dorraTorDaten();
                    // Carries the normalized three-digit company number.
                    orData.ShopDaten.OR_Firma = strUebergabeFirma;
                }
            }
            catch (Exception fehler)
            {
                // Failures outside the per-article try, including exceptions in the mapping
                // lookups, end the call with -2 and no result. The finally still closes the
                // tables.
                TaldeVik.DBCode.Write_Prot(String.Format("Fehler bei Verarbeitung der Artikel für Firma {0}: {1}",
                    strUebergabeFirma, fehler.ToString()),
                    strORProtokoll, true);
                return -2;
            }
            finally
            {
                // Tabellen schließen
                closeDateien();
            }

            // Reached after the finally has closed the tables. A return of 0 does not by itself
            // mean that orData was set.
            return 0;
        }

        /// <summary>
        /// Reads an XML file in the AI_ValvizaDataExport format and writes CSV overviews of
        /// suppliers and product groups into a new folder next to it. Each row shows one
        /// number/name pair, the number of articles and the first article's ident number.
        /// </summary>
        public static void TestSZ_StammdatenValviza(String strDateiname)
        {
            // An empty name or a missing file returns without output and without a message.
            if ((strDateiname == String.Empty) || !File.Exists(strDateiname)) return;
            TextReader reader = null;
            // Reads the file as XML with the AI_ValvizaDataExport serializer, not as the CSV used
            // by ToAI_dorraTorDataExport. The FileStream is opened outside the try, so a failure
            // to open it propagates to the caller.
            XmlSerializer serializer = new XmlSerializer(typeof(AI_ValvizaDataExport));
            FileStream fs = new FileStream(strDateiname, FileMode.Open);
            reader = new StreamReader(fs, Encoding.Default);

            try
            {
                // A malformed file throws here, and the catch shows the exception in a message
                // box.
                AI_ValvizaDataExport aixdatenhmd = (AI_ValvizaDataExport)serializer.Deserialize(reader);
                SortedList<string, SortedList<string, List<string>>> listMarken = new SortedList<string, SortedList<string, List<string>>>();
                SortedList<string, SortedList<string, List<string>>> listMWGR = new SortedList<string, SortedList<string, List<string>>>();
                SortedList<string, SortedList<string, List<string>>> listMFarben = new SortedList<string, SortedList<string, List<string>>>();
                List<String> l_OhneEAN = new List<string>();
                SortedList<string, List<string>> l_DetailEAN = new SortedList<string, List<string>>();
                SortedList<string, SortedList<string, List<string>>> l_DetailGroessenEAN = new SortedList<string, SortedList<string, List<string>>>();

                // Groups articles by number and then by name, collecting their ident numbers. A
                // supplier or group number that occurs with two spellings therefore produces two
                // rows.
                foreach (AI_ValvizaShopArtikel artikel in aixdatenhmd.ShopArtikel)
                {
                    if (!listMarken.ContainsKey(artikel.LieferantNummer))
                    {
                        listMarken.Add(artikel.LieferantNummer, new SortedList<string, List<string>>());
                    }
                    if (!listMarken[artikel.LieferantNummer].ContainsKey(artikel.LieferantName))
                    {
                        listMarken[artikel.LieferantNummer].Add(artikel.LieferantName, new List<string>());
                    }
                    listMarken[artikel.LieferantNummer][artikel.LieferantName].Add(artikel.ArtikelIdentnummer);

                    if (!listMWGR.ContainsKey(artikel.WarengruppenNummer))
                    {
                        listMWGR.Add(artikel.WarengruppenNummer, new SortedList<string, List<string>>());
                    }
                    if (!listMWGR[artikel.WarengruppenNummer].ContainsKey(artikel.WarengruppenBezeichnung))
                    {
                        listMWGR[artikel.WarengruppenNummer].Add(artikel.WarengruppenBezeichnung, new List<string>());
                    }
                    listMWGR[artikel.WarengruppenNummer][artikel.WarengruppenBezeichnung].Add(artikel.ArtikelIdentnummer);
                }

                // The folder name carries the time to the second, with the year padded to four
                // digits and the other parts to two. Two runs within the same second target the
                // same folder, and the writers below replace existing files because append is
                // false.
                DateTime now = DateTime.Now;
                String sFile = String.Format("{0}\\Stammdaten_{1:D04}_{2:D02}_{3:D02}_{4:D02}_{5:D02}_{6:D02}", Path.GetDirectoryName(strDateiname), now.Year, now.Month, now.Day, now.Hour, now.Minute, now.Second);
                Directory.CreateDirectory(sFile);

                // Every inner list holds at least one ident, so Value[0] is the first article met
                // for that pair. Number and name are quoted in the output, while the count is not.
                using (StreamWriter output = new StreamWriter(String.Format("{0}\\Marken.csv", sFile), false, Encoding.Default))
                {
                    output.WriteLine("MarkeNr; MarkeText; Anz Modelle; Bsp Modellcode");
                    foreach (KeyValuePair<string, SortedList<string, List<string>>> pair in listMarken)
                    {
                        foreach (KeyValuePair<string, List<string>> subpair in pair.Value)
                        {
                            output.WriteLine(String.Format("\"{0}\";\"{1}\";{2};\"{3}\"", pair.Key, subpair.Key, subpair.Value.Count, subpair.Value[0]));
                        }
                    }
                    output.Close();
                }

                // Uses the same layout as Marken.csv, filled from the product-group grouping.
                using (StreamWriter output = new StreamWriter(String.Format("{0}\\WG.csv", sFile), false, Encoding.Default))
                {
                    output.WriteLine("WGNr; WGText; Anz Modelle; Bsp Modellcode");
                    foreach (KeyValuePair<string, SortedList<string, List<string>>> pair in listMWGR)
                    {
                        foreach (KeyValuePair<string, List<string>> subpair in pair.Value)
                        {
                            output.WriteLine(String.Format("\"{0}\";\"{1}\";{2};\"{3}\"", pair.Key, subpair.Key, subpair.Value.Count, subpair.Value[0]));
                        }
                    }
                    output.Close();
                }

                // This file and the ones that follow write their fields without quotes.
                using (StreamWriter output = new StreamWriter(String.Format("{0}\\Farben.csv", sFile), false, Encoding.Default))
                {
                    output.WriteLine("FarbeNr; FarbeText; Anz Modelle; Bsp Modellcode");
                    foreach (KeyValuePair<string, SortedList<string, List<string>>> pair in listMFarben)
                    {
                        foreach (KeyValuePair<string, List<string>> subpair in pair.Value)
                        {
                            output.WriteLine(String.Format("{0};{1};{2};{3}", pair.Key, subpair.Key, subpair.Value.Count, subpair.Value[0]));
                        }
                    }
                    output.Close();
                }

                using (StreamWriter output = new StreamWriter(String.Format("{0}\\OhneEAN.csv", sFile), false, Encoding.Default))
                {
                    output.WriteLine("ItemNo");
                    foreach (String sWert in l_OhneEAN)
                    {
                        output.WriteLine(String.Format("{0}", sWert));
                    }
                    output.Close();
                }

                using (StreamWriter output = new StreamWriter(String.Format("{0}\\Groessen.csv", sFile), false, Encoding.Default))
                {
                    output.WriteLine("GroessenText; Anz Modelle; Bsp Modellcode");
                    foreach (KeyValuePair<string, List<string>> pair in l_DetailEAN)
                    {
                        output.WriteLine(String.Format("{0};{1};{2}", pair.Key, pair.Value.Count, pair.Value[0]));
                    }
                    output.Close();
                }

                using (StreamWriter output = new StreamWriter(String.Format("{0}\\GroessenDetail.csv", sFile), false, Encoding.Default))
                {
                    output.WriteLine("GroessenNr; GroessenText; Anz Modelle; Bsp Modellcode");
                    foreach (KeyValuePair<string, SortedList<string, List<string>>> pair in l_DetailGroessenEAN)
                    {
                        foreach (KeyValuePair<string, List<string>> subpair in pair.Value)
                        {
                            output.WriteLine(String.Format("{0};{1};{2};{3}", pair.Key, subpair.Key, subpair.Value.Count, subpair.Value[0]));
                        }
                    }
                    output.Close();
                }
            }
            catch (Exception e)
            {
                // Errors while deserializing or writing are shown in a message box instead of
                // being thrown. In either case the stream and reader are closed afterwards.
                System.Windows.Forms.MessageBox.Show(e.ToString());
            }
            fs.Close();
            reader.Close();
        }

    }
}
