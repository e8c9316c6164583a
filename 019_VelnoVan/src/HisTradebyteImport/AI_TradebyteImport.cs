/*
 * Converts a Tradebyte product catalogue (TBCAT XML) and its matching stock file (TBSTOCK XML)
 * into an AI_dorraTorDataExport of articles. It can also download both files over the REST API,
 * apply stock files to branch inventory and fetch article images. ToAI_dorraTorDataExport reads
 * INI settings, resolves the branch, deserializes both files and opens four DBDatei tables whose
 * field widths set the key formats. It then groups each product's articles by colour and
 * Fab.Art.Nr. and hands each group to get_dorraTorArtikel, which takes the quantities of the sizes
 * it builds out of the shared A_NR stock list. For delta catalogues, setzeBestand writes the stock
 * entries left in that list. Brand, season, custom-property, shop-category and product-group
 * lookups are cached on the instance across products, and closeDateien releases the tables.
 */
using TaldeVik;
using MiroRo;
using MiroRo.Basisdaten;

using WelbeRen;
using System.Collections.Generic;
using System;


using MiroRo.CustPropertyNet;
using System.Text.RegularExpressions;
using VelnoVan;
using MiroRo.Artikel;
using MiroRo.Misc;

using System.Linq;
using MiroRo.DrareFen;
using RestSharp;
using RestSharp.Authenticators;
using HISForm.Tools;

using System.Xml.Serialization;
using System.IO;

using HisTradebyteImport.TBStock;

namespace HisTradebyteImport
{
    /// <summary>
    /// Holds the state of one catalogue import: settings read at the start of
    /// ToAI_dorraTorDataExport, the four open tables, the number formats derived from their field
    /// widths, and lookup caches. The caches are never cleared here, so they stay valid for as long
    /// as the instance is reused. The tables stay open until closeDateien or Dispose is called.
    /// </summary>
    public class AI_TradebyteImport : AI_Modell
    {
        #region Variablen
        private bool m_bTestModus = false;
        /// <summary>
        /// Deserialized TBCAT document. Its Item is cast to PRODUCTDATA twice: once for the product
        /// array and once for the delta/full type that sets Update and decides whether leftover
        /// stock is written.
        /// </summary>
        private TBCATALOG m_TradebyteData;

        /// <summary>
        /// Custom-property definition table. It is seeked with the property number zero-padded by
        /// m_strFormatStringDEFPROPS_ID, and then passed together with m_DEFCOLLS to
        /// holeCustPropertyDefinition to read the definition at the current record.
        /// </summary>
        private DBDatei m_DEFPROPS = null;
        private DBDatei m_DEFCOLLS = null;
        /// <summary>
        /// Custom-property value table, seeked by the padded list ID directly followed by the
        /// padded value key. Its VALUE field supplies the text of a custom property.
        /// </summary>
        private DBDatei m_CUSTPROP = null;
        /// <summary>
        /// Shop category table, used only to test whether a category number exists. The result is
        /// cached in m_slistISKategorieOK.
        /// </summary>
        private DBDatei m_ISHOPKAT = null;

        /// <summary>
        /// Size orders to test an article's sizes against, filled by getListenGroessengangPruefung
        /// and keyed by int. Each value is an ordered array of size texts. get_dorraTorArtikel
        /// walks the keys in ascending order and uses the first array that contains every size of
        /// the article.
        /// </summary>
        private SortedList<int, string[]> m_slistGroessengangSortPruefung = new SortedList<int, string[]>();

        /// <summary>
        /// Cache from brand to GLN, filled on first use. An empty string marks a brand whose
        /// supplier is invalid or has no GLN, so such a brand is looked up only once and then
        /// rejected from the cache.
        /// </summary>
        private SortedList<string, string> m_slistBrandGLN = new SortedList<string, string>();
        /// <summary>
        /// Cache from season number to the validity reported by AI_Saison. It avoids creating an
        /// AI_Saison object for every product.
        /// </summary>
        private SortedList<int, bool> m_slistSaisonOK = new SortedList<int, bool>();
        /// <summary>
        /// Exclusive upper bound that the Weiten tag value is checked against in
        /// get_dorraTorArtikel.
        /// </summary>
        private int m_iAnzFarben = MiroRo.Misc.AI_Einstellungen.AnzFarben;
        private int m_iAnzWeiten = MiroRo.Misc.AI_Einstellungen.AnzWeiten;
        /// <summary>
        /// Width of a product group number. The group taken from the category key is left-padded
        /// with zeros to this width before the lookup.
        /// </summary>
        private int m_iLenWG = MiroRo.Misc.AI_Einstellungen.LenWarenGrpNr;

        /// <summary>
        /// Cache from padded product group number to whether AI_Warengruppe returned non-blank text
        /// for it.
        /// </summary>
        private SortedList<string, bool> m_slistWarengruppeOK = new SortedList<string, bool>();
        /// <summary>
        /// Cache from padded DEFPROPS ID to its definition. The value is null when no record was
        /// found, which makes tags with that number be ignored.
        /// </summary>
        private SortedList<string, AI_CustPropertyDefinitionNet> m_slistCustPropDefinition = new SortedList<string, AI_CustPropertyDefinitionNet>();
        /// <summary>
        /// Per definition ID, a cache from padded value key to its CUSTPROP VALUE text. The text is
        /// null when the seek failed.
        /// </summary>
        private SortedList<string, SortedList<string, string>> m_slistCustPropValueText = new SortedList<string, SortedList<string, string>>();
        /// <summary>
        /// Cache from shop category number to whether ISHOPKAT holds a record for it.
        /// </summary>
        private SortedList<int, bool> m_slistISKategorieOK = new SortedList<int, bool>();

        /// <summary>
        /// Matches keys made only of ASCII digits. P_TAGS keys that match are treated as
        /// custom-property numbers.
        /// </summary>
        private Regex m_RegexNumeric = new Regex(@"^[0-9]+$");

        /// <summary>
        /// Dealer branch of the first AI_Filiale belonging to the transfer company. It is written
        /// as the single stock branch of each built article, and an empty value stops the import.
        /// </summary>
        private string m_strOrHaendlerFiliale = "";

        /// <summary>
        /// Channel name compared with the channel attribute of P_ACTIVE and A_PRICE entries.
        /// Entries for other channels are ignored.
        /// </summary>
        private string m_strTradebyte_Subchannel_XMLChannel;
        /// <summary>
        /// Language code passed to all text lookups. The helpers replace an empty code with
        /// x-default.
        /// </summary>
        private string m_strTradebyte_Subchannel_XMLLang;

        /// <summary>
        /// Format string such as {0:D05}, built from the width of the NUMMER field so that category
        /// numbers match stored keys. For example, with width 5 the number 42 becomes 00042.
        /// </summary>
        private string m_strFormatStringISHOPKAT_NUMMER;

        /// <summary>
        /// Format strings for DEFPROPS and DEFCOLLS IDs, built the same way from the current width
        /// of each table's ID field.
        /// </summary>
        private string m_strFormatStringDEFPROPS_ID;
        private string m_strFormatStringDEFCOLLS_ID;

        /// <summary>
        /// CUSTPROP formats: the ID format pads the list ID, the KEY length right-pads alphanumeric
        /// values, and the KEY format zero-pads numeric values. Together they form the seek key.
        /// </summary>
        private string m_strFormatStringCUSTPROP_ID;
        private int m_iLaengeCUSTPROP_KEY;
        private string m_strFormatStringCUSTPROP_KEY;

        /// <summary>
        /// Chooses where the Fab.Art.Nr. comes from. The value 1 means A_PROD_NR; any other value
        /// means the A_COMPONENT keyed Fab.Art.Nr. It is read from the INI per OR system, with the
        /// current field value as default.
        /// </summary>
        private int m_iModusFabArtNr;

        /// <summary>
        /// Highest size number, passed to getListenGroessengangPruefung when the size orders are
        /// built.
        /// </summary>
        private int m_iMaxGroesse = AI_Einstellungen.MaxGroesse;


        #endregion

        #region Daten & Dateien
        /// <summary>
        /// Destruktor des Objekts
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // The flag makes repeated Dispose calls do nothing. Tables are closed only when
            // disposing is true, so a call with false just marks the object as disposed.
            if (!this.m_bDisposed)
            {
                // alle noch offenen Datenstrukturen schließen
                if (disposing)
                {
                    this.closeDateien();
                }

                // Dispose-Status setzen
                this.m_bDisposed = true;
            }
        }

        /// <summary>
        /// Closes and disposes each table that was opened and sets its field to null. Calling it
        /// twice, or before ToAI_dorraTorDataExport opened anything, has no effect.
        /// ToAI_dorraTorDataExport returns with its tables still open, including on the -2 paths,
        /// so closing them is left to the caller through this method or Dispose.
        /// </summary>
        public override void closeDateien()
        {
            if (m_DEFPROPS != null)
            {
                // close is called only on a table that reports valid, but Dispose runs in either
                // case so that failed opens are released too.
                if (m_DEFPROPS.isValid()) { m_DEFPROPS.close(); }
                m_DEFPROPS.Dispose();
                m_DEFPROPS = null;
            }

            if (m_DEFCOLLS != null)
            {
                if (m_DEFCOLLS.isValid()) { m_DEFCOLLS.close(); }
                m_DEFCOLLS.Dispose();
                m_DEFCOLLS = null;
            }

            if (m_CUSTPROP != null)
            {
                if (m_CUSTPROP.isValid()) { m_CUSTPROP.close(); }
                m_CUSTPROP.Dispose();
                m_CUSTPROP = null;
            }

            if (m_ISHOPKAT != null)
            {
                if (m_ISHOPKAT.isValid()) { m_ISHOPKAT.close(); }
                m_ISHOPKAT.Dispose();
                m_ISHOPKAT = null;
            }
        }
        #endregion

        /// <summary>
        /// Methodsrs Sets und Gets
        /// </summary>
        public void setTestModus(bool bTestModus)
        {
            this.m_bTestModus = bTestModus;
        }


        #region TBCAT-Import

