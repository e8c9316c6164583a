using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.Xml.Serialization;


using MiroRo;
using TorveRo;

namespace VelnoVan
{
    /// <summary>
    /// Modell-Klasse
    /// </summary>
    public partial class AI_IShopExport : AI_Modell
    {
        /// <summary>
        /// Returns the writer for a branch, opening its file on first request only, so the header
        /// line is written once per file. The writers stay open in the list, and the caller must
        /// flush and close them. The file name is the template with "{filialnr}" replaced by the
        /// branch number.
        /// </summary>
        private StreamWriter SchreibeCSVExportAllgemein_getStreamWriter(ref SortedList<string, StreamWriter> slistFiliale_StreamWriter, ref SortedList<string, string> slistFiliale_Dateiname, string strFilialNr, string strDateiname, string strEncoding, bool bKopfzeile, string strKopfzeile)
        {
            if (!slistFiliale_StreamWriter.ContainsKey(strFilialNr))
            {
                // The name list and the writer list are filled together. If the name list already
                // holds this branch without a writer, Add throws.
                slistFiliale_Dateiname.Add(strFilialNr, strDateiname.Replace("{filialnr}", strFilialNr));

                switch (strEncoding)
                {
                case "UTF-8":
                    // Only mode 4 writes UTF-8 without a byte order mark; every other mode gets
                    // the BOM. The false argument overwrites any existing file.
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
                // Any other encoding name, including null, falls back to the system ANSI code
                // page.
                default:
                    slistFiliale_StreamWriter.Add(strFilialNr, new StreamWriter(slistFiliale_Dateiname[strFilialNr], false, System.Text.Encoding.Default));
                    break;
                }

                // optional Kopfzeile schreiben
                if (bKopfzeile)
                {
                    slistFiliale_StreamWriter[strFilialNr].WriteLine(strKopfzeile);
                }
            }

            return slistFiliale_StreamWriter[strFilialNr];
        }

        /// <summary>
        /// Builds the row without a branch, so no branch records are looked up and the GLN stays
        /// empty.
        /// </summary>
        private string SchreibeCSVExportAllgemein_Artikel2Zeile(AI_IShopArtikel elemArtikel, AI_IShopStammdaten oStammdaten, AI_IShopDaten oShopDaten, int iModus, int iIndexVKPreis)
        {
            return SchreibeCSVExportAllgemein_Artikel2Zeile(elemArtikel, oStammdaten, oShopDaten, iModus, iIndexVKPreis, "");
        }

        private string SchreibeCSVExportAllgemein_Artikel2Zeile(AI_IShopArtikel elemArtikel, AI_IShopStammdaten oStammdaten, AI_IShopDaten oShopDaten, int iModus, int iIndexVKPreis, string strFiliale)
        {
            AI_CSVAllgemein_ExportSpalte oSpalte = null;
            string strExportArtikelZeile = "";
            string strGLN = "";
            AI_IShopArtikelBestandFiliale oBestandFiliale_dbg = null;
            AI_IShopArtikelDispositionTermin oDispositionTermin_dbg = null;
            AI_IShopArtikelVerkaufFiliale oVerkaufFiliale_dbg = null;
            AI_IShopArtikelRuecknahmeFiliale oRuecknahmeFiliale_dbg = null;

            // Without this lookup every branch file would get identical values for the same
            // article.
            if (strFiliale != string.Empty)
            {
                // Filiale SUCHEN => sonst ExportDateien NICHT ALLE identisch!!! (jede mit gleichem Artikel!!!)

                // Bestand Filialen
                oBestandFiliale_dbg = SchreibeCSVExportAllgemein_Artikel2Zeile_getBestandFiliale(ref elemArtikel, strFiliale);
                // GLN priority: a non-empty GLN from the stock record wins, then the sales record,
                // then the returns record. Scheduled orders never supply one.
                if (strGLN == string.Empty && oBestandFiliale_dbg != null && oBestandFiliale_dbg.GLN != null && oBestandFiliale_dbg.GLN != string.Empty)
                {
                    strGLN = oBestandFiliale_dbg.GLN;
                }

                // Dispositionen Termin
                if (elemArtikel.DispositionenTermin != null && elemArtikel.DispositionenTermin.DispositionTermin != null && elemArtikel.DispositionenTermin.DispositionTermin.Length > 0)
                {
                    for (int x = 0; x < elemArtikel.DispositionenTermin.DispositionTermin.Length; x++)
                    {
                        // Only the first entry for the branch is used; later duplicates are
                        // ignored. Each record stays null when the branch has no entry.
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

            // Columns come out in the key order of the sorted column list.
            foreach (var oSSpalte in m_slistCSVAllgemein_ExportSpalten)
            {
                oSpalte = oSSpalte.Value;

                // The separator follows every column, including the last, so each row ends with a
                // trailing separator. With columns A and B and ';' as separator, the row is
                // "a;b;".
                strExportArtikelZeile += SchreibeCSVExportAllgemein_Artikel2Zeile_getWert(elemArtikel, oStammdaten, oShopDaten, iModus, iIndexVKPreis, strFiliale, oSpalte, strGLN, oBestandFiliale_dbg, oDispositionTermin_dbg, oVerkaufFiliale_dbg, oRuecknahmeFiliale_dbg) + m_strCSVAllgemein_Spaltentrenner.ToString();
            }

            return strExportArtikelZeile;
        }

        /// <summary>
        /// Returns the first stock record whose branch matches, or null if the article has none for
        /// this branch.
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
