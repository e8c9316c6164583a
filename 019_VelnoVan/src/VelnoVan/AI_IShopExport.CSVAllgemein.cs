/*
 * Writes a configurable CSV export of the shop's articles. SchreibeCSVExportAllgemein reads an INI
 * file into the column list and the separator fields, works out the target branches, and opens one
 * StreamWriter per branch through SchreibeCSVExportAllgemein_getStreamWriter. It then asks
 * SchreibeCSVExportAllgemein_Artikel2Zeile for one or more rows for each article and branch.
 * Artikel2Zeile looks up the branch-specific stock, disposition, sale and return records and a GLN
 * once per row, and hands them with each column to the value formatter. The column list,
 * separators and lookup caches are instance fields, so the configuration has to be loaded before
 * any row is built.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.Xml.Serialization;


using MiroRo;
using TaldeVik;
using TorveRo;

namespace VelnoVan
{
    /// <summary>
    /// Modell-Klasse
    /// </summary>
    public partial class AI_IShopExport : AI_Modell
    {
        /// <summary>
        /// Writes the general CSV export of the collected articles as the column configuration
        /// (strCSVExportAllgemein_KonfigDatei, else HisIShopCSVAllgemein_&lt;shop&gt;.ini in the
        /// working directory) describes it: [Allgemein] Modus (0 one row per article, 1 one row
        /// per size, 2 one row per article in the file of each shop branch), Dateiname ({filialnr}
        /// is the branch), Encoding, Kopfzeile, the separators and their replacements, Anzahl;
        /// [Spalte1] ... [Spalte&lt;Anzahl&gt;] Name, Kennung, Parameter (NAME=Wert,...),
        /// ErsetzenAnzahl, Ersetzen&lt;n&gt;_Alt, Ersetzen&lt;n&gt;_Neu. Returns 1, or -1 when the
        /// configuration has no columns or a file cannot be written.
        /// </summary>
        private int SchreibeCSVExportAllgemein(string strIShopNr, AI_IShopDataExport Export, int iUpdateModus, string strDebugDatei)
        {
            // An empty debug file name falls back to the shop-specific one, so every protocol line
            // of this run goes to one file.
            if (strDebugDatei == string.Empty)
                strDebugDatei = GlobaleFunktionen.getDebugDatei(strIShopNr);
            string strKonfig = m_Einstellungen.strCSVExportAllgemein_KonfigDatei;
            // A null or blank configured path falls back to HisIShopCSVAllgemein_<shop>.ini in the
            // current directory.
            if (strKonfig == null || strKonfig.Trim() == string.Empty)
                strKonfig = Path.Combine(Directory.GetCurrentDirectory(), "HisIShopCSVAllgemein_" + strIShopNr + ".ini");

            int iModus = MiroRoNET.GetIni("Allgemein", "Modus", 0, strKonfig);
            // The default name gets the {filialnr} placeholder only in mode 2, so the default
            // branch files do not overwrite each other. Relative names are resolved against the
            // current directory just below.
            string strDateiname = MiroRoNET.GetIni("Allgemein", "Dateiname", "HisExport_" + strIShopNr + "_Allgemein" + (iModus == 2 ? "_{filialnr}" : "") + ".csv", strKonfig);
            if (!Path.IsPathRooted(strDateiname))
                strDateiname = Path.Combine(Directory.GetCurrentDirectory(), strDateiname);
            string strEncoding = MiroRoNET.GetIni("Allgemein", "Encoding", "UTF-8", strKonfig);
            // Only the exact value "1" turns the header row on; "0", "ja" or an empty value turn
            // it off.
            bool bKopfzeile = MiroRoNET.GetIni("Allgemein", "Kopfzeile", "1", strKonfig) == "1";
            string strTrenner = MiroRoNET.GetIni("Allgemein", "Spaltentrenner", ";", strKonfig);
            // Only the first character is used, so "||" gives '|'. An empty value keeps the
            // separator the field already holds.
            if (strTrenner != string.Empty) m_strCSVAllgemein_Spaltentrenner = strTrenner[0];
            // Each replacement's default is the field's current value, so a key missing from the
            // INI leaves the field unchanged.
            m_strCSVAllgemein_SpaltentrennerErsatz = MiroRoNET.GetIni("Allgemein", "SpaltentrennerErsatz", m_strCSVAllgemein_SpaltentrennerErsatz, strKonfig);
            strTrenner = MiroRoNET.GetIni("Allgemein", "Elementtrenner", "|", strKonfig);
            if (strTrenner != string.Empty) m_strCSVAllgemein_Elementtrenner = strTrenner[0];
            m_strCSVAllgemein_ElementtrennerErsatz = MiroRoNET.GetIni("Allgemein", "ElementtrennerErsatz", m_strCSVAllgemein_ElementtrennerErsatz, strKonfig);
            m_strCSVAllgemein_CRLFErsatz = MiroRoNET.GetIni("Allgemein", "CRLFErsatz", m_strCSVAllgemein_CRLFErsatz, strKonfig);
            m_strCSVAllgemein_CRErsatz = MiroRoNET.GetIni("Allgemein", "CRErsatz", m_strCSVAllgemein_CRErsatz, strKonfig);
            m_strCSVAllgemein_LFErsatz = MiroRoNET.GetIni("Allgemein", "LFErsatz", m_strCSVAllgemein_LFErsatz, strKonfig);

            // The column list is rebuilt on every call, so columns from an earlier configuration
            // never carry over.
            m_slistCSVAllgemein_ExportSpalten.Clear();
            int iAnzahl = MiroRoNET.GetIni("Allgemein", "Anzahl", 0, strKonfig);
            // A number without Kennung is skipped, but the other columns keep their own number as
            // key. For example, Anzahl=3 with no Kennung in Spalte2 gives keys 1 and 3.
            for (int i = 1; i <= iAnzahl; i++)
            {
                string strSpalte = string.Format("Spalte{0}", i);
                string strKennung = MiroRoNET.GetIni(strSpalte, "Kennung", "", strKonfig);
                if (strKennung == string.Empty)
                    continue;
                SortedList<string, string> slistParameter = new SortedList<string, string>(StringComparer.OrdinalIgnoreCase);
                // "PREIS=VK, LEER" yields PREIS→"VK" and LEER→"". Names are trimmed and compared
                // case-insensitively, and a repeated name keeps its first value.
                foreach (string strParameter in MiroRoNET.GetIni(strSpalte, "Parameter", "", strKonfig).Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    int iPos = strParameter.IndexOf('=');
                    string strName = (iPos < 0 ? strParameter : strParameter.Substring(0, iPos)).Trim();
                    if (strName != string.Empty && !slistParameter.ContainsKey(strName))
                        slistParameter.Add(strName, iPos < 0 ? "" : strParameter.Substring(iPos + 1).Trim());
                }
                List<AI_CSVAllgemein_ExportSpalte.AI_CSVAllgemein_ExportSpalte_Ersetzen> listErsetzen = new List<AI_CSVAllgemein_ExportSpalte.AI_CSVAllgemein_ExportSpalte_Ersetzen>();
                // Replacement pairs are read in order 1..ErsetzenAnzahl. A missing Alt or Neu key
                // reads as an empty string.
                int iErsetzen = MiroRoNET.GetIni(strSpalte, "ErsetzenAnzahl", 0, strKonfig);
                for (int j = 1; j <= iErsetzen; j++)
                    listErsetzen.Add(new AI_CSVAllgemein_ExportSpalte.AI_CSVAllgemein_ExportSpalte_Ersetzen(
                        MiroRoNET.GetIni(strSpalte, string.Format("Ersetzen{0}_Alt", j), "", strKonfig), MiroRoNET.GetIni(strSpalte, string.Format("Ersetzen{0}_Neu", j), "", strKonfig)));
                // The header name defaults to the Kennung when the column has no Name.
                m_slistCSVAllgemein_ExportSpalten.Add(i, new AI_CSVAllgemein_ExportSpalte(MiroRoNET.GetIni(strSpalte, "Name", strKennung, strKonfig), strKennung, slistParameter, listErsetzen));
            }
            // Without a usable column, the method logs and returns -1 before any file is opened.
            if (m_slistCSVAllgemein_ExportSpalten.Count == 0)
            {
                DBCode.Write_Prot(string.Format("CSV-Export (allgemein): keine Spalten in {0}!", strKonfig), strDebugDatei, true);
                return -1;
            }
            string strKopfzeile = "";
            // Header names go through the same text formatter as the values, and each is followed
            // by the separator. Columns "Nr" and "Preis" with ';' give "Nr;Preis;", with a
            // trailing separator like every data row.
            foreach (KeyValuePair<int, AI_CSVAllgemein_ExportSpalte> kv in m_slistCSVAllgemein_ExportSpalten)
                strKopfzeile += SchreibeCSVExportAllgemein_Artikel2Zeile_getWert_Text4CSV(kv.Value.Name, null) + m_strCSVAllgemein_Spaltentrenner.ToString();

            // These lookup caches are fresh for every export. ShopGroessen is created only when
            // null, so its content survives across calls.
            m_slistCSVAllgemein_IShopWarengruppen = new SortedList<string, SortedList<string, string>>();
            m_slistCSVAllgemein_IShopFarben = new SortedList<string, SortedList<string, string>>();
            m_slistCSVAllgemein_IShopMaterialien = new SortedList<string, SortedList<string, string>>();
            m_slistCSVAllgemein_Hersteller = new SortedList<string, string>();
            m_slistCSVAllgemein_IShopKategorien = new SortedList<string, SortedList<string, string>>();
            if (m_slistCSVAllgemein_ShopGroessen == null)
                m_slistCSVAllgemein_ShopGroessen = new SortedList<string, SortedList<string, string[]>>();

            // Mode 2: the shop's branches (ISHOPF2S); modes 0 and 1 write one file.
            List<string> listFilialen = new List<string>();
            if (iModus == 2)
            {
                // Seeks the shop number and walks consecutive records while ISHOPNR still matches,
                // adding each branch once. If the table is unusable or has no record, the list
                // stays empty: no file is written and the method still returns 1.
                using (DBDatei dbISHOPF2S = new DBDatei("ISHOPF2S"))
                {
                    if (dbISHOPF2S.isValid() && dbISHOPF2S.select("ISHOPF2S") == DBCode.__r4success)
                    {
                        if (dbISHOPF2S.HISSeek(strIShopNr) == DBCode.__r4success)
                        {
                            while (!dbISHOPF2S.eof() && dbISHOPF2S.GetTrim("ISHOPNR") == strIShopNr.Trim())
                            {
                                if (!listFilialen.Contains(dbISHOPF2S.GetTrim("FILIALE")))
                                    listFilialen.Add(dbISHOPF2S.GetTrim("FILIALE"));
                                dbISHOPF2S.HISSkip();
                            }
                        }
                        dbISHOPF2S.close();
                    }
                }
            }
            else
            {
                // Modes 0 and 1 use the single branch "", so there is one file, the {filialnr}
                // placeholder becomes empty, and rows are built without branch data.
                listFilialen.Add("");
            }

            SortedList<string, StreamWriter> slistFiliale_StreamWriter = new SortedList<string, StreamWriter>();
            SortedList<string, string> slistFiliale_Dateiname = new SortedList<string, string>();
            int iRet = 1;
            try
            {
                // All writers are opened before any article is written, so each file gets its
                // header even when there are no articles. A failure while opening goes to the
                // catch block.
                foreach (string strFiliale in listFilialen)
                    SchreibeCSVExportAllgemein_getStreamWriter(ref slistFiliale_StreamWriter, ref slistFiliale_Dateiname, strFiliale, strDateiname, strEncoding, bKopfzeile, strKopfzeile);

                // Missing article data is treated as an empty list, which leaves only the header
                // rows in the files.
                AI_IShopArtikel[] vArtikel = (Export.Artikeldaten != null && Export.Artikeldaten.Artikel != null) ? Export.Artikeldaten.Artikel : new AI_IShopArtikel[0];
                foreach (AI_IShopArtikel elemArtikel in vArtikel)
                {
                    // custom properties are cached per article
                    m_slistCSVAllgemein_ArtikelCustProps = new SortedList<string, AI_IShopArtikelCustProperty>();
                    foreach (string strFiliale in listFilialen)
                    {
                        StreamWriter sw = slistFiliale_StreamWriter[strFiliale];
                        if (iModus == 1)
                        {
                            // Mode 1 writes one row per VKPreis entry and passes its index. Three
                            // entries give rows for indices 0, 1 and 2, and an article without
                            // prices writes no row.
                            int iAnzahlGroessen = (elemArtikel.VKPreise != null && elemArtikel.VKPreise.VKPreis != null) ? elemArtikel.VKPreise.VKPreis.Length : 0;
                            for (int iIndex = 0; iIndex < iAnzahlGroessen; iIndex++)
                                sw.Write(SchreibeCSVExportAllgemein_Artikel2Zeile(elemArtikel, Export.Stammdaten, Export.ShopDaten, iModus, iIndex, strFiliale) + m_strCSVAllgemein_Zeilentrenner);
                        }
                        else
                        {
                            // Modes 0 and 2 always use price index 0. Rows end with
                            // m_strCSVAllgemein_Zeilentrenner rather than the writer's own line
                            // ending.
                            sw.Write(SchreibeCSVExportAllgemein_Artikel2Zeile(elemArtikel, Export.Stammdaten, Export.ShopDaten, iModus, 0, strFiliale) + m_strCSVAllgemein_Zeilentrenner);
                        }
                    }
                }
                // The logged count is the number of articles, not of rows; in mode 1 the row count
                // can differ.
                foreach (KeyValuePair<string, string> kv in slistFiliale_Dateiname)
                    DBCode.Write_Prot(string.Format("CSV-Export (allgemein) {0} geschrieben ({1} Artikel).", kv.Value, vArtikel.Length), strDebugDatei, true);
            }
            catch (Exception ex)
            {
                // The full exception is logged and -1 returned. Rows already written stay in the
                // files, because the writers are still closed below.
                DBCode.Write_Prot(string.Format("CSV-Export (allgemein) fehlgeschlagen: {0}", ex), strDebugDatei, true);
                iRet = -1;
            }
            finally
            {
                // Every writer opened so far is flushed and closed, on success and after a failure
                // alike.
                foreach (StreamWriter sw in slistFiliale_StreamWriter.Values)
                {
                    sw.Flush();
                    sw.Close();
                }
            }
            return iRet;
        }

        /// <summary>
        /// Opens the writer for a branch only on its first request; later requests return the same
        /// writer. A file name "Export_{filialnr}.csv" with branch "12" becomes "Export_12.csv".
        /// Any existing file is overwritten, since append is false.
        /// </summary>
        private StreamWriter SchreibeCSVExportAllgemein_getStreamWriter(ref SortedList<string, StreamWriter> slistFiliale_StreamWriter, ref SortedList<string, string> slistFiliale_Dateiname, string strFilialNr, string strDateiname, string strEncoding, bool bKopfzeile, string strKopfzeile)
        {
            if (!slistFiliale_StreamWriter.ContainsKey(strFilialNr))
            {
                slistFiliale_Dateiname.Add(strFilialNr, strDateiname.Replace("{filialnr}", strFilialNr));

                // The match is exact and case-sensitive, so "utf-8" falls through to
                // Encoding.Default.
                switch (strEncoding)
                {
                case "UTF-8":
                    // Only setting 4 writes UTF-8 without a byte order mark; every other value
                    // writes the mark.
                    if (m_Einstellungen.iCSVExportAllgemein == 4)
                    {
                        slistFiliale_StreamWriter.Add(strFilialNr, new StreamWriter(slistFiliale_Dateiname[strFilialNr], false, new UTF8Encoding(false))); // OHNE byte order mark
                    }
                    else
                    {
                        slistFiliale_StreamWriter.Add(strFilialNr, new StreamWriter(slistFiliale_Dateiname[strFilialNr], false, System.Text.Encoding.UTF8)); // MIT byte order mark!
                    }
                    break;
                case "Windows-1252":
                    slistFiliale_StreamWriter.Add(strFilialNr, new StreamWriter(slistFiliale_Dateiname[strFilialNr], false, System.Text.Encoding.GetEncoding(1252)));
                    break;
                default:
                    slistFiliale_StreamWriter.Add(strFilialNr, new StreamWriter(slistFiliale_Dateiname[strFilialNr], false, System.Text.Encoding.Default));
                    break;
                }

                // optional Kopfzeile schreiben
                if (bKopfzeile)
                {
                    // The header uses WriteLine and so the writer's own line ending, while data
                    // rows end with m_strCSVAllgemein_Zeilentrenner.
                    slistFiliale_StreamWriter[strFilialNr].WriteLine(strKopfzeile);
                }
            }

            return slistFiliale_StreamWriter[strFilialNr];
        }

        /// <summary>
        /// Overload for rows without branch data; it passes "" as the branch.
        /// </summary>
        private string SchreibeCSVExportAllgemein_Artikel2Zeile(AI_IShopArtikel elemArtikel, AI_IShopStammdaten oStammdaten, AI_IShopDaten oShopDaten, int iModus, int iIndexVKPreis)
        {
            return SchreibeCSVExportAllgemein_Artikel2Zeile(elemArtikel, oStammdaten, oShopDaten, iModus, iIndexVKPreis, "");
        }

        /// <summary>
        /// Builds one row: each configured column's value followed by the column separator, so the
        /// row ends with a trailing separator. Branch records and the GLN are resolved once here,
        /// not once per column.
        /// </summary>
        private string SchreibeCSVExportAllgemein_Artikel2Zeile(AI_IShopArtikel elemArtikel, AI_IShopStammdaten oStammdaten, AI_IShopDaten oShopDaten, int iModus, int iIndexVKPreis, string strFiliale)
        {
            AI_CSVAllgemein_ExportSpalte oSpalte = null;
            string strExportArtikelZeile = "";
            string strGLN = "";
            AI_IShopArtikelBestandFiliale oBestandFiliale_dbg = null;
            AI_IShopArtikelDispositionTermin oDispositionTermin_dbg = null;
            AI_IShopArtikelVerkaufFiliale oVerkaufFiliale_dbg = null;
            AI_IShopArtikelRuecknahmeFiliale oRuecknahmeFiliale_dbg = null;

            // With a branch, each of the four record lists is searched for the first entry whose
            // Filiale equals the branch exactly. Entries not found stay null, and with branch ""
            // all four stay null and the GLN stays "".
            if (strFiliale != string.Empty)
            {
                // Filiale SUCHEN => sonst ExportDateien NICHT ALLE identisch!!! (jede mit gleichem Artikel!!!)

                // Bestand Filialen
                oBestandFiliale_dbg = SchreibeCSVExportAllgemein_Artikel2Zeile_getBestandFiliale(ref elemArtikel, strFiliale);
                // The GLN is taken from the first non-empty source, in the order stock, sale,
                // return.
                if (strGLN == string.Empty && oBestandFiliale_dbg != null && oBestandFiliale_dbg.GLN != null && oBestandFiliale_dbg.GLN != string.Empty)
                {
                    strGLN = oBestandFiliale_dbg.GLN;
                }

                // Dispositionen Termin
                if (elemArtikel.DispositionenTermin != null && elemArtikel.DispositionenTermin.DispositionTermin != null && elemArtikel.DispositionenTermin.DispositionTermin.Length > 0)
                {
                    for (int x = 0; x < elemArtikel.DispositionenTermin.DispositionTermin.Length; x++)
                    {
                        if (elemArtikel.DispositionenTermin.DispositionTermin[x].Filiale == strFiliale)
                        {
                            oDispositionTermin_dbg = elemArtikel.DispositionenTermin.DispositionTermin[x];
                            break;
                        }
                    }
                }

                // VERKAUF Filialen
                if (elemArtikel.VerkaeufeFilialen != null && elemArtikel.VerkaeufeFilialen.VerkaufFiliale != null && elemArtikel.VerkaeufeFilialen.VerkaufFiliale.Length > 0)
                {
                    for (int x = 0; x < elemArtikel.VerkaeufeFilialen.VerkaufFiliale.Length; x++)
                    {
                        if (elemArtikel.VerkaeufeFilialen.VerkaufFiliale[x].Filiale == strFiliale)
                        {
                            oVerkaufFiliale_dbg = elemArtikel.VerkaeufeFilialen.VerkaufFiliale[x];

                            if (strGLN == string.Empty && elemArtikel.VerkaeufeFilialen.VerkaufFiliale[x].GLN != null && elemArtikel.VerkaeufeFilialen.VerkaufFiliale[x].GLN != string.Empty)
                            {
                                strGLN = elemArtikel.VerkaeufeFilialen.VerkaufFiliale[x].GLN;
                            }
                            break;
                        }
                    }
                }

                // RÜCKNAHME Filialen
                if (elemArtikel.RuecknahmenFilialen != null && elemArtikel.RuecknahmenFilialen.RuecknahmeFiliale != null && elemArtikel.RuecknahmenFilialen.RuecknahmeFiliale.Length > 0)
                {
                    for (int x = 0; x < elemArtikel.RuecknahmenFilialen.RuecknahmeFiliale.Length; x++)
                    {
                        if (elemArtikel.RuecknahmenFilialen.RuecknahmeFiliale[x].Filiale == strFiliale)
                        {
                            oRuecknahmeFiliale_dbg = elemArtikel.RuecknahmenFilialen.RuecknahmeFiliale[x];

                            if (strGLN == string.Empty && elemArtikel.RuecknahmenFilialen.RuecknahmeFiliale[x].GLN != null && elemArtikel.RuecknahmenFilialen.RuecknahmeFiliale[x].GLN != string.Empty)
                            {
                                strGLN = elemArtikel.RuecknahmenFilialen.RuecknahmeFiliale[x].GLN;
                            }
                            break;
                        }
                    }
                }
            }

            // Columns are emitted in list order, which matches their ascending column numbers from
            // the configuration.
            foreach (var oSSpalte in m_slistCSVAllgemein_ExportSpalten)
            {
                oSpalte = oSSpalte.Value;

                strExportArtikelZeile += SchreibeCSVExportAllgemein_Artikel2Zeile_getWert(elemArtikel, oStammdaten, oShopDaten, iModus, iIndexVKPreis, strFiliale, oSpalte, strGLN, oBestandFiliale_dbg, oDispositionTermin_dbg, oVerkaufFiliale_dbg, oRuecknahmeFiliale_dbg) + m_strCSVAllgemein_Spaltentrenner.ToString();
            }

            return strExportArtikelZeile;
        }

        /// <summary>
        /// Linear search for the first stock record of the branch. Returns null when the article
        /// has no stock list or no entry matches.
        /// </summary>
        private AI_IShopArtikelBestandFiliale SchreibeCSVExportAllgemein_Artikel2Zeile_getBestandFiliale(ref AI_IShopArtikel elemArtikel, string strFiliale)
        {
            AI_IShopArtikelBestandFiliale oBestandFiliale_dbg = null;

            if (elemArtikel.BestaendeFilialen != null && elemArtikel.BestaendeFilialen.BestandFiliale != null && elemArtikel.BestaendeFilialen.BestandFiliale.Length > 0)
            {
                for (int x = 0; x < elemArtikel.BestaendeFilialen.BestandFiliale.Length; x++)
                {
                    if (elemArtikel.BestaendeFilialen.BestandFiliale[x].Filiale == strFiliale)
                    {
                        oBestandFiliale_dbg = elemArtikel.BestaendeFilialen.BestandFiliale[x];
                        break;
                    }
                }
            }

            return oBestandFiliale_dbg;
        }
    }
}