        /// <summary>
        /// Returns -1 for missing settings, a missing branch or a missing file, -2 when a file
        /// cannot be read or a table cannot be opened, and 0 otherwise. orData is set only when at
        /// least one article was built, so 0 with a null orData means nothing importable was found.
        /// For delta catalogues, stock not consumed by built articles is written directly. wait
        /// must be a usable form, because its range is set here.
        /// </summary>
        public int ToAI_dorraTorDataExport(string strDateiname,
                                                string strUebergabeFirma,
                                                string strORProtokoll,
                                                out AI_dorraTorDataExport orData,
                                                ref HISForm.Tools.AI_WaitForm wait)
        {
            // Set at the start so that each early return leaves the out parameter null.
            orData = null;


            // Normalizes the company to three digits, the form compared with AI_Filiale.getFirma.
            // For example "7" becomes "007". Convert.ToInt32 throws for a value that is not a
            // number.
            strUebergabeFirma = string.Format("{0:D03}", Convert.ToInt32(strUebergabeFirma));
            // INI suffix for this company. It selects the DORRATOR key for the Fab.Art.Nr. mode.
            string strOrSystem = AI_dorraTorExport.getUbergabeFirma_INI(strUebergabeFirma);

            string strIniDatenX = GlobaleFunktionen.getIniDatei_HisImport("", strORProtokoll);

            // Both subchannel settings come from the TRADEBYTE section of the import INI named by
            // the protocol.
            this.m_strTradebyte_Subchannel_XMLChannel = MiroRoNET.GetIni("TRADEBYTE", "TRADEBYTE_SUBCHANNEL_XMLCHANNEL", "", strIniDatenX);
            if (this.m_strTradebyte_Subchannel_XMLChannel == string.Empty)
            {
                DBCode.Write_Prot(string.Format("Einstellung für Subchannel / XMLChannel ist nicht eingetragen!"), strORProtokoll, true);
                return -1;
            }

            this.m_strTradebyte_Subchannel_XMLLang = MiroRoNET.GetIni("TRADEBYTE", "TRADEBYTE_SUBCHANNEL_XMLLANG", "", strIniDatenX);
            if (this.m_strTradebyte_Subchannel_XMLChannel == string.Empty)
            {
                DBCode.Write_Prot(string.Format("Einstellung für Subchannel / XML Language ist nicht eingetragen!"), strORProtokoll, true);
                return -1;
            }

            string strFilialNrHis = "";
            // The first branch of the company is used. Its HIS number is kept for setzeBestand in
            // the delta case.
            foreach (AI_Filiale oFiliale in AI_Filiale.getObjList())
            {
                if (oFiliale.getFirma() == strUebergabeFirma)
                {
                    m_strOrHaendlerFiliale = oFiliale.getOrHaendlerFiliale();
                    strFilialNrHis = oFiliale.getNummer();
                    break;
                }
            }

            if (m_strOrHaendlerFiliale == string.Empty)
            {
                DBCode.Write_Prot(string.Format("Händler-Filiale konnte nicht ermittelt werden!"), strORProtokoll, true);
                return -1;
            }

            // Keeps the current mode as default when the per-system key is missing.
            m_iModusFabArtNr = MiroRoNET.GetIni(@"DORRATOR", string.Format("DORRATOR_MODUS_FABARTNR_{0}", strOrSystem), m_iModusFabArtNr, strIniDatenX);


            string strGroessenFuerPruefung = "";
            // Builds a comma list of size-run numbers whose text starts with TB_, for example 12
            // and 15 give "12,15". The trailing comma is trimmed, and an empty list gives an empty
            // string.
            foreach (int iGrNr in getListTradebyteGroessengaenge())
            {
                strGroessenFuerPruefung = strGroessenFuerPruefung + iGrNr.ToString() + ",";
            }
            strGroessenFuerPruefung = strGroessenFuerPruefung.TrimEnd(new char[] { ',' });

            // Fills m_slistGroessengangSortPruefung with the size orders that get_dorraTorArtikel
            // uses to reorder each article's sizes.
            GlobaleFunktionen.getListenGroessengangPruefung(strGroessenFuerPruefung, m_iMaxGroesse, ref m_slistGroessengangSortPruefung);

            if (!File.Exists(strDateiname))
            {
                DBCode.Write_Prot(string.Format("Importdatei {0} nicht gefunden!", strDateiname), strORProtokoll, true);
                return -1;
            }

            // The stock file is derived from the catalogue name and is always the FULL stock file,
            // even for a delta catalogue. A missing stock file stops the import before any table
            // is opened.
            string strDateinameStock = getDateinameTBSTOCK(strDateiname);
            if (!File.Exists(strDateinameStock))
            {
                DBCode.Write_Prot(string.Format("Bestandsdatei {0} zu Importdatei {1} nicht gefunden!", strDateinameStock, strDateiname), strORProtokoll, true);
                return -1;
            }

            TextReader textReader = null;
            FileStream fileStream = null;
            try
            {
                textReader = null;
                // Any exception while opening or deserializing, including malformed XML, is logged
                // with its text and returns -2.
                XmlSerializer serializer = new XmlSerializer(typeof(TBCATALOG));
                fileStream = new FileStream(strDateiname, FileMode.OpenOrCreate);
                textReader = new StreamReader(fileStream);
                this.m_TradebyteData = (TBCATALOG)serializer.Deserialize(textReader);
            }
            catch (Exception e)
            {
                DBCode.Write_Prot(string.Format("Importdatei {0} konnte nicht serialisiert werden! Fehler: {1}", strDateiname, e.ToString()), strORProtokoll, true);
                return -2;
            }
            finally
            {
                // Runs on success and failure alike so the catalogue file handle is freed before
                // the tables are opened.
                if (fileStream != null)
                {
                    fileStream.Close();
                    fileStream.Dispose();
                }
                if (textReader != null)
                {
                    textReader.Close();
                    textReader.Dispose();
                }
            }

            // getListA_NR_Stock returns null when the stock file cannot be read.
            SortedList<string, uint> slistA_NR_Stock = getListA_NR_Stock(strDateinameStock, strORProtokoll);
            if (slistA_NR_Stock == null)
            {
                return -2;
            }

            // Each table is opened and its index selected. A failure returns -2 and leaves the
            // tables opened earlier for closeDateien.
            m_DEFPROPS = new DBDatei("DEFPROPS");
            if ((!m_DEFPROPS.isValid()) || (m_DEFPROPS.select("DEFPROPS") != DBCode.__r4success))
            {
                DBCode.Write_Prot(string.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "DEFPROPS"), strORProtokoll, true);
                return -2;
            }
            // Reads the ID field of the current record to learn its width. For example, a
            // 4-character field gives the format {0:D04}, so 7 becomes 0007.
            m_strFormatStringDEFPROPS_ID = string.Format("{{0:D0{0}}}", m_DEFPROPS.GetStr("ID").Length);

