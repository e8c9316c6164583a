/*
 * Runs the housekeeping and picture-transfer steps of the dorraTor import and export.
 * ImportXML_bereinigeVerzeichnisse deletes old files from the PRICAT backup folders, the picture
 * import folder, the protocol folder and the export SAVE folder. It takes each retention period in
 * days from the DORRATOR section of the import INI, trying a company-specific key first.
 * SicherungImportdatei moves processed import files into the same backup subfolders that this
 * cleanup later empties. schreibeARTDAT writes per-branch size stock rows. GetFTPBilder collects
 * article pictures that changed since their last recorded upload, and ImportBilder and its helpers
 * copy incoming JPG files into the picture store, with VerkleinerungBilder running WinShow32 for
 * each article.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using MiroRo;
using System.IO;
using HISForm.Tools;
using TaldeVik;
using System.Windows.Forms;
using MiroRo.Artikel;
using MiroRo.Basisdaten;
using Newtonsoft.Json;
using VelnoVan;
using RestSharp.Authenticators;
using RestSharp;

namespace WelbeRen
{
    public partial class AI_dorraTorExport : MiroRo.AI_Modell

    {

        /// <summary>
        /// Cleans six locations in a fixed order: the PRICAT subfolders sich, sich_kein_Import and
        /// sich_Fehler, the picture folder and its sich subfolder, the protocol folder, and the
        /// export SAVE folder. Each step is skipped when its day count is zero or negative. PRICAT,
        /// protocol and SAVE files are judged by a date embedded in their names. Picture files are
        /// judged by their last write time.
        /// </summary>
        private void ImportXML_bereinigeVerzeichnisse(string strUebergabeFirma_INI, string strIniDatei_Import, string strORProtokoll, int iImportTyp,
            string strImportVerzeichnisPricat, string strImportVerzeichnisBilder, string strVerzeichnisProtokolle)
        {
            int iTage;
            string sDummy;
            DateTime tsVergleich;
            string strVergleichDatum;

            // Maps a character position in a file name to the text that must stand there. A file
            // is only treated as dated when every entry matches. A fresh list is built for each
            // folder because the name layouts differ.
            SortedList<int,string> slistPruefwerte = new SortedList<int,string>();

            // The company-specific key wins. The generic key and its default are read only when
            // the company key is missing or empty. The same two-step lookup repeats for every
            // retention setting below.
            sDummy = MiroRoNET.GetIni("DORRATOR", string.Format("TAGE_PRICAT_SICH_{0}", strUebergabeFirma_INI), "", strIniDatei_Import);
            if (sDummy == string.Empty)
            {
                sDummy = MiroRoNET.GetIni("DORRATOR", "TAGE_PRICAT_SICH", "30", strIniDatei_Import);
            }
            // Convert.ToInt32 throws on a non-numeric INI value, and the exception leaves this
            // method, so the remaining folders are not cleaned.
            iTage = Convert.ToInt32(sDummy);
            if (iTage > 0)
            {
                tsVergleich = DateTime.Now;
                tsVergleich = tsVergleich.AddDays(-1 * iTage);
                // Builds the cutoff as a zero-padded prefix such as yyyy_MM_dd_ for the date iTage
                // days before now. Backup files whose names start with an earlier date are
                // deleted.
                strVergleichDatum = tsVergleich.ToString("yyyy_MM_dd_");

                slistPruefwerte = new SortedList<int,string>();

                // These entries require underscores after the year, the month and the day of a
                // name that starts yyyy_MM_dd_. The furthest entry ends at position 11, so only
                // names longer than 11 characters are considered.
                slistPruefwerte.Add(4, "_");
                slistPruefwerte.Add(7, "_");
                slistPruefwerte.Add(10, "_");

                DBCode.Write_Prot(string.Format("Bereinige Verzeichnis {0} / Tage = {1}", Path.Combine(strImportVerzeichnisPricat, "sich"), iTage), strORProtokoll, true);

                ImportXML_bereinigeVerzeichnisse_bereinigeVerzeichnis(Path.Combine(strImportVerzeichnisPricat, "sich"), strVergleichDatum, slistPruefwerte);
            }

            // Files that were backed up without being imported use their own key, with a default
            // of 7 days instead of 30.
            sDummy = MiroRoNET.GetIni("DORRATOR", string.Format("TAGE_PRICAT_SICH_KEIN_IMPORT_{0}", strUebergabeFirma_INI), "", strIniDatei_Import);
            if (sDummy == string.Empty)
            {
                sDummy = MiroRoNET.GetIni("DORRATOR", "TAGE_PRICAT_SICH_KEIN_IMPORT", "7", strIniDatei_Import);
            }
            iTage = Convert.ToInt32(sDummy);
            if (iTage > 0)
            {
                tsVergleich = DateTime.Now;
                tsVergleich = tsVergleich.AddDays(-1 * iTage);
                strVergleichDatum = tsVergleich.ToString("yyyy_MM_dd_");

                slistPruefwerte = new SortedList<int,string>();

                slistPruefwerte.Add(4, "_");
                slistPruefwerte.Add(7, "_");
                slistPruefwerte.Add(10, "_");

                DBCode.Write_Prot(string.Format("Bereinige Verzeichnis {0} / Tage = {1}", Path.Combine(strImportVerzeichnisPricat, "sich_kein_Import"), iTage), strORProtokoll, true);

                ImportXML_bereinigeVerzeichnisse_bereinigeVerzeichnis(Path.Combine(strImportVerzeichnisPricat, "sich_kein_Import"), strVergleichDatum, slistPruefwerte);
            }

            // Backups of files that failed to import also default to 7 days.
            sDummy = MiroRoNET.GetIni("DORRATOR", string.Format("TAGE_PRICAT_SICH_FEHLER_{0}", strUebergabeFirma_INI), "", strIniDatei_Import);
            if (sDummy == string.Empty)
            {
                sDummy = MiroRoNET.GetIni("DORRATOR", "TAGE_PRICAT_SICH_FEHLER", "7", strIniDatei_Import);
            }
            iTage = Convert.ToInt32(sDummy);
            if (iTage > 0)
            {
                tsVergleich = DateTime.Now;
                tsVergleich = tsVergleich.AddDays(-1 * iTage);
                strVergleichDatum = tsVergleich.ToString("yyyy_MM_dd_");

                slistPruefwerte = new SortedList<int,string>();

                slistPruefwerte.Add(4, "_");
                slistPruefwerte.Add(7, "_");
                slistPruefwerte.Add(10, "_");

                DBCode.Write_Prot(string.Format("Bereinige Verzeichnis {0} / Tage = {1}", Path.Combine(strImportVerzeichnisPricat, "sich_Fehler"), iTage), strORProtokoll, true);

                ImportXML_bereinigeVerzeichnisse_bereinigeVerzeichnis(Path.Combine(strImportVerzeichnisPricat, "sich_Fehler"), strVergleichDatum, slistPruefwerte);
            }


            // Picture files carry no date in their names, so this step and the next one compare
            // FileInfo.LastWriteTime with the cutoff instead of going through the name-based
            // helper.
            sDummy = MiroRoNET.GetIni("DORRATOR", string.Format("TAGE_BILDER_{0}", strUebergabeFirma_INI), "", strIniDatei_Import);
            if (sDummy == string.Empty)
            {
                sDummy = MiroRoNET.GetIni("DORRATOR", "TAGE_BILDER", "30", strIniDatei_Import);
            }
            iTage = Convert.ToInt32(sDummy);
            if (iTage > 0)
            {
                DateTime dtGrenze = DateTime.Now;
                dtGrenze = dtGrenze.AddDays(-1 * iTage);

                DBCode.Write_Prot(string.Format("Bereinige Verzeichnis {0} / Tage = {1}", strImportVerzeichnisBilder, iTage), strORProtokoll, true);

                // Directory.GetFiles searches only the top level here, so the sich subfolder is
                // left to the separate setting below. A missing folder makes GetFiles throw.
                foreach (string strFile in Directory.GetFiles(strImportVerzeichnisBilder, "*.*"))
                {
                    if (new FileInfo(strFile).LastWriteTime < dtGrenze)
                    {
                        try
                        {
                            // A file that cannot be deleted is skipped silently and is tried again
                            // on the next run.
                            File.Delete(strFile);
                        }
                        catch (System.Exception e)
                        { // Keine Aktion erforderlich
                        }

                    }
                }
            }

            // The picture backup subfolder sich has its own retention key, defaulting to 30 days.
            sDummy = MiroRoNET.GetIni("DORRATOR", string.Format("TAGE_BILDER_SICH_{0}", strUebergabeFirma_INI), "", strIniDatei_Import);
            if (sDummy == string.Empty)
            {
                sDummy = MiroRoNET.GetIni("DORRATOR", "TAGE_BILDER_SICH", "30", strIniDatei_Import);
            }
            iTage = Convert.ToInt32(sDummy);
            if (iTage > 0)
            {
                DateTime dtGrenze = DateTime.Now;
                dtGrenze = dtGrenze.AddDays(-1 * iTage);

                DBCode.Write_Prot(string.Format("Bereinige Verzeichnis {0} / Tage = {1}", Path.Combine(strImportVerzeichnisBilder, "sich"), iTage), strORProtokoll, true);

                foreach (string strFile in Directory.GetFiles(Path.Combine(strImportVerzeichnisBilder, "sich"), "*.*"))
                {
                    if (new FileInfo(strFile).LastWriteTime < dtGrenze)
                    {
                        try
                        {
                            File.Delete(strFile);
                        }
                        catch (System.Exception e)
                        { // Keine Aktion erforderlich
                        }

                    }
                }
            }


            sDummy = MiroRoNET.GetIni("DORRATOR", string.Format("TAGE_PROTOKOLLE_{0}", strUebergabeFirma_INI), "", strIniDatei_Import);
            if (sDummy == string.Empty)
            {
                sDummy = MiroRoNET.GetIni("DORRATOR", "TAGE_PROTOKOLLE", "30", strIniDatei_Import);
            }
            iTage = Convert.ToInt32(sDummy);
            if (iTage > 0)
            {
                // Protocol files are named OR_Import_ followed by the date. The cutoff therefore
                // becomes OR_Import_yyyy_MM_dd_, 21 characters long, and names are compared over
                // that full length.
                string strPraefix = "OR_Import_{0}";
                tsVergleich = DateTime.Now;
                tsVergleich = tsVergleich.AddDays(-1 * iTage);
                strVergleichDatum = string.Format(strPraefix, tsVergleich.ToString("yyyy_MM_dd_"));

                slistPruefwerte = new SortedList<int,string>();

                // OR_Import_ fills positions 0 to 9 and the year fills 10 to 13. The separators
                // are then checked at 14, 17 and 20. Names must be longer than 21 characters to be
                // considered.
                slistPruefwerte.Add(0, "OR_Import_");
                slistPruefwerte.Add(14, "_");
                slistPruefwerte.Add(17, "_");
                slistPruefwerte.Add(20, "_");

                DBCode.Write_Prot(string.Format("Bereinige Verzeichnis {0} / Tage = {1}", strVerzeichnisProtokolle, iTage), strORProtokoll, true);

                ImportXML_bereinigeVerzeichnisse_bereinigeVerzeichnis(strVerzeichnisProtokolle, strVergleichDatum, slistPruefwerte);
            }

            // SAVE lies under the company's sales target folder from the INI. This is the only
            // branch that checks the folder exists first. An empty INI value makes the path the
            // relative folder SAVE.
            sDummy = MiroRoNET.GetIni("DORRATOR", string.Format("TAGE_EXPORT_SAVE_{0}", strUebergabeFirma_INI), "", strIniDatei_Import);
            if (sDummy == string.Empty)
            {
                sDummy = MiroRoNET.GetIni("DORRATOR", "TAGE_EXPORT_SAVE", "30", strIniDatei_Import);
            }
            iTage = Convert.ToInt32(sDummy);
            if (iTage > 0)
            {
                string strSavePfad = Path.Combine(MiroRoNET.GetIni("DORRATOR", string.Format("DORRATOR_ZIELVERZEICHNIS_UMSAETZE_FIRMA_{0}", strUebergabeFirma_INI), "", strIniDatei_Import), "SAVE");
                if (Directory.Exists(strSavePfad))
                {
                    tsVergleich = DateTime.Now;
                    tsVergleich = tsVergleich.AddDays(-1 * iTage);
                    // SAVE files use the compact layout yyyyMMdd_, so only the underscore at
                    // position 8 is checked. Names must exceed 9 characters.
                    strVergleichDatum = tsVergleich.ToString("yyyyMMdd_");

                    slistPruefwerte = new SortedList<int,string>();

                    slistPruefwerte.Add(8, "_");

                    DBCode.Write_Prot(string.Format("Bereinige Verzeichnis {0} / Tage = {1}", strSavePfad, iTage), strORProtokoll, true);

                    ImportXML_bereinigeVerzeichnisse_bereinigeVerzeichnis(strSavePfad, strVergleichDatum, slistPruefwerte);
                }
            }

        }

        /// <summary>
        /// Deletes files in strVerzeichnis whose names fit the layout in slistPruefwerte and start
        /// with a text that sorts below strPrefix. The directory must exist, or Directory.GetFiles
        /// throws. Files that cannot be deleted are ignored.
        /// </summary>
        private void ImportXML_bereinigeVerzeichnisse_bereinigeVerzeichnis(string strVerzeichnis, string strPrefix, SortedList<int,string> slistPruefwerte)
        {
            string[] strFiles;
            bool bPruefungOK;

            // Finds the furthest character any check reads. For entries {4,"_"},{7,"_"},{10,"_"}
            // this is max(5,8,11) = 11.
            int iMaxLaenge = 0;
            foreach (KeyValuePair<int,string> kvp in slistPruefwerte)
            {
                iMaxLaenge = Math.Max(iMaxLaenge, kvp.Key + kvp.Value.Length);

            }

            strFiles = Directory.GetFiles(strVerzeichnis, "*.*");

            foreach (string strFile in strFiles)
            {
                string strDummy = Path.GetFileName(strFile);
                // Requiring a name strictly longer than the furthest checked position keeps every
                // Substring call in range. This covers the prefix comparison too, because each
                // caller's prefix is no longer than that position. Shorter names are never
                // deleted.
                if (strDummy.Length > iMaxLaenge)
                {
                    // Pruefen
                    bPruefungOK = true;
                    foreach (KeyValuePair<int,string> kvp in slistPruefwerte)
                    {
                        // Uses an exact string equality test at each position and stops at the
                        // first mismatch. A name that fails any check is kept.
                        bPruefungOK = strDummy.Substring(kvp.Key, kvp.Value.Length) == kvp.Value;
                        if (!bPruefungOK)
                        {
                            break;
                        }
                    }
                    // Because year, month and day are zero-padded, comparing the leading
                    // characters as text orders them by date. With a cutoff prefix of yyyy_MM_dd_,
                    // a name starting with an earlier day compares below it and is deleted. A name
                    // from the cutoff day itself compares equal and is kept.
                    if (bPruefungOK && String.Compare(strDummy.Substring(0, strPrefix.Length), strPrefix) < 0)
                    {
                        // Datei loeschen
                        try
                        {
                            File.Delete(strFile);
                        }
                        catch (System.Exception e)
                        { // Keine Aktion erforderlich
                        }
                    }

                }
            }

        }

        /// <summary>
        /// Moves a processed import file into a backup subfolder of the PRICAT import directory,
        /// naming it prefix_originalname. It returns false only when a move in the single-file path
        /// fails. All other outcomes, including skipped work, return true.
        /// </summary>
        public static bool SicherungImportdatei(int iImportTyp,  string strDateiname, string strDateinameSicherungPrefix, string strImportVerzeichnisPricat,
            int iModusSicherung, string strORProtokoll)
        {

            string strUnterVerzeichnis = "";

            // An empty file name or an empty prefix skips all moves and still reports success.
            if (strDateiname != string.Empty && strDateinameSicherungPrefix != string.Empty)
            {


                // Mode 1 selects sich_kein_Import and mode 2 selects sich_Fehler. Any other value
                // selects sich. These are the subfolders whose retention
                // ImportXML_bereinigeVerzeichnisse controls.
                switch (iModusSicherung)
                {
                    case 1:
                        strUnterVerzeichnis = "sich_kein_Import";
                        break;
                    case 2:
                        strUnterVerzeichnis = "sich_Fehler";
                        break;
                    default:
                        strUnterVerzeichnis = "sich";
                        break;
                }


                // For import type 4, every file in the same folder with the same base name is
                // moved, whatever its extension.
                if (iImportTyp == 4)
                {
                    foreach (string strFile in
                        Directory.GetFiles(Path.GetDirectoryName(strDateiname), string.Format("{0}.*", Path.GetFileNameWithoutExtension(strDateiname))))
                    {
                        if (File.Exists(strFile))
                        {
                            try
                            {
                                // The target is built with a literal backslash. With PRICAT folder
                                // Imp, mode 0, prefix P and file a.xml, the result is
                                // Imp\sich\P_a.xml.
                                File.Move(strFile, string.Format("{0}\\{1}\\{2}_{3}", strImportVerzeichnisPricat, strUnterVerzeichnis, strDateinameSicherungPrefix, Path.GetFileName(strFile)));
                            }
                            catch (Exception e)
                            {
                                // A failed move is logged and the loop goes on with the next file.
                                // Failures here do not change the true result.
                                DBCode.Write_Prot(e.ToString(), strORProtokoll, true);
                            }
                        }
                    }
                }
                else
                {
                    // A missing input file is not an error and still yields true.
                    if (File.Exists(strDateiname))
                    {
                        try
                        {
                            File.Move(strDateiname, string.Format("{0}\\{1}\\{2}_{3}", strImportVerzeichnisPricat, strUnterVerzeichnis, strDateinameSicherungPrefix, Path.GetFileName(strDateiname)));
                            // Type 7 also moves the companion file whose name getDateinameTBSTOCK
                            // derives from the input file. The backup name is derived from the
                            // plain file name in the same way.
                            if (iImportTyp == 7)
                            {
                                if (File.Exists(HisTradebyteImport.AI_TradebyteImport.getDateinameTBSTOCK(strDateiname)))
                                {
                                    File.Move(HisTradebyteImport.AI_TradebyteImport.getDateinameTBSTOCK(strDateiname), 
                                        string.Format("{0}\\{1}\\{2}_{3}", strImportVerzeichnisPricat, strUnterVerzeichnis, strDateinameSicherungPrefix, HisTradebyteImport.AI_TradebyteImport.getDateinameTBSTOCK(Path.GetFileName(strDateiname))));
                                }
                            }

                        }
                        catch (System.Exception e)
                        {
                            // A failure of either move is logged and returns false. If the
                            // companion move fails, the main file has already been moved.
                            DBCode.Write_Prot(e.ToString(), strORProtokoll, true);
                            return false;
                        }
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Writes stock quantities per size into ARTDAT for one article, keyed by article number
        /// plus branch. It first ensures a row exists for the summary branch from SumZeiFIL.
        /// bBestand comes back true when any written or compared size is positive. Returns 1, or -1
        /// if any exception occurred.
        /// </summary>
        public static int schreibeARTDAT(string strIArtNr, ref DBDatei ARTDAT, SortedList<string, int[]> Filialbestand, ref bool bBestand)
        {
            // The summary branch key and the number of size fields come from AI_Einstellungen.
            // Each stock array must hold at least MaxGroesse entries.
            string strNoFIL = MiroRo.Misc.AI_Einstellungen.SumZeiFIL();
            int iMaxGroesse = MiroRo.Misc.AI_Einstellungen.MaxGroesse;

            int iReturn = 1;

            // bBestand is reset here, so it reflects only this call.
            bBestand = false;

            try
            {


                // ARTDAT is passed by reference. A handle opened here therefore stays open in the
                // caller's variable for later calls.
                if (!ARTDAT.isValid())
                {
                    ARTDAT.OpenDatei("ARTDAT");
                    ARTDAT.select("ARTDAT");
                }

                // When no summary row exists yet, an empty row holding only the article number and
                // the summary branch is appended.
                if (ARTDAT.HISSeek(strIArtNr + strNoFIL) != DBCode.__r4success) // dummy anlegen
                {
                    if (ARTDAT.NeuAppend() == DBCode.__r4success)
                    {
                        if (ARTDAT.HISLock())
                        {
                            ARTDAT.Put("IARTNR", strIArtNr);
                            ARTDAT.Put("FILIALE", strNoFIL);
                            ARTDAT.SchreibeAZ();
                            ARTDAT.unlock();
                        }
                    }
                }


                foreach (KeyValuePair<string, int[]> kvp in Filialbestand)
                {
                    string strFiliale = kvp.Key;
                    int[] iBestand = kvp.Value;

                    // If the branch has no row yet, one is created only when its stock adds up to
                    // something other than zero.
                    if (ARTDAT.HISSeek(strIArtNr + strFiliale) != DBCode.__r4success)
                    {
                        // int.MinValue marks a size without a value and is left out. For {2, -2,
                        // int.MinValue} the sum is 0, so no row is created. A null array also sums
                        // to 0.
                        int iSumme = 0;
                        if (iBestand != null)
                        {
                            for (int i = 1; i <= iMaxGroesse; i++)
                            {
                                if (iBestand[i - 1] != int.MinValue)
                                {
                                    iSumme += iBestand[i - 1];
                                }
                            }
                        }

                        if (iSumme != 0)
                        {
                            if (ARTDAT.NeuAppend() == DBCode.__r4success)
                            {
                                if (ARTDAT.HISLock())
                                {
                                    ARTDAT.Put("IARTNR", strIArtNr);
                                    ARTDAT.Put("FILIALE", strFiliale);
                                    // Only nonzero sizes are written as BGR1 to BGRn. The write
                                    // and the bBestand check both skip int.MinValue.
                                    for (int i = 1; i <= iMaxGroesse; i++)
                                    {
                                        if (iBestand[i - 1] != int.MinValue)
                                        {
                                            if (iBestand[i - 1] != 0)
                                            {
                                                ARTDAT.PutGr(string.Format("BGR{0}", i), iBestand[i - 1]);
                                            }
                                            bBestand = bBestand || (iBestand[i - 1] > 0);
                                        }
                                    }
                                    ARTDAT.SchreibeAZ();
                                    ARTDAT.unlock();
                                }
                            }

                        }
                    }
                    else
                    {
                        // For an existing row, each size is compared with the stored value. If the
                        // lock is not obtained, the branch is skipped without error.
                        if (ARTDAT.HISLock())
                        {
                            bool bUpdate = false;
                            for (int i = 1; i <= iMaxGroesse; i++)
                            {
                                // A null array counts as zero for every size, so all stored sizes
                                // of that branch are reset to 0.
                                int iNeuBestand = iBestand != null ? iBestand[i - 1] : 0;
                                if (iNeuBestand != int.MinValue)
                                {
                                    // Only differing fields are changed, and the record is written
                                    // back only if at least one field changed.
                                    if (ARTDAT.GetInt(string.Format("BGR{0}", i)) != iNeuBestand)
                                    {
                                        bUpdate = true;
                                        ARTDAT.PutGr(string.Format("BGR{0}", i), iNeuBestand);
                                    }
                                    bBestand = bBestand || (iNeuBestand > 0);
                                }
                            }
                            if (bUpdate)
                            {
                                ARTDAT.SchreibeAZ();
                            }
                            // The row is unlocked whether or not anything was written.
                            ARTDAT.unlock();
                        }
                    }
                }
            }
            catch 
            {
                // Any exception, for example a stock array shorter than MaxGroesse, ends the loop.
                // It yields -1, and rows already written stay in place.
                iReturn = -1;
            }


            return iReturn;
        }

        /// <summary>
        /// Appends to listFTPBilder the pictures of each listed article whose newest file is newer
        /// than the upload tick stored in ISHOPFTP for that article and shop. Returns 1 normally,
        /// or -1 when ISHOPFTP cannot be opened or its index cannot be selected.
        /// </summary>
        private int GetFTPBilder(string strIShopNr, List<string> listBilderliste, ref List<AI_dorraTorBilder> listFTPBilder, string strIniDatei)
        {

            int iReturn = 1;

            // With picture transfer switched off, the method returns 1 and leaves the list
            // untouched.
            if (!m_Einstellungen.bBilduebertragung)
            {
                return iReturn;
            }
            char[] vcTrenner = ",".ToCharArray();

            strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei, "");

            // The per-shop INI key lists the picture index digits to export, separated by commas,
            // defaulting to 1 through 9.
            string strBilderExportListe = MiroRoNET.GetIni("HISSHOP_" + strIShopNr, "dorraTorBilderExport", "1,2,3,4,5,6,7,8,9", strIniDatei);


            Dictionary<string,string> dicBilderExportIndex = new Dictionary<string,string>();
            string[] sBilderExportIndex = strBilderExportListe.Split(vcTrenner);

            foreach (string strBild in sBilderExportIndex)
            {
                // Dictionary.Add throws ArgumentException when an index appears twice in the INI
                // list. An entry with spaces, such as " 2", never matches a file's index
                // character.
                dicBilderExportIndex.Add(strBild, strBild);
            }

            string strRootVerzeichnis = DBCode.GetBILDER();

            // A table that fails to open or select aborts the whole method before any article is
            // looked at.
            DBDatei OR_FTPBilder = new DBDatei("ISHOPFTP");
            if (!OR_FTPBilder.isValid() || OR_FTPBilder.select("ISHOPFTP") != DBDatei.SUCCESS)
            {
                return -1;
            }

            long lLetzteAenderung;
            long lTimestampISHOPFTP;

            for (int iBilder = 0; iBilder < listBilderliste.Count; iBilder++)
            {
                // Both timestamps restart at 0 for each article. An article without an ISHOPFTP
                // row or with an empty TICK is therefore treated as never uploaded.
                lTimestampISHOPFTP = lLetzteAenderung = 0;
                // The ISHOPFTP key is the article number followed by the shop number. TICK holds
                // DateTime ticks, the same unit as the comparison below.
                if (OR_FTPBilder.HISSeek(listBilderliste[iBilder] + strIShopNr) == DBDatei.SUCCESS)
                {

                    string strDummy = OR_FTPBilder.GetTrim("TICK");
                    if (strDummy.Length > 0)
                    {
                        lTimestampISHOPFTP = Convert.ToInt64(strDummy);
                    }
                }

                // Pictures live in root, then the first three characters of the article number,
                // then the full article number. An article number shorter than three characters
                // makes Substring throw.
                string strVeriezchnis = listBilderliste[iBilder].Substring(0, 3);
                string strDetailpath = strRootVerzeichnis + strVeriezchnis + "\\" + listBilderliste[iBilder];

                FileInfo[] myFiles = null;
                FileInfo[] allFiles = null;

                DirectoryInfo dirInfo = new DirectoryInfo(strDetailpath);
                if (dirInfo.Exists)
                {
                    int iCount = 0;
                    // Only files named article_X with a single index character are considered. The
                    // two loops below first count and then copy the files whose index is in the
                    // export list.
                    allFiles = dirInfo.GetFiles(listBilderliste[iBilder] + "_?.*");
                    for (int iDateien = 0; iDateien < allFiles.Length; iDateien++)
                    {

                        // The index digit follows "article_", so its offset is the article
                        // number length plus one, as in "1234567_3.jpg".
                        if (dicBilderExportIndex.ContainsKey(allFiles[iDateien].Name.Substring(listBilderliste[iBilder].Length + 1, 1)))
                        {
                            iCount++;
                        }
                    }
                    myFiles = new FileInfo[iCount];
                    int iDummy = 0;
                    for (int iDateien = 0; iDateien < allFiles.Length; iDateien++)
                    {
                        if (dicBilderExportIndex.ContainsKey(allFiles[iDateien].Name.Substring(listBilderliste[iBilder].Length + 1, 1)))
                        {
                            myFiles[iDummy++] = allFiles[iDateien];

                        }
                    }

                    // The newest LastWriteTime among the selected files decides whether the
                    // article counts as changed.
                    for (int iDateien = 0; iDateien < myFiles.Length; iDateien++)
                    {
                        if (myFiles[iDateien].LastWriteTime.Ticks > lLetzteAenderung)
                        {
                            lLetzteAenderung = myFiles[iDateien].LastWriteTime.Ticks;
                        }
                    }
                }

                // When every selected file is older than or as old as the stored tick, or no file
                // qualified and the time stayed 0, nothing is added for this article.
                if (lLetzteAenderung > lTimestampISHOPFTP)
                // Bilder sind neu
                {
                    if (myFiles != null)
                    {
                        for (int iLoop = 0; iLoop < myFiles.Length; iLoop++)
                        {
                            AI_dorraTorBilder rBilder = new AI_dorraTorBilder();
                            // Every file of the article gets the newest time, not its own. A later
                            // upload can then store one tick for the whole set.
                            rBilder.lTicks = lLetzteAenderung;
                            rBilder.strDatei = myFiles[iLoop].Name;
                            rBilder.strDateiMitPfad = myFiles[iLoop].FullName;
                            rBilder.strIArtNr = listBilderliste[iBilder];
                            rBilder.bStatusOK = true;
                            listFTPBilder.Add(rBilder);
                        }
                    }
                }
            }

            return iReturn;
        }


        /// <summary>
        /// Chooses the picture import from the company setting
        /// DORRATOR_BILDNUMMER_GLEICH_ARTIKELNUMMER. Value 1 matches file names against article
        /// numbers through ImportBilderArtikelNr, and any other value uses ImportBilderIArtNr. A
        /// non-numeric value makes Convert.ToInt32 throw.
        /// </summary>
        private int ImportBilder(string strUebergabeFirma, ref DBDatei OR_Artik, ref List<string> listIArtNr, ref AI_WaitForm wait)
        {
            string strIniDatei = GlobaleFunktionen.getIniDatei_HisImport("", "");
            int iBilderautomatik = Convert.ToInt32(MiroRoNET.GetIni("DORRATOR", string.Format("DORRATOR_BILDNUMMER_GLEICH_ARTIKELNUMMER_{0}", getUbergabeFirma_INI(strUebergabeFirma)), "0", strIniDatei));
            if (iBilderautomatik == 1)
            {
                return ImportBilderArtikelNr(strUebergabeFirma, ref OR_Artik, ref listIArtNr, ref wait);
            }
            return ImportBilderIArtNr(strUebergabeFirma, ref OR_Artik, ref listIArtNr, ref wait);
        }




        /// <summary>
        /// For each article, runs WinShow32 first with /STANDARDBILD and then with /ZUSATZBILDER,
        /// waiting for each process to exit before starting the next. The articles are therefore
        /// processed strictly one after another.
        /// </summary>
        private void VerkleinerungBilder(List<string> listIArtNr, ref AI_WaitForm wait)
        {
            DBCode.Write_Prot(string.Format("Verkleinerung der importieren Bilder für {0} Artikel - Start", listIArtNr.Count), m_strORProtokoll, true);
            int iStep = 1;
            int iCounter = 0;

            iStep = GlobaleFunktionen.getWaitStep(listIArtNr.Count());
            // The range upper bound is at least 1, so an empty article list still gives the wait
            // form a valid range.
            wait.setRange(0, Math.Max(listIArtNr.Count(), 1), iStep);
            wait.Value = wait.Minimum;

            foreach (string strIArtNr in listIArtNr)
            {
                GlobaleFunktionen.WaitStepIt(ref wait, iStep, ref iCounter);

                Process standardVerkleinerung = new Process();
                standardVerkleinerung.StartInfo.FileName = GlobaleFunktionen.WinShow32;
                standardVerkleinerung.StartInfo.Arguments = "/STANDARDBILD " + strIArtNr;
                standardVerkleinerung.Start();
                standardVerkleinerung.WaitForExit();

                Process zusatzVerkleinerung = new Process();
                zusatzVerkleinerung.StartInfo.FileName = GlobaleFunktionen.WinShow32;
                zusatzVerkleinerung.StartInfo.Arguments = "/ZUSATZBILDER " + strIArtNr;
                zusatzVerkleinerung.Start();
                zusatzVerkleinerung.WaitForExit();
            }
            DBCode.Write_Prot("Verkleinerung der importieren Bilder - Ende", m_strORProtokoll, true);
        }

        /// <summary>
        /// Imports JPG files named name_N.JPG from the company's Bilder import folder. It finds the
        /// article whose number in OR_Artik matches the name and places the file as main or detail
        /// picture under that article's internal number. Each article that receives a picture is
        /// added once to listIArtNr. Returns -1 on missing configuration, a directory that cannot
        /// be created or an index switch failure, and 1 otherwise.
        /// </summary>
        private int ImportBilderArtikelNr(string strUebergabeFirma, ref DBDatei OR_Artik, ref List<string> listIArtNr, ref AI_WaitForm wait)
        {

            int iReturn = 1;

            string strDummy;
            int iImportiert = 0;

            // Import-Verzeichnis Firma
            string strIniDatei = GlobaleFunktionen.getIniDatei_HisImport("", "");
            string strIni = MiroRoNET.GetIni("DORRATOR", string.Format("DORRATOR_IMPORTVERZEICHNIS_FIRMA_{0}", getUbergabeFirma_INI(strUebergabeFirma)), "", strIniDatei);
            string strImportPfad = "";
            // Without a configured import folder the method logs and returns -1 before touching
            // any file.
            if (strIni.Length < 1)
            {
                DBCode.Write_Prot(string.Format("Es wurde kein Importverzeichnis für Firma {0} gefunden!", strUebergabeFirma), m_strORProtokoll, true);
                return -1;
            }

            // The import folder is the configured company folder plus Bilder. The processed copies
            // go to its sich subfolder.
            strImportPfad = strIni + Path.DirectorySeparatorChar + "Bilder" + Path.DirectorySeparatorChar;

            // The mapping taken from getBilderMapping switches between two placement schemes
            // below. When it is non-empty, each source index lists its target indices. When it is
            // empty, fixed rules for indices 1 and 2 apply.
            SortedList<string, List<string>> dicBilderMapping = getBilderMapping(strIniDatei, strUebergabeFirma);

            if (!Directory.Exists(strImportPfad + Path.DirectorySeparatorChar + "sich" + Path.DirectorySeparatorChar))
            {
                try
                {
                    Directory.CreateDirectory(strImportPfad + Path.DirectorySeparatorChar + "sich" + Path.DirectorySeparatorChar);
                }
                catch (System.Exception e)
                {
                    DBCode.Write_Prot(e.ToString(), m_strORProtokoll, true);
                    return -1;
                }
            }


            FileInfo[] allFiles = null;


            string strRechnerpathBilder = DBCode.GetBILDER();


            DirectoryInfo dirInfo = new DirectoryInfo(strImportPfad);
            if (dirInfo.Exists)
            {
                // Only names ending in underscore, one character and .JPG are picked up, so the
                // index sits five characters from the end.
                allFiles = dirInfo.GetFiles("*_?.JPG"); // alle JPG-Dateien holen

            }
            
            using (AI_Artikel rArtikel = new AI_Artikel())
            {
                if (allFiles.Length >= 1)
                {

                    int iStep = 1;
                    int iCounter = 0;

                    iStep = GlobaleFunktionen.getWaitStep(allFiles.Length);
                    wait.setRange(0, Math.Max(allFiles.Length, 1), iStep);
                    wait.Value = wait.Minimum;

                    // The lookup needs the OR_ARTNR index. After the loop, OR_ARTIK is selected
                    // again, both here and at the normal end.
                    if (OR_Artik.select("OR_ARTNR") == DBCode.__r4success)
                    {
                        for (int iDateien = 0; iDateien < allFiles.Length; iDateien++)
                        {
                            GlobaleFunktionen.WaitStepIt(ref wait, iStep, ref iCounter);
                            // Seven characters is the shortest name that leaves at least one
                            // character before the six-character tail _N.JPG. Shorter names stay
                            // in the import folder.
                            if (allFiles[iDateien].Name.Length >= 7)
                            {

                                // Drops the _N.JPG tail and removes every character in
                                // m_vcArtikelNrTrennzeichen. If '-' is among them, AB-123_2.JPG
                                // becomes AB123.
                                string[] sLeftPartArray = allFiles[iDateien].Name.Substring(0, allFiles[iDateien].Name.Length - 6).Split(m_vcArtikelNrTrennzeichen);
                                string sLeftPart = "";

                                foreach (string sLP in sLeftPartArray)
                                {
                                    sLeftPart += sLP;
                                }

                                string strLeftPart = sLeftPart;

                                // The key is the company number zero-padded to the FIRMA field
                                // width plus the name padded with spaces to the H_ARTNR width.
                                // With widths 2 and 10 and company 5, AB123 becomes "05AB123"
                                // followed by five spaces. Files with no matching article stay
                                // where they are.
                                string strSucheBilder = string.Format(string.Format("{{0:D0{0}}}", OR_Artik.GetFeldLen("FIRMA")), Convert.ToInt32(strUebergabeFirma)) + strLeftPart.PadRight(OR_Artik.GetFeldLen("H_ARTNR"), ' ');
                                if (OR_Artik.HISSeek(strSucheBilder) == DBCode.__r4success)
                                {
                                    // Artikel gefunden
                                    string strARTNR = OR_Artik.GetTrim("IARTNR");
                                    // By default the target keeps the source's _N.JPG tail behind
                                    // the internal article number. The main folder is root plus
                                    // the first three characters, and the detail folder lies below
                                    // it.
                                    string strDateinameBild = string.Format("{0}{1}", strARTNR, allFiles[iDateien].Name.Substring(allFiles[iDateien].Name.Length - 6));
                                    string strBilderVerzeichnis = strRechnerpathBilder + strARTNR.Substring(0, 3);
                                    string strDetailpath = strBilderVerzeichnis + Path.DirectorySeparatorChar + strARTNR;
                                    // Every matched file is first copied to sich, overwriting an
                                    // older backup with the same name.
                                    System.IO.File.Copy(allFiles[iDateien].FullName,
                                        strImportPfad + "sich" + Path.DirectorySeparatorChar + allFiles[iDateien].Name, true);
                                    if (dicBilderMapping.Count > 0)
                                    {
                                        string strZielPfad;
                                        // The index is the single character before .JPG.
                                        string strBild = allFiles[iDateien].Name.Substring(allFiles[iDateien].Name.Length - 5, 1);
                                        if (dicBilderMapping.ContainsKey(strBild))
                                        {
                                            foreach (string strBildZiel in dicBilderMapping[strBild])
                                            {
                                                // Target 0 means the main picture, named article.JPG
                                                // in the three-character folder. Any other target
                                                // becomes article_target.JPG in the detail folder.
                                                if (strBildZiel == "0")
                                                {
                                                    strDateinameBild = strARTNR + ".JPG";
                                                    strZielPfad = strBilderVerzeichnis;
                                                }
                                                else
                                                {
                                                    strDateinameBild = string.Format("{0}_{1}.JPG", strARTNR, strBildZiel);
                                                    strZielPfad = strDetailpath;
                                                }
                                                // Existing pictures are never overwritten. A target
                                                // that already exists is skipped without counting.
                                                if (!File.Exists(strZielPfad + Path.DirectorySeparatorChar + strDateinameBild))
                                                {
                                                    if (!Directory.Exists(strZielPfad))
                                                    {
                                                        try
                                                        {
                                                            Directory.CreateDirectory(strZielPfad);
                                                        }
                                                        catch (System.Exception e)
                                                        {
                                                            DBCode.Write_Prot(e.ToString(), m_strORProtokoll, true);
                                                            return -1;
                                                        }
                                                    }
                                                    if (!File.Exists(strZielPfad + Path.DirectorySeparatorChar + strDateinameBild))
                                                    {
                                                        try
                                                        {
                                                            File.Copy(allFiles[iDateien].FullName, strZielPfad + Path.DirectorySeparatorChar + strDateinameBild);
                                                            // Wenn das Hauptbild verwendet wird muss das auch beim Artikel hinterlegt werden
                                                            if (strBildZiel == "0" && rArtikel.loadWithIArtNr(strARTNR))
                                                            {
                                                                rArtikel.setBild(true);
                                                            }
                                                            // The counter rises once per placed copy, so one
                                                            // source mapped to two targets counts twice.
                                                            iImportiert++;
                                                            if (!listIArtNr.Contains(strARTNR))
                                                            {
                                                                listIArtNr.Add(strARTNR);
                                                            }
                                                        }
                                                        catch
                                                        {
                                                        }
                                                    }
                                                }
                                            }
                                            // After all targets are handled, the source is deleted
                                            // whether or not any copy succeeded. A failed copy is
                                            // swallowed by the empty catch.
                                            System.IO.File.Delete(allFiles[iDateien].FullName);
                                        }
                                        else
                                        {
                                            // A file whose index has no mapping entry is deleted
                                            // without being placed, apart from the sich copy.
                                            System.IO.File.Delete(allFiles[iDateien].FullName);

                                        }
                                    }
                                    else
                                    {
                                        // Without a mapping, index 1 is reserved for the main
                                        // picture. Every other index goes to the detail folder.
                                        if (allFiles[iDateien].Name.Substring(allFiles[iDateien].Name.Length - 5, 1) != "1")
                                        {
                                            // An index-2 file also becomes the main picture when
                                            // none exists yet. It is copied so the same file can
                                            // still be moved to the detail folder, and it can then
                                            // count twice.
                                            if (allFiles[iDateien].Name.Substring(allFiles[iDateien].Name.Length - 5, 1) == "2")
                                            {
                                                if (!File.Exists(strBilderVerzeichnis + Path.DirectorySeparatorChar + strARTNR + ".JPG"))
                                                {
                                                    if (!Directory.Exists(strBilderVerzeichnis))
                                                    {
                                                        try
                                                        {
                                                            Directory.CreateDirectory(strBilderVerzeichnis);
                                                        }
                                                        catch (System.Exception e)
                                                        {
                                                            DBCode.Write_Prot(e.ToString(), m_strORProtokoll, true);
                                                            return -1;
                                                        }
                                                    }
                                                    if (!File.Exists(strBilderVerzeichnis + Path.DirectorySeparatorChar + strARTNR + ".JPG"))
                                                    {
                                                        try
                                                        {
                                                            File.Copy(allFiles[iDateien].FullName, strBilderVerzeichnis + Path.DirectorySeparatorChar + strARTNR + ".JPG");
                                                            if (rArtikel.loadWithIArtNr(strARTNR))
                                                            {
                                                                rArtikel.setBild(true);
                                                            }
                                                            iImportiert++;
                                                            if (!listIArtNr.Contains(strARTNR))
                                                            {
                                                                listIArtNr.Add(strARTNR);
                                                            }
                                                        }
                                                        catch { }
                                                    }
                                                }

                                            }
                                            // The detail picture is moved, not copied, so the
                                            // source leaves the import folder only when that
                                            // target is new.
                                            if (!File.Exists(strDetailpath + Path.DirectorySeparatorChar + strDateinameBild))
                                            {
                                                if (!Directory.Exists(strDetailpath))
                                                {
                                                    try
                                                    {
                                                        Directory.CreateDirectory(strDetailpath);
                                                    }
                                                    catch (System.Exception e)
                                                    {
                                                        DBCode.Write_Prot(e.ToString(), m_strORProtokoll, true);
                                                        return -1;
                                                    }
                                                }
                                                if (!File.Exists(strDetailpath + Path.DirectorySeparatorChar + strDateinameBild))
                                                {
                                                    try
                                                    {
                                                        File.Move(allFiles[iDateien].FullName, strDetailpath + Path.DirectorySeparatorChar + strDateinameBild);
                                                        iImportiert++;
                                                        if (!listIArtNr.Contains(strARTNR))
                                                        {
                                                            listIArtNr.Add(strARTNR);
                                                        }
                                                    }
                                                    catch { }
                                                }
                                            }
                                            else //Datei ist bereits vorhanden
                                            {
                                                // If the detail picture already exists, the incoming
                                                // file is discarded.
                                                System.IO.File.Delete(allFiles[iDateien].FullName);
                                            }
                                        }
                                        else
                                        {
                                            // An index-1 file is moved into place as article.JPG
                                            // and the article is flagged as having a picture. If a
                                            // main picture already exists, the incoming file is
                                            // deleted instead.
                                            if (allFiles[iDateien].Name.Substring(allFiles[iDateien].Name.Length - 5, 1) == "1")
                                            {
                                                if (!File.Exists(strBilderVerzeichnis + Path.DirectorySeparatorChar + strARTNR + ".JPG"))
                                                {
                                                    if (!Directory.Exists(strBilderVerzeichnis))
                                                    {
                                                        try
                                                        {
                                                            Directory.CreateDirectory(strBilderVerzeichnis);
                                                        }
                                                        catch (System.Exception e)
                                                        {
                                                            DBCode.Write_Prot(e.ToString(), m_strORProtokoll, true);
                                                            return -1;
                                                        }
                                                    }
                                                    if (!File.Exists(strBilderVerzeichnis + Path.DirectorySeparatorChar + strARTNR + ".JPG"))
                                                    {
                                                        try
                                                        {
                                                            File.Move(allFiles[iDateien].FullName, strBilderVerzeichnis + Path.DirectorySeparatorChar + strARTNR + ".JPG");
                                                            if (rArtikel.loadWithIArtNr(strARTNR))
                                                            {
                                                                rArtikel.setBild(true);
                                                            }
                                                            iImportiert++;
                                                            if (!listIArtNr.Contains(strARTNR))
                                                            {
                                                                listIArtNr.Add(strARTNR);
                                                            }
                                                        }
                                                        catch { }
                                                    }
                                                }
                                                else //Datei ist bereits vorhanden
                                                {
                                                    System.IO.File.Delete(allFiles[iDateien].FullName);
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                    else
                    {
                        // When OR_ARTNR cannot be selected, no file is processed. OR_ARTIK is
                        // selected again and -1 is returned.
                        DBCode.Write_Prot(string.Format("Es kann nicht auf Index OR_ARTNR für OR_Artik gewechselt werden"), m_strORProtokoll, true);
                        OR_Artik.select("OR_ARTIK");
                        return -1;
                    }

                }
            }
            // The count in the log is formatted with the company number as two digits.
            OR_Artik.select("OR_ARTIK");
            DBCode.Write_Prot(string.Format("Es wurden {0} Bilder für Firma {1} zugeordnet.",
                iImportiert, string.Format("{0:D02}", Convert.ToInt32(strUebergabeFirma))), m_strORProtokoll, true);

            return iReturn;
        }

        /// <summary>
        /// Creates articles for iCount 1 through 1999, each with the same fixed season, group,
        /// supplier and text values. A new number comes from makeNextArtikelNr for each one. Insert
        /// failures are logged with the counter, and a message box marks the end.
        /// </summary>
        public void TestArtikelanlage()
        {
            for (int iCount = 1; iCount < 2000; iCount++)
            {
                using (AI_Artikel rArtikel = new AI_Artikel())
                {
                    string sIArtnr;

                    using (AI_Groessen myGroe = new AI_Groessen(5))
                    {
                        myGroe.getGroeNormPos("36");
                    }
                    rArtikel.setSaison(16, false);
                    rArtikel.setWarGrp("119", false);
                    rArtikel.setFarbe(0, false);
                    rArtikel.setMaterial(0, false);
                    rArtikel.setWeite(0, false);
                    rArtikel.setLieferant("1500", false);

                    rArtikel.setFarbTxt("metallic", false);
                    rArtikel.setMaterialTxt("erweitert", false);
                    rArtikel.setLiefNr("4711", false);
                    rArtikel.setBezeich("OMD", false);
                    rArtikel.setGroess(5, false);
                    rArtikel.setWeiteTxt("weite", false);
                    rArtikel.setKennNr("ZZZZ", false);

                    sIArtnr = "";
                    // An article is inserted only when a next number was produced and accepted.
                    // Otherwise that iteration does nothing.
                    if (rArtikel.makeNextArtikelNr(out sIArtnr) && rArtikel.setArtikel_Nr(sIArtnr, false))
                    {

                        string strAusgabe = string.Format("Zähler:{0}", iCount);

                        if (rArtikel.insert() != DBCode.__r4success)
                        {
                            DBCode.Write_Prot(string.Format("Es ist ein Fehler bei der Anlage des Artikels  aufgetreten {0}", iCount), m_strORProtokoll, true);
                        }
                    }
                }
            }
            // The message box blocks the calling thread until it is closed.
            MessageBox.Show("Fertig");
        }

    }
}