            m_DEFCOLLS = new DBDatei("DEFCOLLS");
            if ((!m_DEFCOLLS.isValid()) || (m_DEFCOLLS.select("DEFCOLLS") != DBCode.__r4success))
            {
                DBCode.Write_Prot(string.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "DEFCOLLS"), strORProtokoll, true);
                return -2;
            }
            m_strFormatStringDEFCOLLS_ID = string.Format("{{0:D0{0}}}", m_DEFCOLLS.GetStr("ID").Length);

            m_CUSTPROP = new DBDatei("CUSTPROP");
            if ((!m_CUSTPROP.isValid()) || (m_CUSTPROP.select("CUSTPROP") != DBCode.__r4success))
            {
                DBCode.Write_Prot(string.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "CUSTPROP"), strORProtokoll, true);
                return -2;
            }
            m_strFormatStringCUSTPROP_ID = string.Format("{{0:D0{0}}}", m_CUSTPROP.GetStr("ID").Length);
            // The KEY width is used both for right-padding alphanumeric values and for
            // zero-padding numeric ones.
            m_iLaengeCUSTPROP_KEY = m_CUSTPROP.GetStr("KEY").Length;
            m_strFormatStringCUSTPROP_KEY = string.Format("{{0:D0{0}}}", m_iLaengeCUSTPROP_KEY);

            m_ISHOPKAT = new DBDatei("ISHOPKAT");
            if ((!m_ISHOPKAT.isValid()) || (m_ISHOPKAT.select("ISHOPKAT") != DBCode.__r4success))
            {
                DBCode.Write_Prot(string.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "ISHOPKAT"), strORProtokoll, true);
                return -2;
            }
            m_strFormatStringISHOPKAT_NUMMER = string.Format("{{0:D0{0}}}", m_ISHOPKAT.GetStr("NUMMER").Length);



            List<AI_dorraTorArtikel> listArtikel = new List<AI_dorraTorArtikel>();
            List<AI_dorraTorArtikelLoeschen> listArtikelLoeschen = new List<AI_dorraTorArtikelLoeschen>();
            // Collects P_NR_EXTERNAL of products where get_dorraTorArtikel hit a product-level
            // error. It is checked after each call to stop the remaining groups of that product.
            List<string> listHArtikelNrMitFehler = new List<string>();

            PRODUCT[] oTBProducts = null;
            // A catalogue without products leaves oTBProducts null, so no articles are built.
            // Stock handling below still runs.
            if (m_TradebyteData != null)
            {
                if (m_TradebyteData.Item != null)
                {
                    oTBProducts = ((PRODUCTDATA)m_TradebyteData.Item).PRODUCT;
                }
            }



            if (oTBProducts != null && oTBProducts.Count() > 0)
            {
                int iWaitModulo = 1;
                int iWaitStepIt = 0;
                int iMaxProducts = oTBProducts.Count();

                // Progress steps are scaled to the product count, and Math.Max keeps the range at
                // least 1.
                iWaitModulo = GlobaleFunktionen.getWaitStep(iMaxProducts);
                wait.setRange(0, Math.Max(iMaxProducts, 1), iWaitModulo);
                wait.Value = wait.Minimum;


                bool bColorSizeVariants = false;
                // Per product, slistFabArtNrLoadFine maps a colour key to the distinct Fab.Art.Nr.
                // values and slistFabArtNrColor maps the same key to the article count. Both are
                // cleared for each product.
                SortedList<string, List<string>> slistFabArtNrLoadFine = new SortedList<string, List<string>>();
                SortedList<string, int> slistFabArtNrColor = new SortedList<string, int>();

                foreach (PRODUCT oTBProductItem in oTBProducts)
                {
                    bColorSizeVariants = false;
                    slistFabArtNrLoadFine.Clear();
                    slistFabArtNrColor.Clear();

                    GlobaleFunktionen.WaitStepIt(ref wait, iWaitModulo, ref iWaitStepIt);

                    PRODUCT oTBProduct = oTBProductItem;

                    List<string> listP_VARIANTFIELDS = getP_VARIANTFIELDS(ref oTBProduct);
                    // A product must have exactly one variant field (Größe) or two (Größe and
                    // Farbe). Any other combination is logged and the product is skipped.
                    if (listP_VARIANTFIELDS == null || (listP_VARIANTFIELDS.Count != 1 && listP_VARIANTFIELDS.Count != 2))
                    {
                        DBCode.Write_Prot(string.Format("ProduktNr {0} / {1} wird übersprungen, da keine oder zu viele Variantenfelder definiert sind.", oTBProduct.P_NR, oTBProduct.P_NR_EXTERNAL), strORProtokoll, true);
                        continue;
                    }
                    if (!listP_VARIANTFIELDS.Contains("Größe"))
                    {
                        DBCode.Write_Prot(string.Format("ProduktNr {0} / {1} wird übersprungen, da Variante \"Größe\" nicht definiert ist.", oTBProduct.P_NR, oTBProduct.P_NR_EXTERNAL), strORProtokoll, true);
                        continue;
                    }
                    if ((listP_VARIANTFIELDS.Count == 2) && (!listP_VARIANTFIELDS.Contains("Farbe")))
                    {
                        DBCode.Write_Prot(string.Format("ProduktNr {0} / {1} wird übersprungen, da das 2te Variantenfeld nicht als \"Farbe\" nicht definiert ist.", oTBProduct.P_NR, oTBProduct.P_NR_EXTERNAL), strORProtokoll, true);
                        continue;
                    }

                    // With two fields the second is by now known to be Farbe, so this is true
                    // exactly for colour-and-size products.
                    bColorSizeVariants = (listP_VARIANTFIELDS.Count == 2 && listP_VARIANTFIELDS.Contains("Farbe"));


                    ARTICLE[] oTBArticles = getARTICLEDATA(ref oTBProduct);
                    if (oTBArticles == null || oTBArticles.Length == 0)
                    {
                        DBCode.Write_Prot(string.Format("ProduktNr {0} / {1} wird übersprungen, da die keine Artikel definiert sind.", oTBProduct.P_NR, oTBProduct.P_NR_EXTERNAL), strORProtokoll, true);
                        continue;
                    }

                    string strLFANr;
                    string strValueColor;

                    foreach (ARTICLE oTBArticleItem in oTBArticles)
                    {
                        ARTICLE oTBArticle = oTBArticleItem;
                        // "#" groups all articles of a product without a colour variant. For
                        // colour products the Farbe variant value in the configured language is
                        // the key, which is empty when that language has no value.
                        strValueColor = "#";
                        if (bColorSizeVariants)
                        {
                            strValueColor = getA_VARIANTDATA(ref oTBArticle, "Farbe", m_strTradebyte_Subchannel_XMLLang);
                        }
                        if (!slistFabArtNrColor.ContainsKey(strValueColor))
                        {
                            slistFabArtNrColor.Add(strValueColor, 0);
                        }
                        slistFabArtNrColor[strValueColor] += 1;

                        if (!slistFabArtNrLoadFine.ContainsKey(strValueColor))
                        {
                            slistFabArtNrLoadFine.Add(strValueColor, new List<string>());
                        }

                        // Mode 1 takes the Fab.Art.Nr from A_PROD_NR; every other mode reads the
                        // "Fab.Art.Nr." component in the configured language. This switch must
                        // match the one in get_dorraTorArtikel, or the group filter finds no
                        // articles.
                        switch (m_iModusFabArtNr)
                        {
                            case 1:
                                strLFANr = oTBArticle.A_PROD_NR;
                                break;
                            default:
                                strLFANr = getA_COMPONENTDATA(ref oTBArticle, "Fab.Art.Nr.", m_strTradebyte_Subchannel_XMLLang);
                                break;
                        }
                        // Empty Fab.Art.Nr. values are not collected and duplicates are kept once,
                        // so the list holds the distinct numbers of this colour group.
                        if (strLFANr != null && strLFANr != string.Empty && (!slistFabArtNrLoadFine[strValueColor].Contains(strLFANr)))
                        {
                            slistFabArtNrLoadFine[strValueColor].Add(strLFANr);
                        }
                    }

                    foreach (KeyValuePair<string, List<string>> oFabArtNrLoadFine in slistFabArtNrLoadFine)
                    {
                        // A colour group with more than one article in which each article has its
                        // own Fab.Art.Nr. means the number varies by size, so the group is
                        // skipped. For example, 3 articles with A, B, C give 3 == 3 and are
                        // skipped. A, A, B give 3 vs 2 and are built as two calls for A and B. A
                        // single article is always built.
                        if (slistFabArtNrColor[oFabArtNrLoadFine.Key] > 1 && slistFabArtNrColor[oFabArtNrLoadFine.Key] == oFabArtNrLoadFine.Value.Count)
                        {
                            // "#" means the product has no colour split, so the whole product is
                            // skipped rather than one colour.
                            if (oFabArtNrLoadFine.Key == "#")
                            {
                                switch (m_iModusFabArtNr)
                                {
                                    case 1:
                                        DBCode.Write_Prot(string.Format("ProduktNr {0} / {1} wird übersprungen, da Feld <A_PROD_NR> größenbezogen gefüllt ist.", oTBProduct.P_NR, oTBProduct.P_NR_EXTERNAL), strORProtokoll, true);
                                        break;
                                    default:
                                        DBCode.Write_Prot(string.Format("ProduktNr {0} / {1} wird übersprungen, da Feld <A_COMPONENT identifier=\"name\" key=\"Fab.Art.Nr.\">", oTBProduct.P_NR, oTBProduct.P_NR_EXTERNAL), strORProtokoll, true);
                                        break;
                                }
                            }
                            else
                            {
                                switch (m_iModusFabArtNr)
                                {
                                    case 1:
                                        DBCode.Write_Prot(string.Format("Artikel mit Farbe {0} aus ProduktNr {1} / {2} werden übersprungen, da Feld <A_PROD_NR> größenbezogen gefüllt ist.", oFabArtNrLoadFine.Key, oTBProduct.P_NR, oTBProduct.P_NR_EXTERNAL), strORProtokoll, true);
                                        break;
                                    default:
                                        DBCode.Write_Prot(string.Format("Artikel mit Farbe {0} aus ProduktNr {1} / {2} werden übersprungen, da Feld <A_COMPONENT identifier=\"name\" key=\"Fab.Art.Nr.\">", oFabArtNrLoadFine.Key, oTBProduct.P_NR, oTBProduct.P_NR_EXTERNAL), strORProtokoll, true);
                                        break;
                                }
                            }
                        }
                        else
                        {
                            // One get_dorraTorArtikel call is made per distinct Fab.Art.Nr. of the
                            // colour group. A group whose articles carry no Fab.Art.Nr. yields no
                            // call and no log entry.
                            foreach (string strF in oFabArtNrLoadFine.Value)
                            {
                                // The "#" group passes null as colour, so get_dorraTorArtikel uses
                                // the plain product number and does not filter articles by colour.
                                get_dorraTorArtikel(ref oTBProduct,
                                                            ref listArtikel,
                                                            ref slistA_NR_Stock,
                                                            ref listHArtikelNrMitFehler,
                                                            strORProtokoll,
                                                            strF,
                                                            (oFabArtNrLoadFine.Key == "#" ? null : oFabArtNrLoadFine.Key));

                                // A product-level error ends the loop over this colour's numbers
                                // and, through the check below, the remaining colour groups of the
                                // product.
                                if (listHArtikelNrMitFehler.Contains(oTBProduct.P_NR_EXTERNAL))
                                {
                                    break;
                                }
                            }
                            if (listHArtikelNrMitFehler.Contains(oTBProduct.P_NR_EXTERNAL))
                            {
                                break;
                            }
                        }
                    }
                }

                // orData is created only when at least one article was built. A file whose
                // products all fail returns 0 with orData null.
                if (listArtikel.Count > 0)
                {
                    orData = new AI_dorraTorDataExport();
                    orData.Artikeldaten = new AI_dorraTorArtikeldaten();
                    orData.Artikeldaten.Artikel = listArtikel.ToArray();

                    orData.GeloeschteArtikel = new AI_dorraTorGeloeschteArtikel();
                    orData.GeloeschteArtikel.Artikel = listArtikelLoeschen.ToArray();

                    orData.dorraTor = "0100";
                    orData.Datum = "";
                    orData.Zeit = "";
                    // Update is "1" for a delta catalogue and "0" for a full one. The header date
                    // and time are left empty.
                    orData.Update = ((PRODUCTDATA)this.m_TradebyteData.Item).type == PRODUCTDATAType.delta ? "1" : "0";

                    orData.ShopDaten = new AI_dorraTorDaten();
                    orData.ShopDaten.OR_Firma = strUebergabeFirma;
                }
            }

            // For a delta catalogue, stock entries not consumed by built articles are written
            // straight to the branch stock. Stock of built sizes travels inside orData instead.
            // Full catalogues skip this step.
            if (((PRODUCTDATA)this.m_TradebyteData.Item).type == PRODUCTDATAType.delta && slistA_NR_Stock.Count > 0)
            {
                setzeBestand(strUebergabeFirma, strFilialNrHis, slistA_NR_Stock, false, strORProtokoll, ref wait);
            }

            return 0;
        }

        /// <summary>
        /// Builds one AI_dorraTorArtikel from the product's articles whose Fab.Art.Nr. equals
        /// strFabrikArtikelNrImport and, when strFarbeImport is not null, whose Farbe equals it.
        /// The article is added to listArtikel when at least one size survives. Failures in
        /// activity, brand, season or product group add P_NR_EXTERNAL to listHArtikelNrMitFehler
        /// and return; size-level failures drop only that size. Stock of used sizes is removed from
        /// slistA_NR_Stock.
        /// </summary>
        private void get_dorraTorArtikel(ref PRODUCT oTBProduct,
                                              ref List<AI_dorraTorArtikel> listArtikel,
                                              ref SortedList<string, uint> slistA_NR_Stock,
                                              ref List<string> listHArtikelNrMitFehler,
                                              string strORProtokoll,
                                              string strFabrikArtikelNrImport,
                                              string strFarbeImport)
        {
            string strFabrikArtikelNr;
            string strEASWarengruppenNr;

            AI_dorraTorArtikel oArtikel = new AI_dorraTorArtikel();

            List<AI_dorraTorArtikelCustProperty> listArtikelCustProperty = new List<AI_dorraTorArtikelCustProperty>();
            List<AI_dorraTorArtikelKategorie> listKategorien = new List<AI_dorraTorArtikelKategorie>();
            List<AI_dorraTorArtikelVKPreis> listArtikelVKPreise = new List<AI_dorraTorArtikelVKPreis>();
            List<AI_dorraTorArtikelBestand> listArtikelBestand = new List<AI_dorraTorArtikelBestand>();


            if (strFarbeImport != null)
            {
                // A colour-split product gets the colour appended. For example, P_NR_EXTERNAL 4711
                // with colour 090 gives 4711_090, so each colour becomes its own article number.
                oArtikel.ArtikelNr = string.Format(@"{0}_{1}", oTBProduct.P_NR_EXTERNAL, strFarbeImport);
            }
            else
            {
                oArtikel.ArtikelNr = oTBProduct.P_NR_EXTERNAL;
            }



            // A product without P_ACTIVEDATA, or whose cast fails, is a product-level error and is
            // not written to the protocol.
            P_ACTIVEDATA oP_ACTIVEDATA = getACTIVEDATA(ref oTBProduct);
            if (oP_ACTIVEDATA != null)
            {
                // -1 marks that no entry for the configured channel was found. That value, and any
                // other value outside 0 and 1, stops the product.
                oArtikel.iAktiv = -1;

                foreach (P_ACTIVEDATAP_ACTIVE oPACTIVEDATAP_ACTIVE in oP_ACTIVEDATA.P_ACTIVE)
                {
                    if (oPACTIVEDATAP_ACTIVE.channel == this.m_strTradebyte_Subchannel_XMLChannel)
                    {
                        oArtikel.iAktiv = (int)oPACTIVEDATAP_ACTIVE.Value;
                        break;
                    }
                }

                if (oArtikel.iAktiv < 0 || oArtikel.iAktiv > 1)
                {
                    listHArtikelNrMitFehler.Add(oTBProduct.P_NR_EXTERNAL);
                    return;
                }
            }
            else
            {
                listHArtikelNrMitFehler.Add(oTBProduct.P_NR_EXTERNAL);
                return;
            }

            // Name and description are set only when found in the configured language, and both
            // are stored under language code 00.
            string P_NAME = getP_NAME(ref oTBProduct, m_strTradebyte_Subchannel_XMLLang);
            if (P_NAME != string.Empty)
            {
                oArtikel.Kurzbeschreibungen = new AI_dorraTorArtikelKurzbeschreibungen();
                oArtikel.Kurzbeschreibungen.Kurzbeschreibung = new AI_dorraTorArtikelKurzbeschreibung[1];
                oArtikel.Kurzbeschreibungen.Kurzbeschreibung[0] = new AI_dorraTorArtikelKurzbeschreibung();
                oArtikel.Kurzbeschreibungen.Kurzbeschreibung[0].Sprache = "00";
                oArtikel.Kurzbeschreibungen.Kurzbeschreibung[0].Text = P_NAME;
            }

            string P_TEXT = getP_TEXT(ref oTBProduct, m_strTradebyte_Subchannel_XMLLang);
            if (P_TEXT != string.Empty)
            {
                oArtikel.Beschreibungen = new AI_dorraTorArtikelBeschreibungen();
                oArtikel.Beschreibungen.Beschreibung = new AI_dorraTorArtikelBeschreibung[1];
                oArtikel.Beschreibungen.Beschreibung[0] = new AI_dorraTorArtikelBeschreibung();
                oArtikel.Beschreibungen.Beschreibung[0].Sprache = "00";
                oArtikel.Beschreibungen.Beschreibung[0].Text = P_TEXT;
            }

            // The brand text is the key or the name depending on its identifier, and empty for id.
            // An empty brand stops the product.
            string P_BRAND = getP_BRAND(ref oTBProduct);
            if (P_BRAND == string.Empty)
            {
                DBCode.Write_Prot(string.Format("ProduktNr {0} / {1} wird übersprungen, da der Hersteller nicht ermittelt werden konnte.", oTBProduct.P_NR, oTBProduct.P_NR_EXTERNAL), strORProtokoll, true);
                listHArtikelNrMitFehler.Add(oTBProduct.P_NR_EXTERNAL);
                return;
            }
            else
            {
                // The brand is registered with an empty GLN before the supplier lookup. A brand
                // without a valid supplier or GLN therefore keeps the empty value and is rejected
                // on every later product without another lookup.
                if (!m_slistBrandGLN.ContainsKey(P_BRAND))
                {
                    m_slistBrandGLN.Add(P_BRAND, "");
                    using (AI_Lieferant oLieferant = AI_Lieferant.getObject(P_BRAND))
                    {
                        if (oLieferant.istGueltig())
                        {
                            m_slistBrandGLN[P_BRAND] = oLieferant.getILN();
                        }
                    }
                }

                if (m_slistBrandGLN[P_BRAND] == string.Empty)
                {
                    DBCode.Write_Prot(string.Format("ProduktNr {0} / {1} wird übersprungen, da der Hersteller {2} ungültig ist oder keine GLN zugeordnet hat.", oTBProduct.P_NR, oTBProduct.P_NR_EXTERNAL, P_BRAND), strORProtokoll, true);
                    listHArtikelNrMitFehler.Add(oTBProduct.P_NR_EXTERNAL);
                    return;
                }

                oArtikel.HerstellerNr = P_BRAND;
                oArtikel.HerstellerGLN = m_slistBrandGLN[P_BRAND];
            }


            // getP_TAGS keeps the first value of each tag key. Saisons and Weiten are handled by
            // name, and other numeric keys become custom properties.
            SortedList<string, string> tagDictionary = getP_TAGS(ref oTBProduct);
            if (tagDictionary != null)
            {
                foreach (KeyValuePair<string, string> tag in tagDictionary)
                {
                    string strKey = tag.Key;
                    string strValue = tag.Value;
                    // Tags with an empty key or value are ignored.
                    if (strKey != string.Empty && strValue != string.Empty)
                    {
                        switch (strKey)
                        {
                            // A numeric season that AI_Saison reports as valid becomes STDSaison.
                            // Non-numeric or invalid values leave it unset, which stops the
                            // product after the tag loop.
                            case "Saisons":
                                {
                                    int iSaison;
                                    if (!int.TryParse(strValue, out iSaison))
                                    {
                                        // Inside the switch, continue moves on to the next tag, so
                                        // handled tags never reach the custom-property branch.
                                        continue;
                                    }
                                    if (!m_slistSaisonOK.ContainsKey(iSaison))
                                    {
                                        using (AI_Saison oSaison = AI_Saison.getObject(iSaison))
                                        {
                                            m_slistSaisonOK.Add(iSaison, oSaison.istGueltig());
                                        }
                                    }
                                    if (!m_slistSaisonOK[iSaison])
                                    {
                                        continue;
                                    }
                                    oArtikel.STDSaison = iSaison.ToString();
                                    continue;
                                }

                            // A value is accepted when 0 <= value < m_iAnzFarben. For example,
                            // with a limit of 4, "3" is kept and "4" is dropped. A rejected value
                            // leaves STDWeite unset without stopping the product.
                            case "Weiten":
                                {
                                    int iWeite;
                                    if ((!int.TryParse(strValue, out iWeite)) || iWeite < 0 || iWeite >= this.m_iAnzFarben)
                                    {
                                        continue;
                                    }
                                    oArtikel.STDWeite = iWeite.ToString();
                                    continue;
                                }
                        }
                        // Any other key made only of digits is a custom-property number. Keys with
                        // other characters are ignored.
                        if (m_RegexNumeric.IsMatch(strKey))
                        {
                            int iCustPropNr;
                            if (int.TryParse(strKey, out iCustPropNr))
                            {
                                // For example, key "7" with a 3-digit DEFPROPS ID gives "007",
                                // which is both the cache key and the seek key.
                                string strKeyCustPropDefinition = string.Format(m_strFormatStringDEFPROPS_ID, iCustPropNr);
                                if (!m_slistCustPropDefinition.ContainsKey(strKeyCustPropDefinition))
                                {
                                    // null is stored first so that a missing definition is not
                                    // looked up again. Tags without a definition are ignored
                                    // below.
                                    m_slistCustPropDefinition.Add(strKeyCustPropDefinition, null);
                                    if (m_DEFPROPS.HISSeek(strKeyCustPropDefinition) == DBCode.__r4success)
                                    {
                                        m_slistCustPropDefinition[strKeyCustPropDefinition] = AI_CustPropertyDefinitionNet.holeCustPropertyDefinition(ref this.m_DEFPROPS, ref this.m_DEFCOLLS);
                                    }
                                }
                                // Only list-based definitions with a non-blank ListID are mapped.
                                // Tags for other definitions are dropped.
                                if (m_slistCustPropDefinition[strKeyCustPropDefinition] != null && m_slistCustPropDefinition[strKeyCustPropDefinition].MitListe && m_slistCustPropDefinition[strKeyCustPropDefinition].ListID.Trim() != string.Empty)
                                {
                                    string strKeyCustProp = "";
                                    switch (m_slistCustPropDefinition[strKeyCustPropDefinition].DataType)
                                    {
                                        case AI_Artikel.CUSTPROP_DATATYPE_NET.CUSTPROP_DATATYPE_ALPHA:
                                            // Alphanumeric values are right-padded with spaces to
                                            // the KEY width. For example, "RED" with width 5 gives
                                            // "RED  ".
                                            strKeyCustProp = strValue.PadRight(m_iLaengeCUSTPROP_KEY);
                                            break;

                                        case AI_Artikel.CUSTPROP_DATATYPE_NET.CUSTPROP_DATATYPE_NUM:
                                            int iCustPropValue;
                                            // Numeric values are zero-padded to the KEY width. A
                                            // non-numeric value leaves the key empty, and the tag
                                            // is dropped.
                                            if (int.TryParse(strValue, out iCustPropValue))
                                            {
                                                strKeyCustProp = string.Format(m_strFormatStringCUSTPROP_KEY, iCustPropValue);
                                            }
                                            break;

                                    }

                                    if (strKeyCustProp != string.Empty)
                                    {
                                        if (!m_slistCustPropValueText.ContainsKey(strKeyCustPropDefinition))
                                        {
                                            m_slistCustPropValueText.Add(strKeyCustPropDefinition, new SortedList<string, string>());
                                        }
                                        if (!m_slistCustPropValueText[strKeyCustPropDefinition].ContainsKey(strKeyCustProp))
                                        {
                                            // CUSTPROP is keyed by the padded ListID directly
                                            // followed by the padded value key. For example,
                                            // ListID 12 with ID width 4 and value 5 with KEY width
                                            // 3 give "0012" + "005".
                                            string strKeyCustProp2 = string.Format(m_strFormatStringCUSTPROP_ID, Convert.ToInt32(m_slistCustPropDefinition[strKeyCustPropDefinition].ListID));

                                            // null is stored before the seek so that a missing
                                            // value is not looked up again for later products.
                                            m_slistCustPropValueText[strKeyCustPropDefinition].Add(strKeyCustProp, null);
                                            if (m_CUSTPROP.HISSeek(strKeyCustProp2 + strKeyCustProp) == DBCode.__r4success)
                                            {
                                                m_slistCustPropValueText[strKeyCustPropDefinition][strKeyCustProp] = m_CUSTPROP.GetTrim("VALUE");
                                            }
                                        }
                                        // Only values with stored text become a custom property.
                                        // The padded key goes to Value1 and the text to Value2.
                                        if (m_slistCustPropValueText[strKeyCustPropDefinition][strKeyCustProp] != null && m_slistCustPropValueText[strKeyCustPropDefinition][strKeyCustProp] != string.Empty)
                                        {
                                            AI_dorraTorArtikelCustProperty oCustProperty = new AI_dorraTorArtikelCustProperty();
                                            oCustProperty.ID = strKeyCustPropDefinition;
                                            oCustProperty.Value1 = strKeyCustProp;
                                            oCustProperty.Value2 = m_slistCustPropValueText[strKeyCustPropDefinition][strKeyCustProp];
                                            listArtikelCustProperty.Add(oCustProperty);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            if (listArtikelCustProperty.Count != 0)
            {
                oArtikel.Custproperties = new AI_dorraTorArtikelCustProperties();
                oArtikel.Custproperties.CustProperty = listArtikelCustProperty.ToArray();
            }


            // A season is required. Without a valid Saisons tag the product is logged, marked as
            // an error and skipped.
            if (oArtikel.STDSaison == null || oArtikel.STDSaison == string.Empty)
            {
                DBCode.Write_Prot(string.Format("ProduktNr {0} / {1} wird übersprungen, da die Saison nicht ermittelt werden konnte.", oTBProduct.P_NR, oTBProduct.P_NR_EXTERNAL), strORProtokoll, true);
                listHArtikelNrMitFehler.Add(oTBProduct.P_NR_EXTERNAL);
                return;
            }

            // Image entries of P_MEDIADATA become BilderURL, and other media types are ignored.
            // When the product has no images, the first accepted article's media is used further
            // down instead.
            typeMediaRef[] oP_MEDIADATA = getP_MEDIADATA(ref oTBProduct);
            if (oP_MEDIADATA != null)
            {
                List<AI_dorraTorArtikelBildURL> listBildURL = new List<AI_dorraTorArtikelBildURL>();
                for (int i = 0; i < oP_MEDIADATA.Length; i++)
                {
                    typeMediaRef oTBMedia = oP_MEDIADATA[i];
                    if (oTBMedia.type == "image")
                    {
                        AI_dorraTorArtikelBildURL oBildURL = new AI_dorraTorArtikelBildURL();
                        oBildURL.Sortierung = oTBMedia.sort;
                        oBildURL.OriginalName = oTBMedia.origname;
                        oBildURL.URL = oTBMedia.Value;
                        listBildURL.Add(oBildURL);
                    }
                    if (listBildURL.Count > 0)
                    {
                        oArtikel.BilderURLSpecified = true;
                        oArtikel.BilderURL = new AI_dorraTorBilderURL();
                        oArtikel.BilderURL.BildURL = listBildURL.ToArray();
                    }
                }
            }

            // The cyvimex_structure category key is read as "categories:group". For example,
            // "101,205:42" gives shop categories 101 and 205 and group 42. A key without a colon
            // sets no group, so the product is stopped below.
            string strP_CATEGORIES_cyvimex_structure = getP_CATEGORIES(ref oTBProduct, "cyvimex_structure");
            if (strP_CATEGORIES_cyvimex_structure != string.Empty && strP_CATEGORIES_cyvimex_structure.Contains(":"))
            {
                string strKategorien = strP_CATEGORIES_cyvimex_structure.Substring(0, strP_CATEGORIES_cyvimex_structure.IndexOf(":"));
                // Empty entries are removed by the split, and non-numeric ones are skipped without
                // a log entry.
                foreach (string vstrKategorieNr in strKategorien.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    if (int.TryParse(vstrKategorieNr, out int iKategorieNr))
                    {
                        if (!m_slistISKategorieOK.ContainsKey(iKategorieNr))
                        {
                            // Existence is cached per number. The seek key is the number
                            // zero-padded to the NUMMER width.
                            m_slistISKategorieOK.Add(iKategorieNr, m_ISHOPKAT.HISSeek(string.Format(m_strFormatStringISHOPKAT_NUMMER, iKategorieNr)) == DBCode.__r4success);
                        }
                        if (m_slistISKategorieOK[iKategorieNr])
                        {
                            AI_dorraTorArtikelKategorie oKategorie = new AI_dorraTorArtikelKategorie();
                            // Accepted categories are numbered from 1 in the order they appear in
                            // the key.
                            oKategorie.Index = (listKategorien.Count + 1).ToString();
                            oKategorie.KategorieNr = iKategorieNr.ToString();
                            listKategorien.Add(oKategorie);
                        }
                    }
                }

                if (listKategorien.Count != 0)
                {
                    oArtikel.Kategorien = new AI_dorraTorArtikelKategorien();
                    oArtikel.Kategorien.Kategorie = listKategorien.ToArray();
                }

                // With m_iLenWG 4, "42" becomes "0042". PadLeft does not shorten a longer value.
                strEASWarengruppenNr = strP_CATEGORIES_cyvimex_structure.Substring(strP_CATEGORIES_cyvimex_structure.IndexOf(":") + 1).PadLeft(m_iLenWG, '0');
                if (!m_slistWarengruppeOK.ContainsKey(strEASWarengruppenNr))
                {
                    using (AI_Warengruppe oWarengruppe = AI_Warengruppe.getObject(strEASWarengruppenNr))
                    {
                        // A product group counts as valid when its text is not blank.
                        m_slistWarengruppeOK.Add(strEASWarengruppenNr, !string.IsNullOrWhiteSpace(oWarengruppe.getText()));
                    }
                }
                if (m_slistWarengruppeOK[strEASWarengruppenNr])
                {
                    oArtikel.EASWarengruppenNr = strEASWarengruppenNr;
                }
            }

            // A product group is required. A missing or invalid group stops the product.
            if (oArtikel.EASWarengruppenNr == null || oArtikel.EASWarengruppenNr == string.Empty)
            {
                DBCode.Write_Prot(string.Format("ProduktNr {0} / {1} wird übersprungen, da die Warengruppe nicht ermittelt werden konnte.", oTBProduct.P_NR, oTBProduct.P_NR_EXTERNAL), strORProtokoll, true);
                listHArtikelNrMitFehler.Add(oTBProduct.P_NR_EXTERNAL);
                return;
            }


            // Artikeldaten

            bool bArtikelvorhanden = true;

            // Articles are read again from the product. The caller has already checked that the
            // array is not empty.
            ARTICLE[] oTBArticles = getARTICLEDATA(ref oTBProduct);
            // Counts articles that passed the colour checks. The first of them fixes Fab.Art.Nr.,
            // EAS colour and fallback images, and the count also numbers GrIndex.
            int iArtikelCount = 0;
            foreach (ARTICLE oTBArticleItem in oTBArticles)
            {
                ARTICLE oTBArticle = oTBArticleItem;
                switch (m_iModusFabArtNr)
                {
                    case 1:
                        strFabrikArtikelNr = oTBArticle.A_PROD_NR;
                        break;

                    default:
                        strFabrikArtikelNr = getA_COMPONENTDATA(ref oTBArticle, "Fab.Art.Nr.", m_strTradebyte_Subchannel_XMLLang);
                        break;
                }
                // Articles belonging to another Fab.Art.Nr. group are left to the call made for
                // that group.
                if ((strFabrikArtikelNrImport != null) && (strFabrikArtikelNr != strFabrikArtikelNrImport))
                {
                    continue;
                }

                string strFarbe = getA_VARIANTDATA(ref oTBArticle, "Farbe", m_strTradebyte_Subchannel_XMLLang);
                // Filters by colour only for colour groups. The "#" group passes null and keeps
                // every article.
                if (strFarbeImport != null)
                {
                    if (strFarbe != strFarbeImport)
                    {
                        continue;
                    }
                }

                AI_dorraTorArtikelVKPreis oVKPreis = new AI_dorraTorArtikelVKPreis();
                AI_dorraTorArtikelBestand oArtikelBestand = new AI_dorraTorArtikelBestand();


                // The size-level article number must come from the A_ARTICLE_ID choice of the
                // article item. It is also the key into the stock list.
                if ((int)oTBArticle.ItemElementName == (int)typeA_ITEMS.A_ARTICLE_ID && oTBArticle.Item != null && oTBArticle.Item != string.Empty)
                {
                    oVKPreis.ArtikelNrGroesse = oTBArticle.Item;
                }
                else
                {
                    DBCode.Write_Prot(string.Format("ArtikelId {0} aus ProduktNr {1} / {2} wird übersprungen, da keine größenbezogene ArtikelNr ermittelt werden konnte.", oTBArticle.A_ID, oTBProduct.P_NR, oTBProduct.P_NR_EXTERNAL), strORProtokoll, true);
                    continue;
                }


                // Only 13-character EANs are accepted. A rejected size also has its stock entry
                // removed, so that entry is not written later as leftover delta stock.
                if (oTBArticle.A_EAN != null && oTBArticle.A_EAN != string.Empty && oTBArticle.A_EAN.Length == 13)
                {
                    oVKPreis.EAN = oTBArticle.A_EAN;
                    oArtikelBestand.EAN = oVKPreis.EAN;
                }
                else
                {
                    DBCode.Write_Prot(string.Format("ArtikelNr {0} aus ProduktNr {1} / {2} wird übersprungen, da keine gültige EAN ermittelt werden konnte (EAN leer oder Länge ungleich 13).", oTBArticle.Item, oTBProduct.P_NR, oTBProduct.P_NR_EXTERNAL), strORProtokoll, true);
                    if (slistA_NR_Stock.ContainsKey(oVKPreis.ArtikelNrGroesse))
                    {
                        slistA_NR_Stock.Remove(oVKPreis.ArtikelNrGroesse);
                    }
                    continue;
                }


                string strColor = "";
                foreach (ARTICLEA_TAG atag in oTBArticle.A_TAGS ?? Enumerable.Empty<ARTICLEA_TAG>())
                {
                    if (atag.identifier == typeIdentifier.name && atag.key == "Farbe")
                    {
                        // Only the first value of the "Farbe" tag is used. Missing A_TAGS give no
                        // colour, so the article is skipped.
                        strColor = atag.VALUES[0].key;
                        break;
                    }
                }
                if (strColor == string.Empty)
                {
                    DBCode.Write_Prot(string.Format("ArtikelNr {0} aus ProduktNr {1} / {2} wird übersprungen, keine EAS-Farbe ermittelt werden konnte.", oTBArticle.Item, oTBProduct.P_NR, oTBProduct.P_NR_EXTERNAL, strFabrikArtikelNr, oArtikel.FabrikArtikelNr), strORProtokoll, true);
                    continue;
                }

                // The first article to reach this point fixes Fab.Art.Nr. and EAS colour for the
                // whole article, and later articles must match both.
                if (iArtikelCount == 0)
                {
                    oArtikel.FabrikArtikelNr = strFabrikArtikelNr;
                    oArtikel.EASFarbeNr = strColor;

                    // Article media are used only as a fallback when the product itself supplied
                    // no images.
                    if (oArtikel.BilderURL == null && oTBArticle.A_MEDIADATA != null)
                    {
                        List<AI_dorraTorArtikelBildURL> listBildURL = new List<AI_dorraTorArtikelBildURL>();
                        for (int i = 0; i < oTBArticle.A_MEDIADATA.Length; i++)
                        {
                            typeMediaRef oTBMedia = oTBArticle.A_MEDIADATA[i];
                            if (oTBMedia.type == "image")
                            {
                                AI_dorraTorArtikelBildURL oBildURL = new AI_dorraTorArtikelBildURL();
                                oBildURL.Sortierung = oTBMedia.sort;
                                oBildURL.OriginalName = oTBMedia.origname;
                                oBildURL.URL = oTBMedia.Value;
                                listBildURL.Add(oBildURL);
                            }
                            if (listBildURL.Count > 0)
                            {
                                oArtikel.BilderURLSpecified = true;
                                oArtikel.BilderURL = new AI_dorraTorBilderURL();
                                oArtikel.BilderURL.BildURL = listBildURL.ToArray();
                            }
                        }
                    }
                }
                else
                {
                    // Fab.Art.Nr. is compared only when no group filter was given. With a filter,
                    // the check at the top of the loop has already ensured equality.
                    if (strFabrikArtikelNrImport == null && strFabrikArtikelNr != oArtikel.FabrikArtikelNr)
                    {
                        DBCode.Write_Prot(string.Format("ArtikelNr {0} aus ProduktNr {1} / {2} wird übersprungen, da die Fab.Art.Nr {3} abweichend ist von {4}).", oTBArticle.Item, oTBProduct.P_NR, oTBProduct.P_NR_EXTERNAL, strFabrikArtikelNr, oArtikel.FabrikArtikelNr), strORProtokoll, true);
                        continue;
                    }
                    if (strColor != oArtikel.EASFarbeNr)
                    {
                        DBCode.Write_Prot(string.Format("ArtikelNr {0} aus ProduktNr {1} / {2} wird übersprungen, da die EAS-FarbeNr {3} abweichend ist von {4}).", oTBArticle.Item, oTBProduct.P_NR, oTBProduct.P_NR_EXTERNAL, strColor, oArtikel.EASFarbeNr), strORProtokoll, true);
                        continue;
                    }
                }

                // The size index is the running count with two digits, for example "03" for the
                // third. The size text is the first value of the Schuhgrößen tag.
                if (oTBArticle.A_TAGS != null)
                {
                    iArtikelCount++;
                    string strGroessenindex = string.Format("{0:D02}", iArtikelCount);
                    foreach (ARTICLEA_TAG atag in oTBArticle.A_TAGS)
                    {
                        if (atag.identifier == typeIdentifier.name && atag.key == "Schuhgrößen")
                        {
                            string strGroesse = atag.VALUES[0].key;
                            oVKPreis.GrIndex = strGroessenindex;
                            oArtikelBestand.GrIndex = strGroessenindex;
                            oVKPreis.Groesse = strGroesse;
                            oArtikelBestand.GrTxt = strGroesse;
                            break;
                        }
                    }
                }

                // An article without a Schuhgrößen tag is skipped. The count has already advanced,
                // so its index number is not reused, and the size sort below renumbers only when a
                // size order matches.
                if (oVKPreis.GrIndex == null || oVKPreis.GrIndex == string.Empty || oVKPreis.Groesse == null || oVKPreis.Groesse == string.Empty)
                {
                    DBCode.Write_Prot(string.Format("ArtikelNr {0} aus ProduktNr {1} / {2} wird übersprungen, da der Größenindex und/oder die Größe nicht ermittelt werden konnte.", oTBArticle.Item, oTBProduct.P_NR, oTBProduct.P_NR_EXTERNAL), strORProtokoll, true);
                    continue;
                }

                // Only the first price entry for the configured channel is examined. A zero A_UVP
                // or no entry for the channel skips the size. The UVP is written with two decimals
                // in the current culture, for example 89.9 gives 89.90 or 89,90, as both VK1 and
                // VKPreis in EUR.
                if (oTBArticle.A_PRICEDATA != null && oTBArticle.A_PRICEDATA.Items != null && oTBArticle.A_PRICEDATA.Items.Count() > 0)
                {
                    bool bFound = false;
                    foreach (A_PRICEDATAA_PRICE oA_PRICE in oTBArticle.A_PRICEDATA.Items)
                    {
                        if (oA_PRICE.channel == this.m_strTradebyte_Subchannel_XMLChannel)
                        {
                            if (oA_PRICE.A_UVP != 0m)
                            {
                                bFound = true;
                                oVKPreis.VK1 = string.Format("{0:0.00}", oA_PRICE.A_UVP);
                                oVKPreis.VKPreis = string.Format("{0:0.00}", oA_PRICE.A_UVP);
                                oVKPreis.Waehrung = "EUR";
                            }
                            break;
                        }
                    }
                    if (!bFound)
                    {
                        DBCode.Write_Prot(string.Format("ArtikelNr {0} aus ProduktNr {1} / {2} wird übersprungen, da der VK-Preis nicht ermittelt werden konnte.", oTBArticle.Item, oTBProduct.P_NR, oTBProduct.P_NR_EXTERNAL), strORProtokoll, true);
                        continue;
                    }
                }
                else
                {
                    DBCode.Write_Prot(string.Format("ArtikelNr {0} aus ProduktNr {1} / {2} wird übersprungen, da kein VK-Preis übergeben wurde.", oTBArticle.Item, oTBProduct.P_NR, oTBProduct.P_NR_EXTERNAL), strORProtokoll, true);
                    continue;
                }


                // The size's quantity moves from the shared list into this article. A size without
                // a stock entry gets 0.
                if (slistA_NR_Stock.ContainsKey(oVKPreis.ArtikelNrGroesse))
                {
                    oArtikelBestand.Menge = slistA_NR_Stock[oVKPreis.ArtikelNrGroesse];
                    slistA_NR_Stock.Remove(oVKPreis.ArtikelNrGroesse);
                }
                else
                {
                    oArtikelBestand.Menge = 0;
                }

                listArtikelVKPreise.Add(oVKPreis);
                listArtikelBestand.Add(oArtikelBestand);
            }

            // The article is added only if at least one size survived. Otherwise nothing is added,
            // and the product is not marked as an error.
            bArtikelvorhanden = bArtikelvorhanden && listArtikelVKPreise.Count > 0 && listArtikelBestand.Count > 0;

            if (bArtikelvorhanden)
            {
                oArtikel.VKPreise = new AI_dorraTorArtikelVKPreise();
                oArtikel.VKPreise.VKPreis = listArtikelVKPreise.ToArray();

                oArtikel.BestaendeFilialen = new AI_dorraTorArtikelBestaendeFilialen();
                oArtikel.BestaendeFilialen.BestandFiliale = new AI_dorraTorArtikelBestandFiliale[1];
                oArtikel.BestaendeFilialen.BestandFiliale[0] = new AI_dorraTorArtikelBestandFiliale();
                // All stock of the article is filed under the single dealer branch.
                oArtikel.BestaendeFilialen.BestandFiliale[0].Filiale = this.m_strOrHaendlerFiliale;
                oArtikel.BestaendeFilialen.BestandFiliale[0].Bestand = listArtikelBestand.ToArray();

                int iWorkingIndex;
                string[] strGroessenreihenfolge;
                int iAnzGroessenIst = oArtikel.VKPreise.VKPreis.Length;
                // Size orders are tried in key order. The first one that contains every size text
                // of this article reorders prices and stock. If none matches, sizes keep their
                // file order and running GrIndex.
                foreach (int iIndex in m_slistGroessengangSortPruefung.Keys)
                {
                    strGroessenreihenfolge = m_slistGroessengangSortPruefung[iIndex];
                    if (strGroessenreihenfolge != null && strGroessenreihenfolge.Length > 0)
                    {
                        bool bAlleVorhanden = true;
                        for (iWorkingIndex = 0; iWorkingIndex < iAnzGroessenIst; iWorkingIndex++)
                        {
                            if (!strGroessenreihenfolge.Contains(oArtikel.VKPreise.VKPreis[iWorkingIndex].Groesse))
                            {
                                bAlleVorhanden = false;
                                break;
                            }
                        }
                        if (bAlleVorhanden)
                        {
                            // vsortIndex[i] is the target position of the i-th size. For example,
                            // the order [38, 39, 40] with sizes [40, 38, 39] gives vsortIndex [2,
                            // 0, 1].
                            int[] vsortIndex = new int[iAnzGroessenIst];
                            iWorkingIndex = 0;
                            foreach (string strGroesse in strGroessenreihenfolge)
                            {
                                for (int i = 0; i < iAnzGroessenIst; i++)
                                {
                                    if (oArtikel.VKPreise.VKPreis[i].Groesse == strGroesse)
                                    {
                                        vsortIndex[i] = iWorkingIndex;	// sort-Index in 0-Basis
                                        iWorkingIndex++;
                                        break;
                                    }
                                }
                            }

                            // Entries are copied first so that moving them in place does not
                            // overwrite any not yet moved. GrIndex is then set to target position
                            // + 1, giving 01, 02, 03 in sorted order.
                            AI_dorraTorArtikelVKPreis[] oTempGroessengang = new AI_dorraTorArtikelVKPreis[iAnzGroessenIst];
                            for (iWorkingIndex = 0; iWorkingIndex < iAnzGroessenIst; iWorkingIndex++)
                            {
                                oTempGroessengang[iWorkingIndex] = oArtikel.VKPreise.VKPreis[iWorkingIndex];
                            }
                            for (iWorkingIndex = 0; iWorkingIndex < iAnzGroessenIst; iWorkingIndex++)
                            {
                                oArtikel.VKPreise.VKPreis[vsortIndex[iWorkingIndex]] = oTempGroessengang[iWorkingIndex];
                                oArtikel.VKPreise.VKPreis[vsortIndex[iWorkingIndex]].GrIndex = string.Format("{0:D02}", vsortIndex[iWorkingIndex] + 1);
                            }

                            // Stock entries are moved with the same vsortIndex so that each stays
                            // at the same position as its price entry.
                            AI_dorraTorArtikelBestand[] oTempBestand = new AI_dorraTorArtikelBestand[iAnzGroessenIst];
                            for (iWorkingIndex = 0; iWorkingIndex < iAnzGroessenIst; iWorkingIndex++)
                            {
                                oTempBestand[iWorkingIndex] = oArtikel.BestaendeFilialen.BestandFiliale[0].Bestand[iWorkingIndex];
                                oTempBestand[iWorkingIndex].GrIndex = string.Format("{0:D02}", iWorkingIndex + 1);
                            }
                            for (iWorkingIndex = 0; iWorkingIndex < iAnzGroessenIst; iWorkingIndex++)
                            {
                                oArtikel.BestaendeFilialen.BestandFiliale[0].Bestand[vsortIndex[iWorkingIndex]] = oTempBestand[iWorkingIndex];
                                oArtikel.BestaendeFilialen.BestandFiliale[0].Bestand[vsortIndex[iWorkingIndex]].GrIndex = string.Format("{0:D02}", vsortIndex[iWorkingIndex] + 1);
                            }

                            // Only the first matching size order is applied.
                            break;
                        }
                    }
                }


                listArtikel.Add(oArtikel);
            }
        }

        #region Getter TBCAT

        /// <summary>
        /// A product holds the parallel arrays Items and ItemsElementName. This returns the first
        /// item whose element name matches the requested choice, or null when there is none.
        /// Callers cast the result, and their try blocks catch failed casts.
        /// </summary>
        private object getProductItem(ref PRODUCT oTBProduct, ItemsChoiceType4 iChoiceType)
        {
            object objRet = null;

            if (oTBProduct.Items != null && oTBProduct.Items.Count() > 0)
            {
                for (int i = 0; i < oTBProduct.Items.Count(); i++)
                {
                    if (oTBProduct.ItemsElementName[i] == iChoiceType)
                    {
                        objRet = oTBProduct.Items[i];
                        break;
                    }
                }
            }

            return objRet;
        }

        /// <summary>
        /// Returns the value whose lang equals strLang, using x-default when no language is given.
        /// When nothing matches, the result is an empty string; there is no fallback to x-default
        /// for a missing language.
        /// </summary>
        private string type255StringNotNullOrTrans_getValue(type255StringNotNullOrTrans o255StringNotNullOrTrans, string strLang = "")
        {
            string strRet = @"";
            if (strLang == null || strLang == string.Empty)
            {
                strLang = @"x-default";
            }

            if (o255StringNotNullOrTrans != null)
            {
                if (o255StringNotNullOrTrans.VALUE != null)
                {
                    foreach (type255StringNotNullOrTransVALUE oVALUE in o255StringNotNullOrTrans.VALUE)
                    {
                        if (oVALUE.lang == strLang)
                        {
                            strRet = oVALUE.Value;
                            break;
                        }
                    }
                }
            }

            return strRet;
        }

        /// <summary>
        /// Same lookup as type255StringNotNullOrTrans_getValue, for the stringOrTrans type used by
        /// P_TEXT.
        /// </summary>
        private string stringOrTrans_getValue(stringOrTrans ostringOrTrans, string strLang = "")
        {
            string strRet = @"";
            if (strLang == null || strLang == string.Empty)
            {
                strLang = @"x-default";
            }

            if (ostringOrTrans != null)
            {
                if (ostringOrTrans.VALUE != null)
                {
                    foreach (stringOrTransVALUE oVALUE in ostringOrTrans.VALUE)
                    {
                        if (oVALUE.lang == strLang)
                        {
                            strRet = oVALUE.Value;
                            break;
                        }
                    }
                }
            }

            return strRet;
        }

        /// <summary>
        /// The brand text depends on the identifier: key gives key, name gives name, and id gives
        /// an empty string, which makes get_dorraTorArtikel reject the product.
        /// </summary>
        private string typeStringWithKey_getIdentifier(typeStringWithKey oStringWithKey)
        {
            string strRet = "";

            if (oStringWithKey != null)
            {
                switch (oStringWithKey.identifier)
                {
                    case typeIdentifier.id:
                        {
                            break;
                        }
                    case typeIdentifier.key:
                        {
                            strRet = oStringWithKey.key;
                            break;
                        }
                    case typeIdentifier.name:
                        {
                            strRet = oStringWithKey.name;
                            break;
                        }
                }
            }

            return strRet;
        }

        /// <summary>
        /// Looks up a P_COMPONENT by key and language. The result is empty when the component data
        /// or the key is absent.
        /// </summary>
        private string PRODUCTP_COMPONENTDATA_getValue(PRODUCTP_COMPONENTDATA oPRODUCTP_COMPONENTDATA, string strKey, string strLang = "")
        {
            string strRet = "";

            if (oPRODUCTP_COMPONENTDATA != null)
            {
                if (oPRODUCTP_COMPONENTDATA.P_COMPONENT != null)
                {
                    strRet = typeStringWithKeyOrTransArray_getValue(oPRODUCTP_COMPONENTDATA.P_COMPONENT, strKey, strLang);
                }
            }

            return strRet;
        }

        /// <summary>
        /// Finds the first entry whose key equals strKey and returns its value in strLang, or
        /// x-default when strLang is empty. The search stops at that first key match even if it has
        /// no value in the language, and then returns an empty string.
        /// </summary>
        private string typeStringWithKeyOrTransArray_getValue(typeStringWithKeyOrTrans[] vostringWithKeyOrTrans, string strKey, string strLang)
        {
            string strRet = "";

            if (strLang == null || strLang == string.Empty)
            {
                strLang = @"x-default";
            }

            if (vostringWithKeyOrTrans != null)
            {
                foreach (typeStringWithKeyOrTrans oC in vostringWithKeyOrTrans)
                {
                    if (oC.key == strKey)
                    {
                        if (oC.VALUE == null)
                        {
                            break;
                        }
                        foreach (typeStringWithKeyOrTransVALUE oV in oC.VALUE)
                        {
                            if (oV.lang == strLang)
                            {
                                strRet = oV.Value;
                                return strRet;
                            }
                        }
                        break;
                    }
                }
            }
            return strRet;
        }


        /// <summary>
        /// A missing item or a failed cast gives null, which get_dorraTorArtikel treats as a
        /// product-level error.
        /// </summary>
        private P_ACTIVEDATA getACTIVEDATA(ref PRODUCT oTBProduct)
        {
            P_ACTIVEDATA oRet;
            try
            {
                oRet = (P_ACTIVEDATA)getProductItem(ref oTBProduct, ItemsChoiceType4.P_ACTIVEDATA);
            }
            catch
            {
                oRet = null;
            }
            return oRet;
        }

        /// <summary>
        /// Like the other getters, this swallows exceptions and falls back to an empty string, so
        /// callers only test for empty.
        /// </summary>
        private string getP_NAME(ref PRODUCT oTBProduct, string strLang)
        {
            string strRet = "";
            try
            {
                strRet = type255StringNotNullOrTrans_getValue((type255StringNotNullOrTrans)getProductItem(ref oTBProduct, ItemsChoiceType4.P_NAME), strLang);
            }
            catch (Exception)
            {
            }
            return strRet;
        }

        private string getP_TEXT(ref PRODUCT oTBProduct, string strLang)
        {
            string strRet = "";
            try
            {
                strRet = stringOrTrans_getValue((stringOrTrans)getProductItem(ref oTBProduct, ItemsChoiceType4.P_TEXT), strLang);
            }
            catch (Exception)
            {
            }
            return strRet;
        }

        private string getP_BRAND(ref PRODUCT oTBProduct)
        {
            string strRet = "";
            try
            {
                strRet = typeStringWithKey_getIdentifier((typeStringWithKey)getProductItem(ref oTBProduct, ItemsChoiceType4.P_BRAND));
            }
            catch (Exception)
            {
            }
            return strRet;
        }

        private string getP_COMPONENTDATA(ref PRODUCT oTBProduct, string strKey)
        {
            string strRet = "";
            try
            {
                strRet = PRODUCTP_COMPONENTDATA_getValue((PRODUCTP_COMPONENTDATA)getProductItem(ref oTBProduct, ItemsChoiceType4.P_COMPONENTDATA), strKey, "");
            }
            catch (Exception)
            {
            }
            return strRet;
        }

        /// <summary>
        /// Keeps the first value of the first tag for each key, and later tags with the same key
        /// are ignored. If an exception occurs part way through, the tags read so far are still
        /// returned.
        /// </summary>
        private SortedList<string, string> getP_TAGS(ref PRODUCT oTBProduct)
        {
            SortedList<string, string> slistRet = new SortedList<string, string>();
            try
            {
                PRODUCTP_TAGS oTBP_TAGS = (PRODUCTP_TAGS)getProductItem(ref oTBProduct, ItemsChoiceType4.P_TAGS);
                if (oTBP_TAGS != null)
                {
                    foreach (PRODUCTP_TAGSP_TAG oTBP_TAG in oTBP_TAGS.P_TAG)
                    {
                        if (!slistRet.ContainsKey(oTBP_TAG.key))
                        {
                            slistRet.Add(oTBP_TAG.key, oTBP_TAG.VALUES[0].key);
                        }
                    }
                }
            }
            catch (Exception)
            {
            }
            return slistRet;
        }

        /// <summary>
        /// Returns the key of the last category whose type matches, or an empty string.
        /// </summary>
        private string getP_CATEGORIES(ref PRODUCT oTBProduct, string strType)
        {
            string strRet = "";
            try
            {
                P_CATEGORIES oP_CATEGORIES = (P_CATEGORIES)getProductItem(ref oTBProduct, ItemsChoiceType4.P_CATEGORIES);
                if (oP_CATEGORIES != null)
                {
                    foreach (P_CATEGORIESP_CATEGORY oTBP_CATEGORY in oP_CATEGORIES.P_CATEGORY)
                    {
                        if (oTBP_CATEGORY.type == strType)
                        {
                            strRet = oTBP_CATEGORY.key;
                        }
                    }
                }
            }
            catch (Exception)
            {
            }
            return strRet;
        }

        /// <summary>
        /// Null when there is no P_MEDIADATA, when it has no entries, or when the cast fails.
        /// </summary>
        private typeMediaRef[] getP_MEDIADATA(ref PRODUCT oTBProduct)
        {
            typeMediaRef[] oRets = null;
            try
            {
                P_MEDIADATA oTBP_MEDIADATA = (P_MEDIADATA)getProductItem(ref oTBProduct, ItemsChoiceType4.P_MEDIADATA);
                if (oTBP_MEDIADATA != null && oTBP_MEDIADATA.P_MEDIA.Length > 0)
                {
                    oRets = oTBP_MEDIADATA.P_MEDIA;
                }
            }
            catch (Exception)
            {
            }
            return oRets;
        }

        /// <summary>
        /// Returns the key of each variant field in file order. The list is empty, not null, when
        /// the fields are absent.
        /// </summary>
        private List<string> getP_VARIANTFIELDS(ref PRODUCT oTBProduct)
        {
            List<string> listRet = new List<string>();
            try
            {
                P_VARIANTFIELDS oTBP_VARIANTFIELDS = (P_VARIANTFIELDS)getProductItem(ref oTBProduct, ItemsChoiceType4.P_VARIANTFIELDS);
                if (oTBP_VARIANTFIELDS != null)
                {
                    foreach (typeStringWithKey oTBP_VARIANTFIELD in oTBP_VARIANTFIELDS.P_VARIANTFIELD)
                    {
                        listRet.Add(oTBP_VARIANTFIELD.key);
                    }
                }
            }
            catch (Exception)
            {
            }
            return listRet;
        }

        /// <summary>
        /// Null when the product has no ARTICLEDATA or the lookup fails. The caller tests for null
        /// and for an empty array.
        /// </summary>
        private ARTICLE[] getARTICLEDATA(ref PRODUCT oTBProduct)
        {
            try
            {
                ARTICLEDATA oTBP_ARTICLEDATA = (ARTICLEDATA)getProductItem(ref oTBProduct, ItemsChoiceType4.ARTICLEDATA);
                if (oTBP_ARTICLEDATA != null)
                {
                    return oTBP_ARTICLEDATA.ARTICLE;
                }
            }
            catch (Exception)
            {
            }
            return null;
        }

        /// <summary>
        /// Both article getters search their array by key and language and return an empty string
        /// on any failure.
        /// </summary>
        private string getA_COMPONENTDATA(ref ARTICLE oTBArticle, string strKey, string strLang)
        {
            string strRet = "";
            try
            {
                strRet = typeStringWithKeyOrTransArray_getValue(oTBArticle.A_COMPONENTDATA, strKey, strLang);
            }
            catch (Exception)
            {
            }
            return strRet;
        }

        private string getA_VARIANTDATA(ref ARTICLE oTBArticle, string strKey, string strLang)
        {
            string strRet = "";
            try
            {
                strRet = typeStringWithKeyOrTransArray_getValue(oTBArticle.A_VARIANTDATA, strKey, strLang);
            }
            catch (Exception)
            {
            }
            return strRet;
        }

        /// <summary>
        /// TBCAT und TBSTOCK per REST-API downloaden
        /// </summary>
        public static int downloadDataXML(bool bProducts,
                                            long iDeltaTimestampUTC,
                                            DateTime dtTimeStampDateiname,
                                            string strUebergabeFirma,
                                            string strORProtokoll)
        {
            // The INI path is resolved with the protocol name as passed, before an empty name is
            // replaced with the company's default protocol.
            string iniFile = GlobaleFunktionen.getIniDatei_HisImport("", strORProtokoll);
            if (strORProtokoll == string.Empty)
            {
                strORProtokoll = AI_dorraTorExport.getORProtokollName(DateTime.Now, strUebergabeFirma);
            }

            DBCode.Write_Prot(string.Format("START - Download {0} von Tradebyte: Art: {1}, DeltaTimestampUTC: {2}", (bProducts ? "TBCAT" : "TBSTOCK"), (iDeltaTimestampUTC > 0 ? "DELTA" : "FULL"), iDeltaTimestampUTC), strORProtokoll, true);

            // Server, credentials, account, channel and subchannel come from the TRADEBYTE
            // section. The supplier ID and import directory come from per-system keys in the
            // DORRATOR section.
            string UrlServer = MiroRoNET.GetIni("TRADEBYTE", "TRADEBYTE_SERVER", "", iniFile);
            string BasicAuthUser = MiroRoNET.GetIni("TRADEBYTE", "TRADEBYTE_USERNAME", "", iniFile);
            string BasicAuthPass = MiroRoNET.GetIni("TRADEBYTE", "TRADEBYTE_PASSWORD", "", iniFile);
            string AccountNumber = MiroRoNET.GetIni("TRADEBYTE", "TRADEBYTE_ACCOUNTNR", "", iniFile);
            string ChannelID = MiroRoNET.GetIni("TRADEBYTE", "TRADEBYTE_CHANNELID", "", iniFile);
            string SubChannelID = MiroRoNET.GetIni("TRADEBYTE", "TRADEBYTE_SUBCHANNELID", "", iniFile);

            string strOrSystem = AI_dorraTorExport.getUbergabeFirma_INI(strUebergabeFirma);
            string SupplierID = MiroRoNET.GetIni("DORRATOR", $"TRADEBYTE_SUPPLIERID_{strOrSystem}", "", iniFile);
            string DirectoryNameTradebyteData = MiroRoNET.GetIni("DORRATOR", $"DORRATOR_IMPORTVERZEICHNIS_FIRMA_{strOrSystem}", "", iniFile);
            // Without an import directory nothing is downloaded and -1 is returned.
            if (DirectoryNameTradebyteData.Length < 1)
            {
                DBCode.Write_Prot(string.Format("Es wurde kein Importverzeichnis für Firma {0} gefunden!", strUebergabeFirma), strORProtokoll, true);
                return -1;
            }
            if (bProducts)
            {
                // Files go to the Pricat subfolder as TBCAT_yyyyMMddHHmmss_FULL.xml or _DELTA.xml.
                // importBestand and getDateinameTBSTOCK rely on this naming.
                DirectoryNameTradebyteData = Path.Combine(DirectoryNameTradebyteData, "Pricat", string.Format(@"TBCAT_{0}_{1}.xml", dtTimeStampDateiname.ToString("yyyyMMddHHmmss"), (iDeltaTimestampUTC == 0 ? "FULL" : "DELTA")));
            }
            else
            {
                DirectoryNameTradebyteData = Path.Combine(DirectoryNameTradebyteData, "Pricat", string.Format(@"TBSTOCK_{0}_{1}.xml", dtTimeStampDateiname.ToString("yyyyMMddHHmmss"), (iDeltaTimestampUTC == 0 ? "FULL" : "DELTA")));
            }

            // Requests use HTTP basic authentication with the configured user and password.
            RestClient client = new RestClient(UrlServer);
            client.Authenticator = new HttpBasicAuthenticator(BasicAuthUser, BasicAuthPass);

            RestRequest request;
            if (bProducts)
            {
                // The product request adds delta only for a positive timestamp. Otherwise a full
                // catalogue is requested for the channel.
                request = new RestRequest(String.Format(@"/{0}/suppliers/{1}/products/", AccountNumber, SupplierID), Method.GET);
                request.AddParameter("channel", ChannelID);
                if (iDeltaTimestampUTC > 0)
                {
                    request.AddParameter("delta", iDeltaTimestampUTC);
                }
            }
            else
            {
                // The stock request is filtered by channel, subchannel and supplier, with delta
                // added the same way as for products.
                request = new RestRequest(String.Format(@"/{0}/stock/", AccountNumber), Method.GET);
                request.AddParameter("channel", ChannelID);
                request.AddParameter("sub_channel", SubChannelID);
                request.AddParameter("supplier", SupplierID);
                if (iDeltaTimestampUTC > 0)
                {
                    request.AddParameter("delta", iDeltaTimestampUTC);
                }
            }

            try
            {
                // Reads the creation (products) or changedate (stock) attribute from the raw
                // response text. For example, creation="12345" yields 12345. A missing or
                // unparsable value leaves 0.
                var strContent = client.Execute(request).Content;
                long iTimeStampUTC = 0;
                string searchTimeStampUTC = bProducts ? "creation=\"" : "changedate=\"";
                int iTimeStampPos = strContent.IndexOf(searchTimeStampUTC);
                if (iTimeStampPos > 0)
                {
                    iTimeStampPos = iTimeStampPos + searchTimeStampUTC.Length;
                    int iTimeStampEndPos = strContent.IndexOf("\"", iTimeStampPos);
                    if (iTimeStampEndPos > 0)
                    {
                        long.TryParse(strContent.Substring(iTimeStampPos, iTimeStampEndPos - iTimeStampPos), out iTimeStampUTC);
                    }
                }

                // The file is written and the timestamp stored only for a positive value, so an
                // error response is logged with its first 150 characters and not saved.
                if (iTimeStampUTC > 0)
                {
                    // Overwrites any file of the same name, writing the content as UTF-8.
                    using (var sw = new StreamWriter(DirectoryNameTradebyteData, false, System.Text.Encoding.UTF8))
                    {
                        sw.Write(strContent);
                        sw.Close();

                        DBCode.Write_Prot(string.Format("Daten in Datei {0} gespeichert", DirectoryNameTradebyteData), strORProtokoll, true);
                        // The response timestamp is written to the timestamp INI together with the
                        // delta/full flag of this request.
                        setzeDownloadTimestamp(bProducts, (iDeltaTimestampUTC > 0), iTimeStampUTC, strUebergabeFirma, strORProtokoll);
                    }
                }
                else
                {
                    DBCode.Write_Prot(string.Format("Daten werden nicht gespeichert, da der TimeStampUTC nicht ermittelt werden konnte.: {0}", strContent.Substring(0, Math.Min(150, strContent.Length))), strORProtokoll, true);
                }
            }
            catch (Exception e)
            {
                DBCode.Write_Prot(string.Format("Fehler bei Abruf der Daten per REST-API: {0}", e.ToString()), strORProtokoll, true);
            }

            DBCode.Write_Prot(string.Format("ENDE - Download {0} von Tradebyte", (bProducts ? "TBCAT" : "TBSTOCK")), strORProtokoll, true);
            return 0;
        }

        /// <summary>
        /// TBCAT und TBSTOCK Timestamps speichern
        /// </summary>
        public static int setzeDownloadTimestamp(bool bProducts, bool bDelta, long iDeltaTimeStampUTC, string strUebergabeFirma, string strORProtokoll)
        {
            // Writes the same timestamp under two keys of section FIRMA_<system>: DOWNLOAD_TBCAT
            // or DOWNLOAD_TBSTOCK, and that key with _DELTA or _FULL appended. For example, a
            // products delta updates DOWNLOAD_TBCAT and DOWNLOAD_TBCAT_DELTA. The old values are
            // logged first.
            string iniFile = GlobaleFunktionen.getIniDatei_HisImport_TimeStamp("", "");
            string strORSystem = AI_dorraTorExport.getUbergabeFirma_INI(strUebergabeFirma);

            string strKey0 = (bProducts ? "DOWNLOAD_TBCAT" : "DOWNLOAD_TBSTOCK");
            string strKey1 = string.Format(@"{0}_{1}", strKey0, (bDelta ? "DELTA" : "FULL"));
            string strSection = string.Format("FIRMA_{0}", strORSystem);

            string strOldUTC_TS0 = MiroRoNET.GetIni(strSection, strKey0, "0", iniFile);
            string strOldUTC_TS1 = MiroRoNET.GetIni(strSection, strKey1, "0", iniFile);

            DBCode.Write_Prot(string.Format("{0}: ALT {1}, NEU {2}", strKey0, strOldUTC_TS0, iDeltaTimeStampUTC), strORProtokoll, true);
            DBCode.Write_Prot(string.Format("{0}: ALT {1}, NEU {2}", strKey1, strOldUTC_TS1, iDeltaTimeStampUTC), strORProtokoll, true);

            MiroRoNET.SetIni(iDeltaTimeStampUTC.ToString(), strSection, strKey0, iniFile);
            MiroRoNET.SetIni(iDeltaTimeStampUTC.ToString(), strSection, strKey1, iniFile);

            return 0;
        }

        /// <summary>
        /// Bilder aus TBCAT von URL downloaden
        /// </summary>
        public static int downloadBilder(AI_dorraTorArtikelBildURL[] voBildURL,
                                            string strBildNr,
                                            string strImportVerzeichnisBilder,
                                            string strUebergabeFirma,
                                            string strORProtokoll)
        {

            if (strORProtokoll == string.Empty)
            {
                strORProtokoll = AI_dorraTorExport.getORProtokollName(DateTime.Now, strUebergabeFirma);
            }

            string strFilenameDownload;
            string strBildName1;
            string strBildName2;


            // Starts at 1 so that it can serve as the 1-based image number. The method returns the
            // number of newly downloaded images, at most 9.
            int iCountBilderOk = 1;

            for (int i = 0; i < voBildURL.Length; i++)
            {
                // An empty name cannot occur here, because getBildnameDownload always appends .JPG
                // before GetSafeFilename.
                strFilenameDownload = getBildnameDownload(voBildURL[i]);
                if (strFilenameDownload != string.Empty)
                {
                    // An image already present in the download folder is skipped entirely, so it
                    // is neither copied nor counted.
                    if (!File.Exists(strImportVerzeichnisBilder + @"\download\" + strFilenameDownload))
                    {
                        strFilenameDownload = Path.Combine(strImportVerzeichnisBilder, "download", strFilenameDownload);
                        if (AI_GlobaleFunktionenCS.downloadHTTP(voBildURL[i].URL, strFilenameDownload, "", ""))
                        {
                            if (File.Exists(strFilenameDownload))
                            {
                                try
                                {
                                    // Removes the article number separators from strBildNr. The
                                    // copy is made only when the result is already a safe file
                                    // name, named <name>_<n>.JPG, for example 4711_2.JPG for the
                                    // second image. Copy errors are ignored.
                                    strBildName1 = String.Join("", strBildNr.Split(AI_dorraTorExport.getArtikelNrTrennzeichen()));
                                    strBildName2 = GlobaleFunktionen.GetSafeFilename(strBildName1);
                                    if (strBildName2 == strBildName1)
                                    {
                                        strBildName1 = string.Format(@"{0}\{1}_{2}.JPG", strImportVerzeichnisBilder, strBildName2, iCountBilderOk);
                                        File.Copy(strFilenameDownload, strBildName1, true);
                                    }
                                }
                                catch (Exception)
                                {

                                }

                                // The downloaded file is then overwritten with the text of
                                // strBildNr. It stays as a marker, so the existence check above
                                // skips this image next time.
                                try
                                {
                                    using (StreamWriter sw2 = new StreamWriter(strFilenameDownload, false))
                                    {
                                        sw2.Write(strBildNr);
                                        sw2.Close();
                                    }
                                }
                                catch (Exception)
                                {

                                }

                                // The image is counted even when the copy failed or was skipped,
                                // as long as the download produced a file.
                                iCountBilderOk++;
                                if (iCountBilderOk > 9)
                                {
                                    break;
                                }
                            }
                        }
                    }
                }
            }

            return iCountBilderOk - 1;
        }

        /// <summary>
        /// Builds the local name from the URL part after /media/, with slashes turned into
        /// underscores and the extension dropped, prefixed by the original name without its
        /// extension. For example, a URL ending in /media/ab/cd.jpg with original name x.png gives
        /// x_ab_cd.JPG. A URL without /media/ gives just .JPG.
        /// </summary>
        private static string getBildnameDownload(AI_dorraTorArtikelBildURL oBildURL)
        {
            string strDateiname = "";

            int iWorkingIndex = oBildURL.URL.IndexOf("/media/");
            if (iWorkingIndex >= 0)
            {
                strDateiname = Path.GetFileNameWithoutExtension(oBildURL.URL.Substring(iWorkingIndex + 7).Replace("/", "_"));
            }

            if (strDateiname != string.Empty)
            {
                if (oBildURL.OriginalName != null && oBildURL.OriginalName != string.Empty)
                {
                    strDateiname = Path.GetFileNameWithoutExtension(oBildURL.OriginalName) + "_" + strDateiname;
                }
            }
            strDateiname = strDateiname + ".JPG";

            return GlobaleFunktionen.GetSafeFilename(strDateiname);
        }

        #endregion

        #endregion

        #region Stock-Import

        /// <summary>
        /// Bestände (A_NR und A_STOCK) aus einer TBSTOCK-Datei lesen
        /// </summary>
        private static SortedList<string, uint> getListA_NR_Stock(string strDateinameStock, string strORProtokoll)
        {
            SortedList<string, uint> slistRet = null;

            TBStock.TBSTOCK oStockData = null;
            TextReader textReader = null;
            FileStream fileStream = null;
            try
            {
                textReader = null;
                XmlSerializer serializer = new XmlSerializer(typeof(TBStock.TBSTOCK));
                // Same deserialize pattern as for the catalogue, but with the TBSTOCK type. The
                // streams are released in finally.
                fileStream = new FileStream(strDateinameStock, FileMode.OpenOrCreate);
                textReader = new StreamReader(fileStream);
                oStockData = (TBStock.TBSTOCK)serializer.Deserialize(textReader);
            }
            catch (Exception e)
            {
                DBCode.Write_Prot(string.Format("Importdatei {0} konnte nicht serialisiert werden! Fehler: {1}", strDateinameStock, e.ToString()), strORProtokoll, true);
                return null;
            }
            finally
            {
                if (fileStream != null)
                {
                    fileStream.Close();
                    fileStream.Dispose();
                }
                if (textReader != null)
                {
                    textReader.Close();
                    textReader.Dispose();
                }
            }


            // A file that cannot be read gives null above; a readable file without articles gives
            // an empty list.
            slistRet = new SortedList<string, uint>();
            if (oStockData != null && oStockData.ARTICLE != null && oStockData.ARTICLE.Count() > 0)
            {
                // hole A_NR und A_STOCK
                string strA_NR;
                int iQuantity;
                foreach (TBStock.ARTICLE oTBArticle in oStockData.ARTICLE)
                {
                    strA_NR = "";
                    iQuantity = 0;

                    // A_NR is taken from the first Items entry whose element name is A_NR.
                    // Articles without one are not added.
                    if (oTBArticle.Items != null && oTBArticle.Items.Count() > 0)
                    {
                        for (int i = 0; i < oTBArticle.Items.Count(); i++)
                        {
                            if (oTBArticle.ItemsElementName[i] == TBStock.ItemsChoiceType.A_NR)
                            {
                                strA_NR = oTBArticle.Items[i];
                                break;
                            }
                        }
                    }

                    // Only the first A_STOCK value is read. An unparsable value counts as 0 and
                    // negatives are clamped to 0, so -3 gives 0.
                    if (oTBArticle.A_STOCK != null && oTBArticle.A_STOCK.Count() > 0)
                    {
                        int.TryParse(oTBArticle.A_STOCK[0].Value, out iQuantity);
                    }

                    // For a duplicate A_NR, the first entry is kept.
                    if (strA_NR != string.Empty && !slistRet.ContainsKey(strA_NR))
                    {
                        slistRet.Add(strA_NR, (uint)Math.Max(0, iQuantity));
                    }
                }
            }

            return slistRet;
        }

        /// <summary>
        /// Bestände aus TBSTOCK-Dateien importieren
        /// </summary>
        public static void importBestand(DateTime dtTimeStampDateiname, string strUebergabeFirma, string strORProtokoll)
        {
            // Parameter checken und ggf. STDORs setzen
            strUebergabeFirma = string.Format("{0:D03}", Convert.ToInt32(strUebergabeFirma));
            string strOrSystem = AI_dorraTorExport.getUbergabeFirma_INI(strUebergabeFirma);

            // One backup prefix per run, shared by every file processed in this call.
            string strDateinameSicherung = AI_dorraTorExport.getDateinameSicherungPrefix(DateTime.Now);

            if (strORProtokoll == string.Empty)
            {
                strORProtokoll = AI_dorraTorExport.getORProtokollName(DateTime.Now, strUebergabeFirma);
            }

            string strFilialNrHis = "";
            foreach (AI_Filiale oFiliale in AI_Filiale.getObjList())
            {
                if (oFiliale.getFirma() == strUebergabeFirma)
                {
                    strFilialNrHis = oFiliale.getNummer();
                    break;
                }
            }

            // Without a HIS branch for the company, no stock can be assigned and nothing is
            // imported.
            if (strFilialNrHis == string.Empty)
            {
                DBCode.Write_Prot(string.Format("HIS-FilialNr konnte nicht ermittelt werden!"), strORProtokoll, true);
                return;
            }

            List<string> vstrDateinamenVonBis = new List<string>();

            string strIniDatenX = GlobaleFunktionen.getIniDatei_HisImport("", strORProtokoll);

            string strImportVerzeichnis = MiroRoNET.GetIni("DORRATOR", $"DORRATOR_IMPORTVERZEICHNIS_FIRMA_{strOrSystem}", "", strIniDatenX);
            if (strImportVerzeichnis.Length < 1)
            {
                DBCode.Write_Prot(string.Format("Es wurde kein Importverzeichnis für Firma {0} gefunden!", strUebergabeFirma), strORProtokoll, true);
                return;
            }

            strImportVerzeichnis = Path.Combine(strImportVerzeichnis, "Pricat");
            // With a timestamp, only that run's file is imported, preferring DELTA over FULL. With
            // DateTime.MinValue, every TBSTOCK_*.xml in Pricat is imported in the order
            // Directory.GetFiles returns them.
            if (dtTimeStampDateiname > DateTime.MinValue)
            {
                string strFilenameTBSTOCK = Path.Combine(strImportVerzeichnis, string.Format("TBSTOCK_{0}_DELTA.xml", dtTimeStampDateiname.ToString("yyyyMMddHHmmss")));
                if (!File.Exists(strFilenameTBSTOCK))
                {
                    strFilenameTBSTOCK = strFilenameTBSTOCK.Replace("_DELTA", "_FULL");
                    if (!File.Exists(strFilenameTBSTOCK))
                    {
                        strFilenameTBSTOCK = "";
                    }
                }

                if (strFilenameTBSTOCK != string.Empty)
                {
                    vstrDateinamenVonBis.Add(strFilenameTBSTOCK);
                }
            }
            else
            {
                foreach (string strFilenameTBSTOCK in Directory.GetFiles(strImportVerzeichnis, "TBSTOCK_*.xml"))
                {
                    vstrDateinamenVonBis.Add(strFilenameTBSTOCK);
                }
            }

            if (vstrDateinamenVonBis.Count() > 0)
            {
                // The progress window is created only when there are files. It is reused for each
                // file through setzeBestand.
                AI_WaitForm wait = new AI_WaitForm(null, true, false);
                wait.StatusControlBox = true;
                wait.m_ProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Continuous;
                wait.Show();
                wait.TitelText = string.Format("oOrchestrator-Import: Tradebyte-Bestand-Import");
                DateTime dtStart = DateTime.Now;
                string strInfo = string.Format("Firma-Nr {0} / Start {1} um {2}", strUebergabeFirma, dtStart.ToString("ddd, d MMM yyyy"), dtStart.ToString("HH:mm:ss"));
                using (AI_Firma oFirma = AI_Firma.getObject(strUebergabeFirma))
                {
                    if (oFirma.isValid())
                    {
                        strInfo += string.Format("\r\n{0} {1}", oFirma.getName1().Trim(), oFirma.getOrt().Trim());
                    }
                }
                // When the data root is a UNC path, it is added to the window's info text.
                if (DBCode.GetSCHUH().StartsWith(@"\\"))
                {
                    strInfo += string.Format("\r\n{0}", DBCode.GetSCHUH());
                }
                wait.InfoText = strInfo;


                foreach (string strFilenameTBSTOCK in vstrDateinamenVonBis)
                {
                    DBCode.Write_Prot(string.Format("Importiere Datei {0}", strFilenameTBSTOCK), strORProtokoll, true);

                    wait.MeldText = "Konvertierung Bestand";
                    // An unreadable file is passed to SicherungImportdatei with 2 in place of the
                    // 0 used after a successful import, and then skipped.
                    SortedList<string, uint> slistA_NR_Stock = getListA_NR_Stock(strFilenameTBSTOCK, strORProtokoll);
                    if (slistA_NR_Stock == null)
                    {
                        AI_dorraTorExport.SicherungImportdatei(7, strFilenameTBSTOCK, strDateinameSicherung, strImportVerzeichnis, 2, strORProtokoll);
                        continue;
                    }

                    wait.MeldText = "Import Bestand";
                    // Delta handling is chosen from the file name: only names ending in _DELTA are
                    // treated as delta.
                    setzeBestand(strUebergabeFirma, strFilialNrHis, slistA_NR_Stock, Path.GetFileNameWithoutExtension(strFilenameTBSTOCK).EndsWith("_DELTA"), strORProtokoll, ref wait);

                    AI_dorraTorExport.SicherungImportdatei(7, strFilenameTBSTOCK, strDateinameSicherung, strImportVerzeichnis, 0, strORProtokoll);
                }

                wait.Close();
                wait.Dispose();
            }
            else
            {
                if (dtTimeStampDateiname > DateTime.MinValue)
                {
                    DBCode.Write_Prot(string.Format("Kein passenden Bestandsimport (TBSTOCK_{0}_*.xml) gefunden", dtTimeStampDateiname.ToString("yyyyMMdd_HHmmss")), strORProtokoll, true);
                }
                else
                {
                    DBCode.Write_Prot(string.Format("Keine Bestandsimporte (TBSTOCK_*.xml) gefunden"), strORProtokoll, true);
                }
            }
        }

        public static string getDateinameTBSTOCK(string strDateiname)
        {
            // For example, TBCAT_<stamp>_DELTA.xml gives TBSTOCK_<stamp>_FULL.xml. Replace acts on
            // the whole path string, directory names included.
            return strDateiname.Replace("TBCAT_", "TBSTOCK_").Replace("_DELTA", "_FULL");
        }

        private static void setzeBestand(string strUebergabeFirma, string strFilialNrHis, SortedList<string, uint> slistA_NR_Stock, bool bDelta, string strORProtokoll, ref AI_WaitForm wait)
        {
            // Builds one AI_dorraTorUpdateBestand per article, keyed by IARTNR, with a quantity
            // per size for the HIS branch, and hands all of them to
            // AI_dorraTorExport.setzeUpdateBestand.
            SortedList<string, AI_dorraTorUpdateBestand> slistUpdateBestand = new SortedList<string, AI_dorraTorUpdateBestand>();
            string strHArtikel;
            int iGroesse, iBestand;
            int iA_NR_GefundenInHIS = 0;
            int iMitBestand = 0;
            int iWaitModulo = 1;
            int iWaitStepIt = 0;
            int iMaxA_NRs = slistA_NR_Stock.Count();
            iWaitModulo = GlobaleFunktionen.getWaitStep(iMaxA_NRs);
            wait.setRange(0, Math.Max(iMaxA_NRs, 1), iWaitModulo);
            wait.Value = wait.Minimum;

            using (DBDatei dbOR_ARSKU = new DBDatei("OR_ARSKU"))
            {
                // If the table or index OR_ARSK3 cannot be opened, no A_NR is found and an empty
                // list is passed on.
                if (dbOR_ARSKU.isValid() && dbOR_ARSKU.select("OR_ARSK3") == DBCode.__r4success)
                {
                    // Blocked quantities per article and branch, as an array indexed by size minus
                    // one.
                    SortedList<string, SortedList<string, int[]>> slistBlocked = AI_VersandBestellung.getBlockBestandDorraTor();
                    int iLenA_NR = dbOR_ARSKU.GetStr("H_ARTNR_GR").Length;

                    foreach (KeyValuePair<string, uint> oA_NR_Stock in slistA_NR_Stock)
                    {
                        GlobaleFunktionen.WaitStepIt(ref wait, iWaitModulo, ref iWaitStepIt);

                        iBestand = (int)oA_NR_Stock.Value;
                        // The seek key is the company followed by the A_NR right-padded to the
                        // H_ARTNR_GR width. For example, 007 with ABC and width 6 gives "007ABC
                        // ". A_NRs that are not found count only in the total.
                        if (dbOR_ARSKU.HISSeek(strUebergabeFirma + oA_NR_Stock.Key.PadRight(iLenA_NR)) == DBCode.__r4success)
                        {
                            iA_NR_GefundenInHIS++;
                            strHArtikel = dbOR_ARSKU.GetStr("IARTNR");
                            iGroesse = dbOR_ARSKU.GetInt("GROESSE");

                            if (!slistUpdateBestand.ContainsKey(strHArtikel))
                            {
                                slistUpdateBestand.Add(strHArtikel, new AI_dorraTorUpdateBestand(strHArtikel));
                                // For delta files, every size from 1 to MaxGroesse first gets
                                // int.MinValue when the article is first seen, and the sizes found
                                // in the file then overwrite it.
                                if (bDelta)
                                {
                                    for (int i = 1; i <= AI_Einstellungen.MaxGroesse; i++)
                                    {
                                        slistUpdateBestand[strHArtikel].setzeBestand(strFilialNrHis, i, int.MinValue, false);
                                    }
                                }
                            }

                            // Positive stock is reduced by the blocked quantity for this branch
                            // and size and clamped at 0. For example, 5 with 2 blocked gives 3,
                            // and with 7 blocked gives 0. GROESSE is 1-based, hence iGroesse - 1.
                            if (iBestand > 0 && slistBlocked.ContainsKey(strHArtikel) && slistBlocked[strHArtikel].ContainsKey(strFilialNrHis))
                            {
                                iBestand = Math.Max(0, iBestand - slistBlocked[strHArtikel][strFilialNrHis][iGroesse - 1]);
                            }

                            slistUpdateBestand[strHArtikel].setzeBestand(strFilialNrHis, iGroesse, iBestand, false);

                            if (iBestand > 0)
                            {
                                iMitBestand++;
                            }
                        }
                    }
                }
                if (dbOR_ARSKU.isValid())
                {
                    dbOR_ARSKU.close();
                }
            }

            // Logs the total A_NRs, the ones found in the table, those with positive stock after
            // blocking, and the number of articles updated.
            DBCode.Write_Prot(string.Format("   Anzahl A_NR (Größen) Gesamt: {0}  Gefunden: {1}  Mit Bestand {2} / Anzahl Artikel {3}", slistA_NR_Stock.Count, iA_NR_GefundenInHIS, iMitBestand, slistUpdateBestand.Count), strORProtokoll, true);

            AI_dorraTorExport.setzeUpdateBestand(slistUpdateBestand.Values.ToList(), strORProtokoll, ref wait);


            DBCode.Write_Prot(string.Format(@"Fertig!"), strORProtokoll, true);
        }

        /// <summary>
        /// Returns the numbers of size runs whose text starts with TB_, in the order
        /// AI_Groessen.getObjList yields them. The list is empty when there are none.
        /// </summary>
        public static List<int> getListTradebyteGroessengaenge()
        {
            List<int> listRet = new List<int>();

            foreach (AI_Groessen oGroessen in AI_Groessen.getObjList())
            {
                if (oGroessen.getText().StartsWith("TB_"))
                {
                    listRet.Add(oGroessen.getNr());
                }
            }

            return listRet;
        }

        #endregion
    }
}
